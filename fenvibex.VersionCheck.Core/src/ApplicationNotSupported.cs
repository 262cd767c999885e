/*
 * Exception for an application GUID and platform pair that VersionCheck does not support, giving
 * both in its ToString text.
 */
using System;

namespace fenvibex.VersionCheck.Core
{
    public class ApplicationNotSupported : ApplicationException
    {
        private string _guid;
        private Platform _platform;

        public ApplicationNotSupported(string guid, Platform platform)
        {
            _guid = guid;
            _platform = platform;
        }
        public override string ToString()
        {
            // Enum.GetName returns null for a value with no named member, and that concatenates as
            // an empty string.
            return "The specified application is not supported in VersionCheck; application GUID " + _guid + 
                ", Platform " + Enum.GetName(typeof(Platform), _platform) + ".";
        }

    }
}
