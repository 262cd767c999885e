' Runs a query for ActivityID values and hands each one to the base CollectionOnDemand through
' AddID. LoadObject is the override that turns one of those IDs into a CommunityActivityCode
' loaded with the same data client.
Imports fenvibex.DataTools

Public Class CommunityActivityCodeCollection
	Inherits CollectionOnDemand(Of CommunityActivityCode)

	Private m_oDataClient As CDataClientBase

	Public Sub New(ByRef _oDataClient As CDataClientBase)
		MyBase.New()
		m_oDataClient = _oDataClient
	End Sub

	Protected Overrides Function LoadObject(id As Integer) As CommunityActivityCode
		Dim o As New CommunityActivityCode(m_oDataClient)
		o.Load(id)
		Return o
	End Function

	Public Function CollectAll() As Boolean
		' Keys are listed in Activity order.
		Return Collect("SELECT [ActivityID] FROM [Community Activity Codes] ORDER BY Activity")
	End Function

	Private Function Collect(_SQL As String) As Boolean ' private so it can't be called from outside the class
		Dim returnValue As Boolean = False
		Dim oDT As New DataSet
		Dim oDR As DataTableReader = Nothing
		Try
			m_oDataClient.DataAdapter(_SQL).Fill(oDT) 'Fill the dataset
			' Only column 0 is read as the key, so any query must put ActivityID first; otherwise
			' it throws before any ID is added.
			If oDT.Tables(0).Columns(0).ColumnName <> "ActivityID" Then Throw New Exception("In collecting records for a CollectionOnDemand(Of CommunityActivityCode), the primary key [ActivityID] must be the first field found in the result set.")
			oDR = oDT.Tables(0).CreateDataReader
			While (oDR.Read)
				MyBase.AddID(Convert.ToInt32(oDR(0)))
			End While
			returnValue = True
		Catch ex As Exception
			Throw ex
		Finally
			If Not oDR Is Nothing Then
				If Not oDR.IsClosed Then oDR.Close()
				oDR.Dispose()
			End If
			oDT.Dispose()
		End Try
		Return (returnValue)
	End Function
End Class
