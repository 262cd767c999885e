/*
 * Callback shape telling listeners that an FtpClient's working folder changed, with the new
 * folder.
 */
namespace fenvibex.DEncrypt.Core
{
    public delegate void WorkingFolderChangedHandler(FtpClient sender, string newWorkingFolder);
}
