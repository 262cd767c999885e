Imports ClosedXML.Excel

' The California CILR report; it builds once Core holds Constants.StateDisabilityCodes.
Public Class CILRTests

    <SqlFact>
    Public Sub CILRReportCountsNewConsumersByGender()
        ' FreshMonth picks a random month centuries wide of today, so other tests' rows are
        ' unlikely to fall in it; the three people seeded below are then the consumers the report
        ' finds.
        Dim month As Date = FreshMonth()
        Dim svc As cService = Seed.Service(Unique("Svc"))
        Seed.History(Seed.Person(Unique("Ca"), details:=Sub(x) x.Gender = Constants.Gender.Female), month.AddDays(2), svc.ServiceID)
        Seed.History(Seed.Person(Unique("Ca"), details:=Sub(x) x.Gender = Constants.Gender.Female), month.AddDays(3), svc.ServiceID)
        Seed.History(Seed.Person(Unique("Ca"), details:=Sub(x) x.Gender = Constants.Gender.Male), month.AddDays(4), svc.ServiceID)

        ' The period spans the whole month: for 1 March, AddMonths(1) gives 1 April and
        ' AddDays(-1) gives 31 March.
        Dim report As New cCILRReport(App.Value, Args(month, month.AddMonths(1).AddDays(-1)))
        Run(report)

        Dim book As XLWorkbook = Workbook(report)
        ' Row 9 of each sheet holds the figures of the period.
        Assert.Equal(3, book.Worksheet("Consumers Served").Cell(9, 4).GetValue(Of Integer)())
        ' The Gender sheet puts females in column 2 and males in column 3, matching the two women
        ' and one man seeded above.
        Assert.Equal(2, book.Worksheet("Gender").Cell(9, 2).GetValue(Of Integer)())
        Assert.Equal(1, book.Worksheet("Gender").Cell(9, 3).GetValue(Of Integer)())
    End Sub
End Class
