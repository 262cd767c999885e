/*
 * Callback shape reporting whether a file encryption succeeded, plus any exception raised.
 */
using System;

namespace fenvibex.DEncrypt.Core
{
    public delegate void EncryptFileDoneHandler(object sender, bool success, Exception ex);
}
