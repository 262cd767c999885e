''' <summary>
''' Exception carrying a message and, optionally, the inner exception that caused it.
''' </summary>
Public Class DataClientTransactionException : Inherits Exception

    Public Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub
    Public Sub New(ByVal message As String, ByVal innerException As Exception)
        MyBase.New(message, innerException)
    End Sub

End Class
