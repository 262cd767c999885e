/*
 * Callback shape passing a plain text progress message together with its sender.
 */
namespace fenvibex.DEncrypt.Core
{
    public delegate void OnProgressMessageHandler(object sender, string message);
}
