namespace fenvibex.DEncrypt.Core
{
    /// <summary>
    /// Set the type of crytographic operation that the code will process
    /// </summary>
    public enum ProcessType
    {
        /// <summary>
        /// Encrypt data
        /// </summary>
        Encrypt,

        /// <summary>
        /// Decrypt data
        /// </summary>
        Decrypt,

        /// <summary>
        /// Hash data
        /// </summary>
        Hash,

        /// <summary>
        /// Undo Hash
        /// </summary>
        UnHash
    }
}
