/*
 * Compresses a single file or a folder tree into a ZIP and extracts a whole archive beside itself,
 * using SharpZipLib's FastZip and forwarding its callbacks to caller-assigned progress delegates.
 * Each public operation first resets the shared counters (Count, processed list, last error, first
 * entry name). It then wires FastZipEvents to the private receipt methods and runs FastZip. The
 * receipt methods add each finished or failed entry to the processed list and, when zipping, sum
 * finished bytes. Success is then judged from these counters, the recorded error, or whether the
 * output file exists.
 */
using ICSharpCode.SharpZipLib.Core;
using ICSharpCode.SharpZipLib.Zip;
using System;
using System.Collections.Generic;
using System.IO;

namespace fenvibex.DEncrypt.Core
{
    public sealed class Zip
    {
        #region attributes
        public long Count { get; set; }
        public string FirstEntryName { get; set; }
        private long _directoryEntries = 0;
        private ScanFailureEventArgs _lastZipError;
        public ScanFailureEventArgs LastZipError { get { return _lastZipError; } }
        private List<string> _processedFiles = new List<string>();
        public List<string> ProcessedFiles { get { return _processedFiles; } }
        private string _rootFolder = string.Empty;
        public string FileName { get; private set; }

        #endregion attributes

        #region events

        /// <summary>
        /// _uncompressedLength is the total that ZipProgress reports against, and _compressedSoFar
        /// sums the sizes of finished files. Example: with files of 100 and 300 bytes, once the
        /// first finishes _compressedSoFar is 100; at 150 bytes into the second, ZipProgress
        /// reports 250 of 400.
        /// </summary>
        private long _uncompressedLength;
        private long _compressedSoFar;

        /// <summary>
        /// These are plain delegate fields, not events: callers assign them directly, and every
        /// raise checks for null first.
        /// </summary>
        public OnProgressUpdatedHandler UnZipFileProgress;
        public OnProgressUpdatedHandler ZipFileProgress;
        public OnProgressUpdatedHandler UnZipProgress;
        public OnProgressUpdatedHandler ZipProgress;
        public OnProgressMessageHandler ProgressMessage;

        #endregion events

        public Zip()
        {
        }

        /// <summary>
        /// Creates a new ZIP archive from a single source file
        /// </summary>
        public bool CreateZip(string sourceFile, string zipFile)
        {
            FirstEntryName = string.Empty;
            this.Count = 0;
            _lastZipError = null;
            _processedFiles.Clear();
            _directoryEntries = 0;
            this.FileName = zipFile;
            _rootFolder = string.Empty;

            // A missing source returns false before any archive is created.
            if (!System.IO.File.Exists(sourceFile))
            {
                return false;
            }

            _uncompressedLength = new FileInfo(sourceFile).Length;

            bool bSuccess = false;
            FastZipEvents evt = new FastZipEvents();
            evt.Progress = new ProgressHandler(this.OnZipFileProgress);
            evt.ProcessFile = new ProcessFileHandler(this.OnProcessingFile);
            evt.CompletedFile = new CompletedFileHandler(this.OnFileZipped);
            evt.FileFailure = new FileFailureHandler(this.OnZipError);
            evt.DirectoryFailure = new DirectoryFailureHandler(this.OnZipError);
            evt.ProgressInterval = TimeSpan.FromMilliseconds(500);
            if (this.ZipProgress != null) { this.ZipProgress(this, 0, _uncompressedLength); }

            // Opening the source as a ZipFile tells whether it is already an archive; the
            // constructor throws for non-ZIP data, which is caught and treated as "not an
            // archive".
            ZipFile zipTest = null;
            try
            {
                zipTest = new ZipFile(sourceFile);                    
            }
            catch
            {
                zipTest = null;
            }

            // A ZIP is only built when the source is not already a non-empty, non-embedded
            // archive, so passing an existing valid ZIP returns false without writing anything.
            if (zipTest == null || zipTest.Count == 0 || zipTest.IsEmbeddedArchive)
            {
                FastZip mZip = new FastZip(evt);
                mZip.RestoreAttributesOnExtract = true;
                mZip.RestoreDateTimeOnExtract = true;

                // FastZip takes a regular-expression filter, so the file name is escaped to make
                // dots and other regex characters match literally. Recursion is off, so subfolders
                // of the source's folder are not searched.
                mZip.CreateZip(
                    zipFile,
                    Path.GetDirectoryName(sourceFile),
                    false,
                    System.Text.RegularExpressions.Regex.Escape(Path.GetFileName(sourceFile)));

                // Success here means only that the target file exists afterwards.
                bSuccess = File.Exists(zipFile);
            }

            if (zipTest != null)
            {
                // Closing the test archive releases its handle on the source file.
                zipTest.Close();
                zipTest = null;
            }

            return bSuccess;
        }

        

        public bool CreateZip(string zipFileName, string rootFldr, string fileFilter, bool recurse)
        {
            FirstEntryName = string.Empty;
            this.Count = 0;
            _lastZipError = null;
            _processedFiles.Clear();
            _directoryEntries = 0;
            this.FileName = zipFileName;
            _rootFolder = rootFldr;

            if (!Directory.Exists(rootFldr)) { return false; }

            // Delegate to get the total uncompressed size for our progress information
            FileSystemScanner scanner = new FileSystemScanner(fileFilter);
            scanner.ProcessFile += this.PreScan_ProcessFile;
            scanner.Scan(rootFldr, recurse);

            FastZipEvents evt = new FastZipEvents();
            evt.Progress = new ProgressHandler(this.OnZipFileProgress);
            evt.ProcessFile = new ProcessFileHandler(this.OnProcessingFile);
            evt.CompletedFile = new CompletedFileHandler(this.OnFileZipped);
            evt.FileFailure = new FileFailureHandler(this.OnZipError);
            evt.DirectoryFailure = new DirectoryFailureHandler(this.OnZipError);
            evt.ProgressInterval = TimeSpan.FromMilliseconds(500);
            if (this.ZipProgress != null) { this.ZipProgress(this, 0, _uncompressedLength); }

            FastZip mZip = new FastZip(evt);
            mZip.CreateEmptyDirectories = false;
            mZip.RestoreAttributesOnExtract = true;
            mZip.RestoreDateTimeOnExtract = true;
            mZip.CreateZip(zipFileName, rootFldr, recurse, fileFilter);

            // Success means no file or directory failure callback fired, since OnZipError is the
            // only place _lastZipError is set.
            return (_lastZipError == null);
        }

        /// <summary>
        /// Extracts ALL files from a zip archive to the folder that contains the archive
        /// </summary>
        public bool UnzipFile(string fullZipFileName, FastZip.ConfirmOverwriteDelegate confirmDelegate)
        {
            FirstEntryName = string.Empty;
            this.Count = 0;
            _lastZipError = null;
            _processedFiles.Clear();
            this.FileName = fullZipFileName;

            bool bSuccess = false;

            // In order to set the progress bars up, we need to first get the total file count
            using (ZipFile zip = new ZipFile(fullZipFileName))
            {
                // Passing true also checks entry data. A damaged archive skips extraction entirely
                // and returns false.
                if (zip.TestArchive(true))
                {
                    _directoryEntries = 0;
                    // Directory entries are counted separately so that progress totals cover file
                    // entries only and the success check can add them back.
                    foreach (object o in zip)
                    {
                        if (((ZipEntry)o).IsDirectory) { _directoryEntries++; }
                    }

                    this.Count = zip.Count;
                    if (zip.Count > 0)
                    {
                        FirstEntryName = zip[0].Name;
                    }

                        
                    FastZipEvents evtZip = new FastZipEvents();
                    evtZip.ProgressInterval = TimeSpan.FromMilliseconds(500);
                    evtZip.Progress = new ProgressHandler(this.OnUnZipFileProgress);
                    evtZip.CompletedFile = new CompletedFileHandler(this.OnFileUnZipped);
                    evtZip.FileFailure = new FileFailureHandler(this.OnUnZipError);
                    evtZip.DirectoryFailure = new DirectoryFailureHandler(this.OnUnZipError);
                    if (this.UnZipProgress != null) { this.UnZipProgress(this, 0, this.Count - _directoryEntries); }

                    FastZip mUnzip = new FastZip(evtZip);
                    // Extracts every entry into the archive's own folder, calling confirmDelegate
                    // when a target already exists. The null filters select all entries, and the
                    // final true restores entry timestamps.
                    mUnzip.ExtractZip(fullZipFileName, Path.GetDirectoryName(fullZipFileName), FastZip.Overwrite.Prompt, confirmDelegate, null, null, true);

                    // Example: an archive of 10 entries, 2 of them directories, succeeds only if 8
                    // files were reported. Failed entries are also added through OnUnZipError, so
                    // check LastZipError as well.
                    bSuccess = (this._processedFiles.Count + _directoryEntries) == zip.Count;
                }
            }

            return bSuccess;

        }

        #region delegate receipts
        private void OnUnZipFileProgress(object sender, ProgressEventArgs e)
        {
            if (this.UnZipFileProgress != null) { this.UnZipFileProgress(sender, e.Processed, e.Target); }
        }
        private void OnZipFileProgress(object sender, ProgressEventArgs e)
        {
            // Raise the file-specific version of the event
            if (this.ZipFileProgress != null) { this.ZipFileProgress(sender, e.Processed, e.Target); }

            // Raise the master version of the event
            if (this.ZipProgress != null) { this.ZipProgress(this, _compressedSoFar + e.Processed, _uncompressedLength); }
        }
        private void OnFileUnZipped(object sender, ScanEventArgs e)
        {
            // Additions to the shared list go through the lock object declared below.
            lock(this._processedEntryCountLockObj)
                this._processedFiles.Add(e.Name);

            // Reports files done against file entries only, matching the initial UnZipProgress
            // call.
            if (this.UnZipProgress != null) { this.UnZipProgress(this, this._processedFiles.Count, this.Count - _directoryEntries); }
        }
        private object _processedEntryCountLockObj = new object();
        private void OnFileZipped(object sender, ScanEventArgs e)
        {
            lock (this._processedEntryCountLockObj)
            {
                this._processedFiles.Add(e.Name);
                // e.Name is treated as the source path on disk, and its current length is added to
                // the running total.
                FileInfo file = new FileInfo(e.Name);
                if (file.Exists) { _compressedSoFar += file.Length; }
            }
        }

        private void OnUnZipError(object sender, ScanFailureEventArgs e)
        {
            // A failed entry is recorded as the last error and still counted as processed, so
            // progress can reach its total.
            _lastZipError = e;
            this.OnFileUnZipped(sender, new ScanEventArgs(e.Name));
        }

        private void OnZipError(object sender, ScanFailureEventArgs e)
        {
            _lastZipError = e;
            this.OnFileZipped(sender, new ScanEventArgs(e.Name));
        }

        private void OnProcessingFile(object sender, ScanEventArgs e)
        {
            // The root-folder prefix is cut off for display. In the single-file overload the root
            // is empty, so the full path is shown.
            if (ProgressMessage != null) { ProgressMessage(sender, "Compressing: " + e.Name.Substring(_rootFolder.Length)); }
        }

        private void PreScan_ProcessFile(object sender, ScanEventArgs e)
        {
            // Each scanned file bumps Count and adds its size to the expected total used by
            // ZipProgress.
            this.Count++;
            FileInfo file = new FileInfo(e.Name);
            _uncompressedLength += file.Length;
        }

        private void PreScan_ProcessDirectory(object sender, DirectoryEventArgs e)
        {
            this.Count++;
            this._directoryEntries++;
        }

        #endregion delegate receipts

        /// <summary>
        /// Returns 0 when the file cannot be opened as a ZIP, because any exception is swallowed.
        /// </summary>
        public static long FileCount(string fullZipFileName)
        {
            long count = 0;

            try
            {
                using (ZipFile zip = new ZipFile(fullZipFileName))
                {
                    count = zip.Count;
                }
            }
            catch
            {
            }

            return count;
        }
    }
}
