Imports fenvibex.DataTools

Public Class frmIssueConfig

	Public Sub New(ByRef _App As GARVADOR.WindowsForms.cApp)
		MyBase.New(_App, My.Resources.ManagerIcon)

		' This call is required by the Windows Form Designer.
		InitializeComponent()

	End Sub

	Private Sub BindForm()

		' Bind the data to the components, grids etc
		Dim theCollection As GARVADOR.Core.CommunityIssueCodeCollection
		theCollection = New GARVADOR.Core.CommunityIssueCodeCollection(GarvadorApp.DataClient)
		theCollection.CollectAll()

		' An empty list gets one blank new code so the grid has a row to type into. The first
		' activation handler looks for this single new row.
		If theCollection.Count = 0 Then
			theCollection.Add(New GARVADOR.Core.CommunityIssueCode(GarvadorApp.DataClient))
		End If

		dgvData.DataSource = theCollection


	End Sub

	Private Sub BuildGrid()

		Dim aColumn As DataGridViewTextBoxColumn

		aColumn = New DataGridViewTextBoxColumn
		aColumn.HeaderText = "ID"
		aColumn.DataPropertyName = "IssueID"
		aColumn.Name = "IssueID"
		aColumn.Frozen = True
		aColumn.AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCellsExceptHeader
		dgvData.AddColumn(aColumn)

		aColumn = New DataGridViewTextBoxColumn
		aColumn.HeaderText = "Issue"
		aColumn.DataPropertyName = "Issue"
		aColumn.Name = "Issue"
		aColumn.Frozen = True
		aColumn.AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
		dgvData.AddColumn(aColumn)

		aColumn = New DataGridViewTextBoxColumn
		aColumn.HeaderText = "Description"
		aColumn.DataPropertyName = "Description"
		aColumn.Name = "Description"
		aColumn.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
		dgvData.AddColumn(aColumn)

	End Sub

	Private Sub frmIssueConfig_FirstActivated() Handles MyBase.OnFirstActivated

		' Set the focus to the grid if we have rows, otherwise
		' set up the focus on the New button
		' This only runs on the first activation of the form.
		If dgvData.DataSource Is Nothing = False Then
			' A lone new row means nothing was stored yet, so focus goes straight to its first
			' cell. Otherwise the New button gets focus.
			If dgvData.DataSource.Count = 1 AndAlso dgvData.DataSource(0).IsNew Then
				dgvData.Focus()
				dgvData.Item(0, 0).Selected = True
				Exit Sub
			End If

			btnNew.Focus()

		End If

	End Sub

	Private Sub frmIssueConfig_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown

		Select Case e.KeyCode
			Case Keys.F8	' DELETE the current record
				' Marks the key handled so F8 goes no further than this delete.
				e.Handled = True
				btnDelete_Click(sender, e)
		End Select

	End Sub

	Private Sub frmIssueConfig_Load(sender As Object, e As EventArgs) Handles Me.Load

		BuildGrid()
		BindForm()

	End Sub

	Private Sub btnNew_Click(sender As System.Object, e As System.EventArgs) Handles btnNew.Click

		dgvData.Add()
		dgvData.Focus()
		' Cells(1) is the Issue column. This index and the Cells(0) ID index in validation depend
		' on the column order in BuildGrid.
		dgvData.CurrentCell = dgvData.Rows(dgvData.Rows.Count - 1).Cells(1)
		dgvData.BeginEdit(True)

	End Sub

	Private Sub btnDelete_Click(sender As System.Object, e As System.EventArgs) Handles btnDelete.Click
		' This will call the dgvData_BeforeDelete event

		dgvData.DeleteCurrent(True)

	End Sub

	Private Sub dgvData_BeforeDelete(ByVal sender As Object, ByVal e As WinFormControls.CollectionDataGridView.CancelEventArgs) Handles dgvData.BeforeDelete

		' First ensure we are dealing with an Issue Code type
		Dim anIssueCode As GARVADOR.Core.CommunityIssueCode
		anIssueCode = TryCast(e.DbObject, GARVADOR.Core.CommunityIssueCode)
		If anIssueCode Is Nothing = False Then

			' We cannot delete standard Issue Codes
			If [Enum].IsDefined(GetType(GARVADOR.Core.Constants.CommunityIssueCodes), anIssueCode.IssueID) Then
				e.Cancel = True
				Exit Sub
			End If

			' We cannot delete an Issue Code if it is used by existing Community Activity
			Dim count As Object
			count = GarvadorApp.DataClient.ExecuteScalar("select Count(*) from [Community Goal History] where IssueID = " & anIssueCode.IssueID)
			' A DBNull result from the count is treated as no usage.
			If IsDBNull(count) = True Then count = 0
			If Convert.ToInt32(count) > 0 Then
				e.Cancel = True
				MessageBox.Show(Me, "You cannot delete this Issue because there are Community Activities associated with it.", "Cannot Delete Issue", MessageBoxButtons.OK, MessageBoxIcon.Warning)
			End If

		End If

	End Sub

	Private Sub dgvData_CellBeginEdit(ByVal sender As Object, ByVal e As WinFormControls.CollectionDataGridView.CancelEventArgs) Handles dgvData.CellBeginEdit

		' First ensure we are dealing with a IssueCode type
		Dim anIssueCode As GARVADOR.Core.CommunityIssueCode
		anIssueCode = TryCast(e.DbObject, GARVADOR.Core.CommunityIssueCode)
		If anIssueCode Is Nothing = False Then

			' We cannot edit standard Issue Codes
			If [Enum].IsDefined(GetType(GARVADOR.Core.Constants.CommunityIssueCodes), anIssueCode.IssueID) Then
				e.Cancel = True
				Exit Sub
			End If

		End If

	End Sub

	Private Sub dgvData_NeedNewObject(ByVal sender As Object, ByRef e As System.ComponentModel.AddingNewEventArgs) Handles dgvData.NeedNewObject

		Dim theNewObject As GARVADOR.Core.CommunityIssueCode
		theNewObject = New GARVADOR.Core.CommunityIssueCode(GarvadorApp.DataClient)

		e.NewObject = theNewObject

	End Sub

	Private Sub dgvData_ValidateObject(ByVal sender As Object, ByVal e As WinFormControls.ValidateObjectEventArgs) Handles dgvData.ValidateObject

		Dim msg As String = String.Empty
		Dim anIssue As GARVADOR.Core.CommunityIssueCode

		anIssue = TryCast(e.DbObject, GARVADOR.Core.CommunityIssueCode)

		' Validate the Issue Name
		If anIssue.Issue = Nothing OrElse anIssue.Issue.Trim.Length = 0 Then
			msg = "You must specify an Issue name."
			dgvData.Focus()
			dgvData.Rows(e.RowIndex).Selected = True
			dgvData.CurrentCell = dgvData.Rows(e.RowIndex).Cells(1)
			dgvData.BeginEdit(True)

		Else

			' Issue ID must be present
			If anIssue.IssueID = 0 Then
				msg = "You must specify an Issue ID number."

			Else

				' Ensure the ID doesn't already exist
				If anIssue.IsNew AndAlso GARVADOR.Core.CommunityIssueCode.IDExists(GarvadorApp.DataClient, anIssue.IssueID) _
				OrElse (anIssue.IsNew = False AndAlso anIssue.UniqueIdentifier <> anIssue.IssueID AndAlso GARVADOR.Core.CommunityIssueCode.IDExists(GarvadorApp.DataClient, anIssue.IssueID)) Then
					msg = "The Issue ID you specified already exists, you must enter a different one."
				End If

			End If

			If msg <> String.Empty Then
				dgvData.Focus()
				dgvData.Rows(e.RowIndex).Selected = True
				dgvData.CurrentCell = dgvData.Rows(e.RowIndex).Cells(0)
				dgvData.BeginEdit(True)
			End If

		End If

		If msg <> String.Empty Then
			' Marking the row invalid keeps it in edit until the message is dealt with.
			e.IsValid = False
			dgvData.BeginEdit(True)
			MessageBox.Show(Me, msg, "New Issue Invalid", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
		End If


	End Sub

End Class
