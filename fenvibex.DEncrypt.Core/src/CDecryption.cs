/*
 * Decrypts one file through a CSecurity instance and reports the outcome through events rather
 * than a return value. Callers set FileToDecrypt, SaveToFile and Key, then call DecryptFile.
 * CSecurity progress is relayed as DecryptFileProgress with this object as sender, and
 * DecryptFileDone carries the success flag and any caught exception.
 */
using System;
using System.Security.Cryptography;
using fenvibex.DataTools;
using fenvibex.DEncrypt.Core;

namespace fenvibex.DEncrypt.Core {
	public class CDecryption {
		private CSecurity m_oSecurity;

		public event DecryptFileDoneHandler DecryptFileDone;
		public event DecryptFileProgressHandler DecryptFileProgress;

		#region Private Members
		private string m_sFileToDecrypt = "";
		private string m_sSaveToFile = "";
		private string m_sKey = "";
		#endregion

		#region Public Properties
		public string FileToDecrypt {
			get { return m_sFileToDecrypt; }
			set { m_sFileToDecrypt = value; }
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
		/// <summary>
		/// Subscribing here means every DecryptFile call on this instance streams CSecurity
		/// progress through CryptFileProgress.
		/// </summary>
		public CDecryption() {
			m_oSecurity = new CSecurity();
			m_oSecurity.CryptFileProgress += new CSecurity.CryptFileProgressEventHandler(CryptFileProgress);
		}
		#endregion

		public void DecryptFile() {
			Exception exError = null;

			// Missing settings throw straight to the caller before any decryption work, and no
			// DecryptFileDone is raised.
			if (FileToDecrypt.Length == 0) { throw new Exception("File to decrypt is not set."); }
			if (SaveToFile.Length == 0) { throw new Exception("Save file name is not set."); }
			if (Key.Length == 0) { throw new Exception("Decryption key is not set."); }

			// default return val
			bool success = false;
			// Errors from CSecurity are captured, not thrown. success stays false and the
			// exception is handed to DecryptFileDone subscribers.
			try {
				success = m_oSecurity.DecryptFile(FileToDecrypt, SaveToFile, Key, true);
			}
			catch (Exception ex) {
				exError = ex;
			}

			OnDecryptFileDone(success, exError);
		}

		#region Events
		// event handler
		private void CryptFileProgress(long SoFar, long Total) {
			if (DecryptFileProgress != null) {
				DecryptFileProgress(this, SoFar, Total);
			}
		}

		protected virtual void OnDecryptFileDone(bool success, Exception ex) {
			if (DecryptFileDone != null) {
				DecryptFileDone(this, success, ex);
			}
		}
		#endregion
	}
}
