' Keeps a person's attendant history as a list of HID keys. CollectByPersonID builds the query for
' one person and hands it to Collect, which registers each returned HID with the base collection.
' LoadObject turns one HID into a loaded cAttendantHistory that uses this collection's data client
' and replica flag.
Imports fenvibex.DataTools

Public Class cColAttendantHistory
	Inherits CollectionOnDemand(Of cAttendantHistory)
	Private m_bIsReplica As Boolean
	Private m_oDataClient As CDataClientBase

	Sub New(ByRef _oDataClient As CDataClientBase, ByRef _bisReplica As Boolean)
		m_oDataClient = _oDataClient
		m_bIsReplica = _bisReplica
	End Sub

	Protected Overrides Function LoadObject(id As Integer) As cAttendantHistory
		Dim oHist As New cAttendantHistory(m_oDataClient, m_bIsReplica)
		oHist.Load(id)
		Return oHist
	End Function

	Public Function CollectByPersonID(ByVal _iPersonID As Integer) As Boolean
		Dim oSQL As New CBuildSQL
		oSQL.SQL = "SELECT HID FROM [Attendant History] "
		' Rows are read oldest StartDate first, so their HIDs are added in that order; a person
		' with no history adds nothing and still returns True.
		oSQL.AddItem("PersonID = " & _iPersonID)
		oSQL.Order = "StartDate ASC"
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
				MyBase.AddID(oData("HID"))
			End While
			oData.Close()
			bSuccess = True
		Catch ex As Exception
			' The reader is closed before the exception is rethrown, so False is never actually
			' returned.
			If IsNothing(oData) = False Then
				oData.Close()
			End If
			Throw ex
		Finally
			oDS.Dispose()
		End Try
		Return bSuccess
	End Function

End Class
