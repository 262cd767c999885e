Imports fenvibex.DataTools

''' <summary>
''' Collects HID keys of [Work Log] rows in date order. Each cWorkLog is built from its key with the
''' same data client and replica flag.
''' </summary>
Public Class cColWorkLog
    Inherits CollectionOnDemand(Of cWorkLog)

#Region "Variables"
    Private m_oDataClient As CDataClientBase
    Private m_bIsReplica As Boolean
#End Region
#Region "Methods"
    ''' <summary>
    ''' Loads the work log assigned ID
    ''' </summary>
    ''' <param name="id"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Overrides Function LoadObject(ByVal id As Integer) As cWorkLog
        Dim obj As New cWorkLog(m_oDataClient, m_bIsReplica)
        obj.Load(id)
        Return obj
    End Function
#End Region
#Region "Public Methods"

    ''' <summary>
    ''' Creates an instance of a collection of cWorkLog()
    ''' </summary>
    ''' <param name="_oDataClient"></param>
    ''' <param name="_bIsReplica"></param>
    ''' <remarks></remarks>
    Public Sub New(ByRef _oDataClient As CDataClientBase, ByRef _bIsReplica As Boolean)
        m_oDataClient = _oDataClient
        m_bIsReplica = _bIsReplica
    End Sub

    ''' <summary>
    ''' Collects Work Log entries based on a date range
    ''' </summary>
    ''' <param name="_dStartDate">Starting date</param>
    ''' <param name="_dEndDate">Ending date</param>
    ''' <param name="_bATOnly">Include AT only tasks</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CollectByDateRange(ByVal _dStartDate As Date, ByVal _dEndDate As Date, Optional ByVal _bATOnly As Boolean = False, Optional ByVal _iUserID As Integer = 0) As Boolean

        Dim sSQL As New CBuildSQL
        sSQL.SQL = "SELECT HID FROM [Work Log] "

        ' The start is truncated to midnight, so the whole first day is included. The upper bound
        ' below is the midnight after the end day and is exclusive. For example, an end of day 5
        ' at 15:30 becomes [Date] < day 6 at 00:00, which covers all of day 5.
        sSQL.AddItem("[Date]>=" & m_oDataClient.FormatDate(New Date(_dStartDate.Year, _dStartDate.Month, _dStartDate.Day), False))
        ' The dates are rounding to the day only - so we need to deal with the last day in the range too 
        sSQL.AddItem("[Date]<" & m_oDataClient.FormatDate(New Date(_dEndDate.AddDays(1).Year, _dEndDate.AddDays(1).Month, _dEndDate.AddDays(1).Day), False))

        If (_bATOnly = True) Then
            ' Concatenation renders the Boolean as the text True in the SQL.
            sSQL.AddItem("[Work Log].[AT]=" & True)
        End If

        ' A user ID of 0 means no user filter.
        If _iUserID <> 0 Then
            sSQL.AddItem("[Work Log].[UserID] = " & _iUserID)
        End If


        sSQL.Order = "[Date] ASC"

        Return Collect(sSQL.SQL)

    End Function

    ''' <summary>
    ''' Collects Work Log entires based on a project ID and/or a start and end date
    ''' </summary>
    ''' <param name="_iProjectID"></param>
    ''' <param name="_dStartDate">Optional</param>
    ''' <param name="_dEndDate">Optional</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CollectByProjectID(ByVal _iProjectID As Integer, Optional ByVal _dStartDate As Date = Nothing, Optional ByVal _dEndDate As Date = Nothing, Optional ByVal _iUserID As Integer = 0) As Boolean

        Dim sSQL As New CBuildSQL
        sSQL.SQL = "SELECT HID FROM [Work Log] "

        sSQL.AddItem("ProjectID = " & _iProjectID)

        ' Optional dates left at Nothing equal Date.MinValue, and that bound is then omitted.
        If _dStartDate <> Nothing Then
            sSQL.AddItem("[Date]>=" & m_oDataClient.FormatDate(New Date(_dStartDate.Year, _dStartDate.Month, _dStartDate.Day), False))
        End If

        ' The dates are rounding to the day only - so we need to deal with the last day in the range too 
        If _dEndDate <> Nothing Then
            ' Same exclusive next-midnight upper bound as in CollectByDateRange.
            sSQL.AddItem("[Date]<" & m_oDataClient.FormatDate(New Date(_dEndDate.AddDays(1).Year, _dEndDate.AddDays(1).Month, _dEndDate.AddDays(1).Day), False))
        End If

        If (_iUserID <> 0) Then
            sSQL.AddItem("[UserID] = " & _iUserID)
        End If
        sSQL.Order = "[Date] ASC"

        Return Collect(sSQL.SQL)

    End Function

#Region "Dashboard collections"
    ''' <summary>
    ''' Same optional date and user filters as CollectByProjectID, but matched on OrganizationID.
    ''' </summary>
    Function CollectByOrganizationID(ByVal _iOrganizationID As Integer, Optional ByVal _dStartDate As Date = Nothing, Optional ByVal _dEndDate As Date = Nothing, Optional ByVal _iUserID As Integer = 0) As Boolean

        Dim sSQL As New CBuildSQL
        sSQL.SQL = "SELECT HID FROM [Work Log] "

        sSQL.AddItem("OrganizationID = " & _iOrganizationID)

        If _dStartDate <> Nothing Then
            sSQL.AddItem("[Date]>=" & m_oDataClient.FormatDate(New Date(_dStartDate.Year, _dStartDate.Month, _dStartDate.Day), False))
        End If

        ' The dates are rounding to the day only - so we need to deal with the last day in the range too 
        If _dEndDate <> Nothing Then
            sSQL.AddItem("[Date]<" & m_oDataClient.FormatDate(New Date(_dEndDate.AddDays(1).Year, _dEndDate.AddDays(1).Month, _dEndDate.AddDays(1).Day), False))
        End If

        If (_iUserID <> 0) Then
            sSQL.AddItem("[UserID] = " & _iUserID)
        End If

        sSQL.Order = "[Date] ASC"

        Return Collect(sSQL.SQL)
    End Function

    ''' <summary>
    ''' The entry type is matched against the WorkLogID column.
    ''' </summary>
    Function CollectByEntryTypeID(ByVal _iEntryTypeID As Integer, Optional ByVal _dStartDate As Date = Nothing, Optional ByVal _dEndDate As Date = Nothing, Optional ByVal _iUserID As Integer = 0) As Boolean
        Dim sSQL As New CBuildSQL
        sSQL.SQL = "SELECT HID FROM [Work Log] "

        sSQL.AddItem("WorkLogID = " & _iEntryTypeID)

        If _dStartDate <> Nothing Then
            sSQL.AddItem("[Date]>=" & m_oDataClient.FormatDate(New Date(_dStartDate.Year, _dStartDate.Month, _dStartDate.Day), False))
        End If

        ' The dates are rounding to the day only - so we need to deal with the last day in the range too 
        If _dEndDate <> Nothing Then
            sSQL.AddItem("[Date]<" & m_oDataClient.FormatDate(New Date(_dEndDate.AddDays(1).Year, _dEndDate.AddDays(1).Month, _dEndDate.AddDays(1).Day), False))
        End If

        If (_iUserID <> 0) Then
            sSQL.AddItem("[UserID] = " & _iUserID)
        End If

        sSQL.Order = "[Date] ASC"

        Return Collect(sSQL.SQL)
    End Function

#End Region


#End Region
#Region "Private Methods"

    ''' <summary>
    ''' Runs the SQL statement on the Data Client
    ''' </summary>
    ''' <param name="_SQL"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function Collect(ByVal _SQL As String) As Boolean
        ' Reads the HID column by name, so every query must select HID. Failures are rethrown
        ' rather than returned as False, so a normal return is always True.
        Dim ds As New DataSet
        Dim drSource As DataTableReader = Nothing
        Dim bCollected As Boolean = False

        Try
            ' Fill 
            m_oDataClient.DataAdapter(_SQL).Fill(ds)
            ' Get items based on primary key
            drSource = ds.Tables(0).CreateDataReader

            While (drSource.Read())
                MyBase.AddID(CInt(drSource("HID")))
            End While
            ' The reader is closed here on success and in the Catch on failure. The DataSet is
            ' disposed in Finally either way.
            drSource.Close()

            bCollected = True
        Catch ex As Exception
            ' handle errors
            If Not IsNothing(drSource) Then
                drSource.Close()
            End If
            Throw ex
        Finally
            ' clean up

            ds.Dispose()
        End Try

        ' Return Success
        Return bCollected
    End Function
#End Region
End Class
