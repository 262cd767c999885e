''' <summary>
''' Exception signalling that a connection could not be started in time; the parameterless form
''' supplies a default message.
''' </summary>
Public Class ConnectionTimeoutException
    Inherits Exception

    Public Sub New()
        MyBase.New("A timeout has occurred while attempting to initiate a connection.")
    End Sub

    Public Sub New(message As String)
        MyBase.New(message)
    End Sub

    Public Sub New(message As String, innerException As Exception)
        MyBase.New(message, innerException)
    End Sub

End Class
