/*
 * Callback shape for a text status message raised by an FtpClient.
 */
namespace fenvibex.DEncrypt.Core
{
    public delegate void StatusMessageHandler(FtpClient sender, string message);
}
