' Fills an on-demand collection of events with EventIDs chosen by SQL, and turns any stored ID
' back into a loaded event. The public Collect methods build a SELECT of EventIDs ordered by date
' and ID, optionally filtered by type or date range. The private Collect runs that query through
' the shared data client and adds each ID to the base collection. LoadObject uses the same client
' to create an event and load it by ID.
Imports fenvibex.DataTools

Public Class cColEvents
    Inherits CollectionOnDemand(Of cEvent)

    Private m_oDataClient As CDataClientBase

#Region " Constructor "

    Public Sub New(ByRef _oDataClient As CDataClientBase)
        MyBase.New()
        m_oDataClient = _oDataClient
    End Sub

#End Region

#Region " LoadObject "

    Protected Overrides Function LoadObject(ByVal id As Integer) As cEvent
        ' The event is created with zero and Date.MinValue, then loaded by the requested id.
        Dim _Event As cEvent = New cEvent(m_oDataClient, 0, Date.MinValue)
        _Event.Load(id)
        Return _Event
    End Function

#End Region

#Region " Collect "

    ''' <summary>
    ''' Populate the class with ALL the EventIDs.  Be careful with this function - it could retrieve a huge number of rows.
    ''' </summary>
    Public Overloads Function CollectAll() As Boolean
        Dim sbBuildSQL As CBuildSQL = New CBuildSQL
        sbBuildSQL.SQL = "SELECT [EventID] FROM [Events]"
        sbBuildSQL.Order = "EventDate, EventID"
        Return Collect(sbBuildSQL.SQL)
    End Function

    ''' <summary>
    ''' Populate the class with EventIDs having the specified cEventType.  No other filters are applied.
    ''' </summary>
    Public Overloads Function CollectByType(ByVal _EventTypeID As Integer) As Boolean
        Dim sbBuildSQL As CBuildSQL = New CBuildSQL
        sbBuildSQL.SQL = "SELECT [EventID] FROM [Events]"
        ' The type ID is an Integer, so the filter text holds only digits.
        sbBuildSQL.AddItem("EventTypeID = " & _EventTypeID.ToString)
        sbBuildSQL.Order = "EventDate, EventID"
        Return Collect(sbBuildSQL.SQL)
    End Function

    ''' <summary>
    ''' Populate the class with EventIDs having the specified EventDate range.
    ''' </summary>
    Public Overloads Function CollectByDate(Optional ByVal _From As Date = #1/1/1900#, Optional ByVal _To As Date = #1/1/1900#) As Boolean
        Dim sbBuildSQL As CBuildSQL = New CBuildSQL

        sbBuildSQL.SQL = "SELECT [EventID] FROM [Events]"

        ' The date 1/1/1900 means that no bound was given, so a bound of exactly that date cannot
        ' be applied.
        If _From <> #1/1/1900# Then
            sbBuildSQL.AddItem("EventDate >= " & m_oDataClient.FormatDate(_From, False))
        End If
        If _To <> #1/1/1900# Then
            ' A day is added and compared with less-than so the whole To day counts: for To = 3/5,
            ' the filter is EventDate < 3/6.
            sbBuildSQL.AddItem("EventDate < " & m_oDataClient.FormatDate(_To.AddDays(1), False))
        End If

        sbBuildSQL.Order = "EventDate, EventID"

        Return Collect(sbBuildSQL.SQL)
    End Function

    Private Function Collect(ByVal _SQL As String) As Boolean
        Dim _DataSet As DataSet = New DataSet
        Dim dtr As DataTableReader = Nothing
        Dim _Collected As Boolean = False

        Try
            m_oDataClient.DataAdapter(_SQL).Fill(_DataSet)

            ' Only column 0 is read for IDs, so the query must return EventID first.
            If _DataSet.Tables(0).Columns(0).ColumnName <> "EventID" Then
                Throw New Exception("In collecting records for a CollectionOnDemand(Of cEvent), the primary key [EventID] must be the first field found in the result set.")
            End If

            dtr = _DataSet.Tables(0).CreateDataReader
            Do While (dtr.Read())
                MyBase.AddID(CInt(dtr(0)))
            Loop
            dtr.Close()

            _Collected = True

        Catch ex As Exception
            If Not IsNothing(dtr) Then
                dtr.Close()
            End If
            Throw ex
        Finally
            _DataSet.Dispose()
        End Try

        ' True whenever filling finishes, because any failure is rethrown rather than returned as
        ' False.
        Return _Collected
    End Function

#End Region

End Class
