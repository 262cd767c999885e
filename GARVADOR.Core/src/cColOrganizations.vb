' Gathers organization IDs from the Organizations table, either unfiltered or filtered by name,
' city, phone or keyword, and turns each ID into a loaded cOrganization on request. Each public
' Collect method builds a SELECT of OrganizationID with CBuildSQL and passes its SQL text to the
' private Collect. Collect runs the query through the shared data client and registers each
' non-null ID with AddID. LoadObject creates the object for an ID, reusing the constructor's data
' client and replica flag.
Imports fenvibex.DataTools
Imports fenvibex.DataTools.CDataClientBase
Imports System.Data

Public Class cColOrganizations
    Inherits CollectionOnDemand(Of cOrganization)

    Private m_oDataClient As CDataClientBase
    ''' <summary>
    ''' Passed unchanged to every cOrganization this collection loads.
    ''' </summary>
    Private m_bIsReplica As Boolean

    Public Sub New(ByRef _oDataClient As CDataClientBase, ByRef _bIsReplica As Boolean)
        m_oDataClient = _oDataClient
        m_bIsReplica = _bIsReplica
    End Sub
    ''' <summary>
    ''' Base-class hook that builds one organization with this collection's client and replica flag,
    ''' then loads it by ID.
    ''' </summary>
    Protected Overrides Function LoadObject(uniqueIdentifier As Integer) As cOrganization

        Dim bRet As New cOrganization(m_oDataClient, m_bIsReplica)
        bRet.Load(uniqueIdentifier)
        Return bRet

    End Function
    Public Function CollectAll() As Boolean
        Dim oSQL As New CBuildSQL
        oSQL.SQL = "SELECT OrganizationID FROM Organizations"
        oSQL.Order = "OrgName"
        Return Collect(oSQL.SQL)

    End Function


    Public Function CollectByName(OrgName As String, _
                                  Optional UseLike As Boolean = True) As Boolean
        Dim oSQL As New CBuildSQL
        oSQL.SQL = "SELECT OrganizationID FROM Organizations"
        ' UseLike chooses a LIKE or an = comparison; CollectByCity and CollectByPhone use the same
        ' switch.
        oSQL.AddItem("OrgName" & IIf(UseLike, " LIKE ", " = ") & CDataClientBase.Quote(OrgName))
        oSQL.Order = "OrgName"
        Return Collect(oSQL.SQL)

    End Function
    Public Function CollectByCity(CityName As String, _
                                  Optional UseLike As Boolean = True) As Boolean
        Dim oSQL As New CBuildSQL
        oSQL.SQL = "SELECT OrganizationID FROM Organizations"
        oSQL.AddItem("City" & IIf(UseLike, " LIKE ", " = ") & CDataClientBase.Quote(CityName))
        oSQL.Order = "OrgName"
        Return Collect(oSQL.SQL)

    End Function

    Public Function CollectByKeyword(KeyWordID As Integer) As Boolean
        Dim oSQL As New CBuildSQL
        ' The join through the junction table limits results to organizations linked to KeyWordID,
        ' and the integer goes into the SQL unquoted.
        oSQL.SQL = "SELECT Organizations.OrganizationID " & _
           "FROM (Organizations INNER JOIN [Organization-Keyword Junction] ON Organizations.OrganizationID = [Organization-Keyword Junction].OrganizationID) " & _
           "INNER JOIN Keywords ON [Organization-Keyword Junction].KeywordID = Keywords.KeywordID"
        oSQL.AddItem("Keywords.KeywordID = " & KeyWordID.ToString)
        oSQL.Order = "OrgName"
        Return Collect(oSQL.SQL)
    End Function

    Public Function CollectByPhone(Phone As String, _
                                  Optional UseLike As Boolean = True) As Boolean
        Dim oSQL As New CBuildSQL
        oSQL.SQL = "SELECT OrganizationID FROM Organizations"
        oSQL.AddItem("Phone" & IIf(UseLike, " LIKE ", " = ") & CDataClientBase.Quote(Phone))
        oSQL.Order = "OrgName"
        Return Collect(oSQL.SQL)

    End Function

    Private Function Collect(ByVal _SQL As String) As Boolean

        Dim oData As New DataSet
        Dim bRet As Boolean = False
        Dim oDR As DataTableReader = Nothing

        Try
            m_oDataClient.DataAdapter(_SQL).Fill(oData)
            ' Only the first table of the filled DataSet is read.
            oDR = oData.Tables(0).CreateDataReader

            Do While oDR.Read()
                ' Null IDs are skipped rather than passed to CInt.
                If Not IsDBNull(oDR("OrganizationID")) Then
                    AddID(CInt(oDR("OrganizationID")))
                End If
            Loop

            oDR.Close()
            bRet = True

        Catch ex As Exception

            ' The reader is closed before rethrowing, so a failure surfaces as an exception and
            ' the method never returns False.
            If Not IsNothing(oDR) Then
                oDR.Close()
            End If
            Throw ex
        End Try


        Return bRet

    End Function
End Class
