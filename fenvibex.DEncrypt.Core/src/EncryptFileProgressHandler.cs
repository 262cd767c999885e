/*
 * Callback shape reporting encryption progress as a long count done against a long total.
 */
namespace fenvibex.DEncrypt.Core
{
    public delegate void EncryptFileProgressHandler(object sender, long SoFar, long Total);
}
