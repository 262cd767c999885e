/*
 * Describes one application by name and GUID and looks up its released versions through a
 * CDataClient, passing every query to VersionInfo's static methods along with the GUID, name and a
 * platform. The data client comes from the constructor that takes it or from deserialization; the
 * parameterless constructor leaves it null. RequireSerial and SerialStartVersion are plain
 * settings that the shown methods never read.
 */
using System;
using System.Collections.Generic;
using System.Runtime.Serialization;
using System.Security.Permissions;

using fenvibex.DataTools;


namespace fenvibex.VersionCheck.Core
{
    [Serializable()]
    public class ApplicationInfo : ISerializable
    {
        private CDataClient m_DataClient;
        private string      m_sName = string.Empty;
        private Guid        m_guidApp;
        private bool        m_bRequireSerial;
        private Version     m_vSerialStartVersion;

        public string Name
        {
            get { return m_sName; }
            set { m_sName = value; }
        }

        public Guid AppGuid
        {
            get { return m_guidApp; }
            set { m_guidApp = value; }
        }

        public bool RequireSerial
        {
            get { return m_bRequireSerial; }
            set { m_bRequireSerial = value; }
        }

        public Version SerialStartVersion
        {
            get { return m_vSerialStartVersion; }
            set { m_vSerialStartVersion = value; }
        }

        public List<VersionInfo> CurrentVersions
        {
            // Rebuilt on every read, so each access queries once more for every Platform value;
            // keep the result if it is needed several times.
            get { return GetCurrentVersions(); }
        }

        public ApplicationInfo()
        {
        }

        public ApplicationInfo(CDataClient dataClient)
        {
            m_DataClient = dataClient;
        }

        public VersionInfo GetCurrent(Platform platform)
        {
            return VersionInfo.GetCurrentVersion(m_DataClient, this.AppGuid, this.Name, platform);
        }

        public List<VersionInfo> GetVersionsSince(Platform platform, Version sinceVersion)
        {
            return VersionInfo.GetVersionsSince(m_DataClient, this.AppGuid, this.Name, platform, sinceVersion);
        }

        /// <summary>
        /// Tries every value of the Platform enum in declaration order and keeps only the non-null
        /// current versions. The list is therefore empty, not null, when nothing is found, and it
        /// never holds more entries than Platform has values.
        /// </summary>
        private List<VersionInfo> GetCurrentVersions()
        {
            List<VersionInfo> vList = new List<VersionInfo>();

            foreach (Platform platform in Enum.GetValues(typeof(Platform)))
            {
                VersionInfo vi = VersionInfo.GetCurrentVersion(m_DataClient, this.AppGuid, this.Name, platform);
                if (vi != null)
                {
                    vList.Add(vi);
                }
            }
            return vList;
        }

       #region ISerializable Members

        /// <summary>
        /// Writes only the data client, the GUID and the name, under keys that the deserialization
        /// constructor reads back. Renaming a key on one side alone makes GetValue throw
        /// SerializationException.
        /// </summary>
        void ISerializable.GetObjectData(
        System.Runtime.Serialization.SerializationInfo info,
        System.Runtime.Serialization.StreamingContext ctxt)
        {
            info.AddValue("DataClient", this.m_DataClient);
            info.AddValue("AppGuid", this.m_guidApp);
            info.AddValue("AppName", this.m_sName);
        }
 
        //Deserialization constructor.
        public ApplicationInfo(System.Runtime.Serialization.SerializationInfo info,
        System.Runtime.Serialization.StreamingContext ctxt)
        {
            m_DataClient = (CDataClient)info.GetValue("DataClient", typeof(CDataClient));
            m_guidApp = (Guid)info.GetValue("AppGuid", typeof(Guid));
            m_sName = info.GetString("AppName");
        }

       #endregion
   }
}
