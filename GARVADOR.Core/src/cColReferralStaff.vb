' Collects the PKIDs of junction rows linked to one service referral and builds cReferralStaff
' records from them. CollectByReferralHID builds the query, and Collect runs it and registers each
' ID through AddID. LoadObject turns a registered ID into a record that shares this collection's
' data client and replica flag.
Imports fenvibex.DataTools

Public Class cColReferralStaff
    Inherits CollectionOnDemand(Of cReferralStaff)

    Private m_oDataClient As CDataClientBase
    Private m_bIsReplica As Boolean

    Public Sub New(ByRef _oDataClient As CDataClientBase, ByRef _bIsReplica As Boolean)
        m_oDataClient = _oDataClient
        m_bIsReplica = _bIsReplica
    End Sub

    ''' <summary>
    ''' Passes the collection's own data client and replica flag on, so each loaded record reads and
    ''' writes through the same connection. A PKID with no matching row still yields an object, left
    ''' cleared and marked new.
    ''' </summary>
    Protected Overrides Function LoadObject(uniqueIdentifier As Integer) As cReferralStaff
        Dim o As cReferralStaff = New cReferralStaff(m_oDataClient, m_bIsReplica)
        o.Load(uniqueIdentifier)
        Return o
    End Function

    ''' <summary>
    ''' Keeps only rows for this HID whose PersonID is set and positive, ordered by RequestDate.
    ''' </summary>
    Public Function CollectByReferralHID(_ServiceReferralHID As Int32) As Boolean
        Dim oBuildSQL As CBuildSQL = New CBuildSQL

        oBuildSQL.SQL = "SELECT PKID FROM [People-Referrals-Orgs Junction]"
        oBuildSQL.AddItem("HID = " & _ServiceReferralHID)
        oBuildSQL.AddItem("PersonID is not Null and PersonID > 0")
        oBuildSQL.Order = "RequestDate"

        Return Collect(oBuildSQL.SQL)

    End Function


    ''' <summary>
    ''' Only the PKID column is read, and null keys are skipped. A query with no rows still returns
    ''' True with nothing added. On failure the reader is closed and the exception is rethrown, so
    ''' False is never actually returned.
    ''' </summary>
    Private Function Collect(ByVal _SQL As String) As Boolean
        Dim oData As DataSet = New DataSet
        Dim bResult As Boolean = False
        Dim oDataReader As DataTableReader = Nothing

        Try
            m_oDataClient.DataAdapter(_SQL).Fill(oData)
            oDataReader = oData.Tables(0).CreateDataReader

            While oDataReader.Read
                If Not IsDBNull(oDataReader("PKID")) Then AddID(oDataReader("PKID"))
            End While

            oDataReader.Close()
            bResult = True

        Catch ex As Exception
            If Not IsNothing(oDataReader) Then
                oDataReader.Close()
            End If
            Throw ex
        End Try

        Return bResult
    End Function
End Class
