' Gathers the IDs of ConsumerOutcomes rows, either all of them or those for one report, into a
' collection whose items are loaded by ID. Both collect methods build a query for Collect, which
' registers each returned ID, and LoadObject later builds items with the constructor's data
' client.
Imports fenvibex.DataTools

Public Class cColMIConsumerOutcomes
    Inherits CollectionOnDemand(Of clsMIConsumerOutcomes)

    Private m_oDataClient As CDataClientBase


    Public Sub New(ByRef _oDataClient As CDataClientBase)
        m_oDataClient = _oDataClient
    End Sub


    ''' <summary>
    ''' Each item is given the collection's data client so it can load its own row.
    ''' </summary>
    Protected Overrides Function LoadObject(id As Integer) As clsMIConsumerOutcomes
        LoadObject = New clsMIConsumerOutcomes(m_oDataClient)
        LoadObject.Load(id)
    End Function


    Public Function CollectAll() As Boolean
        With New CBuildSQL
            .SQL = "SELECT [ID] FROM [ConsumerOutcomes]"
            CollectAll = Collect(.SQL)
        End With
    End Function

    Public Function CollectbyReportID(ByVal _ReportID As Integer) As Boolean
        With New CBuildSQL
            .SQL = "SELECT [ID] FROM [ConsumerOutcomes] where ReportID =" & _ReportID
            CollectbyReportID = Collect(.SQL)
        End With
    End Function

    Private Function Collect(_SQL As String) As Boolean
        Dim oDS As New DataSet
        Dim drr As DataTableReader = Nothing

        Try

            m_oDataClient.DataAdapter(_SQL).Fill(oDS)

            ' Only the first column is read, so this check rejects any query whose first field
            ' isn't ID.
            If oDS.Tables(0).Columns(0).ColumnName <> "ID" Then
                Throw New Exception("In collecting records for a CollectionOnDemand(Of cMIConsumerOutcomes), the primary key [ID] must be the first field found in the result set.")
            End If

            drr = oDS.Tables(0).CreateDataReader

            Do While drr.Read
                AddID(drr(0))
            Loop

            drr.Close()

            Collect = True
            Exit Function

        Catch ex As Exception

            ' The reader stays Nothing if the fill or the check failed.
            If Not IsNothing(drr) Then
                drr.Close()
            End If

            Throw ex

        Finally

            oDS.Dispose()

        End Try

    End Function


End Class
