''' <summary>
''' This exception is thrown when a variable, class, etc., is not providing the expected
''' and correct results because the underlying variables/data have changed.
''' </summary>
Public Class UnderlyingDataHasChangedException
	Inherits System.Exception

	''' <summary>
	''' Leaves the message to the System.Exception default.
	''' </summary>
	Public Sub New()

	End Sub

	Public Sub New(ByVal message As String)
		MyBase.New(message)
	End Sub

End Class
