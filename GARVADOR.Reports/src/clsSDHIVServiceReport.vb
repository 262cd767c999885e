' Builds a monthly service-hours spreadsheet report. The constructor reads the start and stop
' dates from the report arguments and creates an empty table with one column per month, from March
' through February. DoReport first runs CalculateServices, which calls FillDataRow once per
' service. Each call queries summed hours month by month and adds one table row tagged with its
' target worksheet row. ExcelDump then opens a copy of the Excel template and writes each table
' row into that worksheet row. The table and the date fields are shared state, so the data must be
' calculated before the dump runs.
Imports GARVADOR.Core
Imports fenvibex.DataTools
Imports Io = System.IO
Imports Sql = System.Data.SqlClient
Imports Word=Xceed.Words.NET
Imports Xceed.Document.NET

''' -----------------------------------------------------------------------------
''' <summary>
''' Report class for the HIV related services spreadsheet.
''' </summary>
''' <remarks>
'''     This class inherits from cReportBase and fills monthly service hours into an Excel template.
''' </remarks>
''' -----------------------------------------------------------------------------
<CLSCompliant(False)> _
Public Class clsSDHIVServiceReport
    Inherits GARVADOR.Reports.cReportBase


    ''' <summary>
    ''' The report range starts inclusively at the start date. The stop date is held one day past
    ''' the requested stop date so it can serve as an exclusive bound, and code that shows the real
    ''' last day subtracts that day again.
    ''' </summary>
    Protected m_dThisStartDate As Date
    Protected m_dThisStopDate As Date
    ''' <summary>
    ''' One-year window that ends at this report's start date, set in the constructor.
    ''' </summary>
    Protected m_dLastStartDate As Date
    Protected m_dLastStopDate As Date
    ''' <summary>
    ''' Holds the SpreadsheetData table, which BuildDataSet creates and FillDataRow fills.
    ''' </summary>
    Protected m_dsData As DataSet
    Protected m_oPeople As cColPerson
    Protected m_iUserID As Integer
    Protected m_iAnonymousID As Integer


    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Specifies if a mailing list is supported by report.
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Overrides ReadOnly Property MailingListSupported() As Boolean
        Get
            Return False
        End Get
    End Property

    Public ReadOnly Property dsData() As DataSet
        Get
            Return m_dsData
        End Get
    End Property

    ''' <summary>
    ''' Creates a report object for the HIV related services spreadsheet.
    ''' </summary>
    ''' <param name="_oApp">An IApplication object for the report to use for various functions.</param>
    ''' <param name="_oReportArgs">The report arguments from the UI controller.</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal _oApp As IApplication, ByRef _oReportArgs As Specialized.NameValueCollection)
        MyBase.New(_oApp, _oReportArgs)

        m_dThisStartDate = CDate(m_oReportArgs.Get("StartDate"))
        'Add to stop date to Get a full month.
        m_dThisStopDate = CDate(m_oReportArgs.Get("StopDate")).AddDays(1)
        m_iUserID = _oApp.User.UserID
        m_iAnonymousID = m_oApp.AnonPersonID

        'Last Data
        m_dLastStopDate = m_dThisStartDate
        ' Example: a start date of March 1 gives a last-year window from March 1 of the prior year
        ' up to that March 1.
        m_dLastStartDate = m_dLastStopDate.AddYears(-1)

        With Me
            .m_oPeople = New cColPerson(_oApp.DataClient, False)
        End With

        m_dsData = New DataSet

        ' The table must exist before CalculateServices adds rows to it.
        Call BuildDataSet()

    End Sub

    ''' <summary>
    ''' Creates the single SpreadsheetData table. The month columns run March to February, in the
    ''' same order ExcelDump writes them, and every value defaults to 0 so months the report does
    ''' not reach stay zero.
    ''' </summary>
    Private Sub BuildDataSet()

        Dim moMainData As New DataTable
        moMainData.TableName = "SpreadsheetData"


        With moMainData.Columns
            .Add("Row", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("ServiceID", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("Mar", Type.GetType("System.Decimal")).DefaultValue = 0
            .Add("Apr", Type.GetType("System.Decimal")).DefaultValue = 0
            .Add("May", Type.GetType("System.Decimal")).DefaultValue = 0
            .Add("Jun", Type.GetType("System.Decimal")).DefaultValue = 0
            .Add("Jul", Type.GetType("System.Decimal")).DefaultValue = 0
            .Add("Aug", Type.GetType("System.Decimal")).DefaultValue = 0
            .Add("Sep", Type.GetType("System.Decimal")).DefaultValue = 0
            .Add("Oct", Type.GetType("System.Decimal")).DefaultValue = 0
            .Add("Nov", Type.GetType("System.Decimal")).DefaultValue = 0
            .Add("Dec", Type.GetType("System.Decimal")).DefaultValue = 0
            .Add("Jan", Type.GetType("System.Decimal")).DefaultValue = 0
            .Add("Feb", Type.GetType("System.Decimal")).DefaultValue = 0
        End With

        m_dsData.Tables.Add(moMainData)
    End Sub

    ''' <summary>
    ''' Adds one row for a service. For each month from March up to the month of the last report
    ''' day, it sums that service's positive hours and stores the result under the month's
    ''' abbreviated name. Each call appends a new row, so calling it twice for the same service
    ''' gives two rows.
    ''' </summary>
    Private Sub FillDataRow(_Row As Integer, _ServiceID As Integer, Optional _Count As Boolean = False)

        Dim row As DataRow

        row = m_dsData.Tables("SpreadsheetData").NewRow()

        row.Item("Row") = _Row
        row.Item("ServiceID") = _ServiceID


        Dim lMonth As Int16 = 3

        ' Jan and Feb map to 13 and 14 so the loop can run past December. A stop date of Feb 28
        ' gives 14 and the loop covers March through the next February, while Dec 31 gives 12 and
        ' leaves Jan and Feb at 0.
        Dim endMonth As Int16 = 0
        'Set to give us past Feb. Feb is the last month of the following year.
        Select Case m_dThisStopDate.AddDays(-1).Month
            Case 1
                endMonth = 13
            Case 2
                endMonth = 14
            Case Else
                endMonth = CType(m_dThisStopDate.AddDays(-1).Month, Int16)
        End Select

        Do While lMonth <= endMonth

            Dim lHours As Decimal = 0

            ' Converts the counter back to a real month number for the name and date. It is
            ' restored to 13 or 14 at the bottom so the loop condition still holds.
            If lMonth = 13 Then lMonth = 1
            If lMonth = 14 Then lMonth = 2

            ' The abbreviated month name must match one of the table's column names, or the
            ' assignment below fails.
            Dim month As String = MonthName(lMonth, True)
            Dim value As String = ""
            Dim year As Int16

            ' Jan and Feb take the year after the start date's year.
            year = m_dThisStartDate.Year
            If lMonth = 1 Or lMonth = 2 Then
                year = year + 1
            End If
            Dim sFirstD As Date = New Date(year, lMonth, 1)
            ' Each query covers the range from the first of the month up to, but not including,
            ' the first of the next month, so each whole month is counted once.
            Dim sNextD As Date = sFirstD.AddMonths(1)

            value = "SELECT Sum(Hours) as H FROM [Consumer History]  "
            value &= "WHERE Hours > 0 And (serviceid = " & _ServiceID & ") AND Date >=" & _
                   m_oApp.DataClient.FormatDate(sFirstD, False) & " AND Date <" & _
                   m_oApp.DataClient.FormatDate(sNextD, False)

            Dim x = m_oApp.DataClient.ExecuteScalar(value)


            ' Sum returns DBNull when no rows match, so that month becomes 0.
            If IsDBNull(x) Then x = 0
            lHours = CType(x, Decimal)

            If lHours > 0 Then
                ' Rounds to the nearest quarter hour: 2.3 hours gives Round(9.2) = 9, so 2.25.
                ' Math.Round uses banker's rounding, so an exact midpoint like 2.125 (8.5
                ' quarters) rounds to 8, giving 2.0.
                lHours = CDec(System.Math.Round(4 * CDbl(lHours)) / 4)
            End If

            ' Unless the row is flagged as a count, the value is stored as quarter-hour units, so
            ' 2.25 hours becomes 9.
            If _Count = False Then
                If lHours > 0 Then
                    lHours = lHours * 4
                End If
            End If

            row.Item(month) = lHours


            If lMonth = 1 Then lMonth = 13
            If lMonth = 2 Then lMonth = 14

            lMonth += 1

        Loop

        m_dsData.Tables("SpreadsheetData").Rows.Add(row)

    End Sub

    ''' <summary>
    ''' Opens a copy of the template in a late-bound Excel instance and writes the date range and
    ''' last month number into the MPR Data sheet. It then copies each table row's twelve month
    ''' values into columns 3 to 14 of the worksheet row stored in its Row field, and leaves Excel
    ''' visible.
    ''' </summary>
    Public Sub ExcelDump()
        Try


            Dim template As String
            Dim nApp As Decimal
            Dim vAppVersion As Object

            ' Get Template
            template = Me.CreateTemplateCopy("SD HIV Related Services.xlsx", , True)


            Me.ExcelApp = CreateObject("Excel.Application")

            Me.ExcelApp.Workbooks.Open(template)
            vAppVersion = AccessInterop.GetAccessVersionNumber(AccessInterop.GetAccessClassName)

            If IsNothing(vAppVersion) OrElse IsDBNull(vAppVersion) Then vAppVersion = 0
            If IsNumeric(vAppVersion) Then nApp = CDec(vAppVersion)


            ' Screen updating is turned off only when the version read through AccessInterop is 14
            ' or higher. A missing or non-numeric version leaves nApp at 0 and skips this.
            If nApp >= 14 Then
                Me.ExcelApp.Screenupdating = False
            End If

            Me.ExcelApp.Sheets("MPR Data").Select()

            Dim nTBYear As String = CStr(m_dThisStartDate) & "-" & CStr(m_dThisStopDate.AddDays(-1))


            'report start and end date
            Me.ExcelApp.ActiveSheet.Cells(4, 11) = m_dThisStartDate.ToString("MM/d/yyyy") & " to " & _
                m_dThisStopDate.AddDays(-1).ToString("MM/d/yyyy")
            ' Month number of the last report day, for example 12 for a report ending Dec 31.
            Me.ExcelApp.ActiveSheet.Cells(7, 10) = m_dThisStopDate.AddDays(-1).Month

            ' Columns 3 to 14 follow the table's March-to-February order.
            For Each dRow As DataRow In m_dsData.Tables("SpreadsheetData").Rows
                Me.ExcelApp.ActiveSheet.Cells(dRow.Item("Row"), 3) = dRow.Item("Mar")
                Me.ExcelApp.ActiveSheet.Cells(dRow.Item("Row"), 4) = dRow.Item("Apr")
                Me.ExcelApp.ActiveSheet.Cells(dRow.Item("Row"), 5) = dRow.Item("May")
                Me.ExcelApp.ActiveSheet.Cells(dRow.Item("Row"), 6) = dRow.Item("Jun")
                Me.ExcelApp.ActiveSheet.Cells(dRow.Item("Row"), 7) = dRow.Item("Jul")
                Me.ExcelApp.ActiveSheet.Cells(dRow.Item("Row"), 8) = dRow.Item("Aug")
                Me.ExcelApp.ActiveSheet.Cells(dRow.Item("Row"), 9) = dRow.Item("Sep")
                Me.ExcelApp.ActiveSheet.Cells(dRow.Item("Row"), 10) = dRow.Item("Oct")
                Me.ExcelApp.ActiveSheet.Cells(dRow.Item("Row"), 11) = dRow.Item("Nov")
                Me.ExcelApp.ActiveSheet.Cells(dRow.Item("Row"), 12) = dRow.Item("Dec")
                Me.ExcelApp.ActiveSheet.Cells(dRow.Item("Row"), 13) = dRow.Item("Jan")
                Me.ExcelApp.ActiveSheet.Cells(dRow.Item("Row"), 14) = dRow.Item("Feb")
            Next

            ' Restores screen updating under the same version check that turned it off.
            If nApp >= 14 Then
                Me.ExcelApp.Screenupdating = True
            End If

            Me.ExcelApp.Visible = True

        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Fills the eight template rows in order, stepping the progress bar once per service. Row 30
    ''' (service 10) is the only one kept as hours rather than quarter-hour units. Returns True when
    ''' every row is filled, and any exception passes to the caller.
    ''' </summary>
    Private Function CalculateServices() As Boolean
        Dim bRtn As Boolean = False

        Try
            RaiseEventStatusBarText("Calculating Individual Services")
            RaiseEventStatusBarInitProgress(8)

            Call FillDataRow(20, 1)
            RaiseEventStatusBarIncreaseProgress()
            Call FillDataRow(21, 9)
            RaiseEventStatusBarIncreaseProgress()
            Call FillDataRow(22, 11)
            RaiseEventStatusBarIncreaseProgress()
            Call FillDataRow(23, 6)
            RaiseEventStatusBarIncreaseProgress()
            Call FillDataRow(24, 4)
            RaiseEventStatusBarIncreaseProgress()
            Call FillDataRow(25, 12)
            RaiseEventStatusBarIncreaseProgress()
            Call FillDataRow(30, 10, True)
            RaiseEventStatusBarIncreaseProgress()
            Call FillDataRow(31, 13)
            RaiseEventStatusBarIncreaseProgress()

            bRtn = True

        Catch ex As Exception
            Throw ex
        End Try

        Return bRtn

    End Function


    ''' <summary>
    ''' Runs the two steps in order. ExcelDump reads the rows CalculateServices added, so swapping
    ''' them would write no service values.
    ''' </summary>
    Protected Overrides Sub DoReport()

        RaiseEventReportStatusMessage("P2P Spreadsheet Report Started")

        RaiseEventReportStatusMessage("Step 1 of 2:  Calculating Data")

        Call CalculateServices()

        RaiseEventReportStatusMessage("Step 2 of 2:  Creating Report")

        ExcelDump()

        RaiseEventReportStatusMessage("Spreadsheet Report Finished")

    End Sub


End Class
