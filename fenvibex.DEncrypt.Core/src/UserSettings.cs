/*
 * Strongly typed settings: each property reads and writes the base indexer under its own name, and
 * its attributes make it user scoped with a default given as text, converted to the property's
 * bool or string type.
 */
using System.Configuration;

namespace fenvibex.DEncrypt.Core
{
    /// <summary>
    /// The per-user settings of D-Encrypt (user.config). FtpPassword and FtpKey hold the values
    /// encrypted by EncryptionApp.EncryptSetting.
    /// </summary>
    internal sealed class UserSettings : ApplicationSettingsBase
    {
        /// <summary>
        /// One shared instance, marked by Synchronized for access from several threads.
        /// </summary>
        public static UserSettings Default { get; } = (UserSettings)Synchronized(new UserSettings());

        /// <summary>
        /// Defaults to True, so a user.config with no stored value reads true until something sets
        /// it false.
        /// </summary>
        [UserScopedSetting, DefaultSettingValue("True")]
        public bool UpgradeRequired { get { return (bool)this["UpgradeRequired"]; } set { this["UpgradeRequired"] = value; } }

        /// <summary>
        /// The indexer key must match the property name exactly; renaming one without the other
        /// makes the lookup fail for the setting.
        /// </summary>
        [UserScopedSetting, DefaultSettingValue("")]
        public string FtpServer { get { return (string)this["FtpServer"]; } set { this["FtpServer"] = value; } }

        [UserScopedSetting, DefaultSettingValue("")]
        public string FtpUserName { get { return (string)this["FtpUserName"]; } set { this["FtpUserName"] = value; } }

        [UserScopedSetting, DefaultSettingValue("")]
        public string FtpPassword { get { return (string)this["FtpPassword"]; } set { this["FtpPassword"] = value; } }

        [UserScopedSetting, DefaultSettingValue("")]
        public string FtpKey { get { return (string)this["FtpKey"]; } set { this["FtpKey"] = value; } }

        [UserScopedSetting, DefaultSettingValue("False")]
        public bool FtpSavePassword { get { return (bool)this["FtpSavePassword"]; } set { this["FtpSavePassword"] = value; } }

        [UserScopedSetting, DefaultSettingValue("False")]
        public bool FtpAutoConnect { get { return (bool)this["FtpAutoConnect"]; } set { this["FtpAutoConnect"] = value; } }

        [UserScopedSetting, DefaultSettingValue("False")]
        public bool FtpUseSSH { get { return (bool)this["FtpUseSSH"]; } set { this["FtpUseSSH"] = value; } }

        /// <summary>The update server (stubs/UpdateServer here).</summary>
        [UserScopedSetting, DefaultSettingValue("http://127.0.0.1:8765/versioncheck")]
        public string VersionCheckUrl { get { return (string)this["VersionCheckUrl"]; } set { this["VersionCheckUrl"] = value; } }
    }
}
