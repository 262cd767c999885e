' Gathers the HID keys of consumer goal history rows chosen by SQL queries and builds a
' cConsumerGoalHistory for a given key in LoadObject. Each public query method assembles its SQL
' with CBuildSQL and hands the text to Collect, which runs it through the data client and adds the
' key of each returned row. The data client and replica flag passed to the constructor are shared
' by every query and every record built.
Imports fenvibex.DataTools

Public Class cColConsumerGoalHistory
    Inherits CollectionOnDemand(Of cConsumerGoalHistory)

#Region " Class Members "

    Private m_oDataClient As CDataClientBase
    Private m_bIsReplica As Boolean

#End Region

#Region " Constructors "

    Public Sub New(ByRef _oDataClient As CDataClientBase, ByRef _bIsReplica As Boolean)
        m_oDataClient = _oDataClient
        m_bIsReplica = _bIsReplica
    End Sub

#End Region

#Region " Overrides "

#Region " LoadObject() "

    Protected Overloads Overrides Function LoadObject(ByVal uniqueIdentifier As Integer) As cConsumerGoalHistory
        ' The record is created with zeros for its last two arguments and then filled from the
        ' store by its ID.
        LoadObject = New cConsumerGoalHistory(m_oDataClient, m_bIsReplica, 0, 0)
        LoadObject.Load(uniqueIdentifier)
    End Function

#End Region

#End Region

#Region " Public Methods "
    Public Function CollectByPersonID(_iPersonID As Integer) As Boolean
        Dim buildSQL As New CBuildSQL()
        buildSQL.SQL = "SELECT HID FROM [Consumer Goal History]"
        buildSQL.AddItem("PersonID = " & _iPersonID)
        ' The query is sorted by GoalStartDate, so Collect receives the keys in start-date order.
        buildSQL.Order = "GoalStartDate"
        Return Collect(buildSQL.SQL)
    End Function

    ''' <summary>
    ''' Collects all goals that were active in the specified date range.
    ''' </summary>
    Public Function CollectByPersonIDDuringPeriod(_iPersonID As Integer, _dStartDate As Date, _dEndDate As Date, Optional sGrantIDs As String = "") As Boolean
        Dim buildSQL As New CBuildSQL()

        buildSQL.AddItem("[Consumer Goal History].PersonID = " & _iPersonID)

        ' Together with the next condition this keeps goals that overlap the period: for a period
        ' from day 10 to day 20, a goal from day 5 to day 10 is kept, while one starting on day 20
        ' is not.
        buildSQL.AddItem("[Consumer Goal History].GoalStartDate < " & m_oDataClient.FormatDate(_dEndDate, False))

        buildSQL.AddItem("[Consumer Goal History].GoalFinishDate IS NULL OR [Consumer Goal History].GoalFinishDate >= " & _
                         m_oDataClient.FormatDate(_dStartDate, False))

        ' The reports pass their grant as an Integer, 0 for all grants: "0" sets no grant filter.
        If sGrantIDs.Length > 0 AndAlso sGrantIDs <> "0" Then
            Dim grantIDList As New List(Of String)
            ' Parts that are not integers are dropped, so "3, x,7" yields "3,7".
            For Each sGrantID As String In sGrantIDs.Split(","c)
                Dim iGrantID As Integer
                If Integer.TryParse(sGrantID.Trim(), iGrantID) Then grantIDList.Add(iGrantID.ToString())
            Next
            ' With no valid ID the filter becomes IN (NULL), which matches no intake row.
            If grantIDList.Count = 0 Then grantIDList.Add("NULL")
            buildSQL.AddItem("[Intake History].GrantId in (" & String.Join(",", grantIDList) & ")")
            buildSQL.AddItem("([Intake History].StartDate < " & m_oDataClient.FormatDate(_dEndDate, False) & " And [Intake History].EndDate is Null) OR " & _
                                "([Intake History].EndDate >= " & m_oDataClient.FormatDate(_dStartDate, False) & " And [Intake History].StartDate < " & m_oDataClient.FormatDate(_dEndDate, False) & ")")
            ' The Intake History join is used only when a grant filter is set, because only the
            ' grant conditions refer to that table.
            buildSQL.SQL = "SELECT [Consumer Goal History].HID FROM [Consumer Goal History] LEFT JOIN [Intake History] ON [Consumer Goal History].PersonID = [Intake History].PersonID"
        Else
            buildSQL.SQL = "SELECT [Consumer Goal History].HID FROM [Consumer Goal History]"
        End If

        Return Collect(buildSQL.SQL)
    End Function

#End Region

#Region " Private Methods "
    Private Function Collect(_SQL As String) As Boolean
        Dim ds As New DataSet
        Dim bSuccess As Boolean = False
        Dim dr As DataTableReader = Nothing

        Try
            m_oDataClient.DataAdapter(_SQL).Fill(ds)
            dr = ds.Tables(0).CreateDataReader
            Do While dr.Read
                ' Rows whose HID is null are skipped.
                If Not IsDBNull(dr("HID")) Then
                    AddID(CInt(dr("HID")))
                End If
            Loop
            dr.Close()
            bSuccess = True
        Catch ex As Exception
            ' On failure the reader is closed and the error is rethrown, so whenever the function
            ' returns, it returns True.
            If Not IsNothing(dr) Then dr.Close()
            Throw ex
        End Try
        Return bSuccess
    End Function
#End Region

End Class
