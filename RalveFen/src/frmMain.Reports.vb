' Builds and starts the report the user picked on the main form. RunReport maps the report enum to
' a report object, gets its arguments from ReportArgs and, for reports written to Word, first asks
' GetWordDocPath for a save location. It then attaches the form's progress and status handlers and
' runs the report's RunReport on a new background thread kept in the form field thdReport. The
' form is disabled at the start, and each exit before the thread starts turns it back on.
Imports System.Runtime.InteropServices
Imports System.IO.Path
Imports GARVADOR.Core.AppSettings
Imports System.Linq
Imports System.Threading
Imports GARVADOR.Reports
Imports WinFormControls
Imports System.Data.SqlClient
Imports GARVADOR.DB

Partial Public Class frmMain
    Inherits GARVADOR.WindowsForms.GARVADORForm

#Region " Windows Form Designer generated code "

#End Region

    ''' <summary>
    ''' Runs a selected report.
    ''' </summary>
    ''' <param name="report">The selected report type.</param>
    ''' <remarks>Pass in a report run object specific to the report type chosen.</remarks>
    Private Sub RunReport(ByVal report As ReportConstants.Reports)

        ' Any exception, including one for an unsupported report, lands in the Catch, which goes
        ' to DoException and re-enables the form.
        Try
            ' The controls stay disabled from here; every early Exit Sub below first calls
            ' enableForm(True, False) so the form is not left locked.
            enableForm(False, False)

            ' A SelectedIndex of 0 counts as no letter, just like -1, which matches ReportArgs
            ' adding LetterID only for indexes above 0.
            If chkLettersQue.Visible AndAlso chkLettersQue.Checked _
                AndAlso acLetters.SelectedIndex < 1 Then
                MessageBox.Show("You must select a letter to continue," & ControlChars.CrLf & _
                                  "otherwise uncheck the include in Mailing Queue checkbox.", _
                                  "Please Select Letter", _
                                  MessageBoxButtons.OK, _
                                  MessageBoxIcon.Information)

                enableForm(True, False)

                acLetters.Focus()

                Exit Sub
            End If

            ' Only the Word-based reports fill this path; the others build their output without a
            ' file chosen here.
            Dim sReportPath As String = ""
            Dim oReport As cReportBase = Nothing

            Select Case report
                Case ReportConstants.Reports.CILR
                    oReport = New cCILRReport(GarvadorApp, ReportArgs)
                Case ReportConstants.Reports.ConsumerSummary
                    oReport = New cConsumerSummaryReport(Me.GarvadorApp, ReportArgs, False, Me.chkAnonResults.Checked, Me.chkIncludeNotes.Checked, False, False)
                Case ReportConstants.Reports.RSA704
                    ' An empty string from GetWordDocPath means the save dialog was cancelled, so
                    ' the run stops before any report object is made.
                    sReportPath = GetWordDocPath("704 Report.docx")

                    If sReportPath.Length = 0 Then
                        enableForm(True, False)

                        Exit Sub
                    End If

                    oReport = New c704Report(GarvadorApp, sReportPath, ReportArgs)
                Case ReportConstants.Reports.Services
                    oReport = New cServicesReport(GarvadorApp, ReportArgs)
                Case ReportConstants.Reports.BFSReport
                    oReport = New cBFSReport(GarvadorApp, ReportArgs)
                Case ReportConstants.Reports.BFSMonthlyReport
                    oReport = New cBFSReport(GarvadorApp, ReportArgs)
                Case ReportConstants.Reports.NYVESIDPartII
                    sReportPath = GetWordDocPath("NY ACCES-VR Part 2.docx")

                    If sReportPath.Length = 0 Then
                        enableForm(True, False)

                        Exit Sub
                    End If

                    oReport = New cVESIDReport(GarvadorApp, sReportPath, ReportArgs)
                Case ReportConstants.Reports.MIDataCompilation
                    oReport = New cMIDataCompilation(GarvadorApp, ReportArgs)
                Case ReportConstants.Reports.GeoClientProfile
                    oReport = New cGeographicClientProfile(GarvadorApp, ReportArgs)
                Case ReportConstants.Reports.WorkLogReport
                    oReport = New cWorkLogReport(GarvadorApp, ReportArgs, GarvadorApp.IsP2P)
                Case ReportConstants.Reports.QCReport
                    ' Kansas runs the QC report directly; any other state must accept the prompt
                    ' and have CheckReportConfig return True, otherwise the run is cancelled.
                    If GarvadorApp.State = Constants.States.Kansas Then
                        oReport = New cQCReport(GarvadorApp, ReportArgs)
                    Else
                        If MessageBox.Show(Me, "Would you like your configuration checked and automatically " & Environment.NewLine & _
                                           "corrected before running this report and correcting data?", "ZenviNix Configuration Repair", MessageBoxButtons.YesNo, _
                                  MessageBoxIcon.Question) = DialogResult.Yes Then
                            Dim success As Boolean = CheckReportConfig()

                            If success Then
                                oReport = New cQCReport(GarvadorApp, ReportArgs)
                            Else
                                enableForm(True, False)

                                Exit Sub
                            End If
                        Else
                            enableForm(True, False)

                            Exit Sub
                        End If
                    End If
                Case ReportConstants.Reports.RSATitleVIIChapter2
                    sReportPath = GetWordDocPath("RSA Title VII Ch 2.docx")

                    If sReportPath.Length = 0 Then
                        enableForm(True, False)

                        Exit Sub
                    End If

                    oReport = New c752Report(GarvadorApp, sReportPath, ReportArgs)
                Case ReportConstants.Reports.P2PFormIV
                    sReportPath = GetWordDocPath("P2P Form IV.docx")

                    If sReportPath.Length = 0 Then
                        enableForm(True, False)

                        Exit Sub
                    End If

                    oReport = New cP2PFormIVReport(GarvadorApp, sReportPath, ReportArgs)
                Case ReportConstants.Reports.UnduplicatedPeopleServed
                    oReport = New cUnduplicatedPeopleServed(GarvadorApp, ReportArgs)
                Case ReportConstants.Reports.ParentMatches
                    oReport = New cParentMatches(GarvadorApp, ReportArgs)
                Case ReportConstants.Reports.P2PSummary
                    sReportPath = GetWordDocPath("P2P Summary.docx")

                    If sReportPath.Length = 0 Then
                        enableForm(True, False)

                        Exit Sub
                    End If

                    oReport = New cP2PSummaryReport(GarvadorApp, sReportPath, ReportArgs)
                Case ReportConstants.Reports.FLVRMonthly
                    oReport = New FloridaVRMonthly(GarvadorApp, ReportArgs)
                Case ReportConstants.Reports.PeopleReport
                    oReport = New cPeopleReport(GarvadorApp, ReportArgs)
                Case ReportConstants.Reports.RSATitleVIIChapter2Detail
                    oReport = New cConsumerSummaryReport(GarvadorApp, ReportArgs, True, False, False, False, False)
                Case ReportConstants.Reports.SDBilling
                    ' The default rate is used unless the stored BillRate is positive: DBNull
                    ' becomes 0 and keeps 14.84, while a stored 15.5 replaces it.
                    Dim dblUnitRate As Decimal = 14.84D
                    ' The rate is read from the [Database Users] row with UserID 1, and the
                    ' comparison below works on the Object value through late binding.
                    Dim value As Object = GarvadorApp.DataClient.ExecuteScalar("Select BillRate from [Database Users] where UserID = 1")

                    If IsDBNull(value) Then value = 0

                    If value > 0 Then
                        dblUnitRate = value
                    End If

                    ' The rate only appears in the prompt text; both answers create the same
                    ' clsSouthDakotaBilling, and "No" just opens frmSDbillingRate as a modal
                    ' dialog first and disposes it when it closes.
                    If MessageBox.Show(Me, "Would you like to use the last " & Environment.NewLine & _
                                       "Unit Rate of $" & dblUnitRate & " for this report?", "ZenviNix SD Billing Rate", MessageBoxButtons.YesNo, _
                                  MessageBoxIcon.Question) = DialogResult.Yes Then
                        oReport = New clsSouthDakotaBilling(GarvadorApp, ReportArgs, False)
                    Else
                        Dim frmRate As New frmSDbillingRate(GarvadorApp)
                        frmRate.ShowDialog(Me)
                        frmRate.Dispose()

                        oReport = New clsSouthDakotaBilling(GarvadorApp, ReportArgs, False)
                    End If

                Case ReportConstants.Reports.SDSpecialist
                    oReport = New clsSouthDakotaSpecialist(GarvadorApp, ReportArgs, False)

                Case ReportConstants.Reports.NYACCESDetail
                    oReport = New cConsumerSummaryReport(GarvadorApp, ReportArgs, False, False, False, True, False)
                Case ReportConstants.Reports.P2PSpreadsheet
                    oReport = New cP2PSpreadsheetReport(GarvadorApp, ReportArgs)
                Case ReportConstants.Reports.P2PNewSupportParents
                    oReport = New cP2PNewSupportParent(GarvadorApp, ReportArgs)
                Case ReportConstants.Reports.MIQtrReport
                    oReport = New clsMichiganQuarterlyReport(GarvadorApp, ReportArgs)
                Case ReportConstants.Reports.NYACCESDetail
                    oReport = New cNYACCESExport(GarvadorApp, ReportArgs)
                Case ReportConstants.Reports.SDHIVServiceReport
                    oReport = New clsSDHIVServiceReport(GarvadorApp, ReportArgs)
                Case Else
                    ' Enum values with no matching case end here, and the Catch shows the message
                    ' through DoException.
                    Throw New Exception("Selected report is not yet supported.")
            End Select

            Dim oThreadStart As ParameterizedThreadStart
            ' The report's own RunReport becomes the thread entry point; the True passed to Start
            ' later arrives as its single Object argument.
            oThreadStart = AddressOf oReport.RunReport
            thdReport = New Thread(oThreadStart)

            ' The handlers are attached before the thread starts so that events the report raises
            ' as soon as it begins, such as ReportStarted, reach the form.
            AddHandler oReport.ReportStarted, AddressOf ReportStart
            AddHandler oReport.ReportStatusMessage, AddressOf DisplayStatus
            AddHandler oReport.ReportFinished, AddressOf ReportFinish
            AddHandler oReport.StatusBarInitProgress, AddressOf InitProgress
            AddHandler oReport.StatusBarIncreaseProgress, AddressOf IncreaseProgress
            AddHandler oReport.StatusBarText, AddressOf ProgressMessage

            ' Focus moves to the output box before the report begins writing status text.
            Me.txtOutput.Focus()

            thdReport.Start(True)
        Catch ex As Exception
            ' thdReport is a form-level field, so it is only aborted if it exists and its thread
            ' is still running.
            If Not thdReport Is Nothing AndAlso thdReport.IsAlive Then
                thdReport.Abort()
            End If

            DoException(ex)

            enableForm(True, False)
        End Try
    End Sub

    ''' <summary>
    ''' Shows a save dialog that starts with the given default file name and accepts only .docx. It
    ''' returns the chosen full path, or an empty string on cancel, which RunReport reads as a
    ''' signal to stop.
    ''' </summary>
    Private Function GetWordDocPath(ByVal _DefaultFileName As String) As String

        Dim sDocPath As String = ""

        ' The Using block disposes the dialog once the file name has been copied out.
        Using oSaveDialog As New SaveFileDialog
            oSaveDialog.Title = "Where would you like to save the report?"
            oSaveDialog.FileName = _DefaultFileName
            ' If the user types a name with no extension, DefaultExt lets the dialog add .docx.
            oSaveDialog.DefaultExt = "docx"
            oSaveDialog.Filter = "Word Document (*.docx)|*.docx"

            'Show the save dialog
            If oSaveDialog.ShowDialog() = DialogResult.OK Then
                sDocPath = oSaveDialog.FileName
            Else
                sDocPath = ""
            End If
        End Using

        Return sDocPath

    End Function

    ''' <summary>
    ''' Filters all the selected arguments into a collection of NameValue pairs
    ''' </summary>
    Private Function ReportArgs() As Specialized.NameValueCollection

        ' StartDate, StopDate, CountyIDs, GrantIDs and ExcludeCARESOnly are always added, so
        ' report classes can read them without checking. LetterID and StaffID are added only when
        ' something is selected.
        Dim args As New Specialized.NameValueCollection
        ' CStr formats the dates with the current culture, so the report side must parse them the
        ' same way.
        args.Add("StartDate", CStr(dtStart.Value))
        args.Add("StopDate", CStr(dtStop.Value))

        Dim sCounties As String = ""
        ' An empty CountyIDs value stands for the "all counties" choice, and GrantIDs works the
        ' same way below.
        If Not Me.chkAllCounties.Checked Then sCounties = getSelectedCounties()
        args.Add("CountyIDs", sCounties)

        Dim sGrants As String = ""
        If Not Me.chkAllGrants.Checked Then sGrants = getSelectedGrants()
        args.Add("GrantIDs", sGrants)

        'Only use this for certain grant ids (Exclude CARES)
        Dim sCARES As String = ""
        ' The CARES list is built only when all grants are checked and the visible Exclude CARES
        ' box is checked; in every other case ExcludeCARESOnly is an empty string.
        If Me.chkAllGrants.Visible AndAlso Me.chkAllGrants.Checked _
                AndAlso Me.chkExcludeCARES.Visible AndAlso Me.chkExcludeCARES.Checked Then
            Dim dtCARES As New DataTable
            Dim ds As New DataSet
            ' The LIKE pattern matches any department number that contains CARES anywhere in it.
            Dim strSQL As String = "Select GrantID from [Grant Codes] where DepartmentNumber like '%CARES%'"

            GarvadorApp.DataClient.DataAdapter(strSQL).Fill(ds)
            dtCARES = ds.Tables(0)

            For Each row As DataRow In dtCARES.Rows
                ' Each GrantID is followed by a comma, so grants 4 and 9 give "4,9," before the
                ' trailing comma is cut off below.
                sCARES &= row("GrantID") & ","
            Next

            ' With no matching rows the string stays empty, and this guard skips the Remove call,
            ' which would fail at index -1.
            If sCARES.Length > 0 Then
                sCARES = sCARES.Remove(sCARES.Length - 1, 1)
            End If
        End If
        args.Add("ExcludeCARESOnly", sCARES)

        If acLetters.SelectedIndex > 0 Then
            ' DirectCast expects the selected item to be a cComboBoxItem; any other item type
            ' throws an InvalidCastException.
            args.Add("LetterID", CStr(DirectCast(acLetters.SelectedItem, cComboBoxItem).Value))
        End If

        ' Unlike letters, any staff selection is passed on, including index 0.
        If acStaff.SelectedIndex > -1 Then
            args.Add("StaffID", CStr(DirectCast(acStaff.SelectedItem, cComboBoxItem).Value))
        End If

        Return args
    End Function

End Class
