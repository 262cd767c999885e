' Keeps a lazily loaded collection of cOutreach records by primary key. Each Collect method builds
' a query whose first column is HID and hands it to Collect, which registers every returned key
' with AddID. LoadObject later builds each cOutreach from its key, using the shared data client
' and replica flag.
Imports fenvibex.DataTools

Public Class cColOutreach
    Inherits CollectionOnDemand(Of cOutreach)
    Private m_oDataClient As CDataClientBase
    Private m_bIsReplica As Boolean = False

    Public Sub New(ByRef _oDataClient As CDataClientBase, ByVal _IsReplica As Boolean)
        m_oDataClient = _oDataClient
        m_bIsReplica = _IsReplica
    End Sub

    Protected Overrides Function LoadObject(ByVal uniqueIdentifier As Integer) As cOutreach
        Dim oNew As New cOutreach(m_oDataClient, m_bIsReplica, 0, Date.MinValue)
        oNew.Load(uniqueIdentifier)
        Return oNew
    End Function

    Public Function CollectByDateRange(_dStartDate As Date, _dEndDate As Date, Optional _bATOnly As Boolean = False) As Boolean
        Dim oSQL As New CBuildSQL
        oSQL.SQL = "SELECT HID FROM [Outreach] "
        ' Only the date part of the start is kept, so the whole start day is included.
        oSQL.AddItem("OutreachDate>=" & m_oDataClient.FormatDate(New Date(_dStartDate.Year, _dStartDate.Month, _dStartDate.Day), False))
        ' The upper bound is exclusive midnight after the end date: an end of 5 March 14:30 gives
        ' OutreachDate < 6 March 00:00, so all of 5 March is included.
        oSQL.AddItem("OutreachDate<" & m_oDataClient.FormatDate(New Date(_dEndDate.AddDays(1).Year, _dEndDate.AddDays(1).Month, _dEndDate.AddDays(1).Day), False))
        If _bATOnly Then oSQL.AddItem("[Outreach].[AT]=" & True)
        Return Collect(oSQL.SQL)
    End Function

    Public Function CollectByOrganization(_nOrgID As Integer) As Boolean
        Dim oSQL As New CBuildSQL
        oSQL.SQL = "SELECT HID FROM [Organization-Outreach Junction] "
        oSQL.AddItem("OrganizationID=" & _nOrgID)

        Return Collect(oSQL.SQL)
    End Function

    Public Function CollectAll() As Boolean
        Dim oSQL As New CBuildSQL
        oSQL.SQL = "SELECT [HID] FROM [Outreach]"
        Return Collect(oSQL.SQL)
    End Function

    Public Function Collect(_SQL As String) As Boolean

        Dim oDS As New DataSet()
        Dim oDR As DataTableReader = Nothing
        Dim bSuccess As Boolean = False

        Try
            m_oDataClient.DataAdapter(_SQL).Fill(oDS)

            ' AddID reads column 0, so a query that puts another column first fails here.
            If oDS.Tables(0).Columns(0).ColumnName <> "HID" Then
                Throw New Exception("In collecting records for a CollectionOnDemand(Of cOutreach), the primary key [HID] must be the first field found in the result set.")
            End If

            oDR = oDS.Tables(0).CreateDataReader

            While oDR.Read
                AddID(oDR(0))
            End While

            oDR.Close()
            bSuccess = True
        Catch ex As Exception
            ' The reader is closed before the exception is rethrown, so True is returned only when
            ' every row was read.
            If Not IsNothing(oDR) Then oDR.Close()
            Throw ex
        Finally
            oDS.Dispose()
        End Try

        Return bSuccess
    End Function

End Class
