''' <summary>
''' Loads every Consumer Goal Standards row into a sortable collection up front. CollectALL selects
''' all StandardGoalID values, and Collect reads them one by one, building and loading each object
''' through LoadObject, which runs its own query per ID on the shared data client. An empty table
''' gives an empty collection and True, while a failed query closes the reader and rethrows.
''' </summary>
Public Class cColConGoalStandards
	Inherits fenvibex.DataTools.SortableDatabaseCollection(Of cConsumerGoalStandards)
	Private m_oDataClient As fenvibex.DataTools.CDataClientBase

	Protected Overrides Function LoadObject(id As Integer) As cConsumerGoalStandards
		Dim ogoals As New cConsumerGoalStandards(m_oDataClient)
		ogoals.Load(id)
		Return ogoals
	End Function

	Public Sub New(ByRef _oDataClient As fenvibex.DataTools.CDataClientBase)
		m_oDataClient = _oDataClient
	End Sub

	Public Function CollectALL() As Boolean
		Dim oSQL As New fenvibex.DataTools.CBuildSQL
		oSQL.SQL = "SELECT StandardGoalID FROM [Consumer Goal Standards]"
		Return Collect(oSQL.SQL)
	End Function

	Private Function Collect(_SQL As String) As Boolean
		Dim oDS As New DataSet
		Dim oData As DataTableReader = Nothing
		Dim bSuccess As Boolean = False
		Try
			m_oDataClient.DataAdapter(_SQL).Fill(oDS)
			oData = oDS.Tables(0).CreateDataReader
			While oData.Read
				Me.Add(Me.LoadObject(oData("StandardGoalID")))
			End While
			oData.Close()
			oData = Nothing
			bSuccess = True
		Catch ex As Exception
			Throw ex
		Finally
			If oData IsNot Nothing Then
				oData.Close()
			End If
			oDS.Dispose()
		End Try
		Return bSuccess
	End Function

End Class
