Imports ClosedXML.Excel

' The rules the reports rest on: which services count as given in a period, which arguments
' choose the people, the mailing list a report leaves behind, and how a failed report ends.
Public Class RuleTests

    ''' <summary>
    ''' Same month span as in the report job tests: the first to the last day of the given month.
    ''' </summary>
    Private Shared Function Period(month As Date) As NameValueCollection
        Return Args(month, month.AddMonths(1).AddDays(-1))
    End Function

    <SqlFact>
    Public Sub AReferralCountsAsRequestedWhileOpenAndAsCompletedWhenItEndsInThePeriod()
        Dim month As Date = FreshMonth()
        Dim svc As cService = Seed.Service(Unique("Svc"), Constants.ISServiceCodes.Housing)
        Dim open As cPerson = Seed.Person(Unique("Open"))
        ' The referral is seeded with a date two months after the month. Its RequestDate is then
        ' moved to the month before, so it was asked before the period and is still open through
        ' it.
        Seed.Referral(open, svc.ServiceID, month.AddMonths(2), New Dictionary(Of String, Object))
        Seed.Execute("UPDATE [People-Services-Referrals Junction] SET RequestDate = @p0 WHERE PersonID = @p1", month.AddMonths(-1), open.PersonID)
        Dim ended As cPerson = Seed.Person(Unique("Ended"))
        ' The second referral ends on the 11th, inside the period.
        Seed.Referral(ended, svc.ServiceID, month.AddDays(10), New Dictionary(Of String, Object))
        ' Services the open referral's person got under two goals of their own, for another service.
        Dim other As cService = Seed.Service(Unique("Other"), Constants.ISServiceCodes.Advocacy)
        ' The open referral's person gets two Advocacy entries, on the 2nd and the 3rd, each tied
        ' to its own GoalHID. They belong to another service code and must leave the Housing
        ' counts unchanged.
        For Each goalHID As Integer In {1, 2}
            Dim h As cConsumerHistory = Seed.History(open, month.AddDays(goalHID), other.ServiceID)
            Seed.Execute("UPDATE [Consumer History] SET GoalHID = @p0 WHERE HID = @p1", goalHID, h.HID)
        Next

        Dim dc As CDataClientBase = App.Value.DataClient
        ' The count runs from the month's first day to the first day of the next month, for the
        ' Housing code only, with the option passed in.
        Dim count = Function(opt As ReportingFunctions.GetPeopleByServiceOptions) ReportingFunctions.GetDistinctPeopleByServiceCount(dc, month, month.AddMonths(1), Constants.ISServiceCodes.Housing, opt)
        ' Requested: asked before the period ends and still open (or ended) in it: both people.
        Assert.Equal(2, count(ReportingFunctions.GetPeopleByServiceOptions.ServicesRequested))
        ' Completed: ended within the period: only the second.
        Assert.Equal(1, count(ReportingFunctions.GetPeopleByServiceOptions.ServicesCompleted))
    End Sub

    <SqlFact>
    Public Sub TheLastDayOfThePeriodCountsAndTheDayAfterDoesNot()
        Dim month As Date = FreshMonth()
        Dim svc As cService = Seed.Service(Unique("Svc"))
        Dim lastDay As cPerson = Seed.Person(Unique("Last"))
        ' The entry is at 15:00 on the month's last day, while the stop date carries no time. For
        ' March the entry is 31 March 15:00 against a stop of 31 March, and it must still count.
        Seed.History(lastDay, month.AddMonths(1).AddDays(-1).AddHours(15), svc.ServiceID)
        Dim dayAfter As cPerson = Seed.Person(Unique("After"))
        ' An entry at midnight on the first day of the next month must stay out, so SecA3 is 1.
        Seed.History(dayAfter, month.AddMonths(1), svc.ServiceID)

        Dim report As New c704Report(App.Value, "704 Report.docx", Period(month))
        Run(report)

        Assert.Equal("1", Bookmark(report, "SecA3"))
    End Sub

    <SqlFact>
    Public Sub ChosenGrantsLimitTheReportToPeopleWithAnIntakeUnderTheFirst()
        Dim month As Date = FreshMonth()
        Dim grant As cGrantCode = Seed.Grant(Unique("G"))
        Dim svc As cService = Seed.Service(Unique("Svc"))
        Dim inGrant As cPerson = Seed.Person(Unique("In"))
        Seed.History(inGrant, month.AddDays(3), svc.ServiceID)
        ' An intake history row ties inGrant to the new grant from two months before the period.
        Seed.Execute("INSERT INTO [Intake History] (PersonID, GrantID, StartDate) VALUES (@p0, @p1, @p2)", inGrant.PersonID, grant.GrantID, month.AddMonths(-2))
        ' The other person is served in the same month but has no intake under the grant.
        Seed.History(Seed.Person(Unique("Out")), month.AddDays(3), svc.ServiceID)

        Dim args As NameValueCollection = Period(month)
        ' GrantIDs holds the new grant's ID followed by an ID of no grant. Only inGrant is
        ' expected in SecA3.
        args.Set("GrantIDs", grant.GrantID & ",999999")
        Dim report As New c704Report(App.Value, "704 Report.docx", args)
        Run(report)

        Assert.Equal("1", Bookmark(report, "SecA3"))
    End Sub

    <SqlFact>
    Public Sub ConsumerGoalsCountUnderAllGrantsAndUnderAChosenGrantOnlyForItsConsumers()
        Dim month As Date = FreshMonth()
        Dim svc As cService = Seed.Service(Unique("Svc"))
        Dim grantIDs As New List(Of Integer)
        ' A consumer under each of two grants: one met a Self-Advocacy goal in the period, the
        ' other has a Mobility goal in progress.
        For Each aim In {Tuple.Create(1, month.AddDays(10)), Tuple.Create(3, Date.MinValue)}
            Dim grant As cGrantCode = Seed.Grant(Unique("G"))
            grantIDs.Add(grant.GrantID)
            Dim p As cPerson = Seed.Person(Unique("Goal"))
            Seed.History(p, month.AddDays(3), svc.ServiceID)
            ' Each consumer's intake is under their own grant, so choosing one grant should keep
            ' only that consumer.
            Seed.Execute("INSERT INTO [Intake History] (PersonID, GrantID, StartDate) VALUES (@p0, @p1, @p2)", p.PersonID, grant.GrantID, month.AddMonths(-2))
            Seed.Goal(p, aim.Item1, month.AddMonths(-1), aim.Item2)
        Next
        ' Goals set (GS), met (GA) and in progress (IP); Self-Advocacy is A, Mobility C.
        Dim counts = Function(report As cReportBase) {"Sub3SecBGSA", "Sub3SecBGAA", "Sub3SecBGSC", "Sub3SecBIPC"}.Select(Function(b) Bookmark(report, b)).ToArray()

        Dim all As New c704Report(App.Value, "704 Report.docx", Period(month))
        Run(all)
        ' Under all grants, each of the four counts is 1.
        Assert.Equal({"1", "1", "1", "1"}, counts(all))

        Dim args As NameValueCollection = Period(month)
        args.Set("GrantIDs", CStr(grantIDs(0)))
        Dim one As New c704Report(App.Value, "704 Report.docx", args)
        Run(one)
        ' With only the first grant chosen, the Self-Advocacy consumer's counts stay at 1 and the
        ' Mobility consumer's drop to 0.
        Assert.Equal({"1", "1", "0", "0"}, counts(one))
    End Sub

    <SqlFact>
    Public Sub AChosenLetterQueuesTheConsumersOfAMailingListReportButNotTheDead()
        Dim month As Date = FreshMonth()
        Dim svc As cService = Seed.Service(Unique("Svc"))
        ' The reader has an address and CommFormatID 1, and is served on the 3rd.
        Dim reader As cPerson = Seed.Person(Unique("Mail"), details:=Sub(x)
                                                                         x.Address = "1 Main St"
                                                                         x.CommFormatID = 1
                                                                     End Sub)
        Seed.History(reader, month.AddDays(2), svc.ServiceID)
        ' The died person is seeded as Inactive, served on the 3rd, and given an inactive entry on
        ' the 6th coded Died.
        Dim died As cPerson = Seed.Person(Unique("Mail"), Constants.ContactTypes.Inactive, Sub(x)
                                                                                                  x.Address = "2 Main St"
                                                                                                  x.CommFormatID = 1
                                                                                              End Sub)
        Seed.History(died, month.AddDays(2), svc.ServiceID)
        Seed.History(died, month.AddDays(5), code:=Constants.HistoryCodes.ConsumerBecomesInactive, inactive:=Constants.InactiveCodes.Died)

        Dim args As NameValueCollection = Period(month)
        ' A LetterID argument makes the report queue letter 5 for the consumers it lists.
        args.Add("LetterID", "5")
        Run(New c704Report(App.Value, "704 Report.docx", args))

        Dim queued As New DataSet
        App.Value.DataClient.DataAdapter("SELECT PersonID, LetterID, CommFormatID FROM [Letters Queue]").Fill(queued)
        Dim rows = queued.Tables(0).Rows.Cast(Of DataRow)().ToList()
        ' All rows of the whole queue table are compared with the reader's ID alone. The dead
        ' person's row, or any other row, fails the test.
        Assert.Equal({reader.PersonID}, rows.Select(Function(r) CInt(r("PersonID"))).ToArray())
        Assert.Equal(5, CInt(rows(0)("LetterID")))
    End Sub

    <SqlFact>
    Public Sub AReportThatFailsEndsOnceUnsuccessfullyWithItsError()
        Dim args As New NameValueCollection
        ' An HID of -1 names no record, so the report has nothing to load.
        args.Add("HID", "-1")
        Dim report As New IandR(App.Value, args)
        Dim finished As New List(Of ReportFinishedEventArgs)
        AddHandler report.ReportFinished, Sub(s, e) finished.Add(e)

        ' RunReport is called on the test thread, so every ReportFinished call has happened by the
        ' time it returns.
        report.RunReport(False)

        ' The event is raised exactly once, as a failure rather than a cancellation, and its
        ' exception message mentions the HID.
        Dim result As ReportFinishedEventArgs = Assert.Single(finished)
        Assert.False(result.Success)
        Assert.False(result.Cancelled)
        Assert.Contains("-1", result.Exception.Message)
    End Sub

    <SqlFact>
    Public Sub AReportWhoseThreadIsAbortedEndsOnceAsCancelled()
        ' The Manager's Cancel aborts the report's thread; here it is aborted as the report starts.
        Dim report As New cServicesReport(App.Value, Period(FreshMonth()))
        Dim finished As New List(Of ReportFinishedEventArgs)
        ' This handler runs on the report's own thread and aborts that thread as soon as
        ' ReportStarted is raised.
        AddHandler report.ReportStarted, Sub() System.Threading.Thread.CurrentThread.Abort()
        AddHandler report.ReportFinished, Sub(s, e) finished.Add(e)
        ' The report runs through a ParameterizedThreadStart on a new thread, started with True.
        Dim t As New System.Threading.Thread(New System.Threading.ParameterizedThreadStart(AddressOf report.RunReport))
        t.Start(True)
        ' Join returns True only if the thread ended within the minute.
        Assert.True(t.Join(TimeSpan.FromMinutes(1)))

        Dim result As ReportFinishedEventArgs = Assert.Single(finished)
        Assert.False(result.Success)
        Assert.True(result.Cancelled)
    End Sub

    <SqlFact>
    Public Sub AnMITransmissionThatFailsHalfwayLeavesTheEarlierUploadAsItWas()
        Dim month As Date = FreshMonth()
        ' The second upload overwrites the first (answered Yes) and fails on a figure the consumer
        ' outcomes cannot send, after its history row and two detail rows.
        For Each otherTotal As Object In {5, DBNull.Value}
            Dim report As New cMIDataCompilation(App.Value, Period(month))
            For Each name As String In {"Demographics", "CommunityOutcomes", "ConsumerOutcomes"}
                ' Each of the three tables gets one blank row, the least TransmitData is given to
                ' send.
                report.DataSet.Tables(name).Rows.Add(report.DataSet.Tables(name).NewRow())
            Next
            ' Only Other_Total is set: 5 in the first pass and DBNull in the second.
            report.DataSet.Tables("ConsumerOutcomes").Rows(0)("Other_Total") = otherTotal
            Using AnswerMessageBoxes()
                ' TransmitData is called directly, without running the report, and its question is
                ' answered Yes.
                report.TransmitData()
            End Using
        Next

        Dim dc As CDataClientBase = App.Value.DataClient
        ' Exactly one ReportHistory row of type 8 for the month may exist after both passes.
        Dim sent As DataTable = dc.FillTable("SELECT ReportID FROM ReportHistory WHERE ReportTypeID = 8 AND ReportStartDate = " & dc.FormatDate(month, False))
        Dim reportID As Integer = CInt(Assert.Single(sent.Rows.Cast(Of DataRow)())("ReportID"))
        ' That row's ConsumerOutcomes still holds the 5 from the first upload.
        Assert.Equal(5, CInt(dc.ExecuteScalar("SELECT Other_Total FROM ConsumerOutcomes WHERE ReportID = " & reportID)))
    End Sub

    <SqlFact>
    Public Sub P2PSummaryListsADroppedMatchNeitherAsCompletedNorInTheCompletedCount()
        Dim month As Date = FreshMonth()
        Dim partner As cPerson = Seed.Person(Unique("P2p"))
        ' Two matches end in the period: one dropped (OutcomeScore -1, age 91), one completed (age 92).
        For Each match In {Tuple.Create(-1, 91), Tuple.Create(1, 92)}
            ' Both referrals end on the 6th with the same partner. Only OutcomeScore and Age
            ' differ.
            Seed.Referral(Seed.Person(Unique("P2p")), 1, month.AddDays(5), New Dictionary(Of String, Object) From {{"PersonID2", partner.PersonID}, {"OutcomeScore", match.Item1}, {"Age", match.Item2}})
        Next

        Dim report As New cP2PSummaryReport(App.Value, "P2P Summary.docx", Period(month))
        Run(report)

        Dim completed As DataTable = report.dsP2PSummary.Tables("SectionBCompletedMatches")
        ' The dropped match, age 91, must be absent from the completed list, and the completed
        ' one, age 92, present once.
        Assert.Empty(completed.Select("Age = 91"))
        Assert.Single(completed.Select("Age = 92"))
        ' SectionB's Completed count matches the list: 1, not 2.
        Assert.Equal(1, CInt(report.dsP2PSummary.Tables("SectionB").Rows(0)("Completed")))
    End Sub

    <SqlFact>
    Public Sub PeopleReportOutsideCaliforniaDropsTheATColumnsAndKeepsTheDisabilities()
        Dim month As Date = FreshMonth()
        Dim svc As cService = Seed.Service(Unique("Svc"))
        Dim p As cPerson = Seed.Person(Unique("Ppl"))
        Seed.History(p, month.AddDays(1), svc.ServiceID)

        ' The report runs under a TestApp set to Washington instead of the shared App.
        Dim report As New cPeopleReport(New TestApp(Constants.States.Washington), Period(month))
        Run(report)

        Dim detail As DataTable = report.DataSet.Tables("Detail")
        Dim row As IXLRow = RowWith(Workbook(report).Worksheet("Demographics"), CStr(p.PersonID))
        ' Both disability columns remain and show the placeholder text for a consumer without a
        ' disability.
        Assert.Equal("Disability Not Entered", row.Cell(detail.Columns("Disability").Ordinal + 1).GetString())
        Assert.Equal("Disability Not Entered", row.Cell(detail.Columns("RSADisability").Ordinal + 1).GetString())
        ' IsAT and ATGoals are gone, so the columns after them sit two to the left.
        Assert.Equal("1", row.Cell(detail.Columns("TotalContacts").Ordinal - 1).GetString())
    End Sub

    <SqlFact>
    Public Sub QCReportDatesAnAddedDisabilityTodayOnADayFirstMachine()
        Dim p As cPerson = Seed.Person(Unique("Qc"))
        ' DisabilityID is set on the People row directly, with no matching disability record.
        Seed.Execute("UPDATE People SET DisabilityID = 1 WHERE PersonID = @p0", p.PersonID)
        Dim report As New cQCReport(App.Value, Period(FreshMonth()))
        ' The report's thread runs under a German regional format (day first, dots).
        AddHandler report.ReportStarted, Sub() System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("de-DE")

        Using AnswerMessageBoxes()
            Run(report)
        End Using

        Dim added As New cColDisabilities(App.Value.DataClient, False)
        added.CollectByPersonID(p.PersonID)
        ' After the run, the person has exactly one disability record. Its date, with the time
        ' dropped, must be today even under the day-first format.
        Assert.Equal(Date.Today, Assert.Single(added).Date.Date)
    End Sub

    <SqlFact>
    Public Sub SouthDakotaReportsGiveTwoStaffWithTheSameInitialsASheetEach()
        Dim month As Date = FreshMonth()
        Dim svc As cService = Seed.Service(Unique("Svc"), stateCode:=3)
        Dim p As cPerson = Seed.Person(Unique("Sd"))
        Seed.History(p, month.AddDays(1), code:=Constants.HistoryCodes.PersonBecomesConsumer, hours:=0D)
        ' Two new users will share one unique initials string.
        Dim initials As String = Unique("I")
        For Each offset As Integer In {2, 4}
            Dim user As String = Unique("sd")
            ' @p0 fills both UserName and LastName, and each user is inserted as active.
            Seed.Execute("INSERT INTO [Database Users] (UserName, FirstName, LastName, Initials, Active) VALUES (@p0, 'Ada', @p0, @p1, 1)", user, initials)
            Dim h As cConsumerHistory = Seed.History(p, month.AddDays(offset), svc.ServiceID)
            ' Each entry is moved to its own user by HID, so the two entries belong to staff with
            ' the same initials.
            Seed.Execute("UPDATE [Consumer History] SET UserID = (SELECT UserID FROM [Database Users] WHERE UserName = @p0) WHERE HID = @p1", user, h.HID)
        Next

        ' Both South Dakota reports run on the same seeded data.
        For Each report As cReportBase In {New clsSouthDakotaSpecialist(App.Value, Period(month), False), New clsSouthDakotaBilling(App.Value, Period(month), False)}
            Run(report)
            ' Sheets are counted by the initials prefix, which no other user has. Each report is
            ' expected to produce two.
            Assert.Equal(2, Workbook(report).Worksheets.Where(Function(ws) ws.Name.StartsWith(initials)).Count())
        Next
    End Sub

    <SqlFact>
    Public Sub P2PSpreadsheetGivesBackTheConnectionsOfItsWorkLogReads()
        Dim month As Date = FreshMonth()
        ' Training entries (ATOutreachID 2) under the project codes that grant pass 2 reads.
        Dim ids As New Random()
        ' Project codes 7, 11 and 9 get one Work Log training entry each, dated the 8th, 12th and
        ' 10th.
        For Each code In {7, 11, 9}
            ' ProjectIDs are chosen at random from 1000 upward to keep clear of IDs already in the
            ' table.
            Dim projectID As Integer = ids.Next(1000, Integer.MaxValue)
            Seed.Execute("INSERT INTO Projects (ProjectID, ProjectCodeID, ProjectName) VALUES (@p0, @p1, @p2)", projectID, code, Unique("Prj"))
            Seed.Execute("INSERT INTO [Work Log] ([Date], Hours, Attendees, ATOutreachID, ProjectID, UserID) VALUES (@p0, 2, 3, 2, @p1, 1)", month.AddDays(code), projectID)
        Next
        ' This counts established TCP connections whose remote port is StandIn.Port.
        Dim open = Function() System.Net.NetworkInformation.IPGlobalProperties.GetIPGlobalProperties().GetActiveTcpConnections().Count(Function(c) c.RemoteEndPoint.Port = StandIn.Port AndAlso c.State = System.Net.NetworkInformation.TcpState.Established)
        Dim before As Integer = open()

        Run(New cP2PSpreadsheetReport(App.Value, Period(month)))

        ' The count after the run must equal the count before.
        Assert.Equal(before, open())
    End Sub

    <SqlFact>
    Public Sub PeopleReportFlagsAConsumerWithoutABirthDateOrADisability()
        Dim month As Date = FreshMonth()
        Dim svc As cService = Seed.Service(Unique("Svc"))
        Dim p As cPerson = Seed.Person(Unique("Ppl"))
        Seed.History(p, month.AddDays(1), svc.ServiceID)

        Dim report As New cPeopleReport(App.Value, Period(month))
        Run(report)

        ' DBID is matched as quoted text against the person's ID.
        Dim row As DataRow = report.DataSet.Tables("Detail").Select("DBID = '" & p.PersonID & "'").Single()
        ' QCStatus is expected to start with the missing birth date note and also hold the missing
        ' disability note.
        Assert.StartsWith("Missing DOB; ", CStr(row("QCStatus")))
        Assert.Contains("Missing Disability; ", CStr(row("QCStatus")))
    End Sub

    <Fact>
    Public Sub ATableIsExportedToAWorkbookWithItsColumnNamesOnTop()
        ' As the I&R log's Export to Excel hands over its grid.
        Dim dt As New DataTable
        dt.Columns.Add("Caller")
        dt.Columns.Add("Hours", GetType(Decimal))
        dt.Rows.Add("Ada", 0.25D)
        ' The second row has a DBNull in the decimal Hours column.
        dt.Rows.Add("Grace", DBNull.Value)
        ' A unique name in the temp folder keeps runs from colliding.
        Dim file As String = Path.Combine(Path.GetTempPath(), Unique("IRLogSummary") & ".xlsx")

        OfficeAutomation.ExportDataToExcel(dt, file)

        Dim ws As IXLWorksheet = New XLWorkbook(file).Worksheet(1)
        ' Column names fill row 1, and the data starts in row 2.
        Assert.Equal("Caller", ws.Cell(1, 1).GetString())
        Assert.Equal("Hours", ws.Cell(1, 2).GetString())
        Assert.Equal(0.25D, ws.Cell(2, 2).GetValue(Of Decimal)())
        Assert.Equal("Grace", ws.Cell(3, 1).GetString())
        ' The DBNull value is expected as an empty cell, not a zero or a text placeholder.
        Assert.True(ws.Cell(3, 2).IsEmpty())
    End Sub
End Class
