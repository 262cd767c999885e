' Keeps a site's state-specific lookup tables consistent with that state's master copies, manages
' report progress shown on the main form, and drives the report selection controls.
' CheckStateReportConfig first compares the shared lookup tables against the state copies and
' raises a single flag on any mismatch. Only if that flag is set does it delete and repopulate the
' shared tables; some repairs run on every call. The progress routines can be called from the
' report worker thread, and each one re-invokes itself on the UI thread before touching controls.
' The event handlers set which options and dates a report needs, start the report, and stop a
' running report thread.
Imports System.Threading
Imports fenvibex.DataTools
Imports GARVADOR.Core
Imports GARVADOR.Reports
Imports GARVADOR.WindowsForms
Imports fenvibex.VersionCheck.Core
Imports fenvibex.TaskScheduler
Imports WinFormControls
Imports System.IO.Packaging
Imports ICSharpCode.SharpZipLib
Imports fenvibex.DEncrypt
Imports ICSharpCode.SharpZipLib.Zip

Partial Public Class frmMain
    Inherits GARVADORForm

#Region "State Specific Checks"
    ''' <summary>
    ''' Works only for California, New York and South Dakota and does nothing for any other state. A
    ''' detection phase sets bNeedsCorrecting and stops at the first difference it finds. A
    ''' correction phase then rebuilds the shared tables from the state's own copies. Some repairs
    ''' run on every call whether or not the flag is set: the New York disability spelling, clearing
    ''' orphaned disability StateCodes, the education level 10 insert and the community goal
    ''' rebuild.
    ''' </summary>
    Private Sub CheckStateReportConfig()
        If (GarvadorApp.State = GARVADOR.Core.Constants.States.California OrElse GarvadorApp.State = GARVADOR.Core.Constants.States.NewYork OrElse GarvadorApp.State = GARVADOR.Core.Constants.States.SouthDakota) Then
            Dim strSql As String = ""
            Dim objTemp As Object
            Dim oDS As IDataReader
            Dim i As Integer
            Dim bNeedsCorrecting As Boolean = False
            Dim tCount As Integer = 0

            ' The state's master service table is chosen here; the branches below reuse the same
            ' state tests to pick the matching disability, education and employment tables.
            If GarvadorApp.State = GARVADOR.Core.Constants.States.California Then
                strSql = "Select * from [State Service Codes - California]"
            ElseIf GarvadorApp.State = GARVADOR.Core.Constants.States.NewYork Then
                strSql = "Select * from [State Service Codes - New York]"
            ElseIf GarvadorApp.State = GARVADOR.Core.Constants.States.SouthDakota Then
                strSql = "Select * from [State Service Codes - South Dakota]"
            End If

            ' Each master row is matched by ID against the shared [State Service Codes] table. A
            ' missing row, or a different description, flags a correction and ends the loop early.
            oDS = GarvadorApp.DataClient.ExecuteReader(strSql)
            While oDS.Read()
                ' tCount counts the master rows read, for the row-count comparison further down.
                ' If the loop exits early the count is short, but the flag is already set by then.
                tCount = tCount + 1
                ' The ID is concatenated into the SQL as a bare numeric literal, so this relies on
                ' StateServiceCodeID being numeric.
                strSql = "SELECT [State Service Codes].Description From [State Service Codes] WHERE ((([State Service Codes].StateServiceCodeID)=" & oDS("StateServiceCodeID") & "));"
                objTemp = GarvadorApp.DataClient.ExecuteScalar(strSql)
                ' ExecuteScalar gives no value when the shared table has no row with this ID, so
                ' that case also counts as needing correction.
                If objTemp <> Nothing Then
                    If CStr(objTemp) <> oDS("Description") Then
                        bNeedsCorrecting = True
                        Exit While
                    End If
                Else
                    bNeedsCorrecting = True
                    Exit While
                End If
            End While
            oDS.Close()
            If GarvadorApp.State = GARVADOR.Core.Constants.States.NewYork Then
                'Here we check to make sure they didn't enter the wrong spelling for "Spinal Cord Injury"
                strSql = "SELECT [State Disability Codes - New York].DisabilityName From [State Disability Codes - New York] WHERE ((([State Disability Codes - New York].StateDisabilityID)=17))"
                objTemp = GarvadorApp.DataClient.ExecuteScalar(strSql)
                If objTemp <> Nothing Then
                    If CStr(objTemp) <> "Spinal Cord Injury" Then
                        strSql = "Update [State Disability Codes - New York] Set DisabilityName = 'Spinal Cord Injury' WHERE StateDisabilityID = 17"
                        GarvadorApp.DataClient.ExecuteNonQuery(strSql)
                    End If
                End If
            End If

            ' The disability check has the same shape as the service check: match each master row
            ' by ID, then compare row counts to catch extra rows in the shared table.
            If GarvadorApp.State = GARVADOR.Core.Constants.States.California Or GarvadorApp.State = GARVADOR.Core.Constants.States.NewYork Then 'we don't do the disability check for South Dakota

                ' i counts the master disability rows read. For example, 20 matching master rows
                ' against 21 shared rows makes the count check below set the flag.
                i = 0
                If GarvadorApp.State = GARVADOR.Core.Constants.States.California Then
                    strSql = "Select * from [State Disability Codes - California]"
                ElseIf GarvadorApp.State = GARVADOR.Core.Constants.States.NewYork Then
                    strSql = "Select * from [State Disability Codes - New York]"
                End If
                oDS = GarvadorApp.DataClient.ExecuteReader(strSql)
                While oDS.Read()
                    i = i + 1
                    strSql = "SELECT [State Disability Codes].DisabilityName From [State Disability Codes] WHERE ((([State Disability Codes].StateDisabilityID)=" & oDS("StateDisabilityID") & "));"
                    objTemp = GarvadorApp.DataClient.ExecuteScalar(strSql)
                    If objTemp <> Nothing Then
                        If CStr(objTemp) <> oDS("DisabilityName") Then
                            bNeedsCorrecting = True
                            Exit While
                        End If
                    Else
                        bNeedsCorrecting = True
                        Exit While
                    End If
                End While
                oDS.Close()
                ' Extra rows in the shared table are invisible to the per-row loop above, which
                ' only looks up master IDs, so the total count is compared separately.
                strSql = "SELECT Count([State Disability Codes].StateDisabilityID) AS TCount FROM [State Disability Codes]"
                objTemp = GarvadorApp.DataClient.ExecuteScalar(strSql)
                If objTemp = Nothing Then objTemp = 0
                If CInt(objTemp) <> i Then bNeedsCorrecting = True
            End If
            ' Any [Disability Codes] StateCode that no longer exists in the state's master
            ' disability table is cleared to Null. This runs on every call, not only when a
            ' correction is needed.
            If GarvadorApp.State = GARVADOR.Core.Constants.States.California Then
                strSql = "Update [Disability Codes] Set StateCode = Null Where StateCode not in (Select StateDisabilityID from [State Disability Codes - California])"
                GarvadorApp.DataClient.ExecuteNonQuery(strSql)
            ElseIf GarvadorApp.State = GARVADOR.Core.Constants.States.NewYork Then
                strSql = "Update [Disability Codes] Set StateCode = Null Where StateCode not in (Select StateDisabilityID from [State Disability Codes - New York])"
                GarvadorApp.DataClient.ExecuteNonQuery(strSql)
            End If

            ' Same count comparison for service codes, using tCount from the first loop; an empty
            ' result is treated as zero rows.
            strSql = "SELECT Count([State Service Codes].StateServiceCodeID) AS TCount FROM [State Service Codes]"
            objTemp = GarvadorApp.DataClient.ExecuteScalar(strSql)
            If objTemp = Nothing Then objTemp = 0
            If CInt(objTemp) <> tCount Then bNeedsCorrecting = True

            If GarvadorApp.State = GARVADOR.Core.Constants.States.NewYork Then 'New York Specific
                ' If education level 10 is missing from the New York master table, it is added to
                ' the master table, to the shared [State Education Levels] table and to [Education
                ' Levels].
                strSql = "Select EducationLevelID from [State Education Levels - New York] where EducationLevelID = 10"
                objTemp = GarvadorApp.DataClient.ExecuteScalar(strSql)
                If objTemp = Nothing Then objTemp = 0
                If CInt(objTemp) = 0 Then
                    strSql = "Insert into [State Education Levels - New York](EducationLevelID, Description) values (10,'Not Yet Enrolled')"
                    GarvadorApp.DataClient.ExecuteNonQuery(strSql)
                    strSql = "Insert into [State Education Levels](EducationLevelID, Description) values (10,'Not Yet Enrolled')"
                    GarvadorApp.DataClient.ExecuteNonQuery(strSql)

                    ' The new [Education Levels] row takes the next free ID with StateCode 10. For
                    ' example, a current maximum ID of 14 gives a new row with ID 15; an empty
                    ' table gives ID 1.
                    strSql = "Select Max(EducationLevelID) from [Education Levels]"
                    objTemp = GarvadorApp.DataClient.ExecuteScalar(strSql)
                    If objTemp = Nothing Then objTemp = 0
                    Dim maxID As Integer = 0
                    maxID = CInt(objTemp)
                    maxID = maxID + 1
                    strSql = "Insert into [Education Levels](EducationLevelID,StateCode,Description) values (" & maxID & ",10,'Not Yet Enrolled')"
                    GarvadorApp.DataClient.ExecuteNonQuery(strSql)

                End If
                ' Each New York education description is compared by ID against the shared table,
                ' using the same early-exit rule as the service codes.
                strSql = "Select * from [State Education Levels - New York]"
                oDS = GarvadorApp.DataClient.ExecuteReader(strSql)
                While oDS.Read()
                    strSql = "SELECT Description From [State Education Levels] WHERE EducationLevelID=" & oDS("EducationLevelID") & ";"
                    objTemp = GarvadorApp.DataClient.ExecuteScalar(strSql)
                    If objTemp <> Nothing Then
                        If CStr(objTemp) <> oDS("Description") Then
                            bNeedsCorrecting = True
                            Exit While
                        End If
                    Else
                        bNeedsCorrecting = True
                        Exit While
                    End If
                End While
                oDS.Close()
                ' Any [Education Levels] row without a StateCode flags a correction; the
                ' correction phase then assigns StateCodes for IDs 1 to 12.
                strSql = "SELECT Count([Education Levels].EducationLevelID) as tcount From [Education Levels] WHERE ((([Education Levels].StateCode) Is Null));"
                objTemp = GarvadorApp.DataClient.ExecuteScalar(strSql)
                If objTemp = Nothing Then objTemp = 0
                If objTemp > 0 Then bNeedsCorrecting = True

                ' The employment codes get the same per-ID description check. Any [Employment
                ' Codes] row with a Null StateCode also forces a correction.
                strSql = "Select * from [State Employment Codes - New York]"
                oDS = GarvadorApp.DataClient.ExecuteReader(strSql)
                While oDS.Read()
                    strSql = "SELECT [State Employment Codes].Description From [State Employment Codes] WHERE ((([State Employment Codes].EmploymentID)=" & oDS("EmploymentID") & "));"
                    objTemp = GarvadorApp.DataClient.ExecuteScalar(strSql)
                    If objTemp <> Nothing Then
                        If CStr(objTemp) <> oDS("Description") Then
                            bNeedsCorrecting = True
                            Exit While
                        End If
                    Else
                        bNeedsCorrecting = True
                        Exit While
                    End If
                End While
                oDS.Close()
                strSql = "SELECT count(EmploymentID) as tCount From [Employment Codes] WHERE StateCode Is Null"
                objTemp = GarvadorApp.DataClient.ExecuteScalar(strSql)
                If objTemp = Nothing Then objTemp = 0
                If objTemp > 0 Then bNeedsCorrecting = True

                ' The community goal table is emptied and refilled with seven fixed goals, IDs 1
                ' to 7, on every New York run. Each goal is one insert inside the loop.
                strSql = "Delete from [Community goal Codes]"
                GarvadorApp.DataClient.ExecuteNonQuery(strSql)
                For goalID As Integer = 1 To 7
                    Dim goalName As String = ""
                    Select Case goalID
                        Case 1
                            goalName = "Education"
                        Case 2
                            goalName = "Employment"
                        Case 3
                            goalName = "Health Care"
                        Case 4
                            goalName = "Commerce"
                        Case 5
                            goalName = "Social"
                        Case 6
                            goalName = "Citizenship"
                        Case 7
                            goalName = "Other"
                    End Select
                    strSql = "Insert Into [Community Goal Codes] (GoalID,Goal) values (" & goalID & ",'" & goalName & "')"
                    GarvadorApp.DataClient.ExecuteNonQuery(strSql)
                Next

            End If


            ' Correction replaces each shared table's contents wholesale: delete all rows, then
            ' copy every row from the state's master table.
            If bNeedsCorrecting Then
                ' This writes straight to txtOutput without DisplayStatus, so the line has no
                ' timestamp and the box does not scroll to it.
                txtOutput.Text = txtOutput.Text & "Correcting State Specific Data...." & vbCrLf
                If GarvadorApp.State = GARVADOR.Core.Constants.States.California Then
                    strSql = "Delete from [State Disability Codes]"
                    GarvadorApp.DataClient.ExecuteNonQuery(strSql)
                    strSql = "Insert into [State Disability Codes] (StateDisabilityID, DisabilityName) Select StateDisabilityID, DisabilityName from [State Disability Codes - California]"
                    GarvadorApp.DataClient.ExecuteNonQuery(strSql)
                    strSql = "Delete from [State Service Codes]"
                    GarvadorApp.DataClient.ExecuteNonQuery(strSql)
                    strSql = "Insert into [State Service Codes] (StateServiceCodeID, Description) Select StateServiceCodeID, Description from [State Service Codes - California]"
                    GarvadorApp.DataClient.ExecuteNonQuery(strSql)
                ElseIf GarvadorApp.State = GARVADOR.Core.Constants.States.NewYork Then
                    ' New York also rebuilds its education level and employment code tables, then
                    ' resets the StateCode mappings below.
                    strSql = "Delete from [State Disability Codes]"
                    GarvadorApp.DataClient.ExecuteNonQuery(strSql)
                    strSql = "Insert into [State Disability Codes] (StateDisabilityID, DisabilityName) Select StateDisabilityID, DisabilityName from [State Disability Codes - New York]"
                    GarvadorApp.DataClient.ExecuteNonQuery(strSql)
                    strSql = "Delete from [State Service Codes]"
                    GarvadorApp.DataClient.ExecuteNonQuery(strSql)
                    strSql = "Insert into [State Service Codes] (StateServiceCodeID, Description) Select StateServiceCodeID, Description from [State Service Codes - New York]"
                    GarvadorApp.DataClient.ExecuteNonQuery(strSql)
                    strSql = "Delete from [State Education Levels]"
                    GarvadorApp.DataClient.ExecuteNonQuery(strSql)
                    strSql = "Insert into [State Education Levels] (EducationLevelID, Description) Select EducationLevelID, Description from [State Education Levels - New York]"
                    GarvadorApp.DataClient.ExecuteNonQuery(strSql)
                    strSql = "Delete from [State Employment Codes]"
                    GarvadorApp.DataClient.ExecuteNonQuery(strSql)
                    strSql = "Insert into [State Employment Codes] (EmploymentID, Description) Select EmploymentID, Description from [State Employment Codes - New York]"
                    GarvadorApp.DataClient.ExecuteNonQuery(strSql)
                    'NY State Mapping Stuff
                    Dim k As Integer = 0
                    Dim j As Integer
                    ' Sets StateCode on [Employment Codes] rows with IDs 1 to 12 from a fixed
                    ' table. For example, IDs 2 to 4 get 8, ID 10 gets 0, and IDs 1 and 12 both
                    ' get 4. This reuses i, which no longer holds the disability count.
                    For i = 1 To 12
                        Select Case i
                            Case 1 To 1
                                k = 4
                            Case 2 To 4
                                k = 8
                            Case 5 To 6
                                k = 5
                            Case 7 To 7
                                k = 2
                            Case 8 To 8
                                k = 1
                            Case 9 To 9
                                k = 6
                            Case 10 To 10
                                k = 0
                            Case 11 To 11
                                k = 3
                            Case 12
                                k = 4
                            Case Else
                                k = 0
                        End Select
                        strSql = "Update [Employment Codes] Set StateCode =" & k.ToString & " Where EmploymentID = " & i
                        GarvadorApp.DataClient.ExecuteNonQuery(strSql)
                    Next
                    j = 0
                    ' Sets StateCode on [Education Levels] rows with IDs 1 to 12. IDs 1, 2, 3, 5
                    ' and 7 keep their own number, IDs 4 and 11 get 5, ID 6 gets 4, ID 8 gets 7,
                    ' IDs 9 and 10 get 8, and ID 12 gets 0. A row added above with a higher ID
                    ' keeps its StateCode of 10.
                    For i = 1 To 12
                        Select Case i
                            Case 1 To 3, 5
                                j = i
                            Case 4, 11
                                j = 5
                            Case 6
                                j = 4
                            Case 7
                                j = i
                            Case 8
                                j = 7
                            Case 9 To 10
                                j = 8
                            Case 12
                                j = 0
                            Case 13
                                j = 9
                            Case 14
                                j = 10
                            Case Else
                                j = 0
                        End Select
                        strSql = "Update [Education Levels] Set StateCode =" & j.ToString & " Where EducationLevelID = " & i
                        GarvadorApp.DataClient.ExecuteNonQuery(strSql)
                    Next

                ElseIf GarvadorApp.State = GARVADOR.Core.Constants.States.Michigan Then

                ElseIf GarvadorApp.State = GARVADOR.Core.Constants.States.SouthDakota Then
                    ' South Dakota rebuilds only the service codes, and it also copies the Active
                    ' column, which the other states do not carry.
                    strSql = "Delete from [State Service Codes]"
                    GarvadorApp.DataClient.ExecuteNonQuery(strSql)
                    strSql = "Insert into [State Service Codes] (StateServiceCodeID, Description, Active) Select StateServiceCodeID, Description, Active from [State Service Codes - South Dakota]"
                    GarvadorApp.DataClient.ExecuteNonQuery(strSql)

                End If
            End If
            oDS.Close()
            oDS = Nothing

        End If

    End Sub
#End Region
#Region "Delegates"
    ''' <summary>
    ''' Appends a timestamped line to the output box, and can be called from any thread. Me.Invoke
    ''' blocks the caller until the UI thread has run this same method with the same message.
    ''' </summary>
    Private Sub DisplayStatus(ByVal msg As String)
        Dim d As dDisplayStatus
        If txtOutput.InvokeRequired Then
            d = New dDisplayStatus(AddressOf DisplayStatus)
            Me.Invoke(d, New Object() {msg})
        Else
            Dim temp As String = Date.Now.ToLongTimeString & ":  " & msg & vbCrLf
            txtOutput.Text &= temp
            ' LastIndexOf finds the copy just appended even when the same text was logged earlier.
            ' Selecting it moves the caret there so ScrollToCaret brings the new line into view.
            txtOutput.Select(txtOutput.Text.LastIndexOf(temp), temp.Length)
            txtOutput.ScrollToCaret()
        End If
    End Sub
    ''' <summary>
    ''' Disables the report button while a report runs, so a second run cannot start from that
    ''' button; off the UI thread it re-invokes itself there.
    ''' </summary>
    Private Sub ReportStart()
        If btnDoReport.InvokeRequired Then
            Dim d As dReportStart = AddressOf ReportStart
            Me.Invoke(d)
        Else
            btnDoReport.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Receives the report completion event, possibly on the worker thread, and marshals the same
    ''' sender and args to the UI thread. The order of the checks matters: Success is tested first,
    ''' so an exception on a successful run is shown only as a warning. Cancelled is tested before
    ''' Exception, so a cancellation is never reported as an error.
    ''' </summary>
    Private Sub ReportFinish(ByVal sender As Object, ByVal args As ReportFinishedEventArgs)
        If btnDoReport.InvokeRequired Then
            Dim d As dReportFinish = AddressOf ReportFinish
            Me.Invoke(d, New Object() {sender, args})
        Else
            ' The progress bar is reset on every outcome; only the branches below differ by
            ' outcome.
            StatusBar.progressBar.Value = 0
            If args.Success Then
                ' Panel 1 holds the status text. Every write to it is guarded, so a status bar
                ' with a single panel does not throw.
                If StatusBar.Panels.Count > 1 Then StatusBar.Panels(1).Text = "Finished!"
                If args.Exception IsNot Nothing Then DisplayStatus("Report Warning: " & args.Exception.Message)
                DisplayStatus("Report Generated Successfully")
            ElseIf args.Cancelled Then
                If StatusBar.Panels.Count > 1 Then StatusBar.Panels(1).Text = "Report Cancelled"
                DisplayStatus("Report Cancelled")
            ElseIf args.Exception IsNot Nothing Then
                If StatusBar.Panels.Count > 1 Then StatusBar.Panels(1).Text = "Report Error"
                DisplayStatus("Report Error: " & args.Exception.Message)
                DoException(args.Exception)
            Else
                If StatusBar.Panels.Count > 1 Then StatusBar.Panels(1).Text = "Report Error"
                DisplayStatus("Report Error; origin unknown.")
                MessageBox.Show(Me, "An unknown error occurred during report generation." & Environment.NewLine & _
                    "Please try again.", _
                    "Report Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
            ' Runs after every outcome, so the form's controls are restored whether the report
            ' succeeded, was cancelled or failed.
            enableForm(True, False)
        End If
    End Sub

    Private Sub InitProgress(ByVal MaxValue As Integer)
        If StatusBar.InvokeRequired Then
            Dim d As dInitProgress = New dInitProgress(AddressOf InitProgress)
            Me.Invoke(d, New Object() {MaxValue})
        Else
            ' Value is zeroed before Maximum changes, so a new maximum that is smaller than the
            ' old value never conflicts with the current position.
            StatusBar.progressBar.Value = 0
            StatusBar.progressBar.Maximum = MaxValue
        End If
    End Sub

    Private Sub IncreaseProgress()
        If StatusBar.InvokeRequired Then
            Dim d As dIncreaseProgress = New dIncreaseProgress(AddressOf IncreaseProgress)
            Me.Invoke(d)
        Else
            ' A ProgressBar throws if Value goes above Maximum, so extra increments past the end
            ' are ignored. For example, with Maximum 5 a sixth call leaves Value at 5.
            If StatusBar.progressBar.Maximum > StatusBar.progressBar.Value Then
                StatusBar.progressBar.Value += 1
            End If
        End If
    End Sub

    ''' <summary>
    ''' Puts a progress message in status panel 1 on the UI thread; the message is dropped if that
    ''' panel does not exist.
    ''' </summary>
    Private Sub ProgressMessage(ByVal Msg As String)
        If StatusBar.InvokeRequired Then
            Dim d As dProgressMessage = New dProgressMessage(AddressOf ProgressMessage)
            Me.Invoke(d, New Object() {Msg})
        Else
            If StatusBar.Panels.Count > 1 Then StatusBar.Panels(1).Text = Msg
        End If
    End Sub

#End Region

#Region "Form Events"
    Private Sub chkDoNotResize_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkDoNotResize.CheckedChanged
        ' The check box is phrased as "do not", so ResizeControls is its inverse.
        ResizeControls = Not chkDoNotResize.Checked

    End Sub

#Region "Report Form Events"

    ''' <summary>
    ''' Runs each time a report is picked, and sets which filter controls, check boxes and date
    ''' pickers apply to that report. Index 0 is the placeholder entry and leaves rep as None, which
    ''' hides every report-specific option.
    ''' </summary>
    Private Sub acReports_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles acReports.SelectedValueChanged
        Dim rep As ReportConstants.Reports = ReportConstants.Reports.None

        If acReports.SelectedIndex > 0 Then
            ' The item's Value is parsed by name into the Reports enum. A value that does not
            ' match an enum member makes Enum.Parse throw.
            rep = CType([Enum].Parse(GetType(ReportConstants.Reports), acReports.SelectedItem.Value), ReportConstants.Reports)
        End If

        lstGrants.Visible = rep = ReportConstants.Reports.RSA704 OrElse rep = ReportConstants.Reports.ConsumerSummary
        lblGrant.Visible = lstGrants.Visible
        chkAllGrants.Visible = lstGrants.Visible
        ' The CARES exclusion box appears only when grants are shown and at least one grant's
        ' DepartmentNumber contains CARES. The grant table is counted again on every selection
        ' change.
        Dim sql As String = "Select count(GrantID) from [Grant Codes] where DepartmentNumber like '%CARES%'"
        Dim o As Object = GarvadorApp.DataClient.ExecuteScalar(sql)
        If IsDBNull(o) OrElse IsDBNull(o) Then
            o = 0
        End If
        If o > 0 AndAlso lstGrants.Visible Then
            chkExcludeCARES.Visible = True
        Else
            chkExcludeCARES.Visible = False
        End If

        lstCounty.Visible = rep = ReportConstants.Reports.RSA704 OrElse rep = ReportConstants.Reports.NYVESIDPartII OrElse rep = ReportConstants.Reports.CILR
        chkAllCounties.Visible = lstCounty.Visible
        lblCountyList.Visible = lstCounty.Visible

        ' No report reads StaffID, so the staff list stays hidden.
        acStaff.Visible = False
        lblStaff.Visible = acStaff.Visible

        chkLettersQue.Visible = rep = ReportConstants.Reports.RSA704 OrElse _
            rep = ReportConstants.Reports.CILR OrElse _
            rep = ReportConstants.Reports.NYVESIDPartII
        ' The letter list depends on the current check state as well as visibility, so it stays
        ' hidden until the box is both shown and ticked.
        acLetters.Visible = chkLettersQue.Checked AndAlso chkLettersQue.Visible
        lblLetters.Visible = chkLettersQue.Checked AndAlso chkLettersQue.Visible

        chkAnonResults.Visible = rep = ReportConstants.Reports.ConsumerSummary

        ' For California sites whose center name contains a specific substring, the include-notes
        ' option is never offered. Every other site gets it only for ConsumerSummary.
        If GarvadorApp.State = GARVADOR.Core.Constants.States.California Then
            Dim sProfile As New GARVADOR.Core.cSiteProfile(GarvadorApp.DataClient)
            sProfile.Load()
            If sProfile.CenterName.Contains("Zenrolio") Then
                chkIncludeNotes.Visible = False
            Else
                chkIncludeNotes.Visible = rep = ReportConstants.Reports.ConsumerSummary
            End If
        Else
            chkIncludeNotes.Visible = rep = ReportConstants.Reports.ConsumerSummary
        End If

        ' FLVRMonthly asks only for a month. The start date is hidden, and the stop picker is
        ' switched to a month/year format and set to the first day of last month.
        Dim lastMonthOnly As Boolean = rep = ReportConstants.Reports.FLVRMonthly
        gbDateRange.Visible = rep <> ReportConstants.Reports.None AndAlso Not lastMonthOnly

        dtStart.Visible = gbDateRange.Visible
        lblStart.Visible = gbDateRange.Visible

        dtStop.Visible = gbDateRange.Visible OrElse lastMonthOnly
        lblStop.Visible = dtStop.Visible

        If dtStop.Visible Then
            Dim dateStop As Date = dtStop.Value
            If lastMonthOnly Then
                ' Year and month both come from the same shifted date. Picked in month 1, this
                ' gives month 12 of the previous year.
                dateStop = New Date(Now.AddMonths(-1).Year, Now.AddMonths(-1).Month, 1)
                'ensure the format is what we want for month only:
                dtStop.Format = DateTimePickerFormat.Custom
                dtStop.CustomFormat = "M/yyyy"
                lblStop.AccessibleDescription = "Please Enter or Select a Month"
                lblStop.Text = "&Month:"
            Else
                'grab eom.
                dateStop = New Date(dateStop.Year, dateStop.Month, Date.DaysInMonth(dateStop.Year, dateStop.Month))
                dtStop.Format = DateTimePickerFormat.Short
                lblStop.AccessibleDescription = "Please Enter or Select an End Date"
                lblStop.Text = "&To:"
            End If
            dtStop.Value = dateStop
        End If

    End Sub

    ''' <summary>
    ''' The start is always the first of October of the previous calendar year, so the range runs
    ''' from the start of the year beginning in October to the end of the last completed quarter.
    ''' For example, in month 5 it runs from October 1 last year to March 31 this year. In months 10
    ''' to 12 it covers the whole year that ended on September 30.
    ''' </summary>
    Private Sub rbLastQuarter_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbLastQuarter.Click
        If Date.Now.Month >= 10 And Date.Now.Month <= 12 Then
            dtStart.Value = New Date(Date.Now.AddYears(-1).Year, 10, 1)
            dtStop.Value = New Date(Date.Now.Year, 9, 30)
        ElseIf Date.Now.Month >= 1 And Date.Now.Month <= 3 Then
            dtStart.Value = New Date(Date.Now.AddYears(-1).Year, 10, 1)
            dtStop.Value = New Date(Date.Now.AddYears(-1).Year, 12, 31)
        ElseIf Date.Now.Month >= 4 And Date.Now.Month <= 6 Then
            dtStart.Value = New Date(Date.Now.AddYears(-1).Year, 10, 1)
            dtStop.Value = New Date(Date.Now.Year, 3, 31)
        ElseIf Date.Now.Month >= 7 And Date.Now.Month <= 9 Then
            dtStart.Value = New Date(Date.Now.AddYears(-1).Year, 10, 1)
            dtStop.Value = New Date(Date.Now.Year, 6, 30)
        End If
    End Sub

    ''' <summary>
    ''' Picks the last completed October-to-September year. From October on, that year ended on
    ''' September 30 of this calendar year; before October, it ended one year earlier.
    ''' </summary>
    Private Sub rbLastYear_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbLastYear.Click
        If Date.Now.Month >= 10 Then
            dtStart.Value = New Date(Date.Now.AddYears(-1).Year, 10, 1)
            dtStop.Value = New Date(Date.Now.Year, 9, 30)
        Else
            dtStart.Value = New Date(Date.Now.AddYears(-2).Year, 10, 1)
            dtStop.Value = New Date(Date.Now.AddYears(-1).Year, 9, 30)
        End If
    End Sub

    Private Sub btnDoReport_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDoReport.Click
        ' Index 0 is the placeholder entry, and -1 means nothing is selected; both stop here
        ' before any report starts.
        If acReports.SelectedIndex <= 0 Then
            MessageBox.Show(Me, "Please select a report first.", "No Report Selected", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If
        RunReport(CType(DirectCast(acReports.SelectedItem, cComboBoxItem).Value, ReportConstants.Reports))
    End Sub

    Private Sub datePicker_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles dtStart.Leave, dtStop.Leave
        ' Keeps the button's accessible description in line with the chosen dates, so a screen
        ' reader announces the range the report will cover.
        btnDoReport.AccessibleDescription = "Generate report for " & dtStart.Value & " to " & dtStop.Value
    End Sub

#End Region

#Region "Main Form Events"

    Private Sub btnExit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnExit.Click
        ' The button's caption sets what it does. With the mnemonic ampersand removed, a caption
        ' containing "Exit" closes the form. Any other caption treats the button as a stop control
        ' for a running report thread.
        If btnExit.Text.Replace("&", "").Contains("Exit") Then
            Me.Close()
        ElseIf thdReport IsNot Nothing AndAlso thdReport.IsAlive Then
            ' Abort raises a ThreadAbortException inside the report thread. The reference is then
            ' cleared, so a later click with the same caption does nothing.
            thdReport.Abort()
            thdReport = Nothing
        End If
    End Sub

#End Region

#End Region

End Class
