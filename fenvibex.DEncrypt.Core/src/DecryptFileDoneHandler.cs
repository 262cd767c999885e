/*
 * Callback shape reporting whether a file decryption succeeded, plus any exception raised.
 */
using System;

namespace fenvibex.DEncrypt.Core
{
    public delegate void DecryptFileDoneHandler(object sender, bool success, Exception ex);
}
