using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Xml.Linq;

using fenvibex.DataTools;

namespace fenvibex.VersionCheck.Core
{
    /// <summary>
    /// One published version of an application on one platform: the version number, the day it
    /// was uploaded, the release notes and the SHA-512 of its setup file (in the form
    /// CSecurity.FileHashSHA512 writes).
    /// </summary>
    [Serializable()]
    public class VersionInfo
    {
        public Version Version { get; set; }
        public DateTime UploadDate { get; set; }
        public string UserNotes { get; set; }
        public string FileSHA512 { get; set; }

        /// <summary>Where the setup file lies, relative to the version check address.</summary>
        internal string FileName { get; set; }

        private const string SelectVersions =
            "Select Version, UploadDate, UserNotes, FileSHA512, FileName From Versions Where AppGuid = @AppGuid And Platform = @Platform";

        /// <summary>
        /// The highest version of the application on the platform, or null when none is published.
        /// </summary>
        public static VersionInfo GetCurrentVersion(CDataClient dataClient, Guid appGuid, string appName, Platform platform)
        {
            VersionInfo current = null;
            foreach (VersionInfo vi in readVersions(dataClient, appGuid, platform))
            {
                if (current == null || vi.Version > current.Version)
                    current = vi;
            }
            return current;
        }

        /// <summary>
        /// The versions above sinceVersion, lowest first.
        /// </summary>
        public static List<VersionInfo> GetVersionsSince(CDataClient dataClient, Guid appGuid, string appName, Platform platform, Version sinceVersion)
        {
            List<VersionInfo> result = readVersions(dataClient, appGuid, platform).FindAll(vi => vi.Version > sinceVersion);
            result.Sort((a, b) => a.Version.CompareTo(b.Version));
            return result;
        }

        private static List<VersionInfo> readVersions(CDataClient dataClient, Guid appGuid, Platform platform)
        {
            List<VersionInfo> list = new List<VersionInfo>();
            SqlCommand cmd = new SqlCommand(SelectVersions);
            cmd.Parameters.AddWithValue("@AppGuid", appGuid);
            cmd.Parameters.AddWithValue("@Platform", (int)platform);
            using (IDataReader dr = dataClient.ExecuteReader(cmd))
            {
                while (dr.Read())
                {
                    list.Add(new VersionInfo
                    {
                        Version = new Version(Convert.ToString(dr["Version"])),
                        UploadDate = Convert.ToDateTime(dr["UploadDate"]),
                        UserNotes = Convert.ToString(dr["UserNotes"]),
                        FileSHA512 = Convert.ToString(dr["FileSHA512"]),
                        FileName = Convert.ToString(dr["FileName"])
                    });
                }
            }
            return list;
        }

        /// <summary>
        /// Reads the answer of the update server:
        /// &lt;VersionInfo&gt;&lt;Version/&gt;&lt;UploadDate/&gt;&lt;UserNotes/&gt;&lt;FileSHA512/&gt;&lt;FileName/&gt;&lt;/VersionInfo&gt;.
        /// </summary>
        internal static VersionInfo FromXml(string xml)
        {
            XElement e = XElement.Parse(xml);
            return new VersionInfo
            {
                Version = new Version((string)e.Element("Version")),
                UploadDate = (DateTime)e.Element("UploadDate"),
                UserNotes = (string)e.Element("UserNotes"),
                FileSHA512 = (string)e.Element("FileSHA512"),
                FileName = (string)e.Element("FileName")
            };
        }
    }
}
