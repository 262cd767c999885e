' A Windows Forms editor for community goal history records. On load it fills the lookup combo
' boxes and builds one combo column in each of the Projects and Events grids. It then loads every
' record into a BindingSource, which the navigation bar drives and the detail controls bind to.
' Each move to another record points the two grids at that record's own Projects and Events lists.
' An edit in either grid saves the current record at once unless it is still new. In the PmhApp
' state, two combo boxes are relabelled and refilled from other lookup tables.
Imports WinFormControls
Imports GARVADOR.Core
Imports GARVADOR.WindowsForms
Imports fenvibex.DataTools

Public Class frmCommunityActivities
    Inherits GARVADOR.WindowsForms.GARVADORForm
    ''' <summary>
    ''' Declared WithEvents so the PositionChanged handler attaches when BindSrc first assigns it.
    ''' The grid handlers read this field directly, so they depend on BindForm having already gone
    ''' through BindSrc.
    ''' </summary>
    Dim WithEvents m_BindingSource As BindingSource
#Region "Properties"
    ''' <summary>
    ''' Creates the BindingSource lazily on first use, so every later access shares one instance and
    ''' one event hookup.
    ''' </summary>
    Private ReadOnly Property BindSrc As BindingSource
        Get
            If m_BindingSource Is Nothing Then
                m_BindingSource = New BindingSource
            End If
            Return m_BindingSource
        End Get
    End Property
#End Region

    Private Sub BuildGrids()
        Dim SQL As String

        ' Leaves the blank new row visible so users can add project and event links to the current
        ' record.
        dgvProjects.AllowUserToAddRows = True
        dgvEvents.AllowUserToAddRows = True

        Dim ColProjectID As New DataGridViewComboBoxColumn
        ColProjectID.HeaderText = "Projects"
        ColProjectID.DataPropertyName = "ProjectID"
        ColProjectID.Name = "ProjectID"
        ' The list from GetDataSource is read through its Display and Value members, so the grid
        ' stores the ID and shows the name.
        ColProjectID.DisplayMember = "Display"
        ColProjectID.ValueMember = "Value"
        SQL = "SELECT ProjectID, ProjectName FROM Projects where ProjectName is not null ORDER BY ProjectName"
        ColProjectID.DataSource = cComboBoxItem.GetDataSource(GarvadorApp.DataClient, SQL, "ProjectID", "ProjectName", True, "")
        ColProjectID.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        ' An empty combo cell writes DBNull back to the record's ProjectID and shows as blank text
        ' rather than failing to match an item.
        ColProjectID.DefaultCellStyle.DataSourceNullValue = DBNull.Value
        ColProjectID.DefaultCellStyle.NullValue = ""

        Call dgvProjects.AddColumn(ColProjectID)

        Dim ColEventID As New DataGridViewComboBoxColumn
        ColEventID.HeaderText = "Events"
        ColEventID.DataPropertyName = "EventID"
        ColEventID.Name = "EventID"
        ColEventID.DisplayMember = "Display"
        ColEventID.ValueMember = "Value"
        SQL = "SELECT EventID, EventName FROM Events where EventName Is Not null ORDER BY EventName"
        ColEventID.DataSource = cComboBoxItem.GetDataSource(GarvadorApp.DataClient, SQL, "EventID", "EventName", True, "")
        ColEventID.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        ColEventID.DefaultCellStyle.DataSourceNullValue = DBNull.Value
        ColEventID.DefaultCellStyle.NullValue = ""

        Call dgvEvents.AddColumn(ColEventID)
    End Sub

    Public Sub New(ByRef _GarvadorApp As cApp)

        MyBase.New(_GarvadorApp, My.Resources.ManagerIcon)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Private Sub FillDropDowns()
        Dim SQL As String

        SQL = "Select UserID, Initials FROM [Database Users] ORDER BY Initials ASC"
        acStaff.Fill(GarvadorApp.DataClient, SQL, True, 0, "")


        SQL = "SELECT GoalID, Goal FROM [Community Goal Codes] ORDER BY Goal"
        acGoalType.Fill(GarvadorApp.DataClient, SQL, True, 0, "")

        SQL = "SELECT IssueID, Issue FROM [Community Issue Codes] ORDER BY Issue"
        acIssue.Fill(GarvadorApp.DataClient, SQL, True, 0, "")

        SQL = "SELECT ActivityID, Activity FROM [Community Activity Codes] ORDER BY Activity"
        acActivityType.Fill(GarvadorApp.DataClient, SQL, True, 0, "")

        SQL = "SELECT OutcomeScoreID, OutcomeScore FROM [Outcome Scores]"
        acOutcomeScore.Fill(GarvadorApp.DataClient, SQL, True, 0, "")

        SQL = "SELECT ATOutreachID, [Description] FROM [AT Targeted Outreach] ORDER BY [Description]"
        acATTargetedOutreach.Fill(GarvadorApp.DataClient, SQL, True, 0, "")

    End Sub

    Private Sub BindForm()
        Dim Activities As cColCommunityGoalHistory
        ' Clears the old bindings first, because adding a second binding to a property that is
        ' already bound throws; only direct children of pnlMain are cleared.
        For Each ctrl As Control In pnlMain.Controls
            ctrl.DataBindings.Clear()
        Next
        Activities = New cColCommunityGoalHistory(GarvadorApp.DataClient, False)
        Call Activities.CollectAll()
        ' Setting the data source raises PositionChanged, which hands the first record's lists to
        ' the grids.
        BindSrc.DataSource = Activities
        navBar.BindingSource = BindSrc
        ' An empty table gets one new record added before the bindings below are created, so the
        ' controls always bind to at least one item.
        If Activities.Count = 0 Then btnNew_Click(Nothing, Nothing)

        ' OnPropertyChanged pushes each keystroke or selection into the record immediately instead
        ' of waiting for the control to lose focus.
        txtCommunityActivities.DataBindings.Add("Text", BindSrc, "GoalName", False, DataSourceUpdateMode.OnPropertyChanged)
        txtStartDate.DataBindings.Add("Date", BindSrc, "GoalStartDate", False, DataSourceUpdateMode.OnPropertyChanged)
        txtTargetDate.DataBindings.Add("Date", BindSrc, "GoalEndDate", False, DataSourceUpdateMode.OnPropertyChanged)
        txtEndDate.DataBindings.Add("Date", BindSrc, "GoalFinishDate", False, DataSourceUpdateMode.OnPropertyChanged)
        txtNotes.DataBindings.Add("Text", BindSrc, "Notes", False, DataSourceUpdateMode.OnPropertyChanged)

        acStaff.DataBindings.Add("SelectedValue", BindSrc, "UserID", False, DataSourceUpdateMode.OnPropertyChanged)
        acOutcomeScore.DataBindings.Add("SelectedValue", BindSrc, "OutcomeScore", False, DataSourceUpdateMode.OnPropertyChanged)
        acIssue.DataBindings.Add("SelectedValue", BindSrc, "IssueID", False, DataSourceUpdateMode.OnPropertyChanged)
        acActivityType.DataBindings.Add("SelectedValue", BindSrc, "ActivityID", False, DataSourceUpdateMode.OnPropertyChanged)
        acATTargetedOutreach.DataBindings.Add("SelectedValue", BindSrc, "ATOutreachID", False, DataSourceUpdateMode.OnPropertyChanged)

        txtObjectives.DataBindings.Add("Text", BindSrc, "Objectives", False, DataSourceUpdateMode.OnPropertyChanged)
        txtOutcomes.DataBindings.Add("Text", BindSrc, "Outcomes", False, DataSourceUpdateMode.OnPropertyChanged)

        acGoalType.DataBindings.Add("SelectedValue", BindSrc, "GoalID", False, DataSourceUpdateMode.OnPropertyChanged)
    End Sub

    ''' <summary>
    ''' Each record carries its own Projects and Events lists, and the grids are pointed at them on
    ''' every move. When the list is empty, or the position is still -1 as the data source is set
    ''' (where Mono's Current throws rather than giving Nothing), the grids keep their previous
    ''' source.
    ''' </summary>
    Private Sub m_BindingSource_PositionChanged(sender As Object, e As EventArgs) Handles m_BindingSource.PositionChanged
        If m_BindingSource.Position > -1 AndAlso m_BindingSource.Current IsNot Nothing Then
            dgvProjects.DataSource = CType(m_BindingSource.Current, cCommunityGoalHistory).Projects
            dgvEvents.DataSource = CType(m_BindingSource.Current, cCommunityGoalHistory).Events
        End If
    End Sub

    ''' <summary>
    ''' Any change in the Projects grid saves the whole current record with Update(True), then
    ''' reassigns the grid so it shows the list as saved. A record that is still new is not saved
    ''' here. The cast assumes a current item exists.
    ''' </summary>
    Private Sub dgvProjects_CurrentDataChanged(sender As Object, RowIndex As Integer) Handles dgvProjects.CurrentDataChanged
        If Not CType(m_BindingSource.Current, cCommunityGoalHistory).IsNew Then
            Call CType(m_BindingSource.Current, cCommunityGoalHistory).Update(True)
            dgvProjects.DataSource = CType(m_BindingSource.Current, cCommunityGoalHistory).Projects
        End If
    End Sub

    ''' <summary>
    ''' Mirrors the Projects handler for the Events grid.
    ''' </summary>
    Private Sub dgvEvents_CurrentDataChanged(sender As Object, RowIndex As Integer) Handles dgvEvents.CurrentDataChanged
        If Not CType(m_BindingSource.Current, cCommunityGoalHistory).IsNew Then
            Call CType(m_BindingSource.Current, cCommunityGoalHistory).Update(True)
            dgvEvents.DataSource = CType(m_BindingSource.Current, cCommunityGoalHistory).Events
        End If
    End Sub

    Private Sub btnNew_Click(sender As System.Object, e As System.EventArgs) Handles btnNew.Click
        ' The new record is created with the signed-in user's ID; BindForm also calls this with
        ' Nothing arguments when the table is empty.
        Dim Activity As New cCommunityGoalHistory(GarvadorApp.DataClient, False, GarvadorApp.User.UserID)
        Call navBar.Add(Activity)
        txtCommunityActivities.Focus()
    End Sub

    Private Sub btnDelete_Click(sender As System.Object, e As System.EventArgs) Handles btnDelete.Click
        ' Removes the current item through the navigation bar, passing it a fresh record created
        ' with user ID 0.
        Call navBar.DeleteCurrentItem(New cCommunityGoalHistory(GarvadorApp.DataClient, False, 0))
    End Sub

    Private Sub btnSpell_Click(sender As System.Object, e As System.EventArgs) Handles btnSpell.Click
        Dim newText As String

        ' The notes box is selected first, so the spelling check always works on it and the focus
        ' returns there.
        txtNotes.Select()
        Me.Cursor = Cursors.WaitCursor
        Try
            newText = GarvadorApp.SpellCheck((txtNotes.Text))

            ' Because the notes binding updates on property change, the corrected text reaches the
            ' record as soon as it is assigned.
            txtNotes.Text = newText

            MessageBox.Show("The spelling check is complete.", "Spell Checker", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            MessageBox.Show("Unable to initialize spell checker.", "Initialization Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub btnExit_Click(sender As System.Object, e As System.EventArgs) Handles btnExit.Click
        Me.Close()
    End Sub

    Private Sub btnConfigIssues_Click(sender As System.Object, e As System.EventArgs) Handles btnConfigIssues.Click
        ' Pending edits are dealt with before the configuration dialog opens, because the current
        ' record is reloaded afterwards.
        Call Me.navBar.CheckForChanges(True, False, False)
        Dim frm As New frmIssueConfig(GarvadorApp)
        Call frm.ShowDialog()
        frm.Dispose()

        ' The data source is detached before refilling, so the issue list is rebuilt from the
        ' codes as edited in the dialog.
        acIssue.DataSource = Nothing
        Dim SQL As String = "SELECT IssueID, Issue FROM [Community Issue Codes] ORDER BY Issue"
        acIssue.Fill(GarvadorApp.DataClient, SQL, True, 0, "")

        ' Reloads the current record so its values match the refreshed issue list; this assumes a
        ' current item exists.
        CType(BindSrc.Current, cCommunityGoalHistory).ReLoad()
    End Sub

    Private Sub btnConfigActivities_Click(sender As System.Object, e As System.EventArgs) Handles btnConfigActivities.Click
        ' Same sequence as the issue configuration: settle changes, edit the codes, refill the
        ' list, then reload the current record.
        Call Me.navBar.CheckForChanges(True, False, False)

        Dim frm As New frmActivityTypeConfig(GarvadorApp)
        Call frm.ShowDialog()
        frm.Dispose()

        acActivityType.DataSource = Nothing
        Dim SQL As String = "SELECT ActivityID, Activity FROM [Community Activity Codes] ORDER BY Activity"
        acActivityType.Fill(GarvadorApp.DataClient, SQL, True, 0, "")

        CType(BindSrc.Current, cCommunityGoalHistory).ReLoad()

    End Sub

    Private Sub frmCommunityActivities_Load(sender As Object, e As System.EventArgs) Handles Me.Load
        ' Drop-downs and grid columns are set up before BindForm attaches bindings and supplies
        ' grid data.
        FillDropDowns()
        BuildGrids()
        Call BindForm()

        ' In this state both combo boxes stay bound to GoalID and ATOutreachID, so those
        ' properties receive CommunityServiceID and WorkLogID values instead.
        If GarvadorApp.State = cApp.ApplicationState.PmhApp Then
            lblGoalType.Text = "Outcome"
            acGoalType.AccessibleDescription = "Outcome"
            Dim SQL As String = ""
            SQL = "SELECT CommunityServices.CommunityServiceID, CommunityServices.CommunityDesc From CommunityServices ORDER BY CommunityServices.CommunityDesc"
            acGoalType.Fill(GarvadorApp.DataClient, SQL, True, 0, "")

            lblATTargetedOutreach.Text = "&Priority Area"
            SQL = "SELECT WorkLogCodes.WorkLogID, WorkLogCodes.WorkLogType FROM WorkLogCodes ORDER BY WorkLogCodes.WorkLogType"
            acATTargetedOutreach.Fill(GarvadorApp.DataClient, SQL, True, 0, "")
        End If
    End Sub

    Private Sub frmCommunityActivities_FirstActivated() Handles Me.OnFirstActivated
        If BindSrc.Count > 0 Then
            ' Current is typed Object, so IsNew is a late-bound call. A new record puts focus on
            ' the name field; an existing one puts it on the New button.
            If BindSrc.Current.IsNew Then
                Call txtCommunityActivities.Focus()
            Else
                Call btnNew.Focus()
            End If
        End If
    End Sub

    Private Sub frmCommunityActivities_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Select Case e.KeyCode
            Case Keys.F8
                ' F8 is marked handled and runs the same delete path as the Delete button.
                e.Handled = True
                Call btnDelete_Click(sender, e)
        End Select
    End Sub
End Class
