/*
 * Callback shape an FtpClient raises when a download ends, with success and local file name.
 */
namespace fenvibex.DEncrypt.Core
{
    public delegate void DownloadCompleteHandler(FtpClient sender, bool success, string localFileName);
}
