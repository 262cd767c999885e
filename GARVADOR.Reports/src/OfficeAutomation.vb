Imports System.Runtime.InteropServices

''' <summary>
''' Late-bound helpers for the Office applications the reports drive: bringing Excel or Word
''' forward, releasing them when a report ends, and exporting a table to a new workbook.
''' </summary>
Public NotInheritable Class OfficeAutomation

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Shows the Office application (Excel or Word) so the user sees the finished report.
    ''' </summary>
    Public Shared Sub BringToFront(ByVal officeApp As Object)
        If officeApp IsNot Nothing Then officeApp.Visible = True
    End Sub

    ''' <summary>
    ''' Releases Excel's objects. When killExcel is True Excel is closed first, so a failed or
    ''' cancelled report leaves no Excel behind; otherwise the workbook stays open for the user.
    ''' </summary>
    Public Shared Sub CleanupExcel(ByRef xlWorkbook As Object, ByRef xlApp As Object, ByRef xlSheet As Object, ByVal killExcel As Boolean)
        If killExcel AndAlso xlApp IsNot Nothing Then xlApp.Quit()
        Release(xlSheet)
        Release(xlWorkbook)
        Release(xlApp)
    End Sub

    ''' <summary>
    ''' Releases Word. When killWord is True Word is closed without saving.
    ''' </summary>
    Public Shared Sub CleanupWord(ByRef wordApp As Object, ByVal killWord As Boolean)
        ' 0 is wdDoNotSaveChanges.
        If killWord AndAlso wordApp IsNot Nothing Then wordApp.Quit(0)
        Release(wordApp)
    End Sub

    ''' <summary>
    ''' Writes the table to a new workbook saved as fileName: one header row of column names,
    ''' then one row for each data row.
    ''' </summary>
    Public Shared Sub ExportDataToExcel(ByVal dt As DataTable, ByVal fileName As String)
        Dim xlApp As Object = CreateObject("Excel.Application")
        Dim xlBook As Object = Nothing
        Try
            xlBook = xlApp.Workbooks.Add()
            Dim sheet As Object = xlApp.ActiveSheet
            For c As Integer = 0 To dt.Columns.Count - 1
                sheet.Cells(1, c + 1) = dt.Columns(c).ColumnName
            Next
            sheet.Rows(1).Font.Bold = True
            For r As Integer = 0 To dt.Rows.Count - 1
                For c As Integer = 0 To dt.Columns.Count - 1
                    If Not IsDBNull(dt.Rows(r)(c)) Then sheet.Cells(r + 2, c + 1) = dt.Rows(r)(c)
                Next
            Next
            xlBook.SaveAs(fileName)
        Finally
            CleanupExcel(xlBook, xlApp, Nothing, True)
        End Try
    End Sub

    Private Shared Sub Release(ByRef o As Object)
        ' Only a COM object has a reference count to release.
        If o IsNot Nothing AndAlso Marshal.IsComObject(o) Then Marshal.ReleaseComObject(o)
        o = Nothing
    End Sub

End Class
