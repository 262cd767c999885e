/*
 * Encrypts one file through a CSecurity instance and reports completion and progress through
 * events. Callers set FileToEncrypt, SaveToFile and Key, and optionally OriginalFile, before
 * calling EncryptFile. CSecurity progress is relayed as EncryptFileProgress with this object as
 * sender, and EncryptFileDone carries the success flag and any caught exception.
 */
using System;
using System.Security.Cryptography;
using fenvibex.DataTools;
using fenvibex.DEncrypt.Core;

namespace fenvibex.DEncrypt.Core {
	public class CEncryption {
		private CSecurity m_oSecurity;
		/// <summary>
		/// Completion handlers read this as the source of the encrypted file's timestamps. When it
		/// is empty, EncryptFile fills it with FileToEncrypt.
		/// </summary>
		public string OriginalFile;

		public event EncryptFileDoneHandler EncryptFileDone;
		public event EncryptFileProgressHandler EncryptFileProgress;

		#region Private Members
		private string m_sFileToEncrypt = "";
		private string m_sSaveToFile = "";
		private string m_sKey = "";
		#endregion

		#region Public Properties
		public string FileToEncrypt {
			get { return m_sFileToEncrypt; }
			set { m_sFileToEncrypt = value; }
		}

		public string SaveToFile {
			get { return m_sSaveToFile; }
			set { m_sSaveToFile = value; }
		}

		public string Key {
			get { return m_sKey; }
			set { m_sKey = value; }
		}
		#endregion

		#region Constructors
		public CEncryption() {
			m_oSecurity = new CSecurity();
			m_oSecurity.CryptFileProgress += new CSecurity.CryptFileProgressEventHandler(CryptFileProgress);
		}
		#endregion

		public void EncryptFile() {
			Exception exError = null;

			// Validation failures throw immediately and raise no EncryptFileDone.
			if (FileToEncrypt.Length == 0) { throw new Exception("File to encrypt is not set."); }
			if (SaveToFile.Length == 0) { throw new Exception("Save file name is not set."); }
			if (Key.Length == 0) { throw new Exception("Decryption key is not set."); }
			if (string.IsNullOrEmpty(OriginalFile)) { OriginalFile = FileToEncrypt; }

			// default return val
			bool success = false;
			// Exceptions from CSecurity are kept and passed to EncryptFileDone instead of
			// propagating, so the result reaches callers only through that event.
			try {
				success = m_oSecurity.EncryptFile(FileToEncrypt, SaveToFile, Key, true);
			}
			catch (Exception ex) {
				exError = ex;
			}
			
			OnEncryptFileDone(success, exError);
		}

		#region Events
		// event handler
		private void CryptFileProgress(long SoFar, long Total) {
			if (EncryptFileProgress != null) {
				EncryptFileProgress(this, SoFar, Total);
			}
		}

		protected virtual void OnEncryptFileDone(bool success, Exception ex) {
			if (EncryptFileDone != null) {
				EncryptFileDone(this, success, ex);
			}
		}
		#endregion
	}
}
