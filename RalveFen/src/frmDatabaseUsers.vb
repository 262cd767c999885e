' Shows every database user record in an editable grid and lets the operator add, delete and check
' them. On load, BuildGrid defines all columns in code and only then does BindForm fetch the users
' and bind them, so each column's DataPropertyName must match a property of the bound user
' objects. When no users exist, a single blank user is bound, and the first-activation handler
' then focuses that row instead of the New button. F8 and the Delete button share one delete path,
' and the grid's ValidateObject event requires initials, offering to build them from the names.
Imports GARVADOR.Core
Imports GARVADOR.Core.Constants
Imports fenvibex.DataTools
Imports WinFormControls

Public Class frmDatabaseUsers
    Inherits GARVADOR.WindowsForms.GARVADORForm

#Region " Windows Form Designer generated code "

    Public Sub New(ByRef _App As GARVADOR.WindowsForms.cApp)

        ' The app object and the manager icon resource go to the base form before the designer
        ' controls are created.
        MyBase.New(_App, My.Resources.ManagerIcon)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub

#End Region

#Region "Build Grid"
    ''' <summary>A grid is built entirely through code.</summary>
    ''' <remarks>This way, when the Data Dictionary tables are modified,
    ''' only global code changes are needed to adapt to the new database
    ''' layout.</remarks>
    Private Sub BuildGrid()

        'Add an ID column
        Dim NewColumn As New DataGridViewTextBoxColumn
        NewColumn.HeaderText = "ID"
        ' DataPropertyName ties the column to the bound object's property, while Name is the key
        ' used to find the column in the grid.
        NewColumn.DataPropertyName = "UserID"
        NewColumn.Name = "UserID"
        ' A frozen column also freezes every column to its left, so the four frozen columns are
        ' added first and stay visible during horizontal scrolling.
        NewColumn.Frozen = True
        NewColumn.AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCellsExceptHeader
        dgvData.AddColumn(NewColumn)

        'Add initials and frozen
        NewColumn = New DataGridViewTextBoxColumn
        NewColumn.HeaderText = "Initials"
        NewColumn.DataPropertyName = "Initials"
        NewColumn.Name = "Initials"
        NewColumn.MinimumWidth = 50
        NewColumn.Frozen = True
        NewColumn.AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
        dgvData.AddColumn(NewColumn)

        'Add firstName and frozen
        NewColumn = New DataGridViewTextBoxColumn
        NewColumn.HeaderText = "FirstName"
        NewColumn.DataPropertyName = "FirstName"
        NewColumn.Name = "FirstName"
        NewColumn.MinimumWidth = 100
        NewColumn.Frozen = True
        NewColumn.AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
        dgvData.AddColumn(NewColumn)

        'Add LastName and frozen
        NewColumn = New DataGridViewTextBoxColumn
        NewColumn.HeaderText = "LastName"
        NewColumn.DataPropertyName = "LastName"
        NewColumn.Name = "LastName"
        NewColumn.MinimumWidth = 100
        NewColumn.Frozen = True
        NewColumn.AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
        dgvData.AddColumn(NewColumn)

        'Add UserName
        NewColumn = New DataGridViewTextBoxColumn
        NewColumn.HeaderText = "User Name"
        NewColumn.DataPropertyName = "UserName"
        NewColumn.Name = "UserName"
        NewColumn.MinimumWidth = 60
        NewColumn.AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
        dgvData.AddColumn(NewColumn)

        'Add Password
        Dim PwdColumn As New DataGridViewPasswordColumn
        PwdColumn.HeaderText = "Password"
        PwdColumn.DataPropertyName = "EmployeeID"
        PwdColumn.Name = "EmployeeID"
        PwdColumn.MinimumWidth = 80
        PwdColumn.AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
        dgvData.AddColumn(PwdColumn)

        'Add UserLevel
        NewColumn = New DataGridViewTextBoxColumn
        NewColumn.HeaderText = "User Level"
        NewColumn.DataPropertyName = "UserLevel"
        NewColumn.Name = "UserLevel"
        NewColumn.MinimumWidth = 60
        NewColumn.AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
        dgvData.AddColumn(NewColumn)

        'Default Startup Form
        Dim cboFormID As New DataGridViewComboBoxColumn
        cboFormID.HeaderText = "Startup Form"
        cboFormID.DataPropertyName = "DefaultFormID"
        cboFormID.Name = "DefaultFormID"
        Dim datasource As New ArrayList
        ' A value of 0 with empty text gives a DefaultFormID of 0 a matching blank entry, because
        ' a combo box cell whose value is not in its list cannot be shown.
        datasource.Add(New cComboBoxItem(0, ""))
        ' Each enum member adds one item, holding its integer value and its member name as display
        ' text, so the stored DefaultFormID is the enum's number.
        For Each ID As GARVADORFormIDs In [Enum].GetValues(GetType(GARVADORFormIDs))
            Dim DisplayText As String = [Enum].GetName(GetType(GARVADORFormIDs), ID)
            datasource.Add(New cComboBoxItem(CInt(ID), DisplayText))
        Next
        ' These must name properties of cComboBoxItem. The cell saves Value to the record and
        ' shows Display.
        cboFormID.ValueMember = "Value"
        cboFormID.DisplayMember = "Display"
        cboFormID.DataSource = datasource
        ' This column has a fixed width, while the text columns size themselves to their contents.
        cboFormID.Width = 175
        dgvData.AddColumn(cboFormID)

        'Add DateEntered
        Dim DateEntByColumn As New DataGridViewTextBoxColumn
        DateEntByColumn.HeaderText = "Date Entered"
        DateEntByColumn.DataPropertyName = "DateEntered"
        DateEntByColumn.Name = "DateEntered"
        DateEntByColumn.MinimumWidth = 80
        DateEntByColumn.AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
        dgvData.AddColumn(DateEntByColumn)

        'email
        NewColumn = New DataGridViewTextBoxColumn
        NewColumn.HeaderText = "email"
        NewColumn.DataPropertyName = "email"
        NewColumn.Name = "email"
        NewColumn.MinimumWidth = 110
        dgvData.AddColumn(NewColumn)

        'Add Active
        Dim CheckBoxColumn As New DataGridViewCheckBoxColumn
        CheckBoxColumn.HeaderText = "Active"
        CheckBoxColumn.DataPropertyName = "Active"
        CheckBoxColumn.Name = "Active"
        ' With ColumnHeader sizing, the check box column is as wide as its header text.
        CheckBoxColumn.AutoSizeMode = DataGridViewAutoSizeColumnMode.ColumnHeader
        dgvData.AddColumn(CheckBoxColumn)

        'Add "High Contrast"
        CheckBoxColumn = New DataGridViewCheckBoxColumn
        CheckBoxColumn.HeaderText = "High Contrast"
        CheckBoxColumn.DataPropertyName = "HighContrast"
        CheckBoxColumn.Name = "HighContrast"
        CheckBoxColumn.AutoSizeMode = DataGridViewAutoSizeColumnMode.ColumnHeader
        dgvData.AddColumn(CheckBoxColumn)

        'Add "Screen Reader User"
        CheckBoxColumn = New DataGridViewCheckBoxColumn
        CheckBoxColumn.HeaderText = "Screen Reader"
        CheckBoxColumn.DataPropertyName = "ScreenReaderUser"
        CheckBoxColumn.Name = "ScreenReaderUser"
        CheckBoxColumn.AutoSizeMode = DataGridViewAutoSizeColumnMode.ColumnHeader
        dgvData.AddColumn(CheckBoxColumn)

    End Sub
#End Region

#Region "Form Logic"
    Private Sub frmDatabaseUsers_FirstActivated() Handles Me.OnFirstActivated
        'If only one record is present, set focus to the grid, otherwise place focus on the "Add" button.
        If dgvData.DataSource IsNot Nothing Then
            ' The IsNew check tells the blank record from BindForm apart from a single saved user.
            ' Only that blank record moves focus to the grid's first cell so typing can begin at
            ' once.
            If dgvData.DataSource.Count = 1 AndAlso dgvData.DataSource.Item(0).IsNew Then
                dgvData.Focus()
                dgvData.Item(0, 0).Selected = True
            Else
                btnNew.Focus()
            End If
        End If
    End Sub

    Private Sub frmDatabaseUsers_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Select Case e.KeyCode
            Case Keys.F8
                ' Marking the key handled stops further processing of F8. The key event arguments
                ' are passed on in place of the click arguments.
                e.Handled = True
                btnDelete_Click(sender, e)
        End Select
    End Sub

    Private Sub frmDatabaseUsers_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        'Build the Data Grid
        BuildGrid()
        'Bind the form
        BindForm()

    End Sub

    Private Sub BindForm()
        'Add a blank record if no data exists
        Dim ColTable As New cColDatabaseUsers(GarvadorApp.DataClient)
        ' Every user is loaded through the app's DataClient. When the result is empty, one unsaved
        ' user gives the grid a row to type into.
        ColTable.CollectALL()
        If ColTable.Count = 0 Then
            ColTable.Add(New cDatabaseUser(GarvadorApp.DataClient))
        End If

        'Bind the grid to the collection
        dgvData.DataSource = ColTable
    End Sub

#End Region

#Region "Form Buttons"

    Private Sub btnNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNew.Click
        'Add a new Database User
        Dim NewRecord As New cDatabaseUser(GarvadorApp.DataClient)
        ' The grid appends the record as its last row, so the next line reaches it through
        ' Rows.Count - 1.
        dgvData.Add(NewRecord)

        'Give focus to the grid and place the cell cursor on the second cell of the new record. 
        dgvData.Focus()
        ' In the order BuildGrid adds columns, index 1 is Initials, so the cursor skips the ID
        ' column.
        dgvData.CurrentCell = dgvData.Rows(dgvData.Rows.Count - 1).Cells(1)
    End Sub

    Private Sub btnDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDelete.Click
        ' The Delete button and F8 both land here, removing the record under the grid's current
        ' cell.
        dgvData.DeleteCurrent(True)
    End Sub


    Private Sub dgvData_ValidateObject(sender As Object, e As ValidateObjectEventArgs) Handles dgvData.ValidateObject
        ' The event object is converted to cDatabaseUser without a check, which holds only because
        ' the grid is bound to a collection of these users.
        Dim oDBU As cDatabaseUser = e.DbObject

        'Check for IDs
        If oDBU.Initials = vbNullString AndAlso Trim(oDBU.FirstName) <> vbNullString AndAlso Trim(oDBU.LastName) <> vbNullString Then
            ' The offer is made only when initials are empty and both names have non-blank text.
            ' Choosing Cancel leaves initials empty, so the check below rejects the row.
            If MessageBox.Show(Me, "Initials are a required field." & System.Environment.NewLine &
                                    "The first and last names will be used to set the Initials.",
                               "Initials Required", MessageBoxButtons.OKCancel) = Windows.Forms.DialogResult.OK Then
                ' Trimming before Substring takes the first visible character of each name, and
                ' the non-blank tests above mean it cannot fail on length. For example, FirstName
                ' " ab " and LastName "cd" give "ac".
                oDBU.Initials = oDBU.FirstName.Trim.Substring(0, 1) & oDBU.LastName.Trim.Substring(0, 1)
            End If
        End If

        ' This check runs again after the dialog, so it also catches rows without both names and
        ' rows where the offer was cancelled.
        If oDBU.Initials = vbNullString Then
            ' Marking the object invalid keeps it from being accepted. The steps after it select
            ' the row and reopen its Initials cell.
            e.IsValid = False
            MessageBox.Show(Me, "You must specify the user's Initials.", "Initials Required",
                            MessageBoxButtons.OK, MessageBoxIcon.Information)
            dgvData.Focus()
            dgvData.Rows(e.RowIndex).Selected = True
            dgvData.CurrentCell = dgvData.Rows(e.RowIndex).Cells(1)
            ' Passing True to BeginEdit selects the cell's whole content, so the user's typing
            ' replaces it.
            dgvData.BeginEdit(True)
        End If

    End Sub

#End Region

End Class
