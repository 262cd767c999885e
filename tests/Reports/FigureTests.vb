Imports ClosedXML.Excel

' Figures the reports print: the age a person has at the report date, the band of the NY
' ACCES-VR form that age falls in, a walk-in counted once, people counted under a shared service
' line, referrals still open at the period's end, each case note of the period, a code that has
' no row, the goals of an intake that runs past the period, the people of a ZIP counted under each
' state they live in, and the MI compilation's other total read back from the central database.
Public Class FigureTests

    ''' <summary>
    ''' Builds the same one-month span as the CILR test, from the first of the month to the day
    ''' before the next month starts. Args leaves the county, grant and CARES choices blank.
    ''' </summary>
    Private Shared Function Period(month As Date) As NameValueCollection
        Return Args(month, month.AddMonths(1).AddDays(-1))
    End Function

    <Fact>
    Public Sub APersonBornInALeapYearIsAYearOlderOnTheirBirthday()
        ' For someone born 1 March 2000, the birthday is still a day away on 28 February 2025, so
        ' the age is 24. On 1 March 2025 the birthday has arrived, so the age is 25.
        Assert.Equal(24, ReportingFunctions.PersonsAgebyReportDate(Nothing, New Date(2000, 3, 1), New Date(2025, 2, 28)))
        Assert.Equal(25, ReportingFunctions.PersonsAgebyReportDate(Nothing, New Date(2000, 3, 1), New Date(2025, 3, 1)))
    End Sub

    <SqlFact>
    Public Sub NyAccesPartIICountsANineteenYearOldIn18To22()
        Dim month As Date = FreshMonth()
        Dim svc As cService = Seed.Service(Unique("Svc"), stateCode:=Constants.NYServiceCodes.ILSkills)
        ' The date of birth is the month's first day 19 years back, so the person is 19 on every
        ' day of the period, clear of the band's edges at 18 and 22.
        Dim p As cPerson = Seed.Person(Unique("Ny"), details:=Sub(x) x.DOB = month.AddYears(-19))
        Seed.History(p, month.AddDays(8), svc.ServiceID)

        Dim report As New cVESIDReport(App.Value, "NY ACCES-VR Part 2.docx", Period(month))
        Run(report)

        ' Bookmark strips the template's "SecA2: " label and returns only the typed figure.
        Assert.Equal("0", Bookmark(report, "SecA2"))
        Assert.Equal("1", Bookmark(report, "SecA3"))
    End Sub

    <SqlFact>
    Public Sub NyAccesPartIICountsAWalkInWhoBecomesAConsumerAfterThePeriodOnce()
        Dim month As Date = FreshMonth()
        Dim ir As cService = Seed.Service(Unique("Ir"), stateCode:=Constants.NYServiceCodes.IandR)
        ' The walk-in is an Inactive contact with disability 1, served once under the I&R service
        ' code on the 9th.
        Dim p As cPerson = Seed.Person(Unique("Ny"), Constants.ContactTypes.Inactive, Sub(x) x.DisabilityID = 1)
        Seed.History(p, month.AddDays(8), ir.ServiceID)
        ' The PersonBecomesConsumer entry falls on the 6th of the following month, outside the
        ' period, and carries zero hours. The walk-in total must still count this person once.
        Seed.History(p, month.AddMonths(1).AddDays(5), code:=Constants.HistoryCodes.PersonBecomesConsumer, hours:=0D)

        Dim report As New cVESIDReport(App.Value, "NY ACCES-VR Part 2.docx", Period(month))
        Run(report)

        Assert.Equal("1", Bookmark(report, "SecIIIA2Tot"))
    End Sub

    <SqlFact>
    Public Sub A704ForOneGrantCountsTheGoalsOfAnIntakeThatRunsPastThePeriod()
        Dim month As Date = FreshMonth()
        Dim svc As cService = Seed.Service(Unique("Svc"))
        Dim grant As cGrantCode = Seed.Grant(Unique("G"))
        Dim p As cPerson = Seed.Person(Unique("Goal"))
        Seed.History(p, month.AddDays(3), svc.ServiceID)
        ' Seed.Execute binds its trailing values to @p0, @p1 and so on in order. The intake runs
        ' from two months before to two months after the month, so it encloses the whole period.
        Seed.Execute("INSERT INTO [Intake History] (PersonID, GrantID, StartDate, EndDate) VALUES (@p0, @p1, @p2, @p3)", p.PersonID, grant.GrantID, month.AddMonths(-2), month.AddMonths(2))
        ' The goal starts a month before the period and ends on its 11th day, inside an intake
        ' that is still open.
        Seed.Goal(p, 1, month.AddMonths(-1), month.AddDays(10))

        Dim args As NameValueCollection = Period(month)
        ' Set replaces the blank GrantIDs that Args added, so the 704 is restricted to the one
        ' seeded grant.
        args.Set("GrantIDs", CStr(grant.GrantID))
        Dim report As New c704Report(App.Value, "704 Report.docx", args)
        Run(report)

        Assert.Equal("1", Bookmark(report, "Sub3SecBGSA"))
    End Sub

    <SqlFact>
    Public Sub RsaTitleVIIChapter2CountsPeopleServedUnderBfsServices12And13Together()
        Dim month As Date = FreshMonth()
        Dim grant As Integer = Seed.BfsGrant()
        Dim svc As cService = Seed.Service(Unique("Svc"))
        For Each bfsService In {12, 13}
            Dim h As cConsumerHistory = Seed.History(Seed.Person(Unique("Bfs")), month.AddDays(4), svc.ServiceID, grantID:=grant)
            ' The BFS service code is written straight into the history row just added, giving one
            ' person under service 12 and another under 13.
            Seed.Execute("UPDATE [Consumer History] SET BFSServiceID = @p0 WHERE HID = @p1", bfsService, h.HID)
        Next

        Dim report As New c752Report(App.Value, "RSA Title VII Ch 2.docx", Period(month))
        Run(report)

        ' The expected 2 means that both people are counted on the single shared line.
        Assert.Equal("2", Bookmark(report, "PartIVC10"))
    End Sub

    <SqlFact>
    Public Sub P2PSummaryListsAReferralEndingTheDayAfterThePeriodAsIncomplete()
        Dim month As Date = FreshMonth()
        ' The referral ends on the first day of the next month, one day after the period's last
        ' day. Age 93 only marks the row so it can be found in the table.
        Seed.Referral(Seed.Person(Unique("P2p")), 1, month.AddMonths(1), New Dictionary(Of String, Object) From {{"Age", 93}})

        Dim report As New cP2PSummaryReport(App.Value, "P2P Summary.docx", Period(month))
        Run(report)

        Assert.Single(report.dsP2PSummary.Tables("SectionBIncompleteMatches").Select("Age = 93"))
    End Sub

    <SqlFact>
    Public Sub ConsumerSummaryNotesHoldEveryEntryOfThePeriod()
        Dim month As Date = FreshMonth()
        Dim svc As cService = Seed.Service(Unique("Svc"))
        ' The unique last name keeps other tests' notes out of the row count below.
        Dim last As String = Unique("Note")
        Dim p As cPerson = Seed.Person(last)
        Seed.History(p, month.AddDays(1), svc.ServiceID)
        Seed.History(p, month.AddDays(6), svc.ServiceID)

        Dim report As New cConsumerSummaryReport(App.Value, Period(month), False, False, True, False, False)
        Run(report)

        Dim ws As IXLWorksheet = Workbook(report).Worksheet("Notes")
        ' Column 2 of the Notes sheet holds the name as "last, Ada". Counting matching rows gives
        ' one row per history entry, here the 2nd and the 7th of the month.
        Assert.Equal(2, ws.RowsUsed().Count(Function(r) r.Cell(2).GetString() = last & ", Ada"))
    End Sub

    <SqlFact>
    Public Sub ACountyWithoutACodeRowIsLeftBlank()
        Dim month As Date = FreshMonth()
        ' County 987654 is expected to have no code row.
        Dim parent As cPerson = Seed.Person(Unique("Nsp"), details:=Sub(x) x.CountyID = 987654)
        ' Age 9 marks this parent's referral row so it can be picked out of the sheet.
        Seed.Referral(parent, 18, month.AddDays(3), New Dictionary(Of String, Object) From {{"Age", 9}})

        Dim report As New cP2PNewSupportParent(App.Value, Period(month))
        Run(report)

        ' Single also fails if the age marker matches no row or several rows.
        Dim row = Workbook(report).Worksheet("New Support Parents").RowsUsed().Single(Function(r) r.Cell(3).GetString() = "9")
        Assert.Equal("", row.Cell(1).GetString())
    End Sub

    <SqlFact>
    Public Sub GeographicClientProfileCountsAZipUnderEachStateItsPeopleLiveIn()
        Dim month As Date = FreshMonth()
        Dim svc As cService = Seed.Service(Unique("Svc"))
        Dim zip As String = Unique("Z")
        ' The two people share one unique ZIP but live in states 22 and 23.
        For Each state As Integer In {22, 23}
            Dim p As cPerson = Seed.Person(Unique("Geo"), details:=Sub(x)
                                                                       x.ZipCode = zip
                                                                       x.StateID = state
                                                                   End Sub)
            Seed.History(p, month.AddDays(2), svc.ServiceID)
        Next

        Dim report As New cGeographicClientProfile(App.Value, Period(month))
        Run(report)

        Dim rows = Workbook(report).Worksheet("GeoData").RowsUsed().Where(Function(r) r.Cell(3).GetString() = zip)
        ' Two rows for the same ZIP, one per state, each counting its one person.
        Assert.Equal({"1", "1"}, rows.Select(Function(r) r.Cell(4).GetString()))
    End Sub

    <SqlFact>
    Public Sub MiDataCompilationReadsTheOtherTotalAndTheILSkillsOfTheOutcomesBack()
        Dim month As Date = FreshMonth()
        Dim last As Date = month.AddMonths(1).AddDays(-1)
        Seed.Execute("INSERT INTO [ReportHistory] (ReportStartDate, ReportEndDate) VALUES (@p0, @p1)", month, last)
        Dim dc As fenvibex.DataTools.CDataClient = StandIn.NewClient()
        Dim outcomes As New cMICommunityOutcomes(dc)
        ' The report ID is read back by start date, using the client's own date formatting, so
        ' both outcome rows attach to this period's ReportHistory row.
        outcomes.ReportID = CInt(dc.ExecuteScalar("SELECT ReportID FROM [ReportHistory] WHERE ReportStartDate = " & dc.FormatDate(month, False)))
        ' The neighbouring Transportation_Other (2) and Education_Other (4) values give the
        ' asserts distinct numbers to tell apart from the figures that are checked: 5 and 3.
        outcomes.Transportation_Other = 2
        outcomes.Other_Total = 5
        Assert.True(outcomes.Add())
        Dim consumers As New clsMIConsumerOutcomes(dc)
        consumers.ReportID = outcomes.ReportID
        consumers.Education_IncreasedILSkills = 3
        consumers.Education_Other = 4
        Assert.True(consumers.Add())

        Dim compilation As New cMIDataCompilation(month, last)
        ' The compilation reads through the same client the rows were written with, over the same
        ' first-to-last-day span.
        compilation.FillDSfromSQL(dc, month, last)

        ' Single expects exactly one row for the fresh month, which is the row seeded above.
        Assert.Equal(5, CInt(compilation.DataSet.Tables("CommunityOutcomes").Rows.Cast(Of DataRow)().Single()("Other_Total")))
        Assert.Equal(3, CInt(compilation.DataSet.Tables("ConsumerOutcomes").Rows.Cast(Of DataRow)().Single()("Education_IncreasedILSkills")))
    End Sub
End Class
