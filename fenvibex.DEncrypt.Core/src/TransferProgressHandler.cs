/*
 * Callback shape for FtpClient transfer progress, taking exactly the same parameters as
 * OnFtpProgress.
 */
using System;

namespace fenvibex.DEncrypt.Core
{
    public delegate void TransferProgressHandler(
    FtpClient sender,
    long transferred,
    long total,
    string localFileName,
    double bytesPerSecond,
    TimeSpan remaining);
}
