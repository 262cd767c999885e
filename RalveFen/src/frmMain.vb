' Main window of the manager application: it loads the report choices and the county, grant, staff
' and letter lists from the database, then fills in the default date range. Initialize does the
' loading; it runs from Load and again whenever the app reports a successfully initialized data
' source. The window also governs shutdown: it blocks closing while a data transfer runs, saves
' settings and aborts a live report thread. A version check starts on load outside the debugger
' for non-remote apps, and its completion handler launches an update once a newer download has
' succeeded.
Imports System
Imports System.Data
Imports System.Data.Common
Imports System.IO.StreamReader
Imports System.Threading
Imports GARVADOR.Reports
Imports fenvibex.DataTools.CDataClientBase
Imports fenvibex.DataTools.CAccessDataClient
Imports System.Environment
Imports System.Data.SqlClient
Imports System.Runtime.InteropServices
Imports System.Configuration
Imports fenvibex.VersionCheck.Core.CheckVersion
Imports fenvibex.DataTools
Imports GARVADOR.Core

Partial Public Class frmMain
    Inherits GARVADOR.WindowsForms.GARVADORForm


#Region "Form Events"

    Private Sub frmMain_OnFirstActivated() Handles Me.OnFirstActivated
        ' The checkbox shows the inverse of ResizeControls, so checked means automatic resizing is
        ' off.
        chkDoNotResize.Checked = Not ResizeControls
    End Sub

    Private Sub frmMain_Activated(sender As Object, e As System.EventArgs) Handles Me.Activated
        ' Collapses the report dropdown whenever the window regains focus, so it is not left open
        ' after switching windows.
        acReports.DroppedDown = False
    End Sub

    Private Sub frmMain_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Only an existing transfer form with a transfer in progress is handled here; otherwise
        ' closing proceeds normally.
        If m_frmTransferData IsNot Nothing Then
            If TransferDataForm.InProgress Then
                ' A user-initiated close is cancelled and the transfer window is brought forward.
                ' Any other reason, such as a system shutdown, closes and disposes the transfer
                ' form instead, since that close cannot be refused.
                If e.CloseReason = CloseReason.UserClosing Then
                    MessageBox.Show(Me, "A data transfer is in progress, cannot exit the application until it has completed.", "Transfer In Progress", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    m_frmTransferData.Activate()
                    e.Cancel = True
                    Return
                Else
                    m_frmTransferData.Close()
                    m_frmTransferData.Dispose()
                    m_frmTransferData = Nothing
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Acts only when the installed version is not current and the new version downloaded
    ''' successfully; in every other case it does nothing.
    ''' </summary>
    Private Sub CheckGarvadorVersionComplete(ByVal sender As fenvibex.VersionCheck.Core.CheckVersion, ByVal downloadSuccessful As Boolean)
        If sender.IsCurrent = False Then
            If downloadSuccessful Then
                ' Unhooking first means a later completion event cannot start a second update.
                RemoveHandler My.CustomizedMyModule.CheckVersion.GarvadorVersionCheckComplete, AddressOf CheckGarvadorVersionComplete
                Dim updater As New My.CustomizedMyModule.CheckVersion.UpdateGarvadorDelegate(AddressOf My.CustomizedMyModule.CheckVersion.UpdateGarvador)
                ' BeginInvoke runs UpdateGarvador on a thread-pool thread, so the form stays
                ' responsive while the update runs.
                updater.BeginInvoke(sender, Me, Nothing, Nothing)
            End If
        End If
    End Sub

    Protected Sub GarvadorApp_DataSourceInitialized(ByVal sender As GARVADOR.WindowsForms.cApp, ByVal success As Boolean) Handles GarvadorApp.DataSourceInitialized
        ' A failed initialization leaves the form unloaded; the lists are filled only on success.
        If success Then
            Initialize()
        End If


    End Sub

    ''' <summary>
    ''' Order matters: CheckUserLevel runs after the remote-app settings and overwrites Backup
    ''' visibility with the stricter admin-and-not-remote rule. The status bar is built before the
    ''' lists so its progress bar exists. Any exception outside the inner Try is reported and ends
    ''' the whole process with Environment.Exit.
    ''' </summary>
    Private Sub Initialize()
        Dim CloseCalled As Boolean = False

        Try
            Cursor = Cursors.WaitCursor
            UpdateToolStripMenuItem.Visible = Not My.CustomizedMyModule.GarvadorApp.IsRemoteApp
            BackupToolStripMenuItem.Visible = Not My.CustomizedMyModule.GarvadorApp.IsRemoteApp
            CheckUserLevel()

            InitializeStatusBar()
            StatusBar.progressBar.Value = 0

            BuildReportList()
            FillCountyList()
            FillGrantList()
            FillStaffList()
            FillLettersList()

            If Me.GarvadorApp.State = Constants.States.Michigan Then
                TransmitDataToDNMToolStripMenuItem.Visible = False
            Else
                TransmitDataToDNMToolStripMenuItem.Visible = False
            End If

            ' The Access-style '*' wildcard counts grants whose department number contains CARES.
            Dim cmdcare As String = "Select count(GrantID) from [Grant Codes] where DepartmentNumber like '*CARES*'"
            Dim countcares As Object = GarvadorApp.DataClient.ExecuteScalar(cmdcare)
            ' A DBNull result is treated as a count of zero, so the CARES checkbox is shown only
            ' when at least one such grant exists.
            If IsDBNull(countcares) OrElse IsDBNull(countcares) Then countcares = 0
            If countcares < 1 Then chkExcludeCARES.Visible = False Else chkExcludeCARES.Visible = True


            ' A failed schema update is reported but does not stop start-up; the form still
            ' finishes loading.
            Try
                GARVADOR.WindowsForms.UpdateDb.AddGenderTable(GarvadorApp)
            Catch ex As Exception
                MessageBox.Show(Me, "ZenviNix Manager needs to update your file structure, but it's unable to do so because of another user's activity." _
                & Environment.NewLine & "Please ask everyone to exit ZenviNix and GARVADOR applications, and run ZenviNix Manager again." _
                & Environment.NewLine & Environment.NewLine & "If you receive this message again, it's because some user has experienced an abnormal termination." _
                & Environment.NewLine & "You will then need to ask all GARVADOR/ZenviNix users to reboot their computers before running ZenviNix Manager again." _
                & Environment.NewLine & Environment.NewLine & "If you are still experiencing this message after the above steps, please perform a compact and repair on your database, and then try again", "File Server Update Failed", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try

        Catch exe As Exception
            DoException(exe)
            Environment.Exit(0)
        Finally
            Cursor = Cursors.Default
            If CloseCalled = False Then
                ' On a normal finish the label shows which database file the app is connected to.
                lblFileServer.Text = "Connected to: " & GarvadorApp.AccessPath
            Else
                Me.Close()
            End If
        End Try

    End Sub

#End Region

#Region "Form Functions"

    Private Sub frmMain_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        tooltipDoNotResize.SetToolTip(chkDoNotResize, "When checked, the controls on the forms will not be automatically resized when the form is resized.")

        Try

            Initialize()

            ' Version checks are skipped under the debugger and for remote apps, which also have
            ' the Update menu hidden.
            If System.Diagnostics.Debugger.IsAttached = False AndAlso My.CustomizedMyModule.GarvadorApp.IsRemoteApp = False Then
                My.CustomizedMyModule.CheckVersion.CheckAsync(System.Configuration.ConfigurationManager.AppSettings("VersionCheckUrl"))
            End If

            ' The defaults cover the fiscal year starting October 1 of last year, up to the end of
            ' the last completed quarter. In May, for example, the range runs from October 1 of
            ' last year to March 31 of this year. From October to December it covers the whole
            ' previous fiscal year, ending September 30 of this year.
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

            Text = "ZenviNix Manager v" & Application.ProductVersion.Split(".")(0) & "." & Application.ProductVersion.Split(".")(1)

        Catch ex As Exception
            DoException(ex)
        End Try
    End Sub

    Private Sub frmMain_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        ' Errors while saving settings are swallowed so they cannot stop the window from closing.
        Try
            GarvadorApp.SaveSettings()
        Catch ex As Exception
        End Try

        ' A report thread still running when the window closes is aborted rather than awaited.
        If Not thdReport Is Nothing Then
            If thdReport.IsAlive Then
                thdReport.Abort()
                thdReport = Nothing
            End If
        End If
    End Sub

    Private Sub NewVersionDownloadProgress(ByVal newVer As String, ByVal pct As Single)
        ' Formats the percentage with two decimals, so 42.5 is shown as "Downloaded 42.50%".
        ProgressMessage("Downloaded " & pct.ToString("n2") & "%")
    End Sub

    ''' <summary>
    ''' Rebuilds the status bar from scratch with three panels: user name, status text and progress.
    ''' Clearing first keeps repeated Initialize calls from adding duplicate panels.
    ''' </summary>
    Private Sub InitializeStatusBar()
        Dim sbPUser As New StatusBarPanel
        Dim sbPInfo As New StatusBarPanel
        Dim sbPProgress As New StatusBarPanel

        sbPUser.Name = "sbPanelUserName"
        sbPUser.Text = (GarvadorApp.User.FirstName & " " & GarvadorApp.User.LastName).Trim
        sbPUser.AutoSize = StatusBarPanelAutoSize.Contents

        sbPInfo.Name = "sbPanelInfo"
        sbPInfo.Text = "Ready"
        sbPInfo.Width = 200
        sbPInfo.AutoSize = StatusBarPanelAutoSize.Spring

        sbPProgress.Name = "sbPanelProgress"
        sbPProgress.AutoSize = StatusBarPanelAutoSize.Spring

        With StatusBar
            .Panels.Clear()
            .Panels.Add(sbPUser)
            .Panels.Add(sbPInfo)
            .Panels.Add(sbPProgress)
            .ShowPanels = True
            ' 2 is the zero-based index of sbPProgress among the panels just added.
            .setProgressBar = 2
            .progressBar.Minimum = 0
            .progressBar.Maximum = 100
            .SizingGrip = False
        End With
    End Sub

    Private Sub CheckUserLevel()
        ' Every higher level also counts, for manager as for admin.
        Dim _ISmanager As Boolean = GarvadorApp.UserLevel >= MINIMUM_USERLEVEL
        ' The admin threshold is a fixed level of 10, while the manager threshold comes from
        ' MINIMUM_USERLEVEL.
        Dim _ISadmin As Boolean = GarvadorApp.UserLevel >= 10
        BackupToolStripMenuItem.Visible = _ISadmin AndAlso Not My.CustomizedMyModule.GarvadorApp.IsRemoteApp
        ConfigToolStripMenuItem.Visible = _ISmanager
        ToolStripSeparator1.Visible = _ISmanager
        ' Hours allocation needs both manager level and a Florida installation.
        HoursAllocationMenuItem.Visible = _ISmanager AndAlso GarvadorApp.State = Constants.States.Florida
    End Sub

    ''' <summary>
    ''' Builds the report dropdown from the installation type (P2P or not) and its state, keeping
    ''' the labels in alphabetical order. Each item pairs a ReportConstants.Reports value with its
    ''' display text. The placeholder entry uses Reports.None.
    ''' </summary>
    Private Sub BuildReportList()
        acReports.Items.Clear()
        acReports.Items.Add(New WinFormControls.cComboBoxItem(ReportConstants.Reports.None, ">>>Select Report"))

        If GarvadorApp.IsP2P = False Then
            acReports.Items.Add(New WinFormControls.cComboBoxItem(ReportConstants.Reports.RSA704, "704 Report (MS Word)"))
            If GarvadorApp.State = Constants.States.California Then
                acReports.Items.Add(New WinFormControls.cComboBoxItem(ReportConstants.Reports.BFSMonthlyReport, "CA BFS Monthly Report (MS Word)"))
                acReports.Items.Add(New WinFormControls.cComboBoxItem(ReportConstants.Reports.CILR, "CA CILR Report (MS Excel)"))
            End If
        End If
        acReports.Items.Add(New WinFormControls.cComboBoxItem(ReportConstants.Reports.ConsumerSummary, "Consumer Summary Report (MS Excel)"))
        If GarvadorApp.IsP2P Then acReports.Items.Add(New WinFormControls.cComboBoxItem(ReportConstants.Reports.P2PFormIV, "Form IV Report (MS Word)"))
        If Not GarvadorApp.IsP2P AndAlso GarvadorApp.State = Constants.States.Florida Then
            acReports.Items.Add(New WinFormControls.cComboBoxItem(ReportConstants.Reports.FLVRMonthly, "FL VR Monthly Report (MS Word)"))
        End If
        acReports.Items.Add(New WinFormControls.cComboBoxItem(ReportConstants.Reports.GeoClientProfile, "Geographic Client Profile (MS Excel)"))
        If GarvadorApp.State = Constants.States.California Then
            ' The site profile is loaded from the database only for California, to decide whether
            ' the HIV report is offered from the center name.
            Dim sp As New GARVADOR.Core.cSiteProfile(GarvadorApp.DataClient)
            sp.Load()
            If sp.CenterName.Contains("Zenrolio") Then
                acReports.Items.Add(New WinFormControls.cComboBoxItem(ReportConstants.Reports.SDHIVServiceReport, "HIV Monthly Status Report (MS Excel)"))
            End If
        End If

        If Not GarvadorApp.IsP2P Then
            If GarvadorApp.State = Constants.States.NewYork Then
                acReports.Items.Add(New WinFormControls.cComboBoxItem(ReportConstants.Reports.NYVESIDPartII, "NYS ACCES-VR Report Part II (MS Word)"))
                acReports.Items.Add(New WinFormControls.cComboBoxItem(ReportConstants.Reports.NYACCESDetail, "NYS ACCES-VR Report Part II Detail (MS Excel)"))
            End If
            If GarvadorApp.State = Constants.States.Michigan Then
                acReports.Items.Add(New WinFormControls.cComboBoxItem(ReportConstants.Reports.MIQtrReport, "MI Quarterly Report (MS Excel)"))
            End If
            If GarvadorApp.State = Constants.States.Ohio Then
                acReports.Items.Add(New WinFormControls.cComboBoxItem(ReportConstants.Reports.MIQtrReport, "OH SPIL Report (MS Excel)"))
            End If
        End If
        If GarvadorApp.IsP2P Then
            acReports.Items.Add(New WinFormControls.cComboBoxItem(ReportConstants.Reports.ParentMatches, "P2P Parent Matches Report (MS Excel)"))
            acReports.Items.Add(New WinFormControls.cComboBoxItem(ReportConstants.Reports.P2PNewSupportParents, "P2P New Support Parents (MS Excel)"))
            acReports.Items.Add(New WinFormControls.cComboBoxItem(ReportConstants.Reports.P2PSpreadsheet, "P2P Spreadsheet Report (MS Excel)"))
            acReports.Items.Add(New WinFormControls.cComboBoxItem(ReportConstants.Reports.P2PSummary, "P2P Summary Report (MS Word)"))
        End If
        acReports.Items.Add(New WinFormControls.cComboBoxItem(ReportConstants.Reports.PeopleReport, "People Report (MS Excel)"))
        acReports.Items.Add(New WinFormControls.cComboBoxItem(ReportConstants.Reports.RSATitleVIIChapter2, "RSA Title VII Chapter 2 (MS Word)"))
        acReports.Items.Add(New WinFormControls.cComboBoxItem(ReportConstants.Reports.RSATitleVIIChapter2Detail, "RSA Title VII Chapter 2 Detail (MS Excel)"))
        If GarvadorApp.State = Constants.States.SouthDakota Then
            acReports.Items.Add(New WinFormControls.cComboBoxItem(ReportConstants.Reports.SDBilling, "SD Billing Report (MS Excel)"))
            acReports.Items.Add(New WinFormControls.cComboBoxItem(ReportConstants.Reports.SDSpecialist, "SD Specialist Report (MS Excel)"))
        End If
        If Not GarvadorApp.IsP2P Then
            acReports.Items.Add(New WinFormControls.cComboBoxItem(ReportConstants.Reports.Services, "Services Report (MS Excel)"))
        End If
        acReports.Items.Add(New WinFormControls.cComboBoxItem(ReportConstants.Reports.UnduplicatedPeopleServed, "Unduplicated People Served (MS Excel)"))
        acReports.Items.Add(New WinFormControls.cComboBoxItem(ReportConstants.Reports.WorkLogReport, "Work Log Report (MS Excel)"))
        If GarvadorApp.IsP2P Then
            QCReportToolStripMenuItem.Visible = False
        End If

        ' Selects the placeholder and calls the handler directly, so dependent controls match the
        ' placeholder even if setting the index raised no change event.
        acReports.SelectedIndex = 0
        acReports_SelectedValueChanged(acReports, Nothing)
    End Sub
    ''' <summary>
    ''' Lists only counties that at least one person belongs to, each shown as "County (ST)" and
    ''' ordered by that label, with CountyID as the value.
    ''' </summary>
    Private Sub FillCountyList()
        Dim sSql As String = ""

        ' The binding must be removed before Items.Clear, because a bound ListBox does not allow
        ' its Items collection to be changed.
        lstCounty.DataSource = Nothing
        lstCounty.Items.Clear()

        sSql = "SELECT distinct People.CountyID,  Counties.County + ' (' + States.StateCode + ')' as CountyState FROM (People INNER JOIN Counties ON People.CountyID = Counties.CountyID) INNER JOIN States ON Counties.StateID = States.StateID Order by Counties.County + ' (' + States.StateCode + ')';"

        Dim dt As New DataTable
        Dim ds As New DataSet
        GarvadorApp.DataClient.DataAdapter(sSql).Fill(ds)
        dt = ds.Tables(0)

        lstCounty.DataSource = dt
        lstCounty.DisplayMember = "CountyState"
        lstCounty.ValueMember = "CountyID"
        lstCounty.SelectedItem = 0
    End Sub
    ''' <summary>
    ''' Binds the grants that have both a name and an ID, sorted by name. The same DataSource reset
    ''' comes first, as for the county list.
    ''' </summary>
    Private Sub FillGrantList()
        lstGrants.DataSource = Nothing
        lstGrants.Items.Clear()
        Dim sSql As String = ""
        sSql = "Select GrantId, GrantName from [Grant Codes] where GrantName is not Null and GrantId is not null Order by GrantName"
        Dim dt As New DataTable
        Dim ds As New DataSet
        GarvadorApp.DataClient.DataAdapter(sSql).Fill(ds)
        dt = ds.Tables(0)

        lstGrants.DataSource = dt
        lstGrants.DisplayMember = "GrantName"
        lstGrants.ValueMember = "GrantID"
        lstGrants.SelectedItem = 0
    End Sub
    Private Sub FillStaffList()
        acStaff.DataSource = Nothing
        ' IsNullCheck builds the null-substitution expression for the data client, so a missing
        ' name part becomes empty. The search string comes out as "Last, First", trimmed, for
        ' active users only.
        Dim sSql As String = "SELECT UserID, LTrim(RTrim(" & GarvadorApp.DataClient.IsNullCheck("[LastName] + "", """, """""") & " + " & GarvadorApp.DataClient.IsNullCheck("[Firstname]", """""") & ")) AS SearchString From [Database Users] Where Active = True " & _
                             "ORDER BY " & GarvadorApp.DataClient.IsNullCheck("LastName", "FirstName")
        acStaff.Fill(GarvadorApp.DataClient, sSql, True, 0, ">>>All Staff")

        acStaff.SelectedIndex = 0
    End Sub
    ''' <summary>
    ''' Fills the letter dropdown from a reader. The first entry is a placeholder with ID 0,
    ''' followed by each named letter sorted by name.
    ''' </summary>
    Private Sub FillLettersList()
        acLetters.Items.Clear()
        acLetters.Items.Add(New WinFormControls.cComboBoxItem(0, ">>>Please Select"))

        Dim sSql As String = ""

        sSql = "SELECT DISTINCT LetterID, LetterName FROM Letters Where LetterName is not null ORDER BY LetterName"
        Dim rdr As IDataReader = GarvadorApp.DataClient.ExecuteReader(sSql)
        While rdr.Read
            acLetters.Items.Add(New WinFormControls.cComboBoxItem(rdr("LetterID"), rdr("LetterName")))
        End While
        rdr.Close()
        rdr = Nothing

        acLetters.SelectedIndex = 0

    End Sub

    ''' <summary>
    ''' Used to lock the form while work runs. By default the exit button stays usable and is
    ''' relabeled Cancel while disabled. With applyToCancelButton it is disabled and enabled along
    ''' with the rest instead. Focus moves to whichever button is usable next.
    ''' </summary>
    Private Sub enableForm(ByVal enable As Boolean, Optional ByVal applyToCancelButton As Boolean = False)
        MainMenu.Enabled = enable
        bottomSplitContainer.Panel1.Enabled = enable
        btnDoReport.Enabled = enable
        If applyToCancelButton = True Then
            btnExit.Enabled = enable
        Else
            btnExit.Text = IIf(enable, "E&xit", "&Cancel")
        End If
        If enable Then
            btnDoReport.Focus()
        Else
            btnExit.Focus()
        End If
    End Sub


    ''' <summary>
    ''' Returns the selected CountyIDs as a comma-separated list. Selecting IDs 3 and 7 gives "3,7",
    ''' and an empty string means nothing is selected.
    ''' </summary>
    Private Function getSelectedCounties() As String
        Dim ids As String = ""
        For Each item As DataRowView In lstCounty.SelectedItems
            If ids <> "" Then ids &= ","
            ids &= item("CountyID").ToString
        Next
        Return ids
    End Function
    ''' <summary>
    ''' Same joining as getSelectedCounties, applied to the GrantID of each selected grant row.
    ''' </summary>
    Private Function getSelectedGrants() As String
        Dim ids As String = ""
        For Each item As DataRowView In lstGrants.SelectedItems
            If ids <> "" Then ids &= ","
            ids &= item("GrantID").ToString
        Next
        Return ids
    End Function



#End Region

End Class
