/*
 * Callback shape reporting decryption progress as a long count done against a long total.
 */
namespace fenvibex.DEncrypt.Core
{
    public delegate void DecryptFileProgressHandler(object sender, long SoFar, long Total);
}
