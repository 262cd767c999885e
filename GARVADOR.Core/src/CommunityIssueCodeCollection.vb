' Holds the IssueIDs of Community Issue Codes for a CollectionOnDemand base, which calls
' LoadObject to build each CommunityIssueCode from its ID. CollectAll fills a DataSet with every
' ID ordered by Issue text and passes each ID to AddID in that order. Every loaded item shares the
' collection's data client.
Imports fenvibex.DataTools

Public Class CommunityIssueCodeCollection
    Inherits CollectionOnDemand(Of CommunityIssueCode)

    Private m_oDataClient As CDataClientBase

    Public Sub New(ByRef _oDataClient As CDataClientBase)
        m_oDataClient = _oDataClient
    End Sub

    ''' <summary>
    ''' The object is returned whatever Load returns. For an ID with no row it comes back cleared
    ''' and marked new.
    ''' </summary>
    Protected Overrides Function LoadObject(ByVal id As Integer) As CommunityIssueCode
        Dim obj As New CommunityIssueCode(m_oDataClient)
        obj.Load(id)
        Return obj
    End Function

    Public Function CollectAll() As Boolean
        Return Collect("SELECT [IssueID] FROM [Community Issue Codes] ORDER BY Issue")
    End Function

    Private Function Collect(ByVal _SQL As String) As Boolean
        Dim ds As New DataSet
        Dim drSource As DataTableReader = Nothing
        Dim bCollected As Boolean = False

        Try
            ' Fill 
            m_oDataClient.DataAdapter(_SQL).Fill(ds)
            ' Get items based on primary key
            If ds.Tables(0).Columns(0).ColumnName <> "IssueID" Then
                ' Only the first column is read as the ID, so any query passed in must list
                ' IssueID first.
                Throw New Exception("In collecting records for a CollectionOnDemand(Of CommunityIssueCode), the primary key [IssueID] must be the first field found in the result set.")
            End If
            drSource = ds.Tables(0).CreateDataReader

            While (drSource.Read())
                ' IDs are added in the query's row order, which here is alphabetical by Issue.
                MyBase.AddID(Convert.ToInt32(drSource(0)))
            End While

            bCollected = True
        Catch ex As Exception
            ' handle errors
            Throw ex
        Finally
            ' clean up
            If Not drSource Is Nothing Then
                If Not drSource.IsClosed Then drSource.Close()
                drSource.Dispose()
            End If

            ds.Dispose()
        End Try

        ' Return Success
        Return bCollected
    End Function
End Class
