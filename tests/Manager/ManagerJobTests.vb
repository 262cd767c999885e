Imports GARVADOR.Core

' One test per job of the Manager, run as its Sub Main and its main window run them, over the SQL
' Server stand-in (and the Excel and Word stand-ins for the reports).
Public Class ManagerJobTests

    <SqlFact>
    Public Sub ReportsSwitchLogsThatScheduledReportsOfASqlDatabaseAreNotSupported()
        Start("/reports")
        Dim entry As EventLogEntry = LastLogEntry()
        Assert.Equal("ZenviNix Manager", entry.Source)
        Assert.Equal(EventLogEntryType.Error, entry.EntryType)
        Assert.Equal("Scheduled Report:  Scheduled report of a ZenviNix SQL database is not yet supported.", entry.Message)
    End Sub

    <SqlFact>
    Public Sub BackupSwitchLogsThatScheduledBackupsOfASqlDatabaseAreNotSupported()
        StandIn.NewClient().ExecuteNonQuery("UPDATE SiteID SET FTPUser = 'site', FTPPass = 'pw'")
        Start("/backup")
        Dim entry As EventLogEntry = LastLogEntry()
        Assert.Equal(EventLogEntryType.Error, entry.EntryType)
        Assert.Equal("Scheduled Database Backup:  Scheduled backups of a ZenviNix SQL database is not yet supported.", entry.Message)
        Assert.Equal(Environment.UserName, System.Text.Encoding.Unicode.GetString(entry.Data))
    End Sub

    <SqlFact>
    Public Sub InteractiveStartShowsTheLastScheduledErrorOnceThenTheMainWindow()
        Start("/reports")
        Dim close As Action(Of Form) = Sub(f) f.Close()
        Dim first As List(Of String) = WithWindows(Sub() Start(), close)
        Dim second As List(Of String) = WithWindows(Sub() Start(), close)
        Assert.Equal(2, first.Count)
        Assert.Equal(" Error", first(0))
        Assert.StartsWith("ZenviNix Manager v", first(1))
        Assert.Equal(1, second.Count)
        Assert.StartsWith("ZenviNix Manager v", second(0))
    End Sub

    <SqlFact>
    Public Sub MainWindowFillsItsListsFromTheDatabase()
        Dim app As GARVADOR.WindowsForms.cApp = NewApp()
        Dim grant As New cGrantCode(app.DataClient)
        grant.GrantID = CInt(app.DataClient.ExecuteScalar("SELECT COUNT(*) FROM [Grant Codes]")) + 900
        grant.GrantName = "Grant " & Guid.NewGuid().ToString("N")
        Assert.True(grant.Add())
        Dim grants As New List(Of String)
        Dim reports As Integer = 0
        Dim config As Boolean = False
        WithWindows(Sub()
                        Using frm As New RalveFen.frmMain(app)
                            frm.Show()
                            Assert.True(WaitFor(Function() frm.Text.StartsWith("ZenviNix Manager v"), 30))
                            For Each r As DataRowView In Find(Of ListBox)(frm, "lstGrants").Items
                                grants.Add(CStr(r("GrantName")))
                            Next
                            reports = Find(Of ComboBox)(frm, "acReports").Items.Count
                            config = Find(Of MenuStrip)(frm, "MainMenu").Items("ConfigToolStripMenuItem").Available
                        End Using
                    End Sub, Sub(f)
                             End Sub)
        Assert.Contains(grant.GrantName, grants)
        ' Placeholder, 704, Consumer Summary, Geographic, People, RSA VII Ch. 2 and Detail, Services,
        ' Unduplicated, Work Log: the reports every state is offered.
        Assert.Equal(10, reports)
        Assert.True(config)
    End Sub

    ''' <summary>
    ''' Each report code the main window offers (for some state or kind of centre) runs its report
    ''' through the Excel or Word stand-in; the Word reports first ask where to save.
    ''' </summary>
    <SqlTheory>
    <InlineData(1)> <InlineData(2)> <InlineData(3)> <InlineData(4)> <InlineData(6)> <InlineData(7)>
    <InlineData(9)> <InlineData(10)> <InlineData(12)> <InlineData(13)> <InlineData(14)> <InlineData(15)>
    <InlineData(17)> <InlineData(18)> <InlineData(19)> <InlineData(20)> <InlineData(21)> <InlineData(22)>
    <InlineData(23)> <InlineData(24)> <InlineData(25)> <InlineData(27)>
    Public Sub GenerateReportRunsTheReportOfEachCode(ByVal code As Integer)
        Dim output As String = GenerateReport(NewApp(), code, Nothing)
        Assert.True(output.Contains("Report Generated Successfully"), output)
    End Sub

    ''' <summary>
    ''' The main window's Generate Report on this report code (ending at stopDate, when given), its
    ''' questions answered Yes; returns the window's output text.
    ''' </summary>
    Private Function GenerateReport(ByVal app As GARVADOR.WindowsForms.cApp, ByVal code As Integer, ByVal stopDate As Date?) As String
        Return MainWindowOutput(app, Sub(frm)
                                         Dim list As ComboBox = Find(Of ComboBox)(frm, "acReports")
                                         Dim item As Object = list.Items.Cast(Of WinFormControls.cComboBoxItem)().FirstOrDefault(Function(i) CInt(i.Value) = code)
                                         ' A report of another state or kind of centre: listed as BuildReportList lists it there.
                                         If item Is Nothing Then
                                             item = New WinFormControls.cComboBoxItem(code, "Report " & code)
                                             list.Items.Add(item)
                                         End If
                                         list.SelectedItem = item
                                         If stopDate.HasValue Then Find(Of DateTimePicker)(frm, "dtStop").Value = stopDate.Value
                                         Find(Of Button)(frm, "btnDoReport").PerformClick()
                                     End Sub)
    End Function

    ''' <summary>
    ''' Generate Report on the FL VR monthly report (a Florida centre's, code 16) for a month: the
    ''' consumers, leavers and referrals served, new and carried over within the fiscal year, and
    ''' the hours of a Florida service and community activity split by the staff member's hours
    ''' allocation, in the Word document (the stand-in's temp copy of the template).
    ''' </summary>
    <SqlFact>
    Public Sub GenerateReportWritesTheFloridaVRMonthlyReport()
        Dim app As GARVADOR.WindowsForms.cApp = NewApp()
        Dim dc As fenvibex.DataTools.CDataClientBase = app.DataClient
        Dim month As New Date(1800 + New Random().Next(0, 7000), 3, 1)
        Dim staff As New cDatabaseUser(dc) With {.UserName = "fl" & Guid.NewGuid().ToString("N").Substring(0, 8), .FirstName = "Flo", .LastName = "Staff"}
        Assert.True(staff.Add())
        Dim share As New SqlClient.SqlCommand("INSERT INTO [Florida Hours Allocation] (UserID, SSA, PartB, GenRev, Other) VALUES (@p0, 50, 25, 25, 0)")
        share.Parameters.AddWithValue("@p0", staff.UserID)
        dc.ExecuteNonQuery(share)
        Dim svc As New cService(dc) With {.ServiceID = New Random().Next(1000, Integer.MaxValue), .Service = staff.UserName, .ISServiceCode = Constants.ISServiceCodes.ComprehensiveAssessment, .Active = True}
        Assert.True(svc.Add())
        Dim give = Sub(p As cPerson, day As Date, hours As Decimal)
                       Dim h As New cConsumerHistory(dc, False, p.PersonID, staff.UserID) With {.Date = day, .ServiceID = svc.ServiceID, .Hours = hours, .HistoryCodeID = Constants.HistoryCodes.GeneralCaseNote}
                       Assert.True(h.Add())
                   End Sub
        Dim serve = Function(contact As Constants.ContactTypes, day As Date, hours As Decimal) As cPerson
                        Dim p As New cPerson(dc, False) With {.FirstName = "Fl", .LastName = staff.UserName, .ContactID = contact, .UserID = 1}
                        Assert.True(p.Add())
                        give(p, day, hours)
                        Return p
                    End Function
        give(serve(Constants.ContactTypes.Consumer, month.AddMonths(-2), 1D), month.AddDays(2), 0.5D)
        serve(Constants.ContactTypes.Consumer, month.AddDays(4), 4D)
        serve(Constants.ContactTypes.Leaver, month.AddDays(9), 1D)
        serve(Constants.ContactTypes.Referral, month.AddDays(20), 0.5D)
        Dim goal As New cCommunityGoalHistory(dc, False, staff.UserID) With {.GoalName = staff.UserName, .ActivityID = Constants.CommunityActivityCodes.Training, .GoalStartDate = month.AddMonths(-1)}
        Assert.True(goal.Add())
        Dim work As New cWorkLog(dc, False, staff.UserID) With {.Date = month.AddDays(6), .Hours = 2D, .CommunityGoalHID = goal.HID, .UserID = staff.UserID}
        Assert.True(work.Add())

        Dim output As String = GenerateReport(app, 16, month.AddDays(14))
        Assert.True(output.Contains("Report Generated Successfully"), output)

        ' What the report typed at each bookmark, after the template's "Name: " label.
        Dim folder As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        IO.Compression.ZipFile.ExtractToDirectory(Path.Combine(Path.GetTempPath(), "Florida VR Monthly Report.doc"), folder)
        Dim w As Xml.Linq.XNamespace = "http://schemas.openxmlformats.org/wordprocessingml/2006/main"
        Dim typed As Dictionary(Of String, String) = Xml.Linq.XDocument.Load(Path.Combine(folder, "word", "document.xml")).Descendants(w + "bookmarkStart").ToDictionary(
            Function(b) b.Attribute(w + "name").Value, Function(b) Mid(String.Concat(b.Parent.Descendants(w + "t").Select(Function(t) t.Value)), b.Attribute(w + "name").Value.Length + 3))
        Directory.Delete(folder, True)
        ' One consumer carried over from earlier in the fiscal year (from July 1), three new.
        Assert.Equal({"1", "3", "4"}, {typed("Part2A1"), typed("Part2A2"), typed("Part2A3")})
        ' The month's 6 hours of the Florida service, split 50/25/25/0.
        Assert.Equal({"6.00", "3.00", "1.50", "1.50", "-"}, Enumerable.Range(1, 5).Select(Function(i) typed("ServicesA" & i)))
        ' The 2 hours of community work on a Florida training goal, split the same way.
        Assert.Equal({"2.00", "1.00", "0.50", "0.50", "-"}, Enumerable.Range(1, 5).Select(Function(i) typed("ActivitiesA" & i)))
    End Sub

    ''' <summary>Config, Run QC Report: the configuration check, then the QC report through the Excel stand-in.</summary>
    <SqlFact>
    Public Sub QCReportMenuRunsTheQCReport()
        Dim app As GARVADOR.WindowsForms.cApp = NewApp()
        Dim output As String = RunQCReport(app)
        Assert.True(output.Contains("Report Generated Successfully"), output)
    End Sub

    <SqlFact>
    Public Sub MailingListCodesScreenSavesANewCodeWhenItCloses()
        Dim app As GARVADOR.WindowsForms.cApp = NewApp()
        Dim name As String = "List " & Guid.NewGuid().ToString("N").Substring(0, 8)
        WithWindows(Sub()
                        Using frm As New RalveFen.frmMailingLists(app)
                            frm.Show()
                            Application.DoEvents()
                            Find(Of Button)(frm, "btnNew").PerformClick()
                            Dim grid As WinFormControls.CollectionDataGridView = Find(Of WinFormControls.CollectionDataGridView)(frm, "dgvData")
                            Dim code As cMailingListCodes = CType(grid.DataSource(grid.DataSource.Count - 1), cMailingListCodes)
                            code.MailingListName = name
                            frm.Close()
                        End Using
                    End Sub, Sub(f)
                             End Sub)
        Assert.Equal(1, CInt(app.DataClient.ExecuteScalar("SELECT COUNT(*) FROM [Mailing List Codes] WHERE MailingListName = " & fenvibex.DataTools.CDataClientBase.Quote(name))))
    End Sub
End Class
