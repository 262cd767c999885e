' The suite's own SQL, sent through the data client as cApp makes it, against the SQL Server
' stand-in and a database built from database/GARVADOR.sql.
Public Class DatabaseTests

    ''' <summary>
    ''' xUnit makes a new instance for each test, so each test gets its own client and its own
    ''' transaction state.
    ''' </summary>
    Private ReadOnly m_oDc As CDataClient = StandIn.NewClient()

    ''' <summary>
    ''' The result is the prefix plus the first ten hex digits of a GUID without dashes, so a
    ''' four-letter prefix gives 14 characters; tests count rows by these names, so rows from
    ''' earlier runs don't match.
    ''' </summary>
    Private Shared Function Unique(prefix As String) As String
        Return prefix & Guid.NewGuid().ToString("N").Substring(0, 10)
    End Function

    ''' <summary>
    ''' Inserts a person owned by user 1 and returns MAX(PersonID), read right after the insert, as
    ''' its key.
    ''' </summary>
    Private Function AddPerson(lastName As String) As Integer
        m_oDc.ExecuteNonQuery("INSERT INTO [People] (FirstName, LastName, UserID) VALUES ('Ada', " & CDataClientBase.Quote(lastName) & ", 1)")
        Return CInt(m_oDc.ExecuteScalar("SELECT MAX(PersonID) FROM People"))
    End Function

    <SqlFact>
    Public Sub StartUpQueriesFindTheSeededRows()
        ' cApp.GetValues, in the text it sends
        Dim service As Object = m_oDc.ExecuteScalar("SELECT TOP 1 Services.ServiceID FROM Services WHERE (((Services.ISServiceCode) = " & 8 & ") AND ((Services.StateServiceCode)<>1) AND Service like '%info%') ORDER BY Services.ServiceID ASC")
        ' The ID found above must belong to a service whose ISServiceCode is 8; Integer.Parse
        ' fails the test if no service matched.
        Assert.Equal(8, CInt(m_oDc.ExecuteScalar("SELECT ISServiceCode FROM Services WHERE ServiceID=" & Integer.Parse(service))))
        Assert.Equal(0, CInt(m_oDc.ExecuteScalar("SELECT COUNT(ID) FROM ZMaster WHERE ID=" & True)))
        Dim anonymous As Object = m_oDc.ExecuteScalar("SELECT Top 1 PersonID FROM People WHERE FirstName=" & CDataClientBase.Quote("Contact") & " AND LastName=" & CDataClientBase.Quote("Anonymous") & " ORDER BY PersonID ASC")
        Assert.True(Integer.Parse(anonymous) > 0)
        ' There is no assert here: Integer.Parse fails the test when there is no Site Profile row
        ' or its StateID is not a whole number.
        Integer.Parse(m_oDc.ExecuteScalar("SELECT Top 1 StateID FROM [Site Profile]"))
        Using dr As IDataReader = m_oDc.ExecuteReader("Select Top 1 InstallationDirectory, FTPUser, FTPPass, SiteID, Version from SiteID")
            Assert.True(dr.Read())
            Assert.Equal("4.0", Convert.ToString(dr.Item("Version")))
        End Using

        ' the login dialog's list of active users holds the administrator
        Dim users As DataTable = m_oDc.FillTable("SELECT UserID, FirstName + ' ' + LastName FROM [Database Users] WHERE Active=" & CInt(True) & " ORDER BY LastName ASC")
        ' Single fails if no active user, or more than one, has that full name.
        Dim admin As DataRow = users.Rows.Cast(Of DataRow)().Single(Function(r) CStr(r(1)) = "System Administrator")
        Using dr As IDataReader = m_oDc.ExecuteReader("SELECT * FROM [Database Users] WHERE UserID=" & admin(0))
            Assert.True(dr.Read())
            Assert.Equal(10, CInt(dr("UserLevel")))
            Assert.True(dr("Active") = True)
            Assert.True(IsDBNull(dr("EmployeeID")))
        End Using
    End Sub

    <SqlFact>
    Public Sub HistoryRowIsFoundByMaxKeyThenUpdatedAndDeleted()
        ' The time has hours and minutes set, so the read-back below checks the time part as well
        ' as the day.
        Dim day As New Date(2012, 3, 15, 13, 5, 0)
        ' One Yes/No column is written as True and the other as 1, and the notes carry an
        ' apostrophe that Quote doubles.
        Assert.Equal(1, m_oDc.ExecuteNonQuery("INSERT INTO [Consumer History] (PersonID, ServiceID, [Date], Hours, FundingAmt, P2PHealth, P2PMedical, Notes) VALUES (1, 1, " &
                                             m_oDc.FormatDate(day) & ", 1.5, 12.25, " & True & ", 1, " & CDataClientBase.Quote(Unique("it's ")) & ")"))
        Dim hid As Integer = CInt(m_oDc.ExecuteScalar("SELECT MAX(HID) FROM [Consumer History]"))

        Dim row As DataRow = m_oDc.FillTable("SELECT [Date], Hours, FundingAmt, P2PHealth, P2PMedical FROM [Consumer History] WHERE HID=" & hid).Rows(0)
        Assert.Equal(day, CDate(row("Date")))
        Assert.Equal(1.5, CDbl(row("Hours")))
        Assert.Equal(12.25D, CDec(row("FundingAmt")))
        ' Yes/No written as True or as 1 reads back True, and = True, = -1 and = 1 all find it
        Assert.True(row("P2PHealth") = True AndAlso row("P2PMedical") = True)
        For Each yes As String In {"True", "-1", "1"}
            Assert.Equal(1, CInt(m_oDc.ExecuteScalar("SELECT COUNT(HID) FROM [Consumer History] WHERE HID=" & hid & " AND P2PHealth = " & yes & " AND P2PMedical = " & yes)))
        Next

        ' With True, FormatDate writes midnight of the next day, 10 hours 55 minutes after the
        ' stored 13:05, so the check below still finds the row by [Date] greater than the old
        ' value.
        Assert.Equal(1, m_oDc.ExecuteNonQuery("UPDATE [Consumer History] SET P2PHealth = " & False & ", [Date] = " & m_oDc.FormatDate(day.AddDays(1), True) & " WHERE HID=" & hid))
        Assert.Equal(1, CInt(m_oDc.ExecuteScalar("SELECT COUNT(HID) FROM [Consumer History] WHERE HID=" & hid & " AND P2PHealth = False AND [Date] > " & m_oDc.FormatDate(day))))

        Assert.Equal(1, m_oDc.ExecuteNonQuery("DELETE FROM [Consumer History] WHERE HID=" & hid))
        ' A query with no rows gives Nothing from ExecuteScalar, not DBNull.
        Assert.Null(m_oDc.ExecuteScalar("SELECT HID FROM [Consumer History] WHERE HID=" & hid))
    End Sub

    <SqlFact>
    Public Sub FailedStatementInATransactionGoesBackToItsSavePointOnly()
        Dim name As String = Unique("Tran")
        m_oDc.BeginTransaction()
        AddPerson(name)
        ' The bad insert throws, but the transaction stays open and later statements still run
        ' inside it.
        Assert.ThrowsAny(Of Exception)(Sub() m_oDc.ExecuteNonQuery("INSERT INTO [People] (NoSuchColumn) VALUES (1)"))
        Assert.True(m_oDc.TransactionIsOpen)
        AddPerson(name)
        ' another connection does not see the rows before the commit
        Dim sCount As String = "SELECT COUNT(PersonID) FROM People WHERE LastName=" & CDataClientBase.Quote(name)
        Assert.Equal(0, CInt(StandIn.NewClient().ExecuteScalar(sCount)))
        Assert.True(m_oDc.CommitTransaction())
        ' Both rows are present, one from before and one from after the failed statement, so only
        ' that statement was undone.
        Assert.Equal(2, CInt(m_oDc.ExecuteScalar(sCount)))
    End Sub

    <SqlFact>
    Public Sub ReportQueryWithTopInASubqueryNestedJoinsAndADateRangeCountsTheRightRows()
        Dim name As String = Unique("Report")
        Dim first As Integer = AddPerson(name), second As Integer = AddPerson(name)
        ' The first person has three visits: the start of a month, its last minute, and the start
        ' of the next month; the second person has one in mid-month.
        For Each visit As Object() In {New Object() {first, #3/1/2012#}, New Object() {first, #3/31/2012 11:59:00 PM#}, New Object() {first, #4/1/2012#}, New Object() {second, #3/10/2012#}}
            m_oDc.ExecuteNonQuery("INSERT INTO [Consumer History] (PersonID, ServiceID, [Date]) VALUES (" & visit(0) & ", 1, " & m_oDc.FormatDate(CDate(visit(1))) & ")")
        Next
        ' March visits of the first of these people, as the reports write them
        Dim sql As String = "SELECT COUNT([Consumer History].HID) FROM (([Consumer History] INNER JOIN People ON [Consumer History].PersonID = People.PersonID) " &
            "INNER JOIN Services ON [Consumer History].ServiceID = Services.ServiceID) " &
            "WHERE [Consumer History].[Date] >= #3/1/2012# AND [Consumer History].[Date] < #4/1/2012# AND Services.ISServiceCode = 8 " &
            "AND People.PersonID IN (SELECT TOP 1 PersonID FROM People WHERE LastName = " & CDataClientBase.Quote(name) & " ORDER BY PersonID)"
        ' The count is two, the start and the last minute of the month; the next month's visit
        ' falls to the strict <, and the second person to TOP 1 ordered by PersonID. The count
        ' also needs service 1 to have ISServiceCode 8.
        Assert.Equal(2, CInt(m_oDc.ExecuteScalar(sql)))
        ' each person with the date of the last visit
        Dim last As DataTable = m_oDc.FillTable("SELECT People.PersonID, People.LastName + ', ' + People.FirstName AS Name, (SELECT TOP 1 h.[Date] FROM [Consumer History] h WHERE h.PersonID = People.PersonID ORDER BY h.[Date] DESC) AS LastVisit FROM People WHERE LastName = " & CDataClientBase.Quote(name) & " ORDER BY People.PersonID")
        ' The latest visit of the first person is the one at the start of the next month.
        Assert.Equal(#4/1/2012#, CDate(last.Rows(0)("LastVisit")))
        ' Rows are ordered by PersonID, so row 1 is the second person, named last name, comma,
        ' space, first name.
        Assert.Equal(name & ", Ada", CStr(last.Rows(1)("Name")))
    End Sub

    <SqlFact>
    Public Sub SchemaListsTheTablesAndATablesColumns()
        ' as UpdateDb asks before it adds a table or a column
        Dim tables As DataTable = m_oDc.GetSchema("Tables")
        Assert.Contains("People-Services-Referrals Junction", tables.Rows.Cast(Of DataRow)().Select(Function(r) CStr(r("TABLE_NAME"))))
        ' The restrictions are catalog, owner, table and column; only the table is given.
        Dim columns As DataTable = m_oDc.GetSchema("Columns", {Nothing, Nothing, "People-Services-Referrals Junction", Nothing})
        ' DataTable.Select filters the returned rows: exactly one AccessCode column, and none for
        ' a made-up name.
        Assert.Single(columns.Select("Column_Name='AccessCode'"))
        Assert.Empty(columns.Select("Column_Name='NoSuchColumn'"))
    End Sub

End Class
