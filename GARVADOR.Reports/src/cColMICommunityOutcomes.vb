''' <summary>
''' Gathers the IDs of CommunityOutcomes rows and turns each ID into a loaded cMICommunityOutcomes
''' through the one data client given to the constructor. CollectAll and CollectbyReportID each
''' build a SELECT of IDs and pass it to Collect, which fills a DataSet and adds every ID to the
''' collection. LoadObject makes and loads the object for a single ID using that same client.
''' </summary>
Public Class cColMICommunityOutcomes
    Inherits fenvibex.DataTools.CollectionOnDemand(Of cMICommunityOutcomes)

    Private m_oDataClient As fenvibex.DataTools.CDataClientBase

    Public Sub New(ByRef _oDataClient As fenvibex.DataTools.CDataClientBase)
        m_oDataClient = _oDataClient
    End Sub

    Protected Overrides Function LoadObject(ByVal id As Integer) As cMICommunityOutcomes
        Dim oMICommunityOutcomes As New cMICommunityOutcomes(m_oDataClient)
        oMICommunityOutcomes.Load(id)
        Return oMICommunityOutcomes
    End Function

    Public Function CollectAll() As Boolean
        Dim oBuildsql As New fenvibex.DataTools.CBuildSQL()
        oBuildsql.SQL = "SELECT [ID] FROM [CommunityOutcomes]"
        Return Collect(oBuildsql.SQL)
    End Function

    Public Function CollectbyReportID(ByVal _ReportID As Integer) As Boolean
        Dim oBuildsql As New fenvibex.DataTools.CBuildSQL()
        ' The integer is appended as text, so 7 gives "where ReportID =7".
        oBuildsql.SQL = "SELECT [ID] FROM [CommunityOutcomes] where ReportID =" & _ReportID
        Return Collect(oBuildsql.SQL)
    End Function


    Private Function Collect(ByVal _SQL As String) As Boolean

        Dim oDataSet As New DataSet
        Dim oDataReader As DataTableReader = Nothing
        Dim bSuccess As Boolean = False

        Try

            m_oDataClient.DataAdapter(_SQL).Fill(oDataSet)

            ' Only column 0 is read as the key, so a query whose first column isn't ID is
            ' rejected.
            If oDataSet.Tables(0).Columns(0).ColumnName <> "ID" Then
                Throw New Exception("In collecting records for a CollectionOnDemand(Of ccMICommunityOurcomes), the primary key [ID] must be the first field found in the result set.")
            End If


            oDataReader = oDataSet.Tables(0).CreateDataReader()

            While oDataReader.Read()
                Me.AddID(CInt(oDataReader.Item(0)))
            End While

            oDataReader.Close()
            bSuccess = True

        Catch ex As Exception
            ' The reader is closed before rethrowing, and Finally disposes the DataSet on both
            ' paths.
            If Not IsNothing(oDataReader) Then oDataReader.Close()
            Throw ex
        Finally
            oDataSet.Dispose()
        End Try

        ' A failure surfaces as an exception, not as False.
        Return bSuccess
    End Function


End Class
