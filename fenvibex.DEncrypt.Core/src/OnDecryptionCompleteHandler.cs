/*
 * Callback shape for the end of decryption: success, any error, and source and decrypted FileInfo.
 */
using System;
using System.IO;

namespace fenvibex.DEncrypt.Core
{
    public delegate void OnDecryptionCompleteHandler(object sender, bool success, Exception exError, FileInfo originalFile, FileInfo decryptedFile);
}
