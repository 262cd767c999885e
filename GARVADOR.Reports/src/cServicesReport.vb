' Builds an Excel services report with one row per distinct user and consumer pair found in the
' date range and one column per service, with an "X" where the pair has any service record and a
' bottom Total row. The constructor reads the date bounds from the report arguments. DoReport
' fetches the service records and the full service list, copies a template workbook, and writes
' the service headers. It then fills the grid and the totals, formats the sheet and shows Excel. A
' ServiceID-to-column hashtable links the header pass to the grid and total passes.
Imports GARVADOR.Core
Imports System.Data.SqlClient
Imports System.Data
Imports fenvibex.DataTools

<System.CLSCompliant(false)> _
Public Class cServicesReport
    Inherits cReportBase

    ''' <summary>
    ''' Set once in the constructor and passed to GetServices as the bounds of the report period.
    ''' </summary>
    Protected m_dThisStartDate As Date
    Protected m_dThisStopDate As Date

    Public Overrides ReadOnly Property MailingListSupported() As Boolean
        Get
            Return False
        End Get
    End Property

    Public Sub New(ByVal _oApp As IApplication, ByVal _oReportArgs As Specialized.NameValueCollection)
        MyBase.New(_oApp, _oReportArgs)
        ' Get returns a string that is implicitly converted to Date, so each argument must hold
        ' date text that can be converted.
        m_dThisStartDate = m_oReportArgs.Get("StartDate")
        m_dThisStopDate = m_oReportArgs.Get("StopDate")
    End Sub

    ''' <summary>
    ''' Create the report and display it
    ''' </summary>
    Protected Overrides Sub DoReport()

        'Add steps in the progress bar
        Call RaiseEventStatusBarInitProgress(0)
        Call RaiseEventReportStatusMessage("Services Report Started")

        'STEP 1: Get all the services provided
        Call RaiseEventReportStatusMessage("Step 1 of 3:  Retrieving Consumer Service Data")
        Call RaiseEventStatusBarText("Retrieving Consumer Service Data")
        Dim dtData As DataTable = ReportingFunctions.GetServices(m_oApp.DataClient, m_dThisStartDate, m_dThisStopDate, 0)
        ' Columns come from every service, so a service with no records in the period still gets a
        ' header and a zero total.
        Dim colServices As New cColServices(m_oApp.DataClient)
        colServices.CollectAll()

        Call RaiseEventReportStatusMessage("Step 2 of 3:  Creating Services Report File")
        Call RaiseEventStatusBarText("Creating Services Report File")

        'Add steps in progress bar for services
        Call RaiseEventStatusBarInitProgress(colServices.Count)

        ' Excel is driven late-bound through COM, so none of the member calls below are checked at
        ' compile time.
        ExcelApp = CreateObject("Excel.Application")
        Dim strFileName As String, intRow As Integer, intColumn As Integer, hlKeyValuePair As Hashtable
        strFileName = CreateTemplateCopy("Services.xls", Nothing, True)

        'Open Excel
        ExcelApp.Workbooks.Open(strFileName)

        ExcelApp.Sheets("Services").Select()

        ' Row 2 holds the headers, columns 1 to 3 hold the user and consumer names, and services
        ' start at column 4.
        intRow = 2
        intColumn = 4
        hlKeyValuePair = New Hashtable

        For Each oService As cService In colServices
            ExcelApp.ActiveSheet.Cells(intRow, intColumn) = oService.Service
            ' Hashtable.Add throws on a repeated key, so each ServiceID in the collection must be
            ' unique.
            hlKeyValuePair.Add(oService.ServiceID, intColumn)
            intColumn += 1

            Call RaiseEventStatusBarIncreaseProgress()
        Next

        ' Each distinct combination of these six columns becomes one output row, however many
        ' service records it has.
        Dim dtDistinct As DataTable = CDataClientBase.SelectDTDistinct(dtData, "UserLast", "UserFirst", "UserID", "ConsumerLast", "ConsumerFirst", "PersonID")

        Call RaiseEventReportStatusMessage("Step 3 of 3:  Compiling Services Report Data")
        Call RaiseEventStatusBarText("Compiling Services Report Data")

        'Add steps in progress bar for each group
        Call RaiseEventStatusBarInitProgress(dtDistinct.Rows.Count)

        Dim hlTotals As New Hashtable
        Dim dv As DataView = dtDistinct.DefaultView
        dv.Sort = "UserLast, UserFirst, ConsumerLast, ConsumerFirst"
        Dim i As Integer
        ' Data rows start under the header, so with 5 pairs they fill rows 3 to 7.
        intRow = 3

        For i = 0 To dv.Count - 1
            Dim dr As DataRowView = dv(i)
            ExcelApp.ActiveSheet.Cells(intRow, 1) = dr.Item("UserLast") & ", " & dr.Item("UserFirst")
            ExcelApp.ActiveSheet.Cells(intRow, 2) = dr.Item("ConsumerLast")
            ExcelApp.ActiveSheet.Cells(intRow, 3) = dr.Item("ConsumerFirst")

            For Each oService As cService In colServices
                If hlKeyValuePair.Contains(oService.ServiceID) Then
                    intColumn = CType(hlKeyValuePair.Item(oService.ServiceID), Integer)

                    ' Counts the records matching this pair and service. For example, two visits
                    ' of one service give 2, and the cell still shows only "X".
                    Dim retVal As Object = dtData.Compute("Count(PersonID)", "UserID = " & dr.Item("UserID") & " and PersonID = " & dr.Item("PersonID") & " and ServiceID = " & oService.ServiceID)
                    Dim intCount As Integer = 0
                    If Not IsDBNull(retVal) Then intCount = Convert.ToInt32(retVal)

                    ' Totals add the record counts rather than the marks. Pairs with 2 and 1
                    ' records both show "X", but the total is 3.
                    If hlTotals.Contains(oService.ServiceID) Then
                        hlTotals(oService.ServiceID) = Convert.ToInt32(hlTotals(oService.ServiceID)) + intCount
                    Else
                        hlTotals.Add(oService.ServiceID, intCount)
                    End If

                    ExcelApp.ActiveSheet.Cells(intRow, intColumn) = IIf(intCount > 0, "X", "")
                End If
            Next

            intRow += 1

            Call RaiseEventStatusBarIncreaseProgress()
        Next

        ' After the loop intRow is one past the last data row, which is row 8 in the 5-pair
        ' example.
        ExcelApp.ActiveSheet.Cells(intRow, 1) = "Total"

        For Each oService As cService In colServices
            If hlKeyValuePair.Contains(oService.ServiceID) Then
                intColumn = CType(hlKeyValuePair.Item(oService.ServiceID), Integer)

                ' Service columns are kept narrow because they hold only "X" or a total, and their
                ' long names wrap in row 2.
                ExcelApp.ActiveSheet.Columns(intColumn).ColumnWidth = 4.0F
                ExcelApp.ActiveSheet.Columns(intColumn).HorizontalAlignment = -4108

                Dim intCount As Integer = 0
                If hlTotals.Contains(oService.ServiceID) Then intCount = CInt(hlTotals(oService.ServiceID))

                ExcelApp.ActiveSheet.Cells(intRow, intColumn) = intCount.ToString
            End If
        Next

        dtDistinct.Dispose()
        dtData.Dispose()

        ExcelApp.ActiveSheet.Rows(2).WrapText = True

        ExcelApp.ActiveSheet.Rows(intRow).Font.Bold = True

        Dim xlCells As Object = ExcelApp.ActiveSheet.Range("A2", )
        ' With intRow 8 this resizes to 6 rows, which are rows 2 to 7. That covers the header and
        ' data rows, and the width is the three name columns plus one per service.
        xlCells = xlCells.Resize(intRow - 2, hlKeyValuePair.Count + 3)
        AddBorderToCellRange(xlCells)

        xlCells = ExcelApp.ActiveSheet.Range("A2", )
        xlCells = xlCells.Resize(1, hlKeyValuePair.Count + 3)

        ' Shades only the header row.
        xlCells.Interior.ColorIndex = 15

        xlCells = ExcelApp.ActiveSheet.Range("B1", )
        ' Merges row 1 from column B through the last service column, which is n+2 columns wide
        ' for n services.
        xlCells = xlCells.Resize(1, hlKeyValuePair.Count + 2)

        xlCells.MergeCells = True

        ' The three name columns are fitted to their text after all rows are written.
        ExcelApp.ActiveSheet.Columns("A:A").EntireColumn.AutoFit()
        ExcelApp.ActiveSheet.Columns("A:A").HorizontalAlignment = -4131

        ExcelApp.ActiveSheet.Columns("B:B").EntireColumn.AutoFit()
        ExcelApp.ActiveSheet.Columns("B:B").HorizontalAlignment = -4131

        ExcelApp.ActiveSheet.Columns("C:C").EntireColumn.AutoFit()
        ExcelApp.ActiveSheet.Columns("C:C").HorizontalAlignment = -4131

        'Hide the status bar progress bar
        RaiseEventStatusBarInitProgress(0)

        Call RaiseEventReportStatusMessage("Services Report Finished")

        'Open it for the user
        ExcelApp.Visible = True

    End Sub

    ''' <summary>
    ''' Gives border indices 7 to 12 of the range one line style, weight and color, and indices 5
    ''' and 6 a separate line style. It changes formatting only.
    ''' </summary>
    Private Sub AddBorderToCellRange(ByRef cellRange As Object)
        With cellRange
            .Borders(5).LineStyle = -4142
            .Borders(6).LineStyle = -4142
            With .Borders(7)
                .LineStyle = 1
                .Weight = 2
                .ColorIndex = -4105
            End With
            With .Borders(8)
                .LineStyle = 1
                .Weight = 2
                .ColorIndex = -4105
            End With
            With .Borders(9)
                .LineStyle = 1
                .Weight = 2
                .ColorIndex = -4105
            End With
            With .Borders(10)
                .LineStyle = 1
                .Weight = 2
                .ColorIndex = -4105
            End With
            With .Borders(11)
                .LineStyle = 1
                .Weight = 2
                .ColorIndex = -4105
            End With
            With .Borders(12)
                .LineStyle = 1
                .Weight = 2
                .ColorIndex = -4105
            End With
        End With

    End Sub

End Class
