namespace fenvibex.DEncrypt.Core
{
    /// <summary>
    /// A handler object that will serve as an update event for the progress of an event
    /// </summary>
    /// <param name="sender"></param>
    /// <param name="SoFar"></param>
    /// <param name="Total"></param>
    public delegate void OnProgressUpdatedHandler(object sender, long SoFar, long Total);
}
