/*
 * Callback shape passing a text progress message from a decryption operation's sender.
 */
namespace fenvibex.DEncrypt.Core
{
    public delegate void DecryptFileProgressMessageHandler(object sender, string message);
}
