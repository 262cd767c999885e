' Fills a sortable collection of grant codes by querying GrantID from the Grant Codes table and
' loading one cGrantCode per returned id. CollectALL builds the query, Collect runs it through the
' stored data client and reads each row, and LoadObject creates and loads each item.
Imports fenvibex.DataTools
Public Class cColGrantCodes
    Inherits SortableDatabaseCollection(Of cGrantCode)
    Private m_oDataClient As CDataClientBase

    ''' <summary>
    ''' Each item shares the collection's data client, so each id costs one separate Load call.
    ''' </summary>
    Protected Overrides Function LoadObject(ByVal id As Integer) As cGrantCode
        Dim oGrantCode As New cGrantCode(m_oDataClient)
        oGrantCode.Load(id)
        Return oGrantCode
    End Function

    Public Sub New(ByRef _oDataClient As CDataClientBase)
        m_oDataClient = _oDataClient
    End Sub

    Public Function CollectALL() As Boolean
        Dim oBuildSQL As New CBuildSQL
        oBuildSQL.SQL = "SELECT GrantID FROM [Grant Codes]"
        oBuildSQL.Order = "GrantID ASC"
        Return Collect(oBuildSQL.SQL)
    End Function

    Private Function Collect(ByVal _SQL As String) As Boolean
        Dim oDataSet As New DataSet

        Dim oDataTableReader As DataTableReader = Nothing
        Dim bSuccess As Boolean = False
        Try
            m_oDataClient.DataAdapter(_SQL).Fill(oDataSet)
            oDataTableReader = oDataSet.Tables(0).CreateDataReader

            While oDataTableReader.Read
                ' Casting to Collection(Of cGrantCode) binds to that class's own Add at compile
                ' time.
                DirectCast(Me, System.Collections.ObjectModel.Collection(Of cGrantCode)).Add(LoadObject(CInt(oDataTableReader.Item("GrantID"))))
            End While
            oDataTableReader.Close()
            bSuccess = True
        Catch ex As Exception
            If Not IsNothing(oDataTableReader) Then
                oDataTableReader.Close()
            End If
            Throw (ex)
        Finally
            oDataSet.Dispose()
        End Try
        ' Errors are rethrown, so any normal return gives True.
        Return bSuccess
    End Function

End Class
