' Gathers ConsumerDemographics record IDs by running a SELECT through the shared data client and
' passing each ID to AddID, optionally filtered by report. LoadObject turns one ID into a
' clsMIDemographics that uses the same data client and loads itself by that ID.
Imports fenvibex.DataTools

Public Class cColMIDemographics
    Inherits CollectionOnDemand(Of clsMIDemographics)

    Private m_oDataClient As CDataClientBase

    Public Sub New(ByRef _oDataClient As CDataClientBase)
        m_oDataClient = _oDataClient
    End Sub

    Protected Overrides Function LoadObject(ByVal id As Integer) As clsMIDemographics
        Dim oMIDemos As New clsMIDemographics(m_oDataClient)
        oMIDemos.Load(id)
        Return oMIDemos
    End Function

    Public Function CollectAll() As Boolean
        Dim oBuildSQL As New CBuildSQL
        oBuildSQL.SQL = "SELECT [ID] FROM [ConsumerDemographics]"
        Return Collect(oBuildSQL.SQL)
    End Function

    Public Function CollectbyReportID(ByVal _ReportID As Integer) As Boolean
        Dim oBuildSQL As New CBuildSQL
        ' The integer is appended directly, so ReportID 7 gives "... where ReportID =7".
        oBuildSQL.SQL = "SELECT [ID] FROM [ConsumerDemographics] where ReportID =" & _ReportID
        Return Collect(oBuildSQL.SQL)
    End Function

    Private Function Collect(ByVal _SQL As String) As Boolean
        Dim objDS As New DataSet
        Dim objDR As DataTableReader = Nothing
        Dim bReturn As Boolean = False

        Try
            ' The loop below reads IDs by position, so column 0 of the result must be ID.
            m_oDataClient.DataAdapter(_SQL).Fill(objDS)

            'Specify the records to be collected
            If objDS.Tables(0).Columns(0).ColumnName <> "ID" Then
                Throw New Exception("In collecting records for a CollectionOnDemand(Of cDemographics), the primary key [ID] must be the first field found in the result set.")
            End If

            objDR = objDS.Tables(0).CreateDataReader

            While objDR.Read()
                AddID(objDR(0))
            End While

            objDR.Close()

            bReturn = True
        Catch ex As Exception
            ' The reader is closed before the exception is passed on to the caller.
            If Not IsNothing(objDR) Then
                objDR.Close()
            End If

            Throw ex
        Finally
            objDS.Dispose()
        End Try

        ' The result is True only after every row was added, because failures are rethrown rather
        ' than turned into False.
        Return bReturn
    End Function

End Class
