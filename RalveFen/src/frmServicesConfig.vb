' Provides a grid editor for service records. On load it builds typed columns, including lookup
' combos filled by SQL queries, and then binds every service, adding one blank service when none
' come back. Grid events supply new service objects and validate each row. F8 and the Delete
' button both remove the current row. On first activation focus goes to the blank row if that is
' all there is, otherwise to the New button.
#Region " Imports declarations "

Imports GARVADOR.WindowsForms 'Core library
Imports System.Windows.Forms
Imports GARVADOR.Core 'Core library
Imports WinFormControls

#End Region

Public Class frmServicesConfig
	Inherits GARVADOR.WindowsForms.GARVADORForm
	
	Public Sub New(ByRef _App As cApp)
		
		MyBase.New(_App, My.Resources.ManagerIcon)
		
		'InitializeComponent() call is required by the Windows Form Designer.
		InitializeComponent()

	End Sub

	Private Sub BindForm()

		Dim ServicesCol As New GARVADOR.Core.cColServices(GarvadorApp.DataClient)
		ServicesCol.CollectALL()

		' Seeding one blank service gives an empty table a row to type into; the first-activation
		' handler looks for exactly this case.
		If ServicesCol.Count = 0 Then
			ServicesCol.Add(New GARVADOR.Core.cService(GarvadorApp.DataClient))
		End If

		dgvData.DataSource = ServicesCol
		
	End Sub

	Private Sub BuildGrid()
		Dim Col As DataGridViewColumn

		Col = New DataGridViewTextBoxColumn()
		Col.HeaderText = "ID"
		Col.DataPropertyName = "ServiceID"
		Col.Name = "ServiceID"
		' Frozen columns must sit at the left edge, so ID and Service are added first and stay
		' visible while scrolling sideways.
		Col.Frozen = True
		Col.AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCellsExceptHeader
		dgvData.AddColumn(Col)

		Col = New DataGridViewTextBoxColumn()
		Col.HeaderText = "Service"
		Col.DataPropertyName = "Service"
		Col.Name = "Service"
		Col.Frozen = True
		Col.AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
		dgvData.AddColumn(Col)

		Col = New DataGridViewTextBoxColumn()
		Col.HeaderText = "Description"
		Col.DataPropertyName = "Description"
		Col.Name = "Description"
		Col.Width = 150
		Col.AutoSizeMode = DataGridViewAutoSizeColumnMode.None
		dgvData.AddColumn(Col)

		Dim PriorityAreas As New DataGridViewComboBoxColumn()
		PriorityAreas.HeaderText = "Priority Area"
		PriorityAreas.DataPropertyName = "PriorityAreaID"
		PriorityAreas.Name = "PriorityAreaID"
		PriorityAreas.DisplayMember = "Display"
		PriorityAreas.ValueMember = "Value"

		Dim strSql As String = "SELECT PriorityAreaID, PriorityArea FROM [Priority Areas] ORDER BY PriorityArea"
		' The item values must match the bound PriorityAreaID values, or the grid raises a
		' DataError for a row whose value is not in the list; the same holds for the three code
		' combos below.
		PriorityAreas.DataSource = cComboBoxItem.GetDataSource(GarvadorApp.DataClient, strSql, "PriorityAreaID", "PriorityArea", True, "")

		PriorityAreas.AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
		dgvData.AddColumn(PriorityAreas)

		Dim IsCodes As New DataGridViewComboBoxColumn()
		IsCodes.HeaderText = "RSA / 704"
		IsCodes.DataPropertyName = "ISServiceCode"
		IsCodes.Name = "ISServiceCode"
		IsCodes.DisplayMember = "Display"
		IsCodes.ValueMember = "Value"

		strSql = "SELECT [ISService Codes].ISServiceCodeID, [ISService Codes].ISDescription FROM [ISService Codes] ORDER BY [ISService Codes].ISDescription"
		IsCodes.DataSource = cComboBoxItem.GetDataSource(GarvadorApp.DataClient, strSql, "ISServiceCodeID", "ISDescription", True, "")

		IsCodes.AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
		dgvData.AddColumn(IsCodes)

		Dim StCodes As New DataGridViewComboBoxColumn()
		StCodes.HeaderText = "State"
		StCodes.DataPropertyName = "StateServiceCode"
		StCodes.Name = "StateServiceCode"
		StCodes.DisplayMember = "Display"
		StCodes.ValueMember = "Value"

		strSql = "SELECT [State Service Codes].StateServiceCodeID, [State Service Codes].Description FROM [State Service Codes] ORDER BY [State Service Codes].Description"
		StCodes.DataSource = cComboBoxItem.GetDataSource(GarvadorApp.DataClient, strSql, "StateServiceCodeID", "Description", True, "")

		StCodes.AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
		dgvData.AddColumn(StCodes)

		Dim HudCodes As New DataGridViewComboBoxColumn()
		HudCodes.HeaderText = "HUD Code"
		HudCodes.DataPropertyName = "HUDCode"
		HudCodes.Name = "HUDCode"
		HudCodes.DisplayMember = "Display"
		HudCodes.ValueMember = "Value"

		strSql = "SELECT [HUD Services].HUDServiceID, [HUD Services].Service FROM [HUD Services] ORDER BY [HUD Services].Service"
		HudCodes.DataSource = cComboBoxItem.GetDataSource(GarvadorApp.DataClient, strSql, "HUDServiceID", "Service", True, "")

		HudCodes.AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
		dgvData.AddColumn(HudCodes)

		Dim Active As New DataGridViewCheckBoxColumn()
		Active.HeaderText = "Active"
		Active.DataPropertyName = "Active"
		Active.Name = "Active"
		Active.AutoSizeMode = DataGridViewAutoSizeColumnMode.ColumnHeader
		dgvData.AddColumn(Active)

	End Sub

#Region " Form Events "


	''' <summary>
	''' DataSource is typed as Object, so Count, the indexer and IsNew are resolved late, at run
	''' time.
	''' </summary>
	Private Sub frmServicesConfig_FirstActivated() Handles MyBase.OnFirstActivated

		If Not dgvData.DataSource Is Nothing Then
			' True only for the single blank service that BindForm seeds, so the user starts
			' typing in it straight away.
			If dgvData.DataSource.Count = 1 AndAlso dgvData.DataSource(0).IsNew Then
			   dgvData.Focus()
			   dgvData.Item(0, 0).Selected = True
			Else
				btnNew.Focus()
			End If
		End If

	End Sub

	Private Sub frmServicesConfig_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown

		Select Case e.KeyCode
			Case Keys.F8
				e.Handled = True
				' F8 reuses the Delete button's handler, passing the key arguments as plain
				' EventArgs.
				btnDelete_Click(sender, e)
		End Select

	End Sub

	Private Sub frmServicesConfig_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
		' Columns are built before binding, so each DataPropertyName is already in place when the
		' service collection is attached.
		BuildGrid()
		BindForm()
		
	End Sub


#End Region


	Private Sub btnNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNew.Click
		dgvData.Add()
		dgvData.Focus()
		' Cell 1 is the Service column because BuildGrid adds it second, after ID.
		dgvData.CurrentCell = dgvData.Rows(dgvData.Rows.Count - 1).Cells(1)
	End Sub

	Private Sub btnDelete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDelete.Click
		dgvData.DeleteCurrent(True)
	End Sub

	Private Sub dgvData_NeedNewObject(ByVal sender As Object, ByRef e As System.ComponentModel.AddingNewEventArgs) Handles dgvData.NeedNewObject
		e.NewObject = New GARVADOR.Core.cService(GarvadorApp.DataClient)
	End Sub

	Private Sub dgvData_ValidateObject(ByVal sender As Object, ByVal e As WinFormControls.ValidateObjectEventArgs) Handles dgvData.ValidateObject

		Dim Msg As String = String.Empty
		Dim Service As cService = CType(e.DbObject, cService)
		
		' In VB, comparing a string to Nothing with = is also true for "", so this catches both
		' null and empty; Trim catches blanks.
		If Service.Service = Nothing OrElse Service.Service.Trim().Length = 0 Then
			Msg = "You must specify the Service name."
			
			dgvData.Focus()
			dgvData.Rows(e.RowIndex).Selected = True
			dgvData.CurrentCell = dgvData.Rows(e.RowIndex).Cells(1)
			
		Else
			
			' A ServiceID of zero counts as not entered.
			If Service.ServiceID = 0 Then
				Msg = "You must specify a Service ID number."
			Else
				' AndAlso binds tighter than OrElse. A new row is checked for a duplicate ID. An
				' existing row is checked only if its ID has changed: a row whose UniqueIdentifier
				' is 12, edited to 15 where 15 exists, fails; left at 12, it skips the lookup.
				If Service.IsNew AndAlso cService.ServiceIDExists(GarvadorApp.DataClient, Service.ServiceID) OrElse
				   Service.IsNew = False AndAlso Service.UniqueIdentifier <> Service.ServiceID AndAlso cService.ServiceIDExists(GarvadorApp.DataClient, Service.ServiceID) Then
				   Msg = "The Service ID you specified already exists, you must enter a different one."
				End If
			End If
			
			If Not Msg = String.Empty Then
				dgvData.Focus()
				dgvData.Rows(e.RowIndex).Selected = True
				' ID errors move the cursor to cell 0, the ID column, while name errors above go
				' to cell 1.
				dgvData.CurrentCell = dgvData.Rows(e.RowIndex).Cells(0)
			End If
			
		End If
		
		If Not Msg = String.Empty Then
			e.IsValid = False
			' Puts the cell chosen above into edit mode with its text selected, so the user can
			' retype it after dismissing the message.
			dgvData.BeginEdit(True)
			MessageBox.Show(Me, Msg, "New Service Invalid", MessageBoxButtons.OK, MessageBoxIcon.Information)
		End If

	End Sub

End Class
