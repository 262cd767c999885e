/*
 * Callback shape for the end of encryption: success, any error, and source and encrypted FileInfo.
 */
using System;
using System.IO;

namespace fenvibex.DEncrypt.Core
{
    public delegate void OnEncryptionCompleteHandler(object sender, bool success, Exception exError, FileInfo originalFile, FileInfo encryptedFile);
}
