' Gathers the HIDs of one person's referrals from the services-referrals junction table and
' registers them with the inherited collection, which turns each ID into a cReferral through
' LoadObject. CollectByPersonID builds the filtered query, sorted by RequestDate, and Collect runs
' it.
Imports fenvibex.DataTools

Public Class cColReferral
    Inherits CollectionOnDemand(Of cReferral)

    Private m_oDataClient As CDataClientBase
    Private m_bIsReplica As Boolean
    Public Sub New(ByRef _oDataClient As CDataClientBase, ByRef _bIsReplica As Boolean)
        m_oDataClient = _oDataClient
        m_bIsReplica = _bIsReplica
    End Sub

    ''' <summary>
    ''' Each stored HID becomes a new cReferral that shares this collection's data client and
    ''' replica flag, then fills itself through its own Load.
    ''' </summary>
    Protected Overrides Function LoadObject(ByVal uniqueIdentifier As Integer) As cReferral
        Dim i As New cReferral(m_oDataClient, m_bIsReplica, 0, 0)
        i.Load(uniqueIdentifier)
        Return i
    End Function

    Public Function CollectByPersonID(ByVal _iPersonID As Integer) As Boolean
        Dim oQueryBuilder As New CBuildSQL
        oQueryBuilder.SQL = "SELECT HID FROM [People-Services-Referrals Junction]"
        oQueryBuilder.AddItem("PersonID = " & _iPersonID)
        oQueryBuilder.Order = "RequestDate"
        Return Collect(oQueryBuilder.SQL)
    End Function


    ''' <summary>
    ''' Returns True even when no rows match and skips null HIDs. On any failure it closes the
    ''' reader and rethrows, so it never returns False.
    ''' </summary>
    Private Function Collect(ByVal _SQL As String) As Boolean
        Dim bReturn As Boolean = False
        Dim ds As DataSet
        Dim dr As DataTableReader = Nothing
        ds = New DataSet
        Try
            m_oDataClient.DataAdapter(_SQL).Fill(ds)
            dr = ds.Tables(0).CreateDataReader
            Do While dr.Read
                If Not IsDBNull(dr("HID")) Then
                    MyBase.AddID(CInt(dr("HID")))
                End If
            Loop
            dr.Close()
            bReturn = True
        Catch ex As Exception
            If Not IsNothing(dr) Then
                dr.Close()
            End If
            Throw ex
        End Try
        Return bReturn
    End Function
End Class
