' Gathers the organisation rows linked to one service referral and registers their PKIDs with the
' inherited collection, which turns each ID into a cReferralOrg through LoadObject.
' CollectByReferralHID builds the filtered query, and Collect runs it.
Imports fenvibex.DataTools

Public Class cColReferralOrg
    Inherits CollectionOnDemand(Of cReferralOrg)

    Private m_oDataClient As CDataClientBase
    Private m_bIsReplica As Boolean
    Public Sub New(ByRef _oDataClient As CDataClientBase, ByRef _bIsReplica As Boolean)
        m_oDataClient = _oDataClient
        m_bIsReplica = _bIsReplica
    End Sub

    ''' <summary>
    ''' Each PKID becomes a new cReferralOrg that uses this collection's data client and replica
    ''' flag, then is loaded from its row.
    ''' </summary>
    Protected Overrides Function LoadObject(ByVal uniqueIdentifier As Integer) As cReferralOrg
        Dim i As New cReferralOrg(m_oDataClient, m_bIsReplica, 0)
        i.Load(uniqueIdentifier)
        Return i
    End Function

    Public Function CollectByReferralHID(ByVal _ServiceReferralHID As Integer) As Boolean
        Dim oQueryBuilder As New CBuildSQL
        oQueryBuilder.SQL = "SELECT PKID FROM [People-Referrals-Orgs Junction]"
        oQueryBuilder.AddItem("HID = " & _ServiceReferralHID)
        ' Rows without a positive OrganizationID are left out, so only rows that name an
        ' organisation are collected, in RequestDate order.
        oQueryBuilder.AddItem("OrganizationID is not Null and OrganizationID > 0")
        oQueryBuilder.Order = "RequestDate"
        Return Collect(oQueryBuilder.SQL)
    End Function

    ''' <summary>
    ''' Returns True even when no rows match and skips null PKIDs. On failure it closes the reader
    ''' before rethrowing the exception.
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
                If Not IsDBNull(dr("PKID")) Then
                    MyBase.AddID(CInt(dr("PKID")))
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
