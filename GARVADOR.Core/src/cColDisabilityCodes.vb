' Fills this sortable collection with a cDisabilityCode for every row of the Disability Codes
' table, loading each one by ID through the shared data client.
Imports System.Data
Imports fenvibex.DataTools
Public Class cColDisabilityCodes
Inherits SortableDatabaseCollection(Of cDisabilityCode)

	''' <summary>
	''' Handed to every loaded item, so all items share one data source.
	''' </summary>
	Private m_oDataClient As CDataClientBase

	Protected Overrides Function LoadObject(ByVal id As Integer) As cDisabilityCode
		Dim c As New cDisabilityCode(m_oDataClient)
		c.Load(id)
		Return c
	End Function

	Public Sub New(ByRef _oDataClient As CDataClientBase)
		m_oDataClient = _oDataClient
	End Sub

	Public Function CollectALL() As Boolean
		Dim oBuildSQL As New CBuildSQL
		oBuildSQL.SQL = "SELECT DisabilityID FROM [Disability Codes]"
		Return Collect(oBuildSQL.SQL)
	End Function

	Private Function Collect(ByVal _SQL As String) As Boolean

		Dim _dataset As New DataSet
		Dim _datareader As DataTableReader = Nothing
		Dim myReturn As Boolean = False

		Try
			m_oDataClient.DataAdapter(_SQL).Fill(_dataset)
			_datareader = _dataset.Tables(0).CreateDataReader()

			While _datareader.Read()
				' Each row's ID triggers its own Load call, which means one extra lookup per row.
				Me.Add(Me.LoadObject(_datareader("DisabilityID")))
			End While

			_datareader.Close()
			_datareader = Nothing
			myReturn = True

		Catch ex As Exception
			Throw ex
		Finally
			' The reader is still set here only if an exception skipped the normal close above.
			If Not (_datareader Is Nothing) Then
				_datareader.Close()

			End If

			_dataset.Dispose()
		End Try

Return_From:
		Return myReturn
	End Function

End Class
