Namespace Ftp

    ''' <summary>
    ''' Carries an error message and the exception behind it to FTP error handlers; both fields are
    ''' read-only and set once in the constructor.
    ''' </summary>
    Public Class FtpErrorEventArgs
        Inherits EventArgs

        Public ReadOnly Message As String
        Public ReadOnly Exception As Exception

        Public Sub New(ByVal message As String, ByVal ex As Exception, ByVal state As FtpState)
            Me.Message = message
            Me.Exception = ex
        End Sub
    End Class

    ''' <summary>
    ''' Reports transfer progress as a current position and a total; a handler can take
    ''' CurrentPosition / Total as the completed fraction when Total is not zero.
    ''' </summary>
    Public Class FtpProgressEventArgs
        Inherits EventArgs

        Public ReadOnly CurrentPosition As Long
        Public ReadOnly Total As Long

        Public Sub New(ByVal current As Long, ByVal total As Long)
            Me.CurrentPosition = current
            Me.Total = total
        End Sub
    End Class

    Public Class FtpProgressMessageEventArgs
        Inherits EventArgs

        Public ReadOnly Message As String

        Public Sub New(ByVal message As String, ByVal state As FtpState)
            Me.Message = message
        End Sub
    End Class

    ''' <summary>
    ''' Carries no data; raising the event is itself the signal.
    ''' </summary>
    Public Class FtpSendCompleteEventArgs
        Inherits EventArgs
    End Class

    ''' <summary>
    ''' The server and login that FtpListView connects with.
    ''' </summary>
    Public Class FtpCredentials
        ''' <summary>
        ''' Plain values with no validation; an empty Server is accepted here.
        ''' </summary>
        Public Property Server As String
        Public Property UserName As String
        Public Property Password As String
    End Class

End Namespace
