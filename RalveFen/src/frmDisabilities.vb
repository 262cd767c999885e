' Maintains the disability code table in an editable grid. On load, BuildGrid defines text columns
' for ID, description and NCDS code, five combo columns each filled from its own lookup-table
' query, and an Active checkbox. BindForm then binds the loaded codes, adding one blank new code
' when none exist, and first activation focuses that lone new row or else the New button. The grid
' asks this form for new cDisabilityCode objects through NeedNewObject and checks each row through
' ValidateObject, which wants a description and a nonzero, unused ID. F8 and the Delete button
' both delete the current row.
Imports GARVADOR.WindowsForms.Extensions
Imports GARVADOR.Core
Imports WinFormControls

Public Class frmDisabilities
    Inherits GARVADOR.WindowsForms.GARVADORForm


#Region "Constructor"
    Public Sub New(ByRef _App As GARVADOR.WindowsForms.cApp)
        MyBase.New(_App, My.Resources.ManagerIcon)
        Me.InitializeComponent()
    End Sub
#End Region

#Region "Overridden properties and methods"
#End Region

#Region " Methods "
    Private Sub BindForm()
        Dim Data As New cColDisabilityCodes(Me.GarvadorApp.DataClient)
        Data.CollectALL()
        ' An empty table still gets one new, unsaved code so the grid has a row to type into;
        ' frmDisabilities_FirstActivated looks for exactly this single new row.
        If Data.Count = 0 Then
            Data.Add(New cDisabilityCode(Me.GarvadorApp.DataClient))
        End If
        Me.dgvData.DataSource = Data
    End Sub


    Private Sub BuildGrid()

        Dim col1 As New DataGridViewTextBoxColumn
        col1.HeaderText = "ID"
        col1.DataPropertyName = "DisabilityID"
        col1.Name = "DisabilityID"
        ' ID and description are the first two columns and both frozen, so they stay in view while
        ' the code columns scroll sideways.
        col1.Frozen = True
        col1.AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCellsExceptHeader
        Me.dgvData.AddColumn(col1)

        col1 = New DataGridViewTextBoxColumn
        col1.HeaderText = "Disability Description"
        col1.DataPropertyName = "DisabilityName"
        col1.Name = "DisabilityName"
        col1.Frozen = True
        col1.AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
        Me.dgvData.AddColumn(col1)

        col1 = New DataGridViewTextBoxColumn
        col1.HeaderText = "NCDS"
        col1.DataPropertyName = "NCDSCode"
        col1.Name = "NCDSCode"
        col1.AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
        Me.dgvData.AddColumn(col1)

        Dim ccol As New DataGridViewComboBoxColumn
        ccol.HeaderText = "RSA / 704"
        ccol.DataPropertyName = "DOLCode"
        ccol.Name = "DOLCode"


        ' Every combo column uses the same pattern: the two field names given to GetDataSource
        ' match the two columns the query selects, and the items expose "Value" (stored in the
        ' bound property) and "Display" (shown). The DOL list passes False where the other four
        ' pass True.
        Dim Sql As String = _
          "SELECT [DOL Disability Codes].DOLCodeID, [DOL Disability Codes].DisabilityName " & _
          "FROM [DOL Disability Codes] ORDER BY [DOL Disability Codes].DisabilityName"
        ccol.DisplayMember = "Display"
        ccol.ValueMember = "Value"
        ccol.DataSource = cComboBoxItem.GetDataSource(Me.GarvadorApp.DataClient, Sql, "DOLCodeID", "DisabilityName", False, "")
        ccol.AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
        Me.dgvData.AddColumn(ccol)

        ccol = New DataGridViewComboBoxColumn
        ccol.HeaderText = "SSA"
        ccol.DataPropertyName = "SSACode"
        ccol.Name = "SSACode"
        Sql = _
            "SELECT [SSA Disability Codes].SSADisabilityID, [SSA Disability Codes].DisabilityName " & _
            "FROM [SSA Disability Codes] ORDER BY [SSA Disability Codes].DisabilityName"
        ccol.DisplayMember = "Display"
        ccol.ValueMember = "Value"
        ccol.DataSource = cComboBoxItem.GetDataSource(Me.GarvadorApp.DataClient, Sql, "SSADisabilityID", "DisabilityName", True, "")
        ccol.AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
        Me.dgvData.AddColumn(ccol)

        ccol = New DataGridViewComboBoxColumn
        ccol.HeaderText = "State"
        ccol.DataPropertyName = "StateCode"
        ccol.Name = "StateCode"

        Sql = _
            "Select [State Disability Codes].StateDisabilityID, [State Disability Codes].DisabilityName " & _
            "from [State Disability Codes] Order by [State Disability Codes].DisabilityName"
        ccol.DisplayMember = "Display"
        ccol.ValueMember = "Value"
        ccol.DataSource = cComboBoxItem.GetDataSource(Me.GarvadorApp.DataClient, Sql, "StateDisabilityID", "DisabilityName", True, "")
        ccol.AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
        Me.dgvData.AddColumn(ccol)

        ccol = New DataGridViewComboBoxColumn
        ccol.HeaderText = "HUD Code"
        ccol.DataPropertyName = "HUDCode"
        ccol.Name = "HUDCode"

        Sql = _
            "SELECT [HUD Disability Codes].DisabilityID, [HUD Disability Codes].DisabilityName " & _
            "FROM [HUD Disability Codes] ORDER BY [HUD Disability Codes].DisabilityName"
        ccol.DisplayMember = "Display"
        ccol.ValueMember = "Value"
        ccol.DataSource = cComboBoxItem.GetDataSource(Me.GarvadorApp.DataClient, Sql, "DisabilityID", "DisabilityName", True, "")
        ccol.AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
        Me.dgvData.AddColumn(ccol)

        ccol = New DataGridViewComboBoxColumn
        ccol.HeaderText = "BFS Disability"
        ccol.DataPropertyName = "BFSDisabilityID"
        ' The column name differs from its DataPropertyName, so lookups by column name must use
        ' "BFSDisability".
        ccol.Name = "BFSDisability"
        Sql = _
            "SELECT [BFS Disability Codes].BFSDisabilityID, [BFS Disability Codes].Description " & _
            "FROM [BFS Disability Codes] ORDER BY [BFS Disability Codes].Description"
        ccol.DisplayMember = "Display"
        ccol.ValueMember = "Value"
        ccol.DataSource = cComboBoxItem.GetDataSource(Me.GarvadorApp.DataClient, Sql, "BFSDisabilityID", "Description", True, "")
        ccol.AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
        Me.dgvData.AddColumn(ccol)

        Dim chkcol As New DataGridViewCheckBoxColumn
        chkcol.HeaderText = "Active"
        chkcol.DataPropertyName = "Active"
        chkcol.Name = "Active"
        chkcol.AutoSizeMode = DataGridViewAutoSizeColumnMode.ColumnHeader
        Me.dgvData.AddColumn(chkcol)

    End Sub


#End Region

#Region "Event handlers"
    Private Sub frmDisabilities_FirstActivated() Handles Me.OnFirstActivated
        If Me.dgvData.DataSource IsNot Nothing Then
            ' DataSource is late bound here; the one-new-row test matches the placeholder BindForm
            ' adds for an empty table.
            If Me.dgvData.DataSource.Count = 1 AndAlso _
               Me.dgvData.DataSource(0).IsNew Then

                Me.dgvData.Focus()
                Me.dgvData.Item(0, 0).Selected = True

            Else
                Me.btnNew.Focus()
            End If
        End If
    End Sub

    Private Sub frmDisabilities_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown

        Select Case e.KeyCode
            Case Keys.F8
                e.Handled = True
                ' F8 shares the Delete button's handler, and marking the key handled keeps it from
                ' being processed further.
                Me.btnDelete_Click(sender, e)
        End Select

    End Sub

    Private Sub frmDisabilities_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' Columns are defined before binding so each DataPropertyName already has a column when
        ' the data arrives.
        Me.BuildGrid()
        Me.BindForm()

    End Sub


    Private Sub btnNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNew.Click
        Me.dgvData.Add()
        Me.dgvData.Focus()
        ' Index 1 is the Disability Description column, the second one added in BuildGrid, so the
        ' cursor lands on the description of the last row.
        Me.dgvData.CurrentCell = Me.dgvData.Rows(Me.dgvData.Rows.Count - 1).Cells(1)
    End Sub

    Private Sub btnDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDelete.Click
        Me.dgvData.DeleteCurrent(True)
    End Sub

    Private Sub dgvData_NeedNewObject(ByVal sender As Object, ByRef e As System.ComponentModel.AddingNewEventArgs) Handles dgvData.NeedNewObject
        Dim newDis As New cDisabilityCode(Me.GarvadorApp.DataClient)
        e.NewObject = newDis
    End Sub

    Private Sub dgvData_ValidateObject(ByVal sender As Object, ByVal e As ValidateObjectEventArgs) Handles dgvData.ValidateObject
        Dim msg As String = String.Empty

        Dim Dis As cDisabilityCode = DirectCast(e.DbObject, cDisabilityCode)

        ' In VB comparing a string to Nothing is also true for an empty string, and OrElse keeps
        ' Trim from running on a null name.
        If Dis.DisabilityName = Nothing OrElse Dis.DisabilityName.Trim.Length = 0 Then
            msg = "You must specify the Disability Description."
            Me.dgvData.Focus()
            Me.dgvData.Rows(e.RowIndex).Selected = True
            Me.dgvData.CurrentCell = Me.dgvData.Rows(e.RowIndex).Cells(1)
        Else
            ' A zero ID fails for a new code. For a saved code it passes only if a record with ID
            ' 0 exists, so a saved code can keep ID 0. Example: new row, ID 0, gives Not(False),
            ' so the message is shown.
            If Dis.DisabilityID = 0 AndAlso Not (Not Dis.IsNew AndAlso cDisabilityCode.DisabilityIDExists(Me.GarvadorApp.DataClient, 0)) Then
                msg = "You must specify a Disability ID number."
            ElseIf Dis.IsNew AndAlso cDisabilityCode.DisabilityIDExists(Me.GarvadorApp.DataClient, Dis.DisabilityID) OrElse Not Dis.IsNew AndAlso Dis.UniqueIdentifier <> Dis.DisabilityID AndAlso cDisabilityCode.DisabilityIDExists(Me.GarvadorApp.DataClient, Dis.DisabilityID) Then
                msg = "The Disability ID you specified already exists, you must enter a different one."
            End If
            If msg <> String.Empty Then
                Me.dgvData.Focus()
                Me.dgvData.Rows(e.RowIndex).Selected = True
                ' ID errors put the cursor on column 0 (ID), while description errors above use
                ' column 1.
                Me.dgvData.CurrentCell = Me.dgvData.Rows(e.RowIndex).Cells(0)
            End If
        End If

        If msg <> String.Empty Then
            e.IsValid = False
            ' BeginEdit(True) opens the offending cell with its text selected before the message
            ' box appears, so the user can retype straight away.
            Me.dgvData.BeginEdit(True)
            MessageBox.Show(Me, msg, "New Disability Invalid", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub

#End Region

   
End Class
