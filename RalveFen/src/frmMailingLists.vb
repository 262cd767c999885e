Imports GARVADOR.Core
Imports WinFormControls

''' <summary>
''' Config > Mailing List Codes: edits the [Mailing List Codes] table. The ID is given by the code
''' class when a row is added.
''' </summary>
Public Class frmMailingLists
    Inherits GARVADOR.WindowsForms.GARVADORForm

    Public Sub New(ByRef _App As GARVADOR.WindowsForms.cApp)
        MyBase.New(_App, My.Resources.ManagerIcon)
        Me.InitializeComponent()
    End Sub

    ''' <summary>
    ''' Loads every mailing list code. If the table is empty, one blank new object is added so the
    ''' grid opens with a row to type into.
    ''' </summary>
    Private Sub BindForm()
        Dim Data As New cColMailingListCodes(Me.GarvadorApp.DataClient)
        Data.CollectAll()
        ' An empty table gets one blank row to type into, as on the other code screens.
        If Data.Count = 0 Then Data.Add(New cMailingListCodes(Me.GarvadorApp.DataClient))
        Me.dgvData.DataSource = Data
    End Sub

    ''' <summary>
    ''' The columns are bound to the code object's properties through DataPropertyName. The name
    ''' column is added second, so column index 1 is the cell that the focus and validation code
    ''' selects.
    ''' </summary>
    Private Sub BuildGrid()
        Dim col1 As New DataGridViewTextBoxColumn
        col1.HeaderText = "ID"
        col1.DataPropertyName = "MailingListID"
        col1.Name = "MailingListID"
        ' The ID is shown but cannot be edited in the grid.
        col1.ReadOnly = True
        col1.AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCellsExceptHeader
        Me.dgvData.AddColumn(col1)

        col1 = New DataGridViewTextBoxColumn
        col1.HeaderText = "Mailing List Name"
        col1.DataPropertyName = "MailingListName"
        col1.Name = "MailingListName"
        col1.AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
        Me.dgvData.AddColumn(col1)

        col1 = New DataGridViewTextBoxColumn
        col1.HeaderText = "Description"
        col1.DataPropertyName = "MailingListDescription"
        col1.Name = "MailingListDescription"
        col1.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        Me.dgvData.AddColumn(col1)

        Dim chkcol As New DataGridViewCheckBoxColumn
        chkcol.HeaderText = "Active"
        chkcol.DataPropertyName = "Active"
        chkcol.Name = "Active"
        chkcol.AutoSizeMode = DataGridViewAutoSizeColumnMode.ColumnHeader
        Me.dgvData.AddColumn(chkcol)
    End Sub

    Private Sub frmMailingLists_FirstActivated() Handles Me.OnFirstActivated
        If Me.dgvData.DataSource IsNot Nothing Then
            ' A single row that is still new is the blank row from BindForm, so the cursor goes
            ' straight to its name cell. In every other case, including an empty grid, focus goes
            ' to the New button instead.
            If Me.dgvData.DataSource.Count = 1 AndAlso Me.dgvData.DataSource(0).IsNew Then
                Me.dgvData.Focus()
                Me.dgvData.Item(1, 0).Selected = True
            Else
                Me.btnNew.Focus()
            End If
        End If
    End Sub

    Private Sub frmMailingLists_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' F8 works like the Delete button. Marking the key as handled keeps it from being
        ' processed further.
        If e.KeyCode = Keys.F8 Then
            e.Handled = True
            Me.btnDelete_Click(sender, e)
        End If
    End Sub

    Private Sub frmMailingLists_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' The columns are built before the data is bound, so the bound grid uses these columns and
        ' their order.
        Me.BuildGrid()
        Me.BindForm()
    End Sub

    Private Sub btnNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNew.Click
        Me.dgvData.Add()
        Me.dgvData.Focus()
        ' After adding, the last row is the new one, and its name cell (index 1) becomes current.
        Me.dgvData.CurrentCell = Me.dgvData.Rows(Me.dgvData.Rows.Count - 1).Cells(1)
    End Sub

    Private Sub btnDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDelete.Click
        Me.dgvData.DeleteCurrent(True)
    End Sub

    Private Sub dgvData_NeedNewObject(ByVal sender As Object, ByRef e As System.ComponentModel.AddingNewEventArgs) Handles dgvData.NeedNewObject
        ' Each new row gets a fresh code object tied to the same data client as the loaded rows.
        e.NewObject = New cMailingListCodes(Me.GarvadorApp.DataClient)
    End Sub

    Private Sub dgvData_ValidateObject(ByVal sender As Object, ByVal e As ValidateObjectEventArgs) Handles dgvData.ValidateObject
        Dim code As cMailingListCodes = DirectCast(e.DbObject, cMailingListCodes)
        ' In VB, comparing a string with Nothing is also true for an empty string. Trim catches
        ' names that are only spaces, so "  " trims to length 0 and is rejected.
        If code.MailingListName = Nothing OrElse code.MailingListName.Trim.Length = 0 Then
            e.IsValid = False
            Me.dgvData.Focus()
            ' The bad row is selected and its name cell opened for editing before the message
            ' shows, so the user lands on the field to fix.
            Me.dgvData.Rows(e.RowIndex).Selected = True
            Me.dgvData.CurrentCell = Me.dgvData.Rows(e.RowIndex).Cells(1)
            Me.dgvData.BeginEdit(True)
            MessageBox.Show(Me, "You must specify the Mailing List Name.", "New Mailing List Invalid", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub

End Class
