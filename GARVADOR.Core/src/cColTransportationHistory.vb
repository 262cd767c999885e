''' <summary>
''' Collects the history-record IDs of one person, ordered by transport date, into an on-demand
''' collection. LoadObject turns an ID into a loaded entry, using the data client and replica flag
''' given to the constructor.
''' </summary>
Public Class cColTransportationHistory
    Inherits fenvibex.DataTools.CollectionOnDemand(Of cTransportationHistory)

    Private m_bIsReplica As Boolean
    Private m_oDataClient As fenvibex.DataTools.CDataClientBase

    ''' <summary>
    ''' Each call builds a new object that shares this collection's data client and replica flag
    ''' before loading it by ID.
    ''' </summary>
    Protected Overrides Function LoadObject(ByVal id As Integer) As cTransportationHistory
        Dim oTemp As New cTransportationHistory(m_oDataClient, m_bIsReplica)
        oTemp.Load(id)
        Return oTemp
    End Function

    Sub New(ByRef _oDataClient As fenvibex.DataTools.CDataClientBase, ByRef _bisReplica As Boolean)
        m_oDataClient = _oDataClient
        m_bIsReplica = _bisReplica
    End Sub

    Public Function CollectByPersonID(ByVal _iPersonID As Integer) As Boolean
        Dim oBuildSQL As New fenvibex.DataTools.CBuildSQL

        oBuildSQL.SQL = "SELECT HID FROM [Transportation History] "

        oBuildSQL.AddItem("PersonID = " & _iPersonID)
        oBuildSQL.Order = "TransportDate ASC"
        Return Collect(oBuildSQL.SQL)
    End Function

    Private Function Collect(_SQL As String) As Boolean

        Dim oDS As New DataSet
        Dim oReader As DataTableReader = Nothing
        Dim bSuccess As Boolean = False

        Try
            ' Only the first table of the filled DataSet is read, and each row's HID column is
            ' passed to AddID.
            m_oDataClient.DataAdapter(_SQL).Fill(oDS)

            oReader = oDS.Tables(0).CreateDataReader

            Do While oReader.Read = True
                AddID(oReader.Item("HID"))
            Loop
            oReader.Close()

            bSuccess = True
        Catch ex As Exception
            ' The reader is still Nothing if the query fails before it is created, so it is closed
            ' only when it exists.
            If IsNothing(oReader) = False Then
                oReader.Close()
            End If
            Throw ex
        Finally
            oDS.Dispose()
        End Try
        ' The function returns True or throws, because any failure is rethrown rather than
        ' reported as False.
        Return bSuccess

    End Function
End Class
