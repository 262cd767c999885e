''' <summary>
''' Bundles an operation's outcome as a success flag, message and exception; the one-argument
''' constructor sets an empty message and no exception.
''' </summary>
Public Structure BackupResult

	Public Success As Boolean
	Public Message As String
	Public Exception As Exception

	Sub New(ByVal success As Boolean, ByVal completeMessage As String, ByVal returnException As Exception)
		Me.Success = success
		Me.Message = completeMessage
		Me.Exception = returnException
	End Sub
	Sub New(ByVal success As Boolean)
		Me.Success = success
		Me.Message = String.Empty
		Me.Exception = Nothing
	End Sub

End Structure
