' Lists I&R referral records in a read-only grid and lets the user search them, open a referral in
' a detail dialog, store a quick anonymous referral, and export the grid to Excel. The
' constructor, and every successful data source initialization after it, runs InitializeForm.
' InitializeForm fills the dropdowns, builds the grid columns once, and runs a default date-range
' search. Each search handler writes a prefix into lblSearchResults before calling DoSearch, which
' rebinds the grid and appends the row count. Events from the detail dialog and the quick-entry
' button call DoSearch again, so the grid reflects the new or changed rows.
Imports GARVADOR.Core
Imports GARVADOR.WindowsForms
Imports fenvibex.DataTools
Imports System.ComponentModel
Imports System.Threading
Imports System.Configuration

Public Class frmIRLog_i
    Inherits GARVADOR.WindowsForms.GARVADORForm

    Private m_iSelectedRow As Integer
    ''' <summary>
    ''' Holds the detail dialog currently open. It is declared WithEvents so that RefreshGrid
    ''' receives the dialog's IandRAdded and IandRUpdated events while the dialog is shown modally.
    ''' </summary>
    Private WithEvents m_IRDetail As frmIRDetail

    ''' <summary>
    ''' InitializeForm must run after InitializeComponent because it configures the designer-created
    ''' controls. It can run again later from GarvadorApp_DataSourceInitialized, so everything it
    ''' does has to tolerate being repeated.
    ''' </summary>
    Public Sub New(ByRef _GarvadorApp As GARVADOR.WindowsForms.cApp)
        MyBase.New(_GarvadorApp, My.Resources.IR_log)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        InitializeForm()
    End Sub

#Region "Form Initialization"
    ''' <summary>
    ''' Rebuilds the form's data only when the new data source initialized successfully. On failure
    ''' the form keeps its current lists and grid.
    ''' </summary>
    Protected Sub GarvadorApp_DataSourceInitialized(ByVal sender As GARVADOR.WindowsForms.cApp, ByVal success As Boolean) Handles GarvadorApp.DataSourceInitialized
        If (success) Then InitializeForm()
    End Sub
    ''' <summary>
    ''' Loads acAddByName with one row per person, returning PersonID and a SearchString of the form
    ''' "Last First Phone". Each part goes through IsNullCheck so that a null column gives an empty
    ''' string instead of nulling the whole concatenation. Chr(34) supplies the double quotes that
    ''' delimit string literals in the SQL. For example, LastName "Lee", a null FirstName and
    ''' HomePhone "5551234" give "Lee " + "" + "5551234", and the trim then yields "Lee 5551234".
    ''' </summary>
    Private Sub fillPeople()
        Dim sSQL As String
        sSQL = "SELECT People.PersonID, LTrim(RTrim(" + _
GarvadorApp.DataClient.IsNullCheck("[LastName] + " & Chr(34) & " " & Chr(34), "" & Chr(34) & Chr(34)) + _
    " + " + GarvadorApp.DataClient.IsNullCheck("[Firstname] + " & Chr(34) & " " & Chr(34), Chr(34) & Chr(34)) + _
" + " + _
GarvadorApp.DataClient.IsNullCheck("[HomePhone]", Chr(34) & Chr(34)) & ")) AS SearchString " & _
    "From People " & _
    "ORDER BY " + GarvadorApp.DataClient.IsNullCheck("LastName", "FirstName") & ", " + GarvadorApp.DataClient.IsNullCheck("FirstName", "HomePhone")
        ' Runs on every GotFocus of acAddByName as well as during initialization, so people added
        ' through the detail dialog show up the next time the box is entered.
        acAddByName.Fill(GarvadorApp.DataClient, sSQL, True, -1, "")
    End Sub
    Private Sub InitializeForm()

        ' The update-check menu item and its separator are hidden together when the app runs
        ' remotely. The random check in the Load handler is skipped in the same case.
        tsCheckForUpdates.Visible = Not GarvadorApp.IsRemoteApp
        tsSeparatorCheckForUpdates.Visible = Not GarvadorApp.IsRemoteApp


        UpdateDb.AddAccessCategories(GarvadorApp)
        fillPeople()
        Me.FillOrgDropdowns()
        sbpFSPath.Text = "Connected to: " & GarvadorApp.AccessPath
        ' Both pickers start at midnight today, so the first search shows today's referrals.
        ' DoSearch adds one day to dtTo, which makes a single-day range cover the whole day.
        dtFrom.Value = New Date(Now.Year, Now.Month, Now.Day)
        dtTo.Value = dtFrom.Value

        ' The grid is read-only with full-row selection. The Enter-key handler and tsNewService
        ' both rely on SelectedRows(0) being a whole record.
        dgSummary.AllowUserToDeleteRows = False
        dgSummary.AllowUserToAddRows = False
        dgSummary.EditMode = DataGridViewEditMode.EditProgrammatically
        dgSummary.SelectionMode = DataGridViewSelectionMode.FullRowSelect
        dgSummary.ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        dgSummary.ColumnHeadersDefaultCellStyle.Font = New System.Drawing.Font(dgSummary.ColumnHeadersDefaultCellStyle.Font, FontStyle.Bold)

        ' The guard stops duplicate columns when InitializeForm runs again after a reconnect. HID
        ' is added first and PersonID second because the handlers read Cells(0) and Item(0, row)
        ' as the log ID and Cells(1) as the person ID. Keep that order if you add or move columns.
        If (dgSummary.Columns.Count = 0) Then
            Dim c As DataGridViewTextBoxColumn

            ' The HID and PersonID key columns are bound but hidden, so only the handlers use
            ' their values.
            c = New DataGridViewTextBoxColumn
            c.DataPropertyName = "HID"
            c.Name = "HID"
            c.Visible = False
            c.ReadOnly = True
            dgSummary.AddColumn(c)

            c = New DataGridViewTextBoxColumn
            c.DataPropertyName = "PersonID"
            c.Name = "PersonID"
            c.Visible = False
            c.ReadOnly = True
            dgSummary.AddColumn(c)

            c = New DataGridViewTextBoxColumn
            c.HeaderText = "Contact Name"
            c.DataPropertyName = "ConsumerName"
            c.Name = "ConsumerName"
            c.ReadOnly = True
            c.AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
            dgSummary.AddColumn(c)

            c = New DataGridViewTextBoxColumn
            c.HeaderText = "Request Date"
            c.DataPropertyName = "RequestDate"
            c.Name = "RequestDate"
            c.ReadOnly = True
            c.AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
            dgSummary.AddColumn(c)

            ' Org fills the leftover width but never shrinks below 100 pixels. Notes also fills
            ' the leftover width, with a 50-pixel floor.
            c = New DataGridViewTextBoxColumn
            c.HeaderText = "Referred To Org"
            c.DataPropertyName = "Org"
            c.Name = "Org"
            c.ReadOnly = True
            c.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
            c.MinimumWidth = 100
            dgSummary.AddColumn(c)

            c = New DataGridViewTextBoxColumn
            c.HeaderText = "Referred To Staff"
            c.DataPropertyName = "ReferredTo"
            c.Name = "ReferredTo"
            c.ReadOnly = True
            c.AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
            c.MinimumWidth = 100
            dgSummary.AddColumn(c)

            c = New DataGridViewTextBoxColumn
            c.HeaderText = "Staff"
            c.DataPropertyName = "Staff"
            c.Name = "Staff"
            c.ReadOnly = True
            c.AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
            dgSummary.AddColumn(c)

            c = New DataGridViewTextBoxColumn
            c.HeaderText = "Notes"
            c.DataPropertyName = "Notes"
            c.Name = "Notes"
            c.ReadOnly = True
            c.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
            c.MinimumWidth = 50
            dgSummary.AddColumn(c)
        End If

        ' A call with no arguments searches by the dtFrom and dtTo date range.
        DoSearch()
    End Sub
    ''' <summary>
    ''' Both org combos receive the same query result, sorted by name, with null IDs excluded. The
    ''' tsNewOrg handler calls this again so that a newly added organization appears.
    ''' </summary>
    Private Sub FillOrgDropdowns()
        Dim sSQL As String

        sSQL = "SELECT OrganizationID, OrgName FROM [Organizations] where OrganizationID is not Null ORDER BY OrgName ASC"

        acRefFromOrg.Fill(GarvadorApp.DataClient, sSQL, True, -1, "")
        acRefToOrg.Fill(GarvadorApp.DataClient, sSQL, True, -1, "")
    End Sub
    ''' <summary>
    ''' An argument of -1 means "none". (-1, -1) opens a new contact, (person, -1) opens a new
    ''' service for that person, and (-1, log) opens an existing referral. The dialog is modal, so
    ''' the grid refresh comes through the dialog's events while it is open, and the dialog is
    ''' disposed once ShowDialog returns.
    ''' </summary>
    Private Sub ShowDetail(ByVal _PersonID As Integer, ByVal _LogID As Integer)
        If m_IRDetail IsNot Nothing Then m_IRDetail.Close()
        m_IRDetail = New frmIRDetail(GarvadorApp, _PersonID, _LogID)
        m_IRDetail.ShowDialog(Me)
        m_IRDetail.Dispose()
    End Sub
    ''' <summary>
    ''' The add-organization dialog is modal, and Using disposes it when it closes.
    ''' </summary>
    Private Sub OpenOrgAdd()
        Using orgAdd As New frmOrgAdd(GarvadorApp)
            orgAdd.ShowDialog(Me)
        End Using
    End Sub
#End Region

#Region "Form Controls"
#Region "DataGridView Events"
    ''' <summary>
    ''' A RowIndex of -1 means the header was double-clicked, so only data rows open the detail
    ''' dialog. The HID in column 0 is passed as the log ID.
    ''' </summary>
    Private Sub dgSummary_CellDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgSummary.CellDoubleClick
        If e.RowIndex >= 0 AndAlso e.RowIndex < dgSummary.DataSource.Rows.Count Then
            dgSummary.Rows(e.RowIndex).Selected = True
            ShowDetail(-1, dgSummary.Item(0, e.RowIndex).Value)
        End If
    End Sub
    ''' <summary>
    ''' Any non-default phone, person ID or last name is added as a filter, and these filters
    ''' replace the date range. The date range is used only when all three are empty.
    ''' </summary>
    Private Sub DoSearch(Optional ByVal HomePhone As String = "", Optional ByVal PersonID As Long = -1, Optional ByVal LastName As String = "")
        Dim ds As New DataSet
        Dim sb As New CBuildSQL

        ' Resets the person picker to its first item on every search. Callers that need the
        ' selected person must read it before calling.
        If Me.acAddByName.Items.Count > 0 Then
            Me.acAddByName.SelectedIndex = 0
        End If

        ' Builds the summary query. ConsumerName is "Last, First". Org is the first non-empty
        ' referred-to organization name, taken with TOP 1. ReferredTo and Staff come from two
        ' joins to Database Users, on ReferralID and on UserID. The LEFT JOINs keep referrals that
        ' have no referred-to user or staff user. The INNER JOINs drop referrals whose service has
        ' no matching ISService code.
        sb.SQL = "SELECT [People-Services-Referrals Junction].HID, People.PersonID, " + GarvadorApp.DataClient.IsNullCheck("[People].[LastName] + " & Chr(34) & ", " & Chr(34), Chr(34) & Chr(34)) & " + " + GarvadorApp.DataClient.IsNullCheck("[People].[FirstName]", Chr(34) & Chr(34)) & " AS ConsumerName, [People-Services-Referrals Junction].RequestDate, " & _
            "[People-Services-Referrals Junction].Hours, (SELECT TOP 1 Organizations.OrgName FROM [People-Referrals-Orgs Junction] INNER JOIN Organizations ON [People-Referrals-Orgs Junction].OrganizationID = Organizations.OrganizationID WHERE OrgName <> " & Chr(34) & Chr(34) & " AND ((([People-Referrals-Orgs Junction].HID)=[People-Services-Referrals Junction].HID))) as Org, " & _
            GarvadorApp.DataClient.IsNullCheck("[Database Users].[LastName] + " & Chr(34) & ", " & Chr(34), Chr(34) & Chr(34)) & " + " & GarvadorApp.DataClient.IsNullCheck("[Database Users].[FirstName]", Chr(34) & Chr(34)) & " AS ReferredTo, Staff.Initials AS Staff, " & _
            "[People-Services-Referrals Junction].Notes " & _
            "FROM (((([People-Services-Referrals Junction] INNER JOIN People ON [People-Services-Referrals Junction].PersonID = People.PersonID) " & _
            "INNER JOIN Services ON [People-Services-Referrals Junction].ServiceID = Services.ServiceID) INNER JOIN [ISService Codes] ON Services.ISServiceCode = [ISService Codes].ISServiceCodeID) LEFT JOIN [Database Users] ON [People-Services-Referrals Junction].ReferralID = [Database Users].UserID) LEFT JOIN [Database Users] Staff ON [People-Services-Referrals Junction].UserID = Staff.UserID "
        If HomePhone <> "" Then sb.AddItem("People.HomePhone=" & fenvibex.DataTools.CDataClientBase.Quote(HomePhone))
        If PersonID <> -1 Then sb.AddItem("People.PersonID=" & PersonID)
        ' "*" typed by the user becomes the SQL wildcard "%". For example, "Sm*" becomes LIKE on
        ' the quoted value "Sm%".
        If LastName <> "" Then sb.AddItem("People.LastName LIKE " & fenvibex.DataTools.CDataClientBase.Quote(LastName.Replace("*", "%")))
        ' The range is half-open. With both pickers on the same day D, the filter is D <=
        ' RequestDate < D+1, which includes times after midnight on D.
        If sb.Count = 0 Then
            sb.AddItem("[People-Services-Referrals Junction].RequestDate >= " & GarvadorApp.DataClient.FormatDate(dtFrom.Value, False))
            sb.AddItem("[People-Services-Referrals Junction].RequestDate < " & GarvadorApp.DataClient.FormatDate(dtTo.Value.AddDays(1), False))
        End If
        ' Newest referrals are listed first.
        sb.Order = "[People-Services-Referrals Junction].RequestDate DESC"
        With GarvadorApp.DataClient.DataAdapter(sb.SQL)
            ' Mapping the default table name to IRSummary lets the grid and exportToExcel find the
            ' result by that name. The grid is bound directly to this DataTable.
            .TableMappings.Add("Table", "IRSummary")
            .Fill(ds)
            dgSummary.DataSource = ds.Tables("IRSummary")
        End With

        ' A date-range search sets the label to "None". Otherwise the count is appended to the
        ' prefix the caller wrote just before, for example "Last Name: " becomes "Last Name: 3
        ' referrals."
        If HomePhone = "" AndAlso PersonID = -1 AndAlso LastName = "" Then
            lblSearchResults.Text = "None"
        Else
            lblSearchResults.Text = lblSearchResults.Text & ds.Tables("IRSummary").Rows.Count & " referrals."
        End If
    End Sub
    ''' <summary>
    ''' Clears every search field so that the following call falls back to the date range.
    ''' </summary>
    Private Sub btnShow_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnShow.Click
        acAddByName.SelectedIndex = 0
        txtLastNameSearch.Text = ""
        txtHomePhone.Text = ""
        DoSearch()
    End Sub
    ''' <summary>
    ''' After the dialog adds or updates a referral, the grid is rebuilt as a date-range search. Any
    ''' earlier phone or name filter is replaced.
    ''' </summary>
    Private Sub RefreshGrid(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_IRDetail.IandRAdded, m_IRDetail.IandRUpdated
        DoSearch()
    End Sub
#End Region

#Region "Search Controls"
    ''' <summary>
    ''' The search runs only for numeric text. VB's IsNumeric rejects values such as "555-1234", so
    ''' a number typed with separators does not trigger a search. Focus then moves to the grid so
    ''' the results can be browsed with the keyboard.
    ''' </summary>
    Private Sub txtHomePhone_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtHomePhone.Leave
        If txtHomePhone.Text <> "" AndAlso IsNumeric(Me.txtHomePhone.Text) Then
            lblSearchResults.Text = "Home Phone: "
            DoSearch(Me.txtHomePhone.Text)
            Me.dgSummary.Focus()
        End If
    End Sub
    ''' <summary>
    ''' The Enter-key path repeats the Leave logic, so the phone search fires without leaving the
    ''' box.
    ''' </summary>
    Private Sub txtHomePhone_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtHomePhone.KeyUp
        If e.KeyCode = Keys.Enter Then
            If txtHomePhone.Text <> "" AndAlso IsNumeric(Me.txtHomePhone.Text) Then
                lblSearchResults.Text = "Home Phone: "
                DoSearch(Me.txtHomePhone.Text)
                Me.dgSummary.Focus()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Any non-empty text triggers the search, and DoSearch turns "*" into a LIKE wildcard.
    ''' </summary>
    Private Sub txtLastNameSearch_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtLastNameSearch.Leave
        If Me.txtLastNameSearch.Text <> "" Then
            lblSearchResults.Text = "Last Name: "
            DoSearch(, , Me.txtLastNameSearch.Text)
            Me.dgSummary.Focus()
        End If
    End Sub
    Private Sub txtLastNameSearch_KeyUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtLastNameSearch.KeyUp
        If e.KeyCode = Keys.Enter Then
            If Me.txtLastNameSearch.Text <> "" Then
                lblSearchResults.Text = "Last Name: "
                DoSearch(, , Me.txtLastNameSearch.Text)
                Me.dgSummary.Focus()
            End If
        End If
    End Sub
#End Region

#Region "Misc Controls"
    ''' <summary>
    ''' The checkbox is the inverse of the base form's ResizeControls flag.
    ''' </summary>
    Private Sub chkDoNotResize_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkDoNotResize.CheckedChanged
        Me.ResizeControls = Not chkDoNotResize.Checked
    End Sub
    ''' <summary>
    ''' Sets the tooltips and a window title that includes the app's display version.
    ''' </summary>
    Private Sub frmIRLog_i_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Me.tooltipExportToExcel.SetToolTip(Me.btnExportToExcel, "Click to export the data currently showing in the grid to an Excel file.")
        Me.tooltipDoNotResize.SetToolTip(Me.chkDoNotResize, "When checked, the controls on the forms will not be automatically resized when the form is resized.")
        Me.Text = "ZenviNix IR Log " & "v" & Me.GarvadorApp.DisplayVersion

        ' Random.Next(1, 11) returns 1 through 10, so matching 1 or 2 checks for a new version on
        ' about 20% of launches. The check is skipped under a debugger and for remote apps. The
        ' URL comes from the VersionCheckUrl app setting.
        If (Not Debugger.IsAttached AndAlso Not My.CustomizedMyModule.GarvadorApp.IsRemoteApp) Then
            Dim rnd As New Random(System.DateTime.Now.Millisecond)
            Dim num = rnd.Next(1, 11)
            If (num = 1 OrElse num = 2) Then Me.GarvadorApp.CheckVersion(System.Configuration.ConfigurationManager.AppSettings("VersionCheckUrl"))
        End If
    End Sub
    ''' <summary>
    ''' Makes the checkbox reflect the current ResizeControls value the first time the form is
    ''' activated.
    ''' </summary>
    Private Sub frmIRLog_i_FirstActivated() Handles Me.OnFirstActivated
        Me.chkDoNotResize.Checked = Not Me.ResizeControls
    End Sub
    ''' <summary>
    ''' F5, F9 and F11 move focus to the person picker, the last-name box and the phone box. Enter
    ''' opens the selected referral only when the grid is the active control and a row is selected.
    ''' Otherwise Enter is left unhandled.
    ''' </summary>
    Private Sub frmIRLog_i_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.F5 Then
            acAddByName.Focus()
            e.Handled = True
            Exit Sub
        End If
        If e.KeyCode = Keys.F9 Then
            Me.txtLastNameSearch.Focus()
            e.Handled = True
            Exit Sub
        End If
        If e.KeyCode = Keys.F11 Then
            Me.txtHomePhone.Focus()
            e.Handled = True
            Exit Sub
        End If
        If e.KeyCode = Keys.Enter OrElse e.KeyCode = Keys.Return Then
            If Me.ActiveControl Is dgSummary AndAlso dgSummary.SelectedRows.Count > 0 Then
                e.Handled = True
                ShowDetail(-1, dgSummary.SelectedRows(0).Cells(0).Value)
            End If
            Exit Sub
        End If
    End Sub
    ''' <summary>
    ''' Settings are saved on close. Any exception is swallowed so that a save failure cannot stop
    ''' the form from closing.
    ''' </summary>
    Private Sub frmIRLog_i_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        Try
            GarvadorApp.SaveSettings()
        Catch ex As Exception
        End Try
    End Sub
#End Region

#Region "Quick Entry"
    ''' <summary>
    ''' Requires at least one of a referred-to org, a referred-from org or notes. A SelectedIndex of
    ''' 0 does not count as a choice. The record is stored against the app's anonymous person and
    ''' I&amp;R service, with a fixed 0.25 hours and the request and end dates both set to now.
    ''' </summary>
    Private Sub btnStoreAnon_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStoreAnon.Click
        If Me.acRefToOrg.SelectedIndex > 0 Or Me.txtNotes.Text.Length > 0 Or Me.acRefFromOrg.SelectedIndex > 0 Then
            ' bAdded separates a failure before Add, when nothing was saved, from a failure after
            ' it, when the referral exists but the referred-to org may be missing. The error
            ' message depends on which one happened.
            Dim bAdded As Boolean = False
            Try
                Dim ServiceReferral As New cServiceReferral(GarvadorApp.DataClient, GarvadorApp.IsReplica)
                If Me.acRefFromOrg.SelectedIndex > 0 Then ServiceReferral.FromOrganizationID = Me.acRefFromOrg.SelectedValue
                ServiceReferral.Hours = 0.25D
                ServiceReferral.PersonID = GarvadorApp.AnonPersonID
                ServiceReferral.ServiceID = GarvadorApp.IandRServiceID
                ServiceReferral.RequestDate = Now
                ServiceReferral.EndDate = Now
                ServiceReferral.Notes = Me.txtNotes.Text
                ServiceReferral.UserID = GarvadorApp.User.UserID
                ServiceReferral.Add()
                bAdded = True
                ' The referred-to org row needs the HID that Add assigns, so it can only be
                ' written in a second Update after Add.
                If Me.acRefToOrg.SelectedIndex > 0 Then
                    Dim row As DataRow = ServiceReferral.ReferredToOrgs.NewRow
                    row("HID") = ServiceReferral.HID
                    row("OrganizationID") = acRefToOrg.SelectedValue
                    ServiceReferral.ReferredToOrgs.Rows.Add(row)
                    ServiceReferral.Update()
                End If
                ServiceReferral = Nothing
                Me.acRefFromOrg.SelectedIndex = -1
                Me.acRefToOrg.SelectedIndex = -1
                Me.txtNotes.Text = Nothing
                ' The counter lives on the app object, so the status text shows the total across
                ' the whole session.
                GarvadorApp.AnonIandRAdded += 1
                Me.sbpAnonAdded.Text = "Anonymous I&R Added this Session: " & GarvadorApp.AnonIandRAdded
                DoSearch()
            Catch ex As Exception
                ' When the referral was already saved, the inputs are cleared so that pressing the
                ' button again does not store a duplicate. When nothing was saved, the inputs are
                ' kept so the user can retry.
                If bAdded Then
                    Me.acRefFromOrg.SelectedIndex = -1
                    Me.acRefToOrg.SelectedIndex = -1
                    Me.txtNotes.Text = Nothing
                    MessageBox.Show(Me, "The following error has occured:" & Environment.NewLine & Environment.NewLine & ex.ToString() & Environment.NewLine & Environment.NewLine & "The referral was saved, but the referred-to organization may not have been stored.  Please check the record in the log.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Else
                    MessageBox.Show(Me, "The following error has occured:" & Environment.NewLine & Environment.NewLine & ex.ToString() & Environment.NewLine & Environment.NewLine & "Your information was not saved.  Please try again.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If
            End Try
        End If
    End Sub
#End Region

#End Region


    ''' <summary>
    ''' Entering either org combo opens its list straight away.
    ''' </summary>
    Private Sub DoACDropDown(ByVal sender As Object, ByVal e As EventArgs) Handles acRefFromOrg.Enter, acRefToOrg.Enter
        DirectCast(sender, ComboBox).DroppedDown = True
    End Sub

    ''' <summary>
    ''' Reloads the person list on every focus, which reruns the people query each time.
    ''' </summary>
    Private Sub acAddByName_GotFocus(ByVal sender As Object, ByVal e As EventArgs) Handles acAddByName.GotFocus
        Me.fillPeople()
    End Sub

    ''' <summary>
    ''' Gives the same F5, F9 and F11 shortcuts when the keys are raised through the autocomplete
    ''' controls' FunctionKeyUp event instead of the form's KeyDown.
    ''' </summary>
    Private Sub HandleAutoCompleteKeys(ByVal sender As Object, ByVal e As KeyEventArgs) Handles acAddByName.FunctionKeyUp, acRefFromOrg.FunctionKeyUp, acRefToOrg.FunctionKeyUp
        Select Case e.KeyCode
            Case Keys.F5
                Me.acAddByName.Focus()
            Case Keys.F9
                Me.txtLastNameSearch.Focus()
            Case Keys.F11
                Me.txtHomePhone.Focus()
        End Select
    End Sub

    ''' <summary>
    ''' Moving from the person picker into the last-name box acts as the "pick a person" action. It
    ''' lists that person's referrals and opens a new service for them. personID is read before
    ''' DoSearch because DoSearch resets the picker to index 0. The picker is then cleared to -1.
    ''' </summary>
    Private Sub txtLastNameSearch_Enter(ByVal sender As Object, ByVal e As EventArgs) Handles txtLastNameSearch.Enter
        If Me.acAddByName.SelectedIndex > 0 Then
            Dim personID = Convert.ToInt32(Me.acAddByName.SelectedValue())
            Me.lblSearchResults.Text = "Person: "
            DoSearch(, personID)
            Me.dgSummary.Focus()
            ShowDetail(personID, -1)
            Me.acAddByName.SelectedIndex = -1
        End If
    End Sub

    ''' <summary>
    ''' One handler serves all toolbar items and branches on which item raised the click.
    ''' </summary>
    Private Sub ToolStrip_Click(ByVal sender As Object, ByVal e As EventArgs) Handles tsConnect.Click, _
                                                                                tsNewContact.Click, _
                                                                                tsNewService.Click, _
                                                                                tsNewOrg.Click, _
                                                                                tsCheckForUpdates.Click, _
                                                                                tsAbout.Click, _
                                                                                tsExit.Click
        If sender Is Me.tsConnect Then
            ' If the user confirms the connect dialog, a successful SetupDataClient saves the new
            ' settings. If it fails, Init reconnects to the previous database and the user is told
            ' so. The dialog is disposed on every path.
            Dim frmConnect As New GARVADOR.WindowsForms.frmConnect(GarvadorApp, GarvadorApp.MinFileServerVersion)

            If frmConnect.ShowDialog = Windows.Forms.DialogResult.OK Then
                Try

                    If GarvadorApp.SetupDataClient(Me, 0, True, False) Then
                        ' Save settings
                        GarvadorApp.SaveSettings()
                    Else
                        MessageBox.Show(Me, "The reconnect attempt was either cancelled or an error occurred when connecting to the database.  A connection will be attempted with the previous database.", "Connect Attempt Unsuccessful", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        GarvadorApp.Init(False, Nothing, 0)
                    End If
                Catch ex As Exception
                    DoException(ex)
                End Try
            End If
            frmConnect.Dispose()
        ElseIf sender Is Me.tsNewContact Then
            ShowDetail(-1, -1)
        ElseIf sender Is Me.tsNewService Then
            ' The person comes from the picker first, then from the PersonID column (index 1) of
            ' the selected grid row. If neither is available, a warning is shown and focus moves
            ' to the picker.
            If Me.acAddByName.SelectedIndex > 0 Then
                ShowDetail(Me.acAddByName.SelectedValue(), -1)
            ElseIf dgSummary.SelectedRows.Count = 0 Then
                MessageBox.Show(Me, "Please select a contact for which you wish to add an I&R service.", "Please Select a Contact", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Me.acAddByName.Focus()

            Else
                ShowDetail(Me.dgSummary.SelectedRows(0).Cells(1).Value(), -1)
            End If
        ElseIf sender Is Me.tsNewOrg Then
            ' The org dropdowns are reloaded after the modal add dialog closes so the new
            ' organization can be chosen, and the referred-from list is opened for it.
            OpenOrgAdd()
            FillOrgDropdowns()
            Me.acRefFromOrg.DroppedDown = True
            Me.acRefFromOrg.Focus()
        ElseIf sender Is Me.tsCheckForUpdates Then
            ' The update form is modeless and centered on the screen.
            Dim frmUpdate As New frmUpdate(GarvadorApp)
            frmUpdate.StartPosition = FormStartPosition.CenterScreen
            frmUpdate.Show()
        ElseIf sender Is Me.tsAbout Then
            frmAbout.Show()
        ElseIf sender Is Me.tsExit Then
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' Selects the first row when the grid gains focus with nothing selected, so Enter has a row to
    ''' open.
    ''' </summary>
    Private Sub dgSummary_Enter(ByVal sender As Object, ByVal e As EventArgs) Handles dgSummary.Enter
        If dgSummary.Rows.Count > 0 AndAlso dgSummary.SelectedRows.Count = 0 Then
            dgSummary.Rows(0).Selected = True
        End If
    End Sub

    ''' <summary>
    ''' The thread only starts exportToExcel. Because InvokeRequired is true there, the method posts
    ''' itself back to the UI thread with BeginInvoke and the worker thread ends. The dialog and the
    ''' export itself then run on the UI thread.
    ''' </summary>
    Private Sub btnExportToExcel_Click(sender As Object, e As EventArgs) Handles btnExportToExcel.Click
        Dim t As New Thread(New ThreadStart(AddressOf exportToExcel))
        t.Name = "ExportToExcel"
        t.Start()
    End Sub

    Private Delegate Sub exportToExcel_delegate()
    Private Sub exportToExcel()
        If InvokeRequired Then
            Dim d As New exportToExcel_delegate(AddressOf exportToExcel)
            Me.BeginInvoke(d)
        Else
            ' Exports exactly the DataTable bound to the grid. A null or empty table produces the
            ' "no data" message instead.
            Dim dt As DataTable = Me.dgSummary.DataSource
            If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                Dim saveFilename As String = String.Empty
                ' An empty filename means the user cancelled the save dialog, and the dialog is
                ' disposed before the export starts.
                Using saveDialog As New SaveFileDialog
                    saveDialog.CheckPathExists = True
                    saveDialog.FileName = "IRLogSummary.xls"
                    saveDialog.OverwritePrompt = True
                    saveDialog.SupportMultiDottedExtensions = True
                    saveDialog.Title = "Select location to save exported Excel file:"

                    If saveDialog.ShowDialog(Me) = DialogResult.OK Then
                        saveFilename = saveDialog.FileName
                    Else
                        saveFilename = String.Empty
                    End If
                End Using

                If saveFilename <> String.Empty Then
                    Try
                        ' DoEvents lets the wait cursor paint before the export blocks the UI
                        ' thread.
                        Me.Cursor = Cursors.WaitCursor
                        Application.DoEvents()
                        OfficeAutomation.ExportDataToExcel(dt, saveFilename)
                        MessageBox.Show(Me, "Export to Excel has completed successfully.", "Export Successful", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Catch ex As Exception
                        Me.Cursor = Cursors.Default
                        ' The message holds the exception text, then the inner exception's message
                        ' and stack trace, falling back to the outer stack trace. A COMException
                        ' at either level adds the note that Excel must be installed. Any other
                        ' exception adds the retry note.
                        Dim msg As String = "{0}{1}{1}" : msg = String.Format(msg, ex.Message, Environment.NewLine)

                        'The GARVADOR.Core exception handler will add an Inner Exception if it occured to the currently handled
                        'exception to preserve the StackTrace of the origianl exception.
                        If ex.InnerException IsNot Nothing Then
                            msg &= String.Format("Inner exception message: {0}{1}{1}", ex.InnerException.Message, Environment.NewLine)
                            If Not String.IsNullOrEmpty(ex.InnerException.StackTrace) Then
                                msg &= String.Format("Stack Trace: {0}{1}{1}", ex.InnerException.StackTrace, Environment.NewLine)
                            ElseIf Not String.IsNullOrEmpty(ex.StackTrace) Then
                                msg &= String.Format("Stack Trace: {0}{1}{1}", ex.StackTrace, Environment.NewLine)
                            End If
                        ElseIf Not String.IsNullOrEmpty(ex.StackTrace) Then
                            msg &= String.Format("Stack Trace: {0}{1}{1}", ex.StackTrace, Environment.NewLine)
                        End If

                        If TypeOf (ex) Is System.Runtime.InteropServices.COMException OrElse (ex.InnerException IsNot Nothing AndAlso TypeOf (ex.InnerException) Is System.Runtime.InteropServices.COMException) Then
                            'If the exception or it's inner exception (set in GARVADOR.Core error handling when a new exception is thrown to preserver the StackTrace of the original exception),
                            'then there is likely a COM problem with Excel...add that to the message notifying user
                            msg &= "You must have Microsoft Excel installed on your computer to export data."
                        Else
                            msg &= "Please try again or contact Technical Support."
                        End If

                        MessageBox.Show(Me, String.Format("An error occurred while trying to export data to Excel:{0}{1}", Environment.NewLine, msg), "Error Exporting To Excel", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Finally
                        ' Restores the cursor on success and on failure.
                        Me.Cursor = Cursors.Default
                    End Try
                End If
            Else
                MessageBox.Show(Me, "There is no data currently selected to export." & Environment.NewLine & "Select a different date range and try again.", "No Data To Export", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Formats the download progress with two decimals, for example 45.5 becomes "Downloaded
    ''' 45.50%".
    ''' </summary>
    Private Sub NewVersionDownloadProgress(newVer As String, pct As Single)
        SetStatusText("Downloaded " + pct.ToString("n2") + "%")
    End Sub

    Public Delegate Sub dSetStatusText(val As String)
    ''' <summary>
    ''' Uses a synchronous Invoke when called off the UI thread, so the caller waits until the label
    ''' is set. The text overwrites the "Connected to:" path shown in sbpFSPath.
    ''' </summary>
    Private Sub SetStatusText(val As String)
        If Me.InvokeRequired Then
            Dim d As New dSetStatusText(AddressOf SetStatusText)
            Me.Invoke(d, New Object() {val})
        Else
            Me.sbpFSPath.Text = val
        End If
    End Sub

End Class
