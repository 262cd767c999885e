' Maintains a grid of consumer goal standards. On Load the columns are built first, and then the
' rows are bound to every standard collected from the data client. Two combo columns turn stored
' codes into display text: one is filled from the achievement codes table and one from a fixed
' list. New rows get their object from the grid's NeedNewObject event, and F8 or the Delete button
' removes the current row. On first activation, focus goes to the lone blank row if nothing was
' stored, otherwise to the New button.
Imports GARVADOR.WindowsForms

Public Class frmConfigConGoalStandards
  Inherits GARVADOR.WindowsForms.GARVADORForm

  Public Sub New(ByRef _App As GARVADOR.WindowsForms.cApp)
    MyBase.New(_App, My.Resources.ManagerIcon)
    Me.InitializeComponent()
  End Sub
#Region "Form Event Handlers"

  Private Sub BindForm()
    ' Bind Goal Standards
    Dim con As New GARVADOR.Core.cColConGoalStandards(GarvadorApp.DataClient)
    con.CollectALL()
    ' An empty table still gets one unsaved blank row, so the grid never opens empty and
    ' FirstActivated can recognise this case through IsNew.
    If con.Count = 0 Then con.Add(New GARVADOR.Core.cConsumerGoalStandards(GarvadorApp.DataClient))
    Me.dgvData.DataSource = con
  End Sub

  Private Sub BuildGrid()
    Dim tbtGoalType As New DataGridViewTextBoxColumn()
    With tbtGoalType
      .HeaderText = "Goal Type"
      .DataPropertyName = "GoalType"
      .Name = "GoalType"
      .Frozen = False
      .MinimumWidth = 150
      .Width = 300
    End With
    Me.dgvData.AddColumn(tbtGoalType)

    Dim cboGoals As New DataGridViewComboBoxColumn
    With cboGoals
      .HeaderText = "Goal Code"
      .DataPropertyName = "GoalCode"
      .Name = "GoalCode"
      .DisplayMember = "Display"
      .ValueMember = "Value"
      Dim sSQL = "SELECT [Achievement Codes].AchievementID, [Achievement Codes].Achievement_Description " _
               & "FROM [Achievement Codes] " _
               & "ORDER BY [Achievement Codes].Achievement_Description"
      ' The AchievementID and Achievement_Description names passed here must match the columns
      ' selected by the query above.
      .DataSource = WinFormControls.cComboBoxItem.GetDataSource(GarvadorApp.DataClient, sSQL, "AchievementID", "Achievement_Description", False, "")
      .AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
    End With
    Me.dgvData.AddColumn(cboGoals)

    tbtGoalType = New DataGridViewTextBoxColumn()
    With tbtGoalType
      .HeaderText = "Description"
      .DataPropertyName = "Description"
      .Name = "Description"
      .MinimumWidth = 100
      .Width = 200
    End With
    Me.dgvData.AddColumn(tbtGoalType)

    cboGoals = New DataGridViewComboBoxColumn
    With cboGoals
      .HeaderText = "Access Code"
      .DataPropertyName = "AccessCode"
      .Name = "AccessCode"
      Dim cit As New ArrayList
      ' Value 0 with empty text gives a blank choice for rows with no access code; an AccessCode
      ' outside 0 to 3 has no matching item to show.
      cit.Add(New WinFormControls.cComboBoxItem(0, ""))
      cit.Add(New WinFormControls.cComboBoxItem(1, "Assistive Technology"))
      cit.Add(New WinFormControls.cComboBoxItem(2, "Health Care Services"))
      cit.Add(New WinFormControls.cComboBoxItem(3, "Transportation"))
      .ValueMember = "Value"
      .DisplayMember = "Display"
      .DataSource = cit
      .AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
    End With
    Me.dgvData.AddColumn(cboGoals)

    Dim chkActive As New System.Windows.Forms.DataGridViewCheckBoxColumn()
    With chkActive
      .HeaderText = "Active"
      .DataPropertyName = "Active"
      .Name = "Active"
      ' The following line automatically sets the Width to the width of the header
      ' text..... please do not change this
      .AutoSizeMode = DataGridViewAutoSizeColumnMode.ColumnHeader
    End With
    Me.dgvData.AddColumn(chkActive)
  End Sub

  Private Sub frmConfigConGoalStandards_FirstActivated() Handles MyBase.OnFirstActivated

    If Not Me.dgvData.DataSource Is Nothing Then
      ' Holds only when BindForm added its placeholder row because no standards were stored, so
      ' the user can start typing into it at once.
      If Me.dgvData.DataSource.Count = 1 AndAlso Me.dgvData.DataSource(0).IsNew Then
        Me.dgvData.Focus()
        Me.dgvData.Item(0, 0).Selected = True
      Else
        Me.btnNew.Focus()
      End If
    End If
  End Sub

  Private Sub frmConfigConGoalStandards_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
    Select Case e.KeyCode
      Case Keys.F8
        e.Handled = True
        ' Reuses the Delete button's handler so F8 and the button act the same.
        btnDelete_Click(sender, e)
    End Select
  End Sub

  Private Sub frmConfigConGoalStandards_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
    ' The columns must exist before DataSource is set, because the grid maps cells to properties
    ' through each column's DataPropertyName.
    Me.BuildGrid()
    Me.BindForm()
  End Sub
#End Region

#Region "Object Event Handlers"
  Private Sub btnNew_Click(sender As Object, e As System.EventArgs) Handles btnNew.Click
    Me.dgvData.Add()
    Me.dgvData.Focus()
    ' Takes the last row as the one Add just appended and opens its first cell for editing.
    Me.dgvData.CurrentCell = Me.dgvData.Rows(Me.dgvData.Rows.Count - 1).Cells(0)
    Me.dgvData.BeginEdit(True)
  End Sub

  Private Sub btnDelete_Click(sender As Object, e As System.EventArgs) Handles btnDelete.Click
    Me.dgvData.DeleteCurrent(True)
  End Sub

#End Region

  Private Sub dgvData_NeedNewObject(ByVal sender As Object, ByRef e As System.ComponentModel.AddingNewEventArgs) Handles dgvData.NeedNewObject
    ' The returned object becomes the new row's item and uses the same data client as the rows
    ' loaded in BindForm.
    Dim Cons As New GARVADOR.Core.cConsumerGoalStandards(GarvadorApp.DataClient)
    e.NewObject = Cons
  End Sub

End Class
