using System.IO;

namespace fenvibex.DEncrypt.Core
{
    /// <summary>
    /// These are the parameters given to us by Windows Explorer (or however the user wanted to process the file).
    /// </summary>
    public class ProcessArgs
	{
		/// <summary>
		/// The public fields default to empty strings, so a ProcessArgs from the parameterless
		/// constructor has no null paths or password.
		/// </summary>
		public ProcessType Process;
		public string Source = string.Empty;
		public string DestinationFolder = string.Empty;
        public string Password = string.Empty;
        /// <summary>
        /// Readonly, so only the constructors can set whether the arguments came from the command
        /// line.
        /// </summary>
        public readonly bool CommandLine;
        public bool Recurse = true;
        public bool Compress = false;
        public bool Silent = false;
        public bool StartMinimized = false;
        public bool ShowFileHash = false;

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="type"></param>
        /// <param name="source"></param>
        /// <param name="destinationFolder"></param>
        /// <param name="password"></param>
        /// <param name="commandLine">Flag indicating whether or not this is being passed in through the command line, true = yes/commandline</param>
		public ProcessArgs(ProcessType type, string source, string destinationFolder, string password, bool commandLine) 
		{
			this.Process = type;
			this.Source = source;
			this.DestinationFolder = destinationFolder;
            this.Password = password;
            this.CommandLine = commandLine;
        }

        public ProcessArgs(bool commandLine)
        {
            this.CommandLine = commandLine;
        }

        public ProcessArgs()
        {
        }

        public static ProcessArgs Empty()
        {
            return new ProcessArgs();
        }

        /// <summary>
        /// Empty or null gives false; a path that does not exist makes File.GetAttributes throw
        /// rather than return false.
        /// </summary>
        public static bool IsDirectory(string path)
        {
            return !string.IsNullOrEmpty(path) && (File.GetAttributes(path) & FileAttributes.Directory) == FileAttributes.Directory;
        }
    }

}
