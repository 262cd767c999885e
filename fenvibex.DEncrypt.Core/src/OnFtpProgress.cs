/*
 * Callback shape for FtpClient transfer progress: counts, local file, rate and time remaining.
 */
using System;

namespace fenvibex.DEncrypt.Core
{
    public delegate void OnFtpProgress(
    FtpClient sender,
    long transferred,
    long total,
    string localFileName,
    double bytesPerSecond,
    TimeSpan remaining);
}
