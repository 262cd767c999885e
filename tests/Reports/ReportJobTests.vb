Imports ClosedXML.Excel

' One test per report the Manager offers: the report runs as frmMain runs it (constructor, then
' RunReport on its own thread), through the Excel and Word stand-ins, on rows the test adds in a
' month of its own; its output holds the figures worked out by hand for those rows.
Public Class ReportJobTests

    ''' <summary>
    ''' Passes Args the first and last day of the given month: for a month starting 1 March,
    ''' AddMonths(1) gives 1 April and AddDays(-1) gives 31 March, so the stop date is the month's
    ''' last day.
    ''' </summary>
    Private Shared Function Period(month As Date) As NameValueCollection
        Return Args(month, month.AddMonths(1).AddDays(-1))
    End Function

    <SqlFact>
    Public Sub ServicesReportMarksEachServiceAConsumerGotFromStaff()
        Dim month As Date = FreshMonth()
        ' The service and the person get unique names. The header lookup and row lookup below can
        ' then only hit rows this test seeded, whatever other tests have left in the database.
        Dim svc As cService = Seed.Service(Unique("Svc"))
        Dim last As String = Unique("Svc")
        Dim p As cPerson = Seed.Person(last)
        ' The same person gets the same service twice, on the 4th and the 6th of the month.
        Seed.History(p, month.AddDays(3), svc.ServiceID)
        Seed.History(p, month.AddDays(5), svc.ServiceID)

        ' Unlike Period, this passes the first day of the next month as the stop date. Both
        ' entries lie well inside either span, so the boundary does not touch this test.
        Dim report As New cServicesReport(App.Value, Args(month, month.AddMonths(1)))
        Run(report)

        Dim ws As IXLWorksheet = Workbook(report).Worksheet("Services")
        ' The service's column is found by its name in header row 2, not by a fixed position. The
        ' test still holds however many services are listed before it.
        Dim col As Integer = ws.Row(2).CellsUsed().First(Function(c) c.GetString() = svc.Service).Address.ColumnNumber
        ' The person's own cell only marks the service as given, with an X, whatever the number of
        ' entries.
        Assert.Equal("X", RowWith(ws, last).Cell(col).GetString())
        ' The Total row counts entries, not people. One person with two entries gives 2.
        Assert.Equal("2", RowWith(ws, "Total").Cell(col).GetString())
    End Sub

    <SqlFact>
    Public Sub Report704CountsCarriedOverAndNewConsumers()
        Dim month As Date = FreshMonth()
        Dim svc As cService = Seed.Service(Unique("Svc"))
        Dim carried As cPerson = Seed.Person(Unique("Old"))
        Seed.History(carried, month.AddMonths(-3), svc.ServiceID)
        Seed.History(carried, month.AddDays(2), svc.ServiceID)
        Dim fresh As cPerson = Seed.Person(Unique("New"))
        Seed.History(fresh, month.AddDays(9), svc.ServiceID)

        ' The report takes its Word template name and the month's span.
        Dim report As New c704Report(App.Value, "704 Report.docx", Period(month))
        Run(report)

        ' Expected: SecA1 is 1 for the consumer who also had an entry three months earlier, SecA2
        ' is 1 for the consumer first served in the month, and SecA3 is 2 for both together.
        Assert.Equal("1", Bookmark(report, "SecA1"))
        Assert.Equal("1", Bookmark(report, "SecA2"))
        Assert.Equal("2", Bookmark(report, "SecA3"))
    End Sub

    <SqlFact>
    Public Sub ConsumerSummaryListsEachConsumerWithTheHoursOfThePeriod()
        Dim month As Date = FreshMonth()
        Dim svc As cService = Seed.Service(Unique("Svc"))
        Dim last As String = Unique("Sum")
        Dim p As cPerson = Seed.Person(last)
        ' Hours are added per entry. The 1.5 on the 2nd and the 2 on the 21st fall inside the
        ' period, giving 3.5.
        Seed.History(p, month.AddDays(1), svc.ServiceID, 1.5D)
        Seed.History(p, month.AddDays(20), svc.ServiceID, 2D)
        ' This entry, on the 2nd of the next month, lies outside the period, so its 4 hours must
        ' stay out of the total.
        Seed.History(p, month.AddMonths(1).AddDays(1), svc.ServiceID, 4D)

        ' All five flags are False, so the Demographics sheet covers consumers under all grants.
        Dim report As New cConsumerSummaryReport(App.Value, Period(month), False, False, False, False, False)
        Run(report)

        ' TotalServiceHours is the 24th column of the Demographics sheet.
        Dim ws As IXLWorksheet = Workbook(report).Worksheet("Demographics")
        ' The row is looked up by last name, comma, Ada. The person seeded above is expected to
        ' carry Ada as first name.
        Assert.Equal(3.5D, RowWith(ws, last & ", Ada").Cell(24).GetValue(Of Decimal)())
    End Sub

    <SqlFact>
    Public Sub ConsumerSummaryListsEachConsumersGoalsOfThePeriodForAllGrants()
        Dim month As Date = FreshMonth()
        Dim p As cPerson = Seed.Person(Unique("Goal"))
        ' Goal 1 started two months before and is met on the 11th. Goal 3 starts on the 6th with
        ' no met date. Goal 5 started three months before and ended the month before the period.
        Seed.Goal(p, 1, month.AddMonths(-2), month.AddDays(10))
        Seed.Goal(p, 3, month.AddDays(5))
        Seed.Goal(p, 5, month.AddMonths(-3), month.AddMonths(-1))

        Dim report As New cConsumerSummaryReport(App.Value, Period(month), False, False, False, False, False)
        Run(report)

        ' The goal met in the period and the one in progress, not the one finished before it; Met
        ' is the 5th column of the Consumer Goals sheet.
        Dim rows = Workbook(report).Worksheet("Consumer Goals").RowsUsed().Where(Function(r) r.Cell(1).GetString() = CStr(p.PersonID))
        ' The Met values are sorted before comparing, so the check does not depend on row order.
        ' Exactly two values are expected, so goal 5 must not be listed at all.
        Assert.Equal({"No", "Yes"}, rows.Select(Function(r) r.Cell(5).GetString()).OrderBy(Function(s) s))
    End Sub

    <SqlFact>
    Public Sub GeographicClientProfileCountsPeopleServedByZip()
        Dim month As Date = FreshMonth()
        Dim svc As cService = Seed.Service(Unique("Svc"))
        Dim zip As String = Unique("Z")
        ' Two people in the same unique ZIP each get an entry, on the 2nd and the 3rd of the
        ' month.
        For i As Integer = 1 To 2
            Dim p As cPerson = Seed.Person(Unique("Geo"), details:=Sub(x) x.ZipCode = zip)
            Seed.History(p, month.AddDays(i), svc.ServiceID)
        Next
        ' A third person shares the ZIP but has no entry. A count of 2 rather than 3 shows that
        ' only people served are counted.
        Dim idle As cPerson = Seed.Person(Unique("Geo"), details:=Sub(x) x.ZipCode = zip)

        Dim report As New cGeographicClientProfile(App.Value, Period(month))
        Run(report)

        ' The ZIP is unique, so its row in GeoData can only hold this test's people. Column 4 is
        ' expected to hold 2.
        Dim row As IXLRow = RowWith(Workbook(report).Worksheet("GeoData"), zip)
        Assert.Equal("2", row.Cell(4).GetString())
    End Sub

    <SqlFact>
    Public Sub PeopleReportListsContactsAndHoursOfEachPerson()
        Dim month As Date = FreshMonth()
        Dim svc As cService = Seed.Service(Unique("Svc"))
        Dim last As String = Unique("Ppl")
        Dim p As cPerson = Seed.Person(last)
        Seed.History(p, month.AddDays(1), svc.ServiceID, 0.5D)
        Seed.History(p, month.AddDays(2), svc.ServiceID, 0.75D)

        Dim report As New cPeopleReport(App.Value, Period(month))
        Run(report)

        ' Cell positions come from the Detail table's column ordinals plus one. Sheet columns
        ' start at 1 and ordinals at 0, and the sheet is expected to follow the table's column
        ' order.
        Dim detail As DataTable = report.DataSet.Tables("Detail")
        Dim row As IXLRow = RowWith(Workbook(report).Worksheet("Demographics"), CStr(p.PersonID))
        Assert.Equal("2", row.Cell(detail.Columns("TotalContacts").Ordinal + 1).GetString())
        ' Two contacts, with 0.5 + 0.75 = 1.25 hours, shown as the text "1.25".
        Assert.Equal("1.25", row.Cell(detail.Columns("TotalServiceHours").Ordinal + 1).GetString())
    End Sub

    <SqlFact>
    Public Sub UnduplicatedPeopleServedListsEachActivePersonOnce()
        Dim month As Date = FreshMonth()
        Dim svc As cService = Seed.Service(Unique("Svc"))
        Dim p As cPerson = Seed.Person(Unique("Und"))
        Seed.History(p, month.AddDays(1), svc.ServiceID, 1D)
        Seed.History(p, month.AddDays(2), svc.ServiceID, 2D)

        Dim report As New cUnduplicatedPeopleServed(App.Value, Period(month))
        Run(report)

        ' The first worksheet is taken by index, not by name.
        Dim ws As IXLWorksheet = Workbook(report).Worksheet(1)
        Dim rows = ws.RowsUsed().Where(Function(r) r.Cell(1).GetString() = CStr(p.PersonID)).ToList()
        ' Two entries for one person must still give a single row. Column 7 is expected to hold 2
        ' contacts, and column 8 hold 1 + 2 = 3 hours.
        Assert.Single(rows)
        Assert.Equal("2", rows(0).Cell(7).GetString())
        Assert.Equal("3", rows(0).Cell(8).GetString())
    End Sub

    <SqlFact>
    Public Sub RsaTitleVIIChapter2CountsNewConsumersServedUnderTheBfsGrant()
        Dim month As Date = FreshMonth()
        ' One person is served under the BFS grant. The other person's entry names no grant.
        Dim grant As Integer = Seed.BfsGrant()
        Dim svc As cService = Seed.Service(Unique("Svc"))
        Dim p As cPerson = Seed.Person(Unique("Bfs"))
        Seed.History(p, month.AddDays(4), svc.ServiceID, grantID:=grant)
        Dim other As cPerson = Seed.Person(Unique("Oth"))
        Seed.History(other, month.AddDays(4), svc.ServiceID)

        Dim report As New c752Report(App.Value, "RSA Title VII Ch 2.docx", Period(month))
        Run(report)

        ' Neither person had an entry before the month, so PartIIIA1 is 0. Only the BFS-grant
        ' person counts, so PartIIIA2 and PartIIIA3 are both 1; the person without the grant is
        ' left out.
        Assert.Equal("0", Bookmark(report, "PartIIIA1"))
        Assert.Equal("1", Bookmark(report, "PartIIIA2"))
        Assert.Equal("1", Bookmark(report, "PartIIIA3"))
    End Sub

    <SqlFact>
    Public Sub RsaTitleVIIChapter2DetailListsOnlyBfsConsumers()
        Dim month As Date = FreshMonth()
        Dim grant As Integer = Seed.BfsGrant()
        Dim svc As cService = Seed.Service(Unique("Svc"))
        Dim bfs As String = Unique("Bfs")
        Seed.History(Seed.Person(bfs), month.AddDays(4), svc.ServiceID, 2D, grantID:=grant)
        Dim other As String = Unique("Oth")
        Seed.History(Seed.Person(other), month.AddDays(4), svc.ServiceID)

        ' Only the first flag is True, unlike the other Consumer Summary runs in these tests. The
        ' expected effect is a Demographics sheet narrowed to BFS-grant consumers.
        Dim report As New cConsumerSummaryReport(App.Value, Period(month), True, False, False, False, False)
        Run(report)

        Dim ws As IXLWorksheet = Workbook(report).Worksheet("Demographics")
        ' The BFS consumer's row shows the 2 hours of the single entry, in column 24.
        Assert.Equal(2D, RowWith(ws, bfs & ", Ada").Cell(24).GetValue(Of Decimal)())
        ' No row may carry the other person's name in column 2.
        Assert.DoesNotContain(ws.RowsUsed(), Function(r) r.Cell(2).GetString() = other & ", Ada")
    End Sub

    <SqlFact>
    Public Sub BfsMonthlyReportCountsConsumersByCauseAndImpairment()
        Dim month As Date = FreshMonth()
        Dim grant As Integer = Seed.BfsGrant()
        Dim svc As cService = Seed.Service(Unique("Svc"))
        ' Two Glaucoma consumers and one Cataracts consumer, all three with a Hearing impairment.
        ' The listing should count 2, 1 and 3.
        For Each cause In {Constants.BFSCauses.Glaucoma, Constants.BFSCauses.Glaucoma, Constants.BFSCauses.Cataracts}
            Dim p As cPerson = Seed.Person(Unique("Bfs"))
            Seed.History(p, month.AddDays(3), svc.ServiceID, grantID:=grant)
            Seed.BfsInfo(p, cause, Constants.BFSImpairments.Hearing)
        Next

        Dim report As New cBFSReport(App.Value, Period(month))
        Run(report)

        Dim listing As DataTable = report.DataSet.Tables("Listing")
        ' Select returns the matching rows and (0) takes the first. A name missing from Listing
        ' fails the test with an index error rather than a count mismatch.
        Assert.Equal(2, CInt(listing.Select("Name = 'Glaucoma'")(0)("Count")))
        Assert.Equal(1, CInt(listing.Select("Name = 'Cataracts'")(0)("Count")))
        Assert.Equal(3, CInt(listing.Select("Name = 'Hearing'")(0)("Count")))
    End Sub

    <SqlFact>
    Public Sub HivServiceReportPutsUnitsOfEachServiceUnderItsMonth()
        ' The report year runs from March; its rows are fixed services (row 21 is ServiceID 9,
        ' row 30 ServiceID 10, counted in hours rather than quarter-hour units).
        Dim march As New Date(FreshMonth().Year, 3, 1)
        Dim p As cPerson = Seed.Person(Unique("Hiv"))
        ' Two service 9 entries in April, on the 11th and the 14th, total 1.1 + 0.3 = 1.4 hours.
        Seed.History(p, march.AddMonths(1).AddDays(9), 9, 1.1D)
        Seed.History(p, march.AddMonths(1).AddDays(12), 9, 0.3D)
        ' Service 10's 0.6 hours on 5 March is expected as 0.5 in column 3, March. Both figures
        ' fit rounding to the nearest half hour, with service 10 left in hours.
        Seed.History(p, march.AddDays(4), 10, 0.6D)

        ' The span runs from 1 March to 30 April, so March is column 3 and April column 4.
        Dim report As New clsSDHIVServiceReport(App.Value, Args(march, march.AddMonths(2).AddDays(-1)))
        Run(report)

        Dim ws As IXLWorksheet = Workbook(report).Worksheet("MPR Data")
        ' 1.4 hours round to 1.5, four units an hour: 6 in April (column 4).
        Assert.Equal(6, ws.Cell(21, 4).GetValue(Of Decimal)())
        Assert.Equal(0.5D, ws.Cell(30, 3).GetValue(Of Decimal)())
    End Sub

    <SqlFact>
    Public Sub WorkLogReportListsTheEntriesOfThePeriod()
        Dim month As Date = FreshMonth()
        ' Unique strings are used as the two entries' text, so each can be found in the sheet by
        ' value.
        Dim inside As String = Unique("Met the council ")
        Dim outside As String = Unique("Later ")
        ' 2.5 hours on the 7th falls inside the period. The 1-hour entry on the 2nd of the next
        ' month falls outside.
        Seed.WorkLog(month.AddDays(6), 2.5D, inside)
        Seed.WorkLog(month.AddMonths(1).AddDays(1), 1D, outside)

        Dim report As New cWorkLogReport(App.Value, Period(month), False)
        Run(report)

        Dim ws As IXLWorksheet = Workbook(report).Worksheet("WorkLog")
        Assert.Equal(2.5D, RowWith(ws, inside).Cell(2).GetValue(Of Decimal)())
        ' The outside entry's text must not appear in any used cell of any row.
        Assert.DoesNotContain(ws.RowsUsed(), Function(r) r.CellsUsed().Any(Function(c) c.GetString() = outside))
    End Sub

    <SqlFact>
    Public Sub ParentMatchesListsTheMatchesCompletedInThePeriod()
        Dim month As Date = FreshMonth()
        Dim parent As cPerson = Seed.Person(Unique("Par"))
        Dim other As cPerson = Seed.Person(Unique("Par"))
        ' Both referrals are of type 1, on the 4th and the 5th. Only the first names a second
        ' person through PersonID2, with age 7 and gender 1. The second has age 11 and gender 2.
        Seed.Referral(parent, 1, month.AddDays(3), New Dictionary(Of String, Object) From {{"PersonID2", other.PersonID}, {"Age", 7}, {"Gender", 1}})
        Seed.Referral(parent, 1, month.AddDays(4), New Dictionary(Of String, Object) From {{"Age", 11}, {"Gender", 2}})

        Dim report As New cParentMatches(App.Value, Period(month))
        Run(report)

        ' Rows are picked by the seeded ages in column 3, so other rows in the sheet are ignored.
        ' Exactly one of the two referrals is expected, with its gender text in column 4.
        Dim rows = Workbook(report).Worksheet("Parent Matches").RowsUsed().Where(Function(r) r.Cell(3).GetString() = "7" OrElse r.Cell(3).GetString() = "11").ToList()
        Assert.Single(rows)
        Assert.Equal("Female", rows(0).Cell(4).GetString())
    End Sub

    <SqlFact>
    Public Sub NewSupportParentsListsTrainedParentsOfThePeriod()
        Dim month As Date = FreshMonth()
        Dim parent As cPerson = Seed.Person(Unique("Nsp"))
        Seed.Referral(parent, 18, month.AddDays(3), New Dictionary(Of String, Object) From {{"Age", 9}, {"Gender", 2}})
        ' The second referral carries OutcomeScore -1. That is the value the P2P summary rule test
        ' seeds for a dropped match. Exactly one of the two is expected in the sheet.
        Seed.Referral(Seed.Person(Unique("Nsp")), 18, month.AddDays(5), New Dictionary(Of String, Object) From {{"Age", 10}, {"Gender", 1}, {"OutcomeScore", -1}})

        Dim report As New cP2PNewSupportParent(App.Value, Period(month))
        Run(report)

        Dim rows = Workbook(report).Worksheet("New Support Parents").RowsUsed().Where(Function(r) r.Cell(3).GetString() = "9" OrElse r.Cell(3).GetString() = "10").ToList()
        Assert.Single(rows)
        Assert.Equal("Male", rows(0).Cell(4).GetString())
    End Sub

    <SqlFact>
    Public Sub MichiganQuarterlyReportCountsConsumersPerServiceInTheQuarter()
        ' The report year starts on 1 October; a stop in December is the first quarter.
        Dim october As New Date(FreshMonth().Year, 10, 1)
        ' The service is created with the Skills Training service code, which the quarterly report
        ' groups by.
        Dim skills As cService = Seed.Service(Unique("Skills"), Constants.ISServiceCodes.SkillsTraining)
        For i As Integer = 1 To 2
            ' Two consumers are served on 1 and 2 November, inside the October to December span.
            Seed.History(Seed.Person(Unique("Mi")), october.AddDays(30 + i), skills.ServiceID)
        Next
        ' Only consumers count for a skills service, not I&R contacts.
        Seed.History(Seed.Person(Unique("Mi"), Constants.ContactTypes.IandR), october.AddDays(40), skills.ServiceID)

        Dim report As New clsMichiganQuarterlyReport(App.Value, Args(october, october.AddMonths(3).AddDays(-1)))
        Run(report)

        ' Row 39, column 8 of Sheet1 is expected to hold 2: the two consumers, without the I&R
        ' contact.
        Assert.Equal(2, Workbook(report).Worksheet("Sheet1").Cell(39, 8).GetValue(Of Integer)())
    End Sub

    <SqlFact>
    Public Sub NyAccesDetailExportsOneLinePerServiceGiven()
        Dim month As Date = FreshMonth()
        ' The service carries the NY Housing state code, and the person's gender is set to Female.
        Dim housing As cService = Seed.Service(Unique("Housing"), stateCode:=Constants.NYServiceCodes.Housing)
        Dim p As cPerson = Seed.Person(Unique("Ny"), details:=Sub(x) x.Gender = Constants.Gender.Female)
        Seed.History(p, month.AddDays(8), housing.ServiceID)
        Seed.History(p, month.AddDays(9), housing.ServiceID)

        Dim report As New cNYACCESExport(App.Value, Period(month))
        Run(report)

        ' The export file is read as comma-separated lines. Only lines whose first field is the
        ' person's ID are kept, and the eleventh field (index 10) is expected to hold the gender
        ' text.
        Dim lines = File.ReadAllLines(report.ReportFileName).Select(Function(l) l.Split(","c)).Where(Function(f) f(0) = CStr(p.PersonID)).ToList()
        ' Two entries of the same service give two lines, one per entry, not one per person.
        Assert.Equal(2, lines.Count)
        Assert.All(lines, Sub(f) Assert.Equal("Female", f(10)))
    End Sub

    <SqlFact>
    Public Sub NyAccesPartIICountsConsumersServedByAge()
        Dim month As Date = FreshMonth()
        Dim svc As cService = Seed.Service(Unique("Svc"), stateCode:=Constants.NYServiceCodes.ILSkills)
        ' The birth date lies thirty years before the month starts, so the person is 30 during the
        ' period.
        Dim p As cPerson = Seed.Person(Unique("Ny"), details:=Sub(x) x.DOB = month.AddYears(-30))
        Seed.History(p, month.AddDays(8), svc.ServiceID)

        Dim report As New cVESIDReport(App.Value, "NY ACCES-VR Part 2.docx", Period(month))
        Run(report)

        ' Section A counts by age: 30 is in the 23 to 54 band (SecA4).
        Assert.Equal("1", Bookmark(report, "SecA4"))
        ' The single consumer is also the whole Section A total.
        Assert.Equal("1", Bookmark(report, "SecATotal"))
    End Sub

    <SqlFact>
    Public Sub P2PFormIVCountsPeopleServedUnderEachGrant()
        Dim month As Date = FreshMonth()
        ' P2P individual services are ServiceIDs 2, 6, 19 and 21 under grant 1; grant 2 (MSC)
        ' counts service 2 only.
        Dim a As cPerson = Seed.Person(Unique("P2p"))
        ' Person a gets service 2 twice under grant 1 but is counted once. With the service 19
        ' person that makes 2 for P2P. The grant 2 person on service 2 gives MSC 1.
        Seed.History(a, month.AddDays(1), 2, grantID:=1)
        Seed.History(a, month.AddDays(2), 2, grantID:=1)
        Seed.History(Seed.Person(Unique("P2p")), month.AddDays(3), 19, grantID:=1)
        Seed.History(Seed.Person(Unique("P2p")), month.AddDays(4), 2, grantID:=2)

        Dim report As New cP2PFormIVReport(App.Value, "P2P Form IV.docx", Period(month))
        Run(report)

        Assert.Equal("2", Bookmark(report, "IRPeopleP2P"))
        Assert.Equal("1", Bookmark(report, "IRPeopleMSC"))
    End Sub

    <SqlFact>
    Public Sub SouthDakotaBillingBillsEachStaffMembersServicesToConsumers()
        Dim month As Date = FreshMonth()
        Dim svc As cService = Seed.Service(Unique("Svc"), stateCode:=3)
        Dim p As cPerson = Seed.Person(Unique("Sd"))
        ' The person becomes a consumer on the 10th; this history entry carries no hours.
        Seed.History(p, month.AddDays(9), code:=Constants.HistoryCodes.PersonBecomesConsumer, hours:=0D)
        ' Before the person became a consumer only state service 3 bills, a quarter hour at most.
        Seed.History(p, month.AddDays(4), svc.ServiceID, 1.5D)
        ' This 2-hour entry on the 12th comes after the person became a consumer, so it bills in
        ' full.
        Seed.History(p, month.AddDays(11), svc.ServiceID, 2D)

        Dim report As New clsSouthDakotaBilling(App.Value, Period(month), False)
        Run(report)

        ' User 1's sheet is named by the initials SA.
        Dim billed = Workbook(report).Worksheet("SA").RowsUsed().Where(Function(r) r.Cell(2).GetString() = CStr(p.PersonID)).Select(Function(r) r.Cell(5).GetValue(Of Decimal)()).ToList()
        ' Amounts are read from column 5 in sheet order. The entry on the 5th, cut to 0.25, is
        ' expected before the one on the 12th at 2.
        Assert.Equal({0.25D, 2D}, billed)
    End Sub

    <SqlFact>
    Public Sub SouthDakotaSpecialistListsEachStaffMembersServices()
        Dim month As Date = FreshMonth()
        ' The service has state code 1, and the person becomes a consumer on the 2nd. The 1.5-hour
        ' entry on the 5th should be listed once, in full.
        Dim svc As cService = Seed.Service(Unique("Svc"), stateCode:=1)
        Dim p As cPerson = Seed.Person(Unique("Sd"))
        Seed.History(p, month.AddDays(1), code:=Constants.HistoryCodes.PersonBecomesConsumer, hours:=0D)
        Seed.History(p, month.AddDays(4), svc.ServiceID, 1.5D)

        Dim report As New clsSouthDakotaSpecialist(App.Value, Period(month), False)
        Run(report)

        Dim rows = Workbook(report).Worksheet("SA").RowsUsed().Where(Function(r) r.Cell(2).GetString() = CStr(p.PersonID)).ToList()
        Assert.Single(rows)
        Assert.Equal(1.5D, rows(0).Cell(5).GetValue(Of Decimal)())
    End Sub

    <SqlFact>
    Public Sub P2PSpreadsheetPutsPeopleAndUnitsOfEachGrantInItsRow()
        Dim month As Date = FreshMonth()
        Dim a As cPerson = Seed.Person(Unique("P2p"))
        ' Under grant 1, person a gets 1 hour of service 2 and 0.5 of service 6, giving 1.5 hours
        ' and one person. Under grant 2, another person gets service 2.
        Seed.History(a, month.AddDays(1), 2, 1D, grantID:=1)
        Seed.History(a, month.AddDays(2), 6, 0.5D, grantID:=1)
        Seed.History(Seed.Person(Unique("P2p")), month.AddDays(3), 2, 1D, grantID:=2)

        Dim report As New cP2PSpreadsheetReport(App.Value, Period(month))
        Run(report)

        ' Row 9 is the P2P grant, row 10 MSC; column 2 units (hours), column 3 people.
        Dim ws As IXLWorksheet = Workbook(report).Worksheet("Data")
        Assert.Equal(1.5D, ws.Cell(9, 2).GetValue(Of Decimal)())
        Assert.Equal(1, ws.Cell(9, 3).GetValue(Of Integer)())
        Assert.Equal(1, ws.Cell(10, 3).GetValue(Of Integer)())
    End Sub

    <SqlFact>
    Public Sub P2PSummaryGroupsContactsAndTimeByServiceUnderEachGrant()
        Dim month As Date = FreshMonth()
        Dim svc As cService = Seed.Service(Unique("Svc"))
        Dim p As cPerson = Seed.Person(Unique("P2p"))
        Seed.History(p, month.AddDays(1), svc.ServiceID, 1D, grantID:=1)
        Seed.History(p, month.AddDays(2), svc.ServiceID, 0.5D, grantID:=1)

        Dim report As New cP2PSummaryReport(App.Value, "P2P Summary.docx", Period(month))
        Run(report)

        ' The service's name is built into the filter. Single throws unless exactly one
        ' SectionA1P2P row has that Topic, which the unique name ensures.
        Dim row As DataRow = report.dsP2PSummary.Tables("SectionA1P2P").Select("Topic = '" & svc.Service & "'").Single()
        ' Two contacts, with 1 + 0.5 = 1.5 hours of time.
        Assert.Equal(2, CInt(row("Contacts")))
        Assert.Equal(1.5D, CDec(row("Time")))
    End Sub

    <SqlFact>
    Public Sub IandRRecordIsExportedToWord()
        Dim p As cPerson = Seed.Person(Unique("Ir"), Constants.ContactTypes.IandR)
        ' A new I&R record is built through cServiceReferral. Add must report success before its
        ' HID is passed to the report.
        Dim ir As New cServiceReferral(App.Value.DataClient, False, 1)
        ir.PersonID = p.PersonID
        ir.ServiceID = 1
        ir.RequestDate = Date.Now
        ir.Hours = 0.25D
        ir.Notes = "asked about ramps"
        Assert.True(ir.Add())

        Dim args As New NameValueCollection
        ' The report picks its single record by the HID argument alone.
        args.Add("HID", CStr(ir.HID))
        Dim report As New IandR(App.Value, args)
        Run(report)

        Assert.Equal("asked about ramps", Bookmark(report, "Notes"))
        ' The Notes text and the hours, as "0.25", are expected in their Word bookmarks.
        Assert.Equal("0.25", Bookmark(report, "Hours"))
    End Sub

    <SqlFact>
    Public Sub QCReportRepairsAPersonWithoutAContactTypeAndDropsHistoryWithoutAPerson()
        Dim p As cPerson = Seed.Person(Unique("Qc"))
        ' ContactID is cleared with direct SQL, so the person is left in a state the classes would
        ' not produce.
        Seed.Execute("UPDATE People SET ContactID = NULL WHERE PersonID = @p0", p.PersonID)
        Dim orphan As String = Unique("Orphan")
        ' A history row with no person is inserted, marked by a unique note.
        Seed.Execute("INSERT INTO [Consumer History] (PersonID, Notes, Date) VALUES (NULL, @p0, @p1)", orphan, Date.Now)

        ' The QC report raises message boxes. AnswerMessageBoxes answers them until the Using
        ' block ends.
        Using AnswerMessageBoxes()
            Run(New cQCReport(App.Value, Period(FreshMonth())))
        End Using

        ' The person is reloaded from the database, so the check sees what the report wrote, not
        ' the object from before.
        Dim again As New cPerson(App.Value.DataClient, False)
        again.Load(p.PersonID)
        Assert.Equal(CInt(Constants.ContactTypes.IandR), again.ContactID)
        ' This counts every history row with no person, not only the orphan inserted above, so any
        ' such row left anywhere fails the test.
        Dim left As Object = App.Value.DataClient.ExecuteScalar("SELECT COUNT(*) FROM [Consumer History] WHERE PersonID IS NULL")
        Assert.Equal(0, CInt(left))
    End Sub

    <SqlFact>
    Public Sub ScheduledConsumerSummarySavesBesideTheDatabase()
        ' The /reports switch: the arguments modMain builds, the report saved in the Reports
        ' folder beside the database, Excel left hidden.
        Dim month As Date = FreshMonth()
        Dim svc As cService = Seed.Service(Unique("Svc"))
        Dim last As String = Unique("Sched")
        Seed.History(Seed.Person(last), month.AddDays(1), svc.ServiceID, 2D)
        ' The Reports folder sits beside the Access database file. It is created if missing, since
        ' the report only saves into it.
        Dim folder As String = Path.Combine(Path.GetDirectoryName(App.Value.AccessPath), "Reports")
        Directory.CreateDirectory(folder)
        Dim saved As String = Path.Combine(folder, "Consumer Summary.xls")
        ' An earlier file is deleted first, so the read below can only find this run's output.
        If File.Exists(saved) Then File.Delete(saved)
        Dim args As New NameValueCollection
        ' The keys match those modMain builds. A CountyID and GrantID of 0 are passed as text.
        args.Add("StartDate", CStr(month))
        args.Add("StopDate", CStr(month.AddMonths(1).AddDays(-1)))
        args.Add("CountyID", "0")
        args.Add("GrantID", "0")

        ' The last flag, True, is the one that sends the output to the Reports folder.
        Run(New cConsumerSummaryReport(App.Value, args, False, False, False, False, True))

        ' The saved bytes are loaded into memory and the Demographics sheet is opened from there.
        Dim ws As IXLWorksheet = New XLWorkbook(New MemoryStream(File.ReadAllBytes(saved))).Worksheet("Demographics")
        Assert.Equal(2D, RowWith(ws, last & ", Ada").Cell(24).GetValue(Of Decimal)())
    End Sub

    <SqlFact>
    Public Sub MIDataCompilationCountsDemographicsAndSendsThemToTheCentralDatabase()
        Dim month As Date = FreshMonth()
        Dim svc As cService = Seed.Service(Unique("Svc"))
        ' A female consumer of the default contact type.
        Seed.History(Seed.Person(Unique("Mi"), details:=Sub(x) x.Gender = Constants.Gender.Female), month.AddDays(2), svc.ServiceID)
        ' A male I&R contact, passed the I&R contact type explicitly.
        Seed.History(Seed.Person(Unique("Mi"), Constants.ContactTypes.IandR, Sub(x) x.Gender = Constants.Gender.Male), month.AddDays(3), svc.ServiceID)

        Dim report As New cMIDataCompilation(App.Value, Period(month))
        ' The report asks whether to send its figures; the answer is Yes.
        Using AnswerMessageBoxes()
            Run(report)
        End Using

        Dim demo As DataRow = report.DataSet.Tables("Demographics").Rows(0)
        ' Expected: one consumer of individual services, one other consumer (the I&R contact) and
        ' one female.
        Assert.Equal(1, CInt(demo("PartConsumers_IndividualServices")))
        Assert.Equal(1, CInt(demo("PartConsumers_OtherConsumers")))
        Assert.Equal(1, CInt(demo("Gender_Female")))
        ' Sending should leave exactly one ReportHistory row of type 8 for the month's start, with
        ' the date literal formatted through FormatDate.
        Dim sent As Object = App.Value.DataClient.ExecuteScalar("SELECT COUNT(*) FROM ReportHistory WHERE ReportTypeID = 8 AND ReportStartDate = " & App.Value.DataClient.FormatDate(month, False))
        Assert.Equal(1, CInt(sent))
    End Sub
End Class
