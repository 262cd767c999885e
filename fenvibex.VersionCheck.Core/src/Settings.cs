/*
 * Encrypts and decrypts setting strings with CSecurity's RC2 provider, passing the DoNotChange
 * constant in both directions.
 */
using System.Windows.Forms;

using fenvibex.DataTools;

namespace fenvibex.VersionCheck.Core
{
    public class Settings
    {
        /// <summary>
        /// Passed as the second argument to both CSecurity.Encrypt and CSecurity.Decrypt.
        /// </summary>
        public const string DoNotChange = "YOUR_SETTINGS_ENCRYPTION_KEY";

        public static string GetEncryptedSetting(string value)
        {
            string result = string.Empty;

            // Null, empty or whitespace-only input never reaches CSecurity and yields
            // string.Empty.
            if (value != null && !string.IsNullOrWhiteSpace(value))
            {
                CSecurity ssec = new CSecurity(CSecurity.SymmectricProviders.RC2);
                result = ssec.Decrypt(value, DoNotChange);
            }
            return result;
        }

        public static string EncryptSetting(string value)
        {
            string result = string.Empty;

            // Same empty-input rule as GetEncryptedSetting: nothing is encrypted, and string.Empty
            // comes back.
            if (value != null && !string.IsNullOrWhiteSpace(value))
            {
                CSecurity ssec = new CSecurity(CSecurity.SymmectricProviders.RC2);
                result = ssec.Encrypt(value, DoNotChange);
            }
            return result;
        }
    }
}
