Imports ClosedXML.Excel

' One test per report the Manager offers: the report runs as frmMain runs it, through the Excel
' and Word stand-ins, on rows the test adds; its output holds the figures worked out by hand.
Public Class ReportJobTests

    Private Shared Function Workbook(report As cReportBase) As XLWorkbook
        Using fs As New FileStream(report.ReportFileName, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
            Dim ms As New MemoryStream()
            fs.CopyTo(ms)
            ms.Position = 0
            Return New XLWorkbook(ms)
        End Using
    End Function

    <SqlFact>
    Public Sub ServicesReportMarksEachServiceAConsumerGotFromStaff()
        Dim month As Date = FreshMonth()
        Dim svc As cService = Seed.Service(Guid.NewGuid().ToString("N").Substring(0, 8))
        Dim last As String = "Svc" & Guid.NewGuid().ToString("N").Substring(0, 8)
        Dim p As cPerson = Seed.Person(last)
        Seed.History(p, month.AddDays(3), svc.ServiceID)
        Seed.History(p, month.AddDays(5), svc.ServiceID)

        Dim report As New cServicesReport(App.Value, Args(month, month.AddMonths(1).AddDays(-1)))
        Run(report)

        Dim ws As IXLWorksheet = Workbook(report).Worksheet("Services")
        Dim col As Integer = ws.Row(2).CellsUsed().First(Function(c) c.GetString() = svc.Service).Address.ColumnNumber
        Dim row As IXLRow = ws.RowsUsed().First(Function(r) r.Cell(2).GetString() = last)
        Assert.Equal("X", row.Cell(col).GetString())
        Dim total As IXLRow = ws.RowsUsed().First(Function(r) r.Cell(1).GetString() = "Total")
        Assert.Equal("2", total.Cell(col).GetString())
    End Sub
End Class
