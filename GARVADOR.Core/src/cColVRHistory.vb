' Gathers the status history record IDs for one person and turns each ID into a loaded record on
' request. CollectByPersonID builds the ID query, Collect registers each ID through AddID, and
' LoadObject uses the data client and replica flag stored by the constructor.
Imports fenvibex.DataTools

Public Class cColVRHistory : Inherits CollectionOnDemand(Of cVRStatusHistory)
    Private m_bIsReplica As Boolean
    Private m_oDataClient As CDataClientBase
    ''' <summary>
    ''' Each call creates a fresh record bound to the shared data client and replica flag, then
    ''' loads it by ID.
    ''' </summary>
    Protected Overrides Function LoadObject(ByVal id As Integer) As cVRStatusHistory
        Dim vrStatusHistory As New cVRStatusHistory(m_oDataClient, m_bIsReplica)
        vrStatusHistory.Load(id)
        Return vrStatusHistory
    End Function


    Public Sub New(ByRef _oDataClient As CDataClientBase, ByRef _bisReplica As Boolean)
        m_oDataClient = _oDataClient
        m_bIsReplica = _bisReplica
    End Sub

    Public Function CollectByPersonID(ByVal _iPersonID As Integer) As Boolean
        Dim bc As New CBuildSQL
        bc.SQL = "SELECT HID FROM [VR Status History] "
        ' Only the HID column is selected, so the IDs are added in ascending date order.
        bc.AddItem("PersonID = " & _iPersonID)
        bc.Order = "Date ASC"
        Return Collect(bc.SQL)
    End Function
    Private Function Collect(ByVal _SQL As String) As Boolean
        Dim ds As New DataSet
        Dim dtr As DataTableReader = Nothing
        Dim bSuccess As Boolean = False
        Try
            m_oDataClient.DataAdapter(_SQL).Fill(ds)
            dtr = ds.Tables(0).CreateDataReader
            While dtr.Read
                AddID(CInt(dtr.Item("HID")))
            End While
            dtr.Close()
            bSuccess = True
        Catch ex As Exception
            If Not IsNothing(dtr) Then dtr.Close()
            Throw ex
        Finally
            ds.Dispose()
        End Try
        ' This can only return True, because any failure is rethrown rather than turned into
        ' False.
        Return bSuccess
    End Function

End Class
