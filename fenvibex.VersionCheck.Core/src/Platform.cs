namespace fenvibex.VersionCheck.Core
{
    /// <summary>
    /// The build of an application that a version belongs to; the update server keeps the
    /// versions of each application per platform.
    /// </summary>
    public enum Platform
    {
        AnyCPU,
        x64,
        ApportionWindows,
        FTP
    }
}
