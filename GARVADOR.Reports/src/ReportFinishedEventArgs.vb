''' <summary>
''' Carries a report's outcome: whether it succeeded, whether it was cancelled, and an optional
''' exception, all set once by the constructor and read-only afterward.
''' </summary>
Public Class ReportFinishedEventArgs
    Inherits EventArgs

    Public ReadOnly Success As Boolean = False
    Public ReadOnly Cancelled As Boolean = False
    Public ReadOnly Exception As Exception = Nothing
    Public Sub New(ByVal _success As Boolean, ByVal _cancelled As Boolean, Optional ByVal ex As Exception = Nothing)
        Success = _success
        Cancelled = _cancelled
        Exception = ex
    End Sub
End Class
