' Edits one information-and-referral record together with the person it belongs to, binding a
' cServiceReferral and a cPerson to the form's controls and to two grids of extra staff and
' organization referrals. The constructor builds the grid columns; the Load event then fills the
' drop-downs and calls BindForm, which loads whichever objects have IDs and attaches the bindings.
' Leave handlers tidy text and, for a new person, look up existing people by name or phone and can
' rebind the form to the match. CheckForChanges is the one save path, used by the toolbar, the
' export button and FormClosing; it adds or updates the person before the referral so the referral
' can take the person's ID, and then raises IandRAdded or IandRUpdated.
Option Explicit On
Imports GARVADOR.WindowsForms
Imports GARVADOR.Core
Imports GARVADOR.Core.Constants
Imports System.ComponentModel
Imports System.Collections.Specialized
Imports fenvibex.DataTools
Imports GARVADOR.Reports
Imports WinFormControls

Partial Public Class frmIRDetail
    Inherits GARVADORForm

    ''' <summary>
    ''' Carries the cancel decision out of CheckForChanges through its optional ByRef parameter so
    ''' FormClosing can set e.Cancel; a new instance starts as not cancelled.
    ''' </summary>
    Private Class CheckForChangesResult

        Public CloseCancelled As Boolean

        Public Sub New()
            CloseCancelled = False
        End Sub

    End Class

    ''' <summary>
    ''' Person shown on the form, with -1 meaning no person yet. BindForm replaces it with the
    ''' loaded referral's PersonID, and the duplicate checks replace it with a matching person's ID
    ''' before rebinding.
    ''' </summary>
    Private m_iPersonID As Integer
    ''' <summary>
    ''' Referral log being edited. BindForm loads it unless it is -1, while the constructor uses the
    ''' new-record title for any value of zero or less, so a log ID of 0 gets the new title yet is
    ''' still loaded.
    ''' </summary>
    Private m_iLogID As Integer

    ''' <summary>
    ''' Both objects are created once in the constructor and later filled by Load calls, so the
    ''' bindings and grids attached to them keep pointing at the same instances when the form
    ''' rebinds.
    ''' </summary>
    Private m_oPerson As cPerson
    Private m_oIandR As cServiceReferral

    ''' <summary>
    ''' Both events are raised at the end of a save pass in CheckForChanges, whether or not the
    ''' underlying Add or Update reported success.
    ''' </summary>
    Public Event IandRUpdated As EventHandler
    Public Event IandRAdded As EventHandler

    ''' <summary>
    ''' The constructor only builds the grid columns; loading and binding are left to the Load
    ''' event, which fills the drop-downs first.
    ''' </summary>
    Public Sub New(ByRef _GarvadorApp As cApp, ByVal _iPersonID As Integer, ByVal _iLogID As Integer)
        MyBase.New(_GarvadorApp, My.Resources.IR_log)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        m_iPersonID = _iPersonID
        m_iLogID = _iLogID
        m_oPerson = New cPerson(GarvadorApp.DataClient, GarvadorApp.IsReplica)
        ' The referral object also receives the current user's ID when it is created.
        m_oIandR = New cServiceReferral(GarvadorApp.DataClient, GarvadorApp.IsReplica, _GarvadorApp.User.UserID)

        ' Only the caption changes here; whether the record is treated as new is decided later by
        ' comparing m_iLogID with -1.
        If _iLogID <= 0 Then
            Me.Text = "New Information and Referral"
        End If

        BuildGrids()
    End Sub

    ''' <summary>
    ''' Fills every lookup combo. It must run before BindForm because the SelectedValue bindings
    ''' need these lists to map stored IDs to entries.
    ''' </summary>
    Private Sub FillDropDowns()
        Dim sqlStr As String
        Dim listItems As ArrayList

        listItems = New ArrayList()

        ' Gender entries are built in code from the Gender enum rather than read from the
        ' database, and they are shown through cComboBoxItem's Value and Display properties.
        listItems.Add(New cComboBoxItem(Gender.Female, "Female"))
        listItems.Add(New cComboBoxItem(Gender.Male, "Male"))
        listItems.Add(New cComboBoxItem(Gender.Other, "Other"))


        acGender.DataSource = listItems
        acGender.ValueMember = "Value"
        acGender.DisplayMember = "Display"

        sqlStr = "" & _
        "SELECT [States].[StateID], [States].[StateCode], [States].[StateName] " & _
        "FROM States ORDER BY [States].[StateName]"
        acState.Fill(GarvadorApp.DataClient, sqlStr, True, 0, "")

        sqlStr = "" & _
        "SELECT [Disability Codes].DisabilityID, [Disability Codes].DisabilityName " & _
        "FROM [Disability Codes] " & _
        "ORDER BY [Disability Codes].DisabilityName"
        acDisability.Fill(GarvadorApp.DataClient, sqlStr, True, 0, "")

        sqlStr = "SELECT ReferralID, ReferralSource FROM [Referral Source Codes] ORDER BY ReferralSource ASC"
        acRefSource.Fill(GarvadorApp.DataClient, sqlStr, True, 0, "")

        sqlStr = "SELECT OrganizationID, OrgName FROM [Organizations] ORDER BY OrgName ASC"
        acRefFromOrg.Fill(GarvadorApp.DataClient, sqlStr, True, 0, "")

        ' The primary referred-to list keeps only active users, ordered by last name and then
        ' first name.
        sqlStr = "SELECT [Database Users].UserID, " & _
        "[Database Users].FirstName + ' ' + [Database Users].LastName As UserName " & _
        "FROM [Database Users] " & _
        "WHERE ((([Database Users].Active)=True)) " & _
        "ORDER BY LastName ASC, FirstName ASC"
        acPrimaryRefTo.Fill(GarvadorApp.DataClient, sqlStr, True, 0, "")

        sqlStr = "SELECT Services.ServiceID, Services.Service " & _
        "FROM Services " & _
        "ORDER BY Service ASC"
        acService.Fill(GarvadorApp.DataClient, sqlStr, True, 0, "")

        sqlStr = "SELECT ContactID, Description FROM [Contact Codes] ORDER BY Description ASC"
        acContactType.Fill(GarvadorApp.DataClient, sqlStr, True, 0, "")

        ' The hours list comes from a shared helper rather than a query.
        GARVADOR.WindowsForms.Constants.FillHours(acHours)

        ' populate acStaff with initials
        sqlStr = "Select UserID, Initials FROM [Database Users] ORDER BY Initials ASC"
        acStaff.Fill(GarvadorApp.DataClient, sqlStr, True, 0, "")

        ' populate access category combobox
        sqlStr = "Select AccessCode, [Description] FROM [Access Categories] ORDER BY [Description] ASC"
        acAccessCode.Fill(GarvadorApp.DataClient, sqlStr, True, 0, "")
    End Sub

    ''' <summary>
    ''' Creates one combo column per grid, each tied by DataPropertyName to the PersonID or
    ''' OrganizationID column of the tables that BindGrids supplies later. The columns are built
    ''' once, in the constructor.
    ''' </summary>
    Private Sub BuildGrids()
        Dim strSql As String
        Dim colCombo As DataGridViewComboBoxColumn


        dgStaffRefs.RowHeadersVisible = False
        dgOrgRefs.RowHeadersVisible = False

        dgStaffRefs.ColumnHeadersDefaultCellStyle.Font = New Font(dgStaffRefs.ColumnHeadersDefaultCellStyle.Font, FontStyle.Bold)
        dgOrgRefs.ColumnHeadersDefaultCellStyle.Font = New Font(dgOrgRefs.ColumnHeadersDefaultCellStyle.Font, FontStyle.Bold)

        dgStaffRefs.AllowUserToAddRows = True
        dgOrgRefs.AllowUserToAddRows = True

        dgStaffRefs.Columns.Clear()
        colCombo = New DataGridViewComboBoxColumn()
        colCombo.HeaderText = "Additional Staff Referrals"
        colCombo.DataPropertyName = "PersonID"
        colCombo.Name = "PersonID"
        colCombo.DisplayMember = "UserName"
        colCombo.ValueMember = "UserID"
        ' Each name part is wrapped in IsNullCheck so a missing first or last name becomes an
        ' empty string instead of making the whole UserName null; as with the primary list, only
        ' active users are offered.
        strSql = "select [Database Users].UserID, " & GarvadorApp.DataClient.IsNullCheck("[FirstName] + "" """, """""") & " + " & _
                GarvadorApp.DataClient.IsNullCheck("[LastName]", """""") & " as UserName from [Database Users] where Active = True ORDER BY LastName ASC, FirstName ASC"
        colCombo.DataSource = GarvadorApp.DataClient.FillTable(strSql)
        colCombo.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        ' DBNull on the data side and an empty string on screen let a grid row hold no selection.
        colCombo.DefaultCellStyle.DataSourceNullValue = DBNull.Value
        colCombo.DefaultCellStyle.NullValue = ""
        dgStaffRefs.AddColumn(colCombo)

        dgOrgRefs.Columns.Clear()
        colCombo = New DataGridViewComboBoxColumn()
        colCombo.HeaderText = "Organization Referrals"
        colCombo.DataPropertyName = "OrganizationID"
        colCombo.Name = "OrganizationID"
        colCombo.DisplayMember = "Display"
        colCombo.ValueMember = "Value"
        strSql = "SELECT Organizations.OrganizationID, Organizations.OrgName " & _
                  "FROM Organizations ORDER BY OrgName ASC"
        ' Organizations are wrapped through cComboBoxItem, so this column uses the Value and
        ' Display members rather than the query's column names.
        colCombo.DataSource = cComboBoxItem.GetDataSource(GarvadorApp.DataClient, strSql, "OrganizationID", "OrgName", False, "")
        colCombo.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        colCombo.DefaultCellStyle.DataSourceNullValue = DBNull.Value
        colCombo.DefaultCellStyle.NullValue = ""
        dgOrgRefs.AddColumn(colCombo)

    End Sub

    ''' <summary>
    ''' Sets the current referral's HID as the default for new rows in both tables and then binds
    ''' each grid. It runs after Load in BindForm and again after Add in StaffAndOrgRefs_Enter, so
    ''' new rows pick up that referral's HID.
    ''' </summary>
    Private Sub BindGrids()
        ' We always want to overwrite the correct HID as for some reason the saved value is sometimes incorrect.
        m_oIandR.ReferredToStaff.Columns("HID").DefaultValue = m_oIandR.HID
        dgStaffRefs.DataSource = m_oIandR.ReferredToStaff
        m_oIandR.ReferredToOrgs.Columns("HID").DefaultValue = m_oIandR.HID
        dgOrgRefs.DataSource = m_oIandR.ReferredToOrgs
    End Sub

    ''' <summary>
    ''' Loads the referral when m_iLogID isn't -1 and the person when m_iPersonID isn't -1, then
    ''' binds each control to a property of one of them. The referral's PersonID replaces
    ''' m_iPersonID before the person loads, so an existing log shows the person stored on it.
    ''' Bindings on the direct children of Panel1 are cleared first so this can run again after a
    ''' duplicate lookup switches person.
    ''' </summary>
    Private Sub BindForm()
        Dim newBinding As Binding

        ' remove all previous bindings
        For Each c As Control In Panel1.Controls
            c.DataBindings.Clear()
        Next

        If m_iLogID <> -1 Then
            m_oIandR.Load(m_iLogID)
            m_iPersonID = m_oIandR.PersonID
            BindGrids()
            ' A missing request date is set to now, with the current user as UserID, and saved
            ' straight away; the message tells the user it happened.
            If m_oIandR.RequestDate = DateTime.MinValue OrElse m_oIandR.RequestDate = Nothing Then
                m_oIandR.RequestDate = DateTime.Now
                m_oIandR.UserID = GarvadorApp.User.UserID
                m_oIandR.Update()
                MessageBox.Show(Me, "The Request Date for this record was not set." & _
                                Environment.NewLine & _
                                "It has been updated to the current date and time.", _
                                "Empty Request Date Updated", _
                                MessageBoxButtons.OK, _
                                MessageBoxIcon.Information)
            End If
        End If
        If m_iPersonID <> -1 Then m_oPerson.Load(m_iPersonID)

        ' Referral
        newBinding = acRefSource.DataBindings.Add("SelectedValue", m_oIandR, "ReferralSourceID")
        newBinding.NullValue = 0                  ' DB -> Control
        newBinding.DataSourceNullValue = 0        ' Control -> DB

        newBinding = acRefFromOrg.DataBindings.Add("SelectedValue", m_oIandR, "FromOrganizationID")
        newBinding.NullValue = 0                  ' DB -> Control
        newBinding.DataSourceNullValue = 0        ' Control -> DB

        newBinding = acPrimaryRefTo.DataBindings.Add("SelectedValue", m_oIandR, "ReferralID")
        newBinding.NullValue = 0                  ' DB -> Control
        newBinding.DataSourceNullValue = 0        ' Control -> DB

        ' An existing record binds the date and time pickers only if RequestDate passes IsDate. A
        ' new record is stamped with the current time first so the pickers start with a value.
        ' Date and time are bound to the separate RequestDateOnly and RequestTimeOnly properties.
        If m_iLogID <> -1 Then
            If IsDate(m_oIandR.RequestDate) Then
                dtRequestDate.DataBindings.Add("Value", m_oIandR, "RequestDateOnly")
                dtRequestTime.DataBindings.Add("Value", m_oIandR, "RequestTimeOnly")
            End If
        Else
            m_oIandR.RequestDate = DateTime.Now
            dtRequestDate.DataBindings.Add("Value", m_oIandR, "RequestDateOnly")
            dtRequestTime.DataBindings.Add("Value", m_oIandR, "RequestTimeOnly")
        End If

        ' This is set before the service binding is added, so for a new record the combo opens on
        ' the app's I&R service.
        If m_iLogID = -1 Then
            ' This is a new record, the only source of I & R is referrals
            m_oIandR.ServiceID = GarvadorApp.IandRServiceID
        End If

        newBinding = acService.DataBindings.Add("SelectedValue", m_oIandR, "ServiceID")
        newBinding.NullValue = 0                  ' DB -> Control
        newBinding.DataSourceNullValue = 0        ' Control -> DB

        ' Hours uses -1 rather than 0 as its empty marker, so a stored value of 0 is not treated
        ' as empty.
        newBinding = acHours.DataBindings.Add("SelectedValue", m_oIandR, "Hours")
        newBinding.NullValue = -1                  ' DB -> Control
        newBinding.DataSourceNullValue = -1        ' Control -> DB

        newBinding = acAccessCode.DataBindings.Add("SelectedValue", m_oIandR, "AccessCode")
        newBinding.NullValue = 0                  ' DB -> Control
        newBinding.DataSourceNullValue = 0        ' Control -> DB

        newBinding = acStaff.DataBindings.Add("SelectedValue", m_oIandR, "UserID")
        newBinding.NullValue = 0                  ' DB -> Control
        newBinding.DataSourceNullValue = 0        ' Control -> DB

        txtNotes.DataBindings.Add("Text", m_oIandR, "Notes")

        ' Personal Information
        txtFirstName.DataBindings.Add("Text", m_oPerson, "FirstName")
        ' The name fields are read-only for the anonymous person record, and the contact type
        ' combo is disabled the same way further down, so that shared record's identity can't be
        ' edited here.
        txtFirstName.ReadOnly = (m_iPersonID = GarvadorApp.AnonPersonID)

        txtLastName.DataBindings.Add("Text", m_oPerson, "LastName")
        txtLastName.ReadOnly = (m_iPersonID = GarvadorApp.AnonPersonID)

        ' DOB and Age write back to the person on every property change rather than on validation,
        ' so txtAge_Enter reads a DOB that has already been written back. A cleared DOB writes
        ' Nothing.
        With txtDOB.DataBindings.Add("Date", m_oPerson, "DOB", False, DataSourceUpdateMode.OnPropertyChanged)
            .DataSourceNullValue = Nothing
        End With

        With txtAge.DataBindings.Add("Text", m_oPerson, "Age", False, DataSourceUpdateMode.OnPropertyChanged)
            .DataSourceNullValue = 0                    ' allow db field to go to null
        End With

        acGender.DataBindings.Add("SelectedValue", m_oPerson, "Gender")

        txtHomePhone.DataBindings.Add("Text", m_oPerson, "HomePhone")
        txtWorkPhone.DataBindings.Add("Text", m_oPerson, "WorkPhone")
        txtCellPhone.DataBindings.Add("Text", m_oPerson, "CellPhone")

        txtEmail.DataBindings.Add("Text", m_oPerson, "Email")
        txtAddress1.DataBindings.Add("Text", m_oPerson, "Address")
        txtAddress2.DataBindings.Add("Text", m_oPerson, "Address2")
        txtCity.DataBindings.Add("Text", m_oPerson, "City")

        ' Adding this binding can change acState's selection, which runs
        ' acState_SelectedIndexChanged and binds the county combo.
        newBinding = acState.DataBindings.Add("SelectedValue", m_oPerson, "StateID")
        newBinding.NullValue = 0                  ' DB -> Control
        newBinding.DataSourceNullValue = 0        ' Control -> DB

        txtZip.DataBindings.Add("Text", m_oPerson, "ZipCode")
        txtZip9.DataBindings.Add("Text", m_oPerson, "Zip9")

        ' bind county dropdown after state dropdown changes
        ' See acState_SelectedIndexChanged event below

        ' contact type dropdown always filled new person shouldn't have Unknown contact type.
        If m_iPersonID = -1 Then
            m_oPerson.ContactID = ContactTypes.IandR
        End If

        newBinding = acContactType.DataBindings.Add("SelectedValue", m_oPerson, "ContactID")
        newBinding.NullValue = 0                  ' DB -> Control
        newBinding.DataSourceNullValue = 0        ' Control -> DB
        acContactType.Enabled = m_iPersonID <> GarvadorApp.AnonPersonID

        newBinding = acDisability.DataBindings.Add("SelectedValue", m_oPerson, "DisabilityID")
        newBinding.NullValue = 0                  ' DB -> Control
        newBinding.DataSourceNullValue = 0        ' Control -> DB

        txtConsumerNotes.DataBindings.Add("Text", m_oPerson, "Notes")

    End Sub

    ''' <summary>
    ''' Entering either grid while the referral is unsaved adds it at once, adding the person first
    ''' if needed so the referral gets a real PersonID, and then rebinds the grids so their new rows
    ''' default to the new HID. This add bypasses CheckForChanges, so its checks don't run and
    ''' IandRAdded isn't raised. For an existing referral, the first cell of the table's last row is
    ''' selected; an empty table selects nothing.
    ''' </summary>
    Private Sub StaffAndOrgRefs_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgStaffRefs.Enter, dgOrgRefs.Enter
        If m_oIandR.IsNew Then
            If m_oPerson.IsNew Then
                m_oPerson.Add()
            End If

            m_oIandR.PersonID = m_oPerson.PersonID
            m_oIandR.Add()

            BindGrids()
        Else
            Dim dg As WinFormControls.DataTableGridView
            Dim iRows As Integer
            dg = TryCast(sender, WinFormControls.DataTableGridView)
            If Not dg Is Nothing AndAlso dg.DataSource IsNot Nothing Then
                iRows = dg.DataSource.Rows.Count
                If iRows > 0 Then
                    dg.Item(0, iRows - 1).Selected = True
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Save and Save &amp; Exit both go through CheckForChanges without a prompt and differ only in
    ''' closeForm. Save &amp; Exit closes through Me.Close, so FormClosing then runs CheckForChanges
    ''' again with a prompt, which appears only if something is still new or changed. Exit just
    ''' closes and leaves the prompt to FormClosing.
    ''' </summary>
    Private Sub ToolStrip_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsSave.Click, tsSaveExit.Click, tsExit.Click, tsNewService.Click
        If sender Is tsSave Then
            CheckForChanges(False, False, False)

        ElseIf sender Is tsSaveExit Then
            CheckForChanges(False, True, False)

        ElseIf sender Is tsNewService Then
            ' Opens a second, modal instance of this form for the same m_iPersonID with log ID -1,
            ' and disposes it when it closes.
            Using frmNewIR As New frmIRDetail(GarvadorApp, m_iPersonID, -1)
                frmNewIR.ShowDialog()
            End Using

        ElseIf sender Is tsExit Then
            ' IsClosing comes from the base form and keeps Exit from calling Close while a close
            ' is already under way.
            If Not Me.IsClosing Then
                Me.Close()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the county list for the selected state and rebinds acCounty to the person's
    ''' CountyID. A selection at index 0, or no selection, skips the lookup and the fill but still
    ''' adds the binding. Before the refill, a county that belongs to another state, or that isn't
    ''' found, is reset to 0; for example, county 12 stored under state 5 is cleared when state 7 is
    ''' picked.
    ''' </summary>
    Private Sub acState_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles acState.SelectedIndexChanged
        Dim sqlStr As String
        Dim intStateID As Integer
        Dim objCounty As Object

        ' Clearing both first lets the binding be re-added at the end of every call without
        ' duplicates.
        acCounty.DataBindings.Clear()
        acCounty.DataSource = Nothing

        If acState.SelectedIndex > 0 Then
            intStateID = Convert.ToInt32(acState.SelectedValue)

            ' Make sure the current member CountyID(if any) is one of the Counties in the new State's counties.
            If m_oPerson.CountyID > 0 AndAlso intStateID > 0 Then
                objCounty = GarvadorApp.DataClient.ExecuteScalar("Select StateID from Counties where CountyID = " & m_oPerson.CountyID.ToString)
                ' A missing row gives Nothing, which Convert.ToInt32 turns into 0; 0 never equals
                ' a positive state ID, so it is cleared as well.
                If IsDBNull(objCounty) OrElse Convert.ToInt32(objCounty) <> intStateID Then
                    ' No match or no county, clear out selection
                    m_oPerson.CountyID = 0
                End If
            End If

            sqlStr = "SELECT Counties.CountyID, Counties.County" & _
            " FROM Counties" & _
            " WHERE StateID=" & acState.SelectedValue & _
            " ORDER BY Counties.County;"
            acCounty.Fill(GarvadorApp.DataClient, sqlStr, True, 0, "")
        End If

        With acCounty.DataBindings.Add("SelectedValue", m_oPerson, "CountyID")
            .NullValue = 0                  ' DB -> Control
            .DataSourceNullValue = 0        ' Control -> DB
        End With

    End Sub

    ''' <summary>
    ''' Age can be edited only when there is no DOB or the DOB is flagged as estimated. Otherwise
    ''' the field is read-only, and focus moves on to the next tab stop, wrapping if needed.
    ''' </summary>
    Private Sub txtAge_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtAge.Enter
        If Not IsNothing(m_oPerson) Then
            txtAge.ReadOnly = (Not IsDBNull(m_oPerson.DOB) AndAlso m_oPerson.DOB <> Nothing AndAlso Not Convert.ToBoolean(m_oPerson.EstimatedDOB))
        Else
            txtAge.ReadOnly = False
        End If
        If txtAge.ReadOnly Then
            Me.SelectNextControl(txtAge, True, True, True, True)
        End If
    End Sub

    ''' <summary>
    ''' When City is empty, focus jumps to Zip so that txtZip_Leave can fill the city from the zip
    ''' code. The jump is skipped when the base form's FocusedControl is acState.
    ''' </summary>
    Private Sub txtCity_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtCity.Enter

        Dim ctrlActive As Control
        ctrlActive = Me.FocusedControl

        ' Don't skip back to zip if you really did want to go to City.
        If ctrlActive IsNot acState AndAlso txtCity.Text = Nothing Then
            txtZip.Focus()
        End If

    End Sub

    ''' <summary>
    ''' Writes the zip to the person. Only when City is still blank does it look up the zip in [Zip
    ''' Codes], set City, map the row's state code to a StateID, refill the county list for that
    ''' state and set CountyID. If the zip isn't found nothing else changes; if the state code isn't
    ''' found, only City has been set.
    ''' </summary>
    Private Sub txtZip_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtZip.Leave
        Dim strSql As String

        m_oPerson.ZipCode = txtZip.Text

        If txtZip.Text <> "" AndAlso txtCity.Text = "" Then
            ' Lookup city by zip code
            strSql = "SELECT [Zip Codes].City, [Zip Codes].State, [Zip Codes].CountyID " & _
                      "FROM [Zip Codes] " & _
                      "WHERE ((([Zip Codes].Zip5)=" & CDataClientBase.Quote(txtZip.Text) & "))"
            With GarvadorApp.DataClient.ExecuteReader(strSql)
                If .Read() Then
                    m_oPerson.City = CStr(.Item("City"))
                    ' County and state are read into locals before the first reader is closed,
                    ' because the second query runs on a new reader.
                    Dim ctyID As Integer = CType(.Item("CountyID"), Integer)
                    Dim newState As String = CStr(.Item("State"))
                    .Close()
                    Dim rdr As IDataReader
                    strSql = "SELECT States.StateID FROM States WHERE (((States.StateCode)=" & CDataClientBase.Quote(newState) & "))"
                    rdr = GarvadorApp.DataClient.ExecuteReader(strSql)
                    If rdr.Read() Then
                        m_oPerson.StateID = CType(rdr.Item("StateID"), Integer)
                        rdr.Close()
                        strSql = "SELECT Counties.CountyID, Counties.County" & _
                                    " FROM Counties" & _
                                    " WHERE StateID=" & m_oPerson.StateID & _
                                    " ORDER BY Counties.County;"
                        ' The county list is filled for the new state before CountyID is set, so
                        ' the bound combo has an entry to match.
                        acCounty.Fill(GarvadorApp.DataClient, strSql, True, 0, "")
                        m_oPerson.CountyID = ctyID
                    Else
                        rdr.Close()
                    End If
                Else
                    .Close()
                End If
            End With
        End If

    End Sub

    ''' <summary>
    ''' Only non-empty text is passed through StringFormatting.FormatString; last name, city and
    ''' both address lines follow the same pattern.
    ''' </summary>
    Private Sub txtFirstName_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtFirstName.Leave

        If txtFirstName.Text <> "" Then
            txtFirstName.Text = StringFormatting.FormatString(txtFirstName.Text)
        End If
    End Sub

    Private Sub txtCity_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtCity.Leave
        If txtCity.Text <> "" Then
            txtCity.Text = StringFormatting.FormatString(txtCity.Text)
        End If

    End Sub

    ''' <summary>
    ''' For a new person only, after reformatting, looks for an existing person whose last and first
    ''' names match the typed text with LIKE, so a typed % or _ acts as a wildcard. Answering No
    ''' loads the match by setting m_iPersonID and rerunning BindForm. m_iLogID is unchanged, so a
    ''' new referral stays new and is later saved against the loaded person.
    ''' </summary>
    Private Sub txtLastName_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtLastName.Leave
        Dim id As Integer = 0
        Dim strSql As String
        If txtLastName.Text <> "" Then
            txtLastName.Text = StringFormatting.FormatString(txtLastName.Text)
            If m_oPerson.IsNew Then
                'only do this for new people, consumers can have same first/last name
                id = 0
                strSql = "SELECT Top 1 People.PersonID FROM People " & _
                        "WHERE (People.LastName like " & CDataClientBase.Quote(txtLastName.Text) & " and People.FirstName like " & CDataClientBase.Quote(txtFirstName.Text) & ")"
                ' An empty result converts to 0 through CType, which the id > 0 test reads as no
                ' match.
                id = CType(GarvadorApp.DataClient.ExecuteScalar(strSql), Integer)
                If id > 0 Then
                    If MessageBox.Show(Me, "A person with this first and last name already exists in the database. PersonID: " & id & System.Environment.NewLine & System.Environment.NewLine & "Do you want to store this record anyway?" & System.Environment.NewLine & System.Environment.NewLine & "(If you select NO the record for the existing person will load)", "Warning: Possible Duplicate Entry", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) = DialogResult.No Then
                        m_iPersonID = id
                        BindForm()
                    End If
                End If
            End If
        End If

    End Sub

    Private Sub txtAddress1_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtAddress1.Leave
        If txtAddress1.Text <> "" Then
            txtAddress1.Text = StringFormatting.FormatString(txtAddress1.Text)
        End If
    End Sub

    Private Sub txtAddress2_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtAddress2.Leave
        If txtAddress2.Text <> "" Then
            txtAddress2.Text = StringFormatting.FormatString(txtAddress2.Text)
        End If
    End Sub

    ''' <summary>
    ''' Runs the same duplicate check as the last name, keyed on an exact home phone match, for a
    ''' new person only. The highest matching PersonID is taken, and a second query fetches that
    ''' person's name for the message. Any error is rethrown as a new Exception that carries the
    ''' original's full text, and the reader is closed in Finally either way.
    ''' </summary>
    Private Sub txtHomePhone_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtHomePhone.Leave
        Dim sql As String
        Dim id As Object
        Dim myReader As IDataReader = Nothing

        Try
            If m_oPerson.IsNew AndAlso txtHomePhone.Text <> Nothing Then
                'only do this for new people, consumers can have same first/last name
                sql = "SELECT People.PersonID FROM People WHERE (People.HomePhone=" & CDataClientBase.Quote(txtHomePhone.Text) & ") ORDER BY PersonID DESC"
                id = GarvadorApp.DataClient.ExecuteScalar(sql)
                If id <> Nothing AndAlso IsNumeric(id) Then
                    sql = "SELECT People.PersonID, People.HomePhone, People.FirstName, People.LastName FROM People WHERE (People.PersonID=" & Integer.Parse(id) & ")"
                    myReader = GarvadorApp.DataClient.ExecuteReader(sql)
                    If myReader.Read() Then
                        If MessageBox.Show(Me, "The telephone number " & txtHomePhone.Text & " is already assigned to " & System.Environment.NewLine & System.Environment.NewLine & myReader("FirstName") & " " & myReader("LastName") & " -- ID: " & myReader("PersonID") & System.Environment.NewLine & System.Environment.NewLine & "Do you want to store this record anyway?" & System.Environment.NewLine & System.Environment.NewLine & "(If you select NO the record for the existing person will load)", "Warning: Possible Duplicate Entry", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) = DialogResult.No Then
                            m_iPersonID = Integer.Parse(id)
                            BindForm()
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            Throw New Exception(ex.ToString, ex.InnerException)
        Finally
            If myReader IsNot Nothing AndAlso myReader.IsClosed = False Then
                myReader.Close()            ' make sure the reader gets closed
            End If
            myReader = Nothing               ' inform the garbage collector that we are done with the reader
        End Try

    End Sub

    ''' <summary>
    ''' Saves first without a prompt and then runs the report for this referral's HID
    ''' asynchronously; the export runs whatever the save outcome. The wait cursor stays until
    ''' exportToWordComplete runs.
    ''' </summary>
    Private Sub btnExportToWord_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExportToWord.Click

        ' Let's make sure we auto-save first
        CheckForChanges(False, False, False)

        Dim paramOverrides As New NameValueCollection

        paramOverrides.Add("HID", m_oIandR.HID)

        Dim report As IandR = New IandR(GarvadorApp, paramOverrides)
        AddHandler report.ReportFinished, AddressOf exportToWordComplete
        Me.Cursor = Cursors.WaitCursor
        report.RunReportAsync(True)

    End Sub

    ''' <summary>
    ''' Matches exportToWordComplete's signature so that handler can queue itself onto the form's
    ''' thread.
    ''' </summary>
    Private Delegate Sub exportToWordComplete_delegate(ByVal sender As Object, ByVal args As ReportFinishedEventArgs)

    ''' <summary>
    ''' Runs when the report finishes, possibly on another thread. BeginInvoke re-posts the call to
    ''' the form's thread and returns at once, so resetting the cursor, showing any message and
    ''' disposing the report all happen there. An error appears only when the report neither
    ''' succeeded nor was cancelled, and the exception text is added when one is supplied.
    ''' </summary>
    Private Sub exportToWordComplete(ByVal sender As Object, ByVal args As ReportFinishedEventArgs)

        ' Make when called click event handler is called, 
        ' we invoke this sub on the UI thread
        If Me.InvokeRequired Then
            Dim d As New exportToWordComplete_delegate(AddressOf exportToWordComplete)
            Me.BeginInvoke(d, New Object() {sender, args})
            Exit Sub
        End If

        Me.Cursor = Cursors.Default

        If Not args.Success And Not args.Cancelled Then
            Dim msg As String = "The export to Word was not successful.  You must have Microsoft Word 2000 (or later) installed."
            If args.Exception IsNot Nothing Then
                msg = String.Format("{0}{1}{1}Error Message: {2}", msg, Environment.NewLine, args.Exception.Message)
            End If
            MessageBox.Show(Me, msg, "Export Error", MessageBoxButtons.OK, MessageBoxIcon.Stop)
        End If

        ' Have to dispose report or will leak handle to Word run-time.
        DirectCast(sender, cReportBase).Dispose()

    End Sub

    ''' <summary>
    ''' Checks for changes and if the user wants to save for DOB or commits data to the database without requesting permission.
    ''' </summary>
    ''' <param name="prompt">Boolean, indicates whether to prompt user to save the data if changes have been made.</param>
    ''' <param name="closeForm">Boolean.  Indicates whether form should close after updating or prompting a message.</param>
    ''' <param name="closeAfterSaveOrNot">Boolean.  Indicates how Yes/No dialog should be phrased.</param>
    ''' <param name="result">CheckForChangedResult - represents whether the Close was cancelled.</param>
    ''' <remarks>
    ''' </remarks>
    Private Sub CheckForChanges(ByVal prompt As Boolean, ByVal closeForm As Boolean, ByVal closeAfterSaveOrNot As Boolean, Optional ByRef result As CheckForChangesResult = Nothing)
        ' Variable declarations
        Dim bCancel As Boolean = False
        ' bChanges starts True, so with no prompt, or with nothing new or changed, the save branch
        ' always runs; only a No or Cancel answer turns it off.
        Dim bChanges As Boolean = True
        ' The active control is remembered so focus can go back to it when the form stays open,
        ' unless the primary-referral check below sends focus elsewhere.
        Dim ctlSetFocusTo As Control = Me.ActiveControl

        ' Set focus to force validations to occur in case change was made and save button pushed
        txtLastName.Focus()
        ' Moving focus off txtLastName fires its Leave handler, so for a new person the
        ' duplicate-name check can run, and rebind the form, in the middle of a save.
        txtFirstName.Focus()

        ' The prompt appears only when asked for and when something is new or changed.
        ' closeAfterSaveOrNot picks a plain Yes/No question; otherwise Yes/No/Cancel is shown with
        ' Cancel as the default, and Cancel sets bCancel so the caller keeps the form open.
        If prompt AndAlso (m_oPerson.IsNew Or m_oIandR.IsNew Or m_oPerson.HasChanges Or m_oIandR.HasChanges) Then
            If closeAfterSaveOrNot Then
                bChanges = (MessageBox.Show(Me, "Do you wish to save your changes?", "Save Changes?", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes)
            Else
                Dim dlgresult As DialogResult
                dlgresult = MessageBox.Show(Me, "Changes have been made to this form." & Environment.NewLine & Environment.NewLine & "To save press 'Yes'.  To discard press 'No'.  To return to the form press 'Cancel'.", "Save Changes?", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question, MessageBoxDefaultButton.Button3)
                bCancel = (dlgresult = DialogResult.Cancel)
                bChanges = (dlgresult = DialogResult.Yes)
            End If
        End If

        If bChanges Then
            Dim bok As Boolean = True

            ' Extra staff referrals need a primary. If the distinct PersonIDs in the staff table
            ' include any non-null value while ReferralID is 0, the save is refused, bCancel keeps
            ' the form open and focus goes to acPrimaryRefTo. For example, one grid row with
            ' PersonID 42 and no primary gives the warning, and nothing is saved.
            If CDataClientBase.SelectDTDistinct(m_oIandR.ReferredToStaff, "PersonID").Select("PersonID is not Null").Length > 0 AndAlso _
               m_oIandR.ReferralID = 0 Then
                ' They tried to add additional referrals as their first referral -- require them to set a primary
                MessageBox.Show(Me, "You must select a 'Primary Referred-To Staff' if you wish to add additional staff referrals.", "Primary Referred-To Staff", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                ' set cancel to true so all validation will fire again in DoValidation
                bCancel = True
                ctlSetFocusTo = acPrimaryRefTo
                bok = False
            End If

            ' This warning applies only to an existing person whose first and last names are both
            ' null. Its answer overwrites bok, so a Yes sets bok back to True even after the
            ' primary-referral check above set it False.
            If Not m_oPerson.IsNew AndAlso IsDBNull(m_oPerson.FirstName) AndAlso IsDBNull(m_oPerson.LastName) Then     ' verify that we have both first and last name
                If MessageBox.Show(Me, "You have not entered a first and last name." & Environment.NewLine & Environment.NewLine & "Do you want to store this record anyway?" & Environment.NewLine & Environment.NewLine, "Warning: Possible Entry with no Name", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = DialogResult.Yes Then
                    bok = True
                Else
                    bok = False
                End If
            End If

            If bok Then
                Dim bSuccess As Boolean = True
                Dim bPersonCollision As Boolean = False

                ' If either object is new, the add path runs: a new person is added with the
                ' current user and the enum's 0 ethnic value, an existing person is updated only
                ' when it has changes, and a new referral is then linked to the person's ID and
                ' added. Otherwise only the objects that have changes are updated.
                If m_oPerson.IsNew Or m_oIandR.IsNew Then
                    If m_oPerson.IsNew Then
                        m_oPerson.UserID = GarvadorApp.User.UserID
                        m_oPerson.EthnicID = CType(0, GARVADOR.Core.Constants.EthnicCodes)
                        m_oPerson.Add()
                    ElseIf m_oPerson.HasChanges Then
                        ' Need to update the person info because somebody may have added
                        ' services or other info to them separately
                        Try
                            ' An UnderlyingDataHasChangedException means the person row changed
                            ' elsewhere. It is recorded in bPersonCollision, and the referral save
                            ' still goes ahead.
                            m_oPerson.Update()
                        Catch ex As UnderlyingDataHasChangedException
                            bPersonCollision = True
                        End Try
                    End If

                    If m_oIandR.IsNew Then
                        m_oIandR.UserID = GarvadorApp.User.UserID
                        With GarvadorApp
                            m_oIandR.PersonID = m_oPerson.PersonID
                            ' The same rule runs on add and update. With no primary referral and
                            ' no access code, the referral ends on its request date; with an
                            ' access code but no primary, the current user becomes the primary. A
                            ' SelectedValue of 0 compares equal to Nothing here, and > Nothing
                            ' means greater than 0.
                            If CBool(acPrimaryRefTo.SelectedValue = Nothing) AndAlso CBool(acAccessCode.SelectedValue = Nothing) Then
                                ' new behavior with new access code - if there is no referral and no access category
                                ' person's referral to self is an information and referral service
                                ' and ending I & R
                                m_oIandR.EndDate = m_oIandR.RequestDate
                            ElseIf CBool(acPrimaryRefTo.SelectedValue = Nothing) AndAlso CBool(acAccessCode.SelectedValue > Nothing) Then
                                ' new behavior with new access code - if there is an access category but no referral select referred to self
                                m_oIandR.ReferralID = GarvadorApp.User.UserID
                            End If
                            ' bSuccess keeps the referral's result so the collision message can
                            ' report it.
                            bSuccess = m_oIandR.Add()
                        End With
                    End If

                    RaiseEvent IandRAdded(Me, New EventArgs)
                ElseIf m_oPerson.HasChanges Or m_oIandR.HasChanges Then
                    If m_oPerson.HasChanges Then
                        Try
                            m_oPerson.Update()
                        Catch ex As UnderlyingDataHasChangedException
                            bPersonCollision = True
                        End Try
                    End If

                    If m_oIandR.HasChanges Then
                        With GarvadorApp
                            If CBool(acPrimaryRefTo.SelectedValue = Nothing) AndAlso CBool(acAccessCode.SelectedValue = Nothing) Then
                                ' new behavior with new access code - if there is no referral and no access category
                                ' person's referral to self is an information and referral service
                                ' and ending I & R
                                m_oIandR.EndDate = m_oIandR.RequestDate
                            ElseIf CBool(acPrimaryRefTo.SelectedValue = Nothing) AndAlso CBool(acAccessCode.SelectedValue > Nothing) Then
                                ' new behavior with new access code - if there is an access category but no referral select referred to self
                                m_oIandR.ReferralID = GarvadorApp.User.UserID
                            End If
                            ' On update, the referral's UserID is always overwritten with the
                            ' current user.
                            m_oIandR.UserID = GarvadorApp.User.UserID
                            bSuccess = m_oIandR.Update()
                        End With
                    End If

                    RaiseEvent IandRUpdated(Me, New EventArgs)
                End If

                ' After a person collision, the user is told the person wasn't saved and whether
                ' the referral was. Reloading is offered only when the form will stay open, either
                ' because closeForm is False or because the close was cancelled, and it reads the
                ' person again by PersonID.
                If bPersonCollision Then
                    ' Tell the user that we are returning to the latest data for that person because the underlying
                    ' data had changed.
                    Dim strName As String = m_oPerson.FullName()
                    If strName = String.Empty Then strName = "this person"
                    MessageBox.Show(Me, "The underlying data for " & strName & " has changed." _
                                    & Environment.NewLine & Environment.NewLine _
                                    & "This is most likely due to someone else making changes to this information at the same time." _
                                    & Environment.NewLine & "Therefore, the person's data will NOT be saved." _
                                    & Environment.NewLine & Environment.NewLine _
                                    & "The I & R information, separate from the person's data, was " & IIf(bSuccess, "", "NOT ") & "successfully saved.", "Data Was Changed", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    If Not closeForm Or bCancel Then
                        If MessageBox.Show(Me, "Would you like to reload the data for " & strName & "?", "Changes Cannot Be Saved", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                            m_oPerson.Load(m_oPerson.PersonID)
                        End If
                    End If
                End If

            End If
        End If

        ' The caller learns of a cancel through result. The form closes only when closeForm is set
        ' and nothing cancelled; otherwise focus returns to the remembered control, or to
        ' acPrimaryRefTo if that check failed.
        If result IsNot Nothing Then result.CloseCancelled = bCancel
        If closeForm AndAlso Not bCancel Then
            Me.Close()
        Else
            If ctlSetFocusTo IsNot Nothing Then ctlSetFocusTo.Focus()
        End If

    End Sub

    ''' <summary>
    ''' Every close, including Exit and the title bar, passes through a prompting save. closeForm is
    ''' False because the form is already closing, and a Cancel answer keeps it open through
    ''' e.Cancel.
    ''' </summary>
    Private Sub frmIRDetail_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        Dim result As New CheckForChangesResult
        CheckForChanges(True, False, False, result)
        e.Cancel = result.CloseCancelled

    End Sub

    Private Sub frmIRDetail_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        tooltipExportToWord.SetToolTip(btnExportToWord, _
                                       "Click to export the curent I&R to Microsoft Word.")

        ' The order matters: the lists must exist before BindForm adds the SelectedValue bindings.
        FillDropDowns()

        BindForm()

    End Sub

    ''' <summary>
    ''' Sets Focus to correct control when form is activated.
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    Private Sub frmIRDetail_FirstActivated() Handles MyBase.OnFirstActivated

        ' An existing person starts at the referral source combo, whose drop-down is kept closed
        ' for an existing log; a new person, or a missing person object, starts at the first name.
        If m_oPerson IsNot Nothing AndAlso Not m_oPerson.IsNew Then
            acRefSource.Focus()
            If m_iLogID <> -1 Then acRefSource.DroppedDown = False
        Else
            txtFirstName.Focus()
        End If
    End Sub


    ''' <summary>
    ''' Mirrors txtHomePhone_Leave but matches on the cell phone column and names the cell phone in
    ''' the warning.
    ''' </summary>
    Private Sub txtCellPhone_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtCellPhone.Leave
        Dim sql As String
        Dim id As Object
        Dim myReader As IDataReader = Nothing

        Try
            If m_oPerson.IsNew AndAlso txtCellPhone.Text <> Nothing Then
                'only do this for new people, consumers can have same first/last name
                sql = "SELECT People.PersonID FROM People WHERE (People.CellPhone=" & CDataClientBase.Quote(txtCellPhone.Text) & ") ORDER BY PersonID DESC"
                id = GarvadorApp.DataClient.ExecuteScalar(sql)
                If id <> Nothing AndAlso IsNumeric(id) Then
                    sql = "SELECT People.PersonID, People.CellPhone, People.FirstName, People.LastName FROM People WHERE (People.PersonID=" & Integer.Parse(id) & ")"
                    myReader = GarvadorApp.DataClient.ExecuteReader(sql)
                    If myReader.Read() Then
                        If MessageBox.Show(Me, "The cell phone number " & txtCellPhone.Text & " is already assigned to " & System.Environment.NewLine & System.Environment.NewLine & myReader("FirstName") & " " & myReader("LastName") & " -- ID: " & myReader("PersonID") & System.Environment.NewLine & System.Environment.NewLine & "Do you want to store this record anyway?" & System.Environment.NewLine & System.Environment.NewLine & "(If you select NO the record for the existing person will load)", "Warning: Possible Duplicate Entry", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) = DialogResult.No Then
                            m_iPersonID = Integer.Parse(id)
                            BindForm()
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            Throw New Exception(ex.ToString, ex.InnerException)
        Finally
            If myReader IsNot Nothing AndAlso myReader.IsClosed = False Then
                myReader.Close()            ' make sure the reader gets closed
            End If
            myReader = Nothing               ' inform the garbage collector that we are done with the reader
        End Try
    End Sub

End Class
