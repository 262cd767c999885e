' A grid editor for grant code records. On load it fetches every grant code into a collection,
' binds that collection to the grid, and then adds columns mapped by name to the record's
' properties. The grid asks the NeedNewObject handler for each new row and passes rows to
' ValidateObject, which marks a row invalid when its name is blank or its ID is zero or a
' duplicate. Buttons and the F8 key add or delete rows, or open a modal grants-by-staff dialog.
' The grid's data source is the state these handlers share: Load must bind it before building
' columns, and the first-activation handler reads it to decide where focus goes.
Option Explicit On
Option Infer Off
Imports GARVADOR.WindowsForms
Imports GARVADOR.Core
Imports WinFormControls

Public Class frmGrants
    Public Sub New(ByRef _App As cApp)

        MyBase.New(_App, My.Resources.ManagerIcon)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' Loads all stored grant codes into a collection and makes it the grid's data source, so grid
    ''' edits act directly on these cGrantCode objects.
    ''' </summary>
    Private Sub BindForm()
        Dim ColGrantCodes As New cColGrantCodes(GarvadorApp.DataClient)
        ColGrantCodes.CollectALL()
        ' An empty table still gets one blank record, so the grid always has a row to type into;
        ' frmGrants_FirstActivated recognises this case as a single row whose object IsNew.
        If ColGrantCodes.Count = 0 Then ColGrantCodes.Add(New cGrantCode(GarvadorApp.DataClient))
        dgvData.DataSource = ColGrantCodes

    End Sub

    ''' <summary>
    ''' Adds the columns after binding, so each DataPropertyName must match a cGrantCode property
    ''' exactly. Order matters: ValidateObject moves the cursor to Cells(0) for an ID error and
    ''' Cells(1) for a name error, so ID and Grant Name must stay the first two columns. Those two
    ''' are also frozen so they stay visible while the wide projection columns scroll.
    ''' </summary>
    Private Sub BuildGrid()
        With dgvData

            Dim GBtextID As New DataGridViewNumberTextColumn
            GBtextID.HeaderText = "ID"
            GBtextID.DataPropertyName = "GrantID"
            GBtextID.Name = "GrantID"
            GBtextID.Frozen = True
            GBtextID.AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCellsExceptHeader
            .AddColumn(GBtextID)

            Dim GBtextGrantName As New DataGridViewTextBoxColumn
            GBtextGrantName.HeaderText = "Grant Name"
            GBtextGrantName.DataPropertyName = "GrantName"
            GBtextGrantName.Name = "GrantName"
            GBtextGrantName.AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
            GBtextGrantName.Frozen = True
            .AddColumn(GBtextGrantName)

            Dim GBtextStartDate As New DataGridViewTextBoxColumn
            GBtextStartDate.HeaderText = "Start Date"
            GBtextStartDate.DataPropertyName = "StartDate"
            GBtextStartDate.Name = "StartDate"
            GBtextStartDate.Width = 80
            .AddColumn(GBtextStartDate)

            ' Reuses the variable for the End Date column; the Start Date column object was
            ' already added, so reassigning the variable leaves it untouched.
            GBtextStartDate = New DataGridViewTextBoxColumn
            GBtextStartDate.HeaderText = "End Date"
            GBtextStartDate.DataPropertyName = "EndDate"
            GBtextStartDate.Name = "EndDate"
            GBtextStartDate.Width = 80
            .AddColumn(GBtextStartDate)

            Dim GBChkActive As New DataGridViewCheckBoxColumn
            GBChkActive.HeaderText = "Active"
            GBChkActive.DataPropertyName = "Active"
            GBChkActive.Name = "Active"
            GBChkActive.Width = 60
            .AddColumn(GBChkActive)

            Dim GBtxtGrantCode As New DataGridViewTextBoxColumn
            GBtxtGrantCode.HeaderText = "Grant Code"
            GBtxtGrantCode.DataPropertyName = "GrantCode"
            ' The column name here differs from its DataPropertyName, so any lookup of this column
            ' by name must use NCDSCode, not GrantCode.
            GBtxtGrantCode.Name = "NCDSCode"
            GBtxtGrantCode.Width = 60
            .AddColumn(GBtxtGrantCode)

            ' The same variable is reassigned for each following text column; each earlier
            ' instance is already in the grid.
            GBtxtGrantCode = New DataGridViewTextBoxColumn
            GBtxtGrantCode.HeaderText = "Accounting Code"
            GBtxtGrantCode.DataPropertyName = "AccountingCode"
            GBtxtGrantCode.Name = "AccountingCode"
            GBtxtGrantCode.Width = 60
            .AddColumn(GBtxtGrantCode)

            GBtxtGrantCode = New DataGridViewTextBoxColumn
            GBtxtGrantCode.HeaderText = "Department"
            GBtxtGrantCode.DataPropertyName = "DepartmentNumber"
            GBtxtGrantCode.Name = "DepartmentNumber"

            GBtxtGrantCode.Width = 100
            .AddColumn(GBtxtGrantCode)

            GBtxtGrantCode = New DataGridViewTextBoxColumn
            GBtxtGrantCode.HeaderText = "Grant Form"
            GBtxtGrantCode.DataPropertyName = "GrantForm"
            GBtxtGrantCode.Name = "GrantForm"
            GBtxtGrantCode.Width = 100
            .AddColumn(GBtxtGrantCode)

            ' The remaining columns are numeric text columns bound to the projected counts and bed
            ' and unit figures.
            Dim GBtextProSinglesNotInFamily As New DataGridViewNumberTextColumn
            GBtextProSinglesNotInFamily.HeaderText = "Projected Num of Singles Not in a Family Served"
            GBtextProSinglesNotInFamily.DataPropertyName = "ProSinglesNotInFamily"
            GBtextProSinglesNotInFamily.Name = "ProSinglesNotInFamily"
            GBtextProSinglesNotInFamily.Width = 100
            .AddColumn(GBtextProSinglesNotInFamily)

            Dim GBtextProAdultsinFamily As New DataGridViewNumberTextColumn
            GBtextProAdultsinFamily.HeaderText = "Projected Num of Adults in a Family served"
            GBtextProAdultsinFamily.DataPropertyName = "ProAdultsinFamily"
            GBtextProAdultsinFamily.Name = "ProAdultsinFamily"
            GBtextProAdultsinFamily.Width = 100
            .AddColumn(GBtextProAdultsinFamily)

            Dim GBtextProChildinFamily As New DataGridViewNumberTextColumn
            GBtextProChildinFamily.HeaderText = "Projected Num of Children in a Family served"
            GBtextProChildinFamily.DataPropertyName = "ProChildinFamily"
            GBtextProChildinFamily.Name = "ProChildinFamily"
            GBtextProChildinFamily.Width = 100
            .AddColumn(GBtextProChildinFamily)

            Dim GBtextProFamily As New DataGridViewNumberTextColumn
            GBtextProFamily.HeaderText = "Projected Num of Families served"
            GBtextProFamily.DataPropertyName = "ProFamily"
            GBtextProFamily.Name = "ProFamily"
            GBtextProFamily.Width = 100
            .AddColumn(GBtextProFamily)


            Dim GBtextIncEligibleHomeless As New DataGridViewNumberTextColumn
            GBtextIncEligibleHomeless.HeaderText = "Projected Num of Income Eligible Non Homeless"
            GBtextIncEligibleHomeless.DataPropertyName = "IncEligibleHomeless"
            GBtextIncEligibleHomeless.Name = "IncEligibleHomeless"
            GBtextIncEligibleHomeless.Width = 100
            .AddColumn(GBtextIncEligibleHomeless)


            Dim GBtextNumbDwellingUnits As New DataGridViewNumberTextColumn
            GBtextNumbDwellingUnits.HeaderText = "Num of Dwelling Units"
            GBtextNumbDwellingUnits.DataPropertyName = "NumDwellingUnits"
            GBtextNumbDwellingUnits.Name = "NumDwellingUnits"
            GBtextNumbDwellingUnits.Width = 100
            .AddColumn(GBtextNumbDwellingUnits)


            Dim GBtextNumbBedsCurrent As New DataGridViewNumberTextColumn
            GBtextNumbBedsCurrent.HeaderText = "Num of Beds currently"
            GBtextNumbBedsCurrent.DataPropertyName = "NumBedsCurrent"
            GBtextNumbBedsCurrent.Name = "NumBedsCurrent"
            GBtextNumbBedsCurrent.Width = 100
            .AddColumn(GBtextNumbBedsCurrent)

            Dim GBtextNumbBedsNewEffort As New DataGridViewNumberTextColumn
            GBtextNumbBedsNewEffort.HeaderText = "Num of Beds in New Effort"
            GBtextNumbBedsNewEffort.DataPropertyName = "NumBedsNewEffort"
            GBtextNumbBedsNewEffort.Name = "NumBedsNewEffort"
            GBtextNumbBedsNewEffort.Width = 100
            .AddColumn(GBtextNumbBedsNewEffort)

            Dim GBtextNumBedNewEffortInPlace As New DataGridViewNumberTextColumn
            GBtextNumBedNewEffortInPlace.HeaderText = " Num of Beds in place in new Effort"
            GBtextNumBedNewEffortInPlace.DataPropertyName = "NumBedNewEffortInPlace"
            GBtextNumBedNewEffortInPlace.Name = "NumBedNewEffortInPlace"
            GBtextNumBedNewEffortInPlace.Width = 100
            .AddColumn(GBtextNumBedNewEffortInPlace)

        End With
    End Sub


    ''' <summary>
    ''' Runs once, on the first activation. If the only row is an unsaved new record (the
    ''' placeholder from BindForm), the user can type straight into its first cell. Otherwise focus
    ''' goes to the New button. DataSource is reached late-bound here, so this relies on the bound
    ''' collection exposing Count, an indexer, and IsNew on its items.
    ''' </summary>
    Private Sub frmGrants_FirstActivated() Handles Me.OnFirstActivated
        'Select the New record cell for easy entry
        If dgvData.DataSource IsNot Nothing Then

            If dgvData.DataSource.Count = 1 AndAlso CBool(dgvData.DataSource(0).IsNew) Then
                dgvData.Focus()
                dgvData.Item(0, 0).Selected = True
            Else
                btnNew.Focus()
            End If

        End If
    End Sub

    ''' <summary>
    ''' F8 is a shortcut for the Delete button. Setting Handled stops the key from being processed
    ''' further before the delete handler runs.
    ''' </summary>
    Private Sub frmGrants_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Select Case e.KeyCode
            Case Keys.F8
                'Delete the current row
                e.Handled = True
                btnDelete_Click(sender, e)
        End Select
    End Sub

    ''' <summary>
    ''' BindForm must come first: BuildGrid maps columns onto the collection that is already bound.
    ''' </summary>
    Private Sub frmGrants_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        BindForm()
        BuildGrid()

    End Sub

    ''' <summary>
    ''' Adds a row through the grid, then moves the current cell to the first cell of the last row,
    ''' which is the ID column. This assumes Add appends the row at the end.
    ''' </summary>
    Private Sub btnNew_Click(sender As System.Object, e As System.EventArgs) Handles btnNew.Click
        dgvData.Add()
        dgvData.Focus()
        dgvData.CurrentCell = dgvData.Rows(dgvData.Rows.Count - 1).Cells(0)

    End Sub

    Private Sub btnDelete_Click(sender As System.Object, e As System.EventArgs) Handles btnDelete.Click
        dgvData.DeleteCurrent(True)
    End Sub

    ''' <summary>
    ''' Supplies the object for each new grid row, built with the same data client as the bound
    ''' collection, so new rows are cGrantCode objects like the loaded ones.
    ''' </summary>
    Private Sub dgvData_NeedNewObject(sender As Object, ByRef e As System.ComponentModel.AddingNewEventArgs) Handles dgvData.NeedNewObject
        'We need to create a new object here..
        e.NewObject = New cGrantCode(GarvadorApp.DataClient)

    End Sub

    ''' <summary>
    ''' Checks the name first and checks the ID only when a name is present, so the user sees one
    ''' message at a time. Each failure moves the current cell to the offending column before the
    ''' message is shown.
    ''' </summary>
    Private Sub dgvData_ValidateObject(sender As Object, e As WinFormControls.ValidateObjectEventArgs) Handles dgvData.ValidateObject
        Dim ErrMsg As String = String.Empty

        '  Cast Current Object
        Dim oGrant As cGrantCode = CType(e.DbObject, cGrantCode)

        ' For a String, comparing to Nothing in VB is also true for an empty string. The Trim test
        ' then rejects names made only of spaces.
        If oGrant.GrantName = Nothing OrElse oGrant.GrantName.Trim.Length = 0 Then
            ErrMsg = "You must specify a Grant Name."
            dgvData.Focus()
            dgvData.Rows(e.RowIndex).Selected = True
            dgvData.CurrentCell = dgvData.Rows(e.RowIndex).Cells(1)

        Else
            'ID column must have value
            If oGrant.GrantID = 0 Then
                ErrMsg = "You must specify a Grant ID number."
                'Also need to make sure that a new definition is unique
                'and not an existing code
            ElseIf (oGrant.IsNew AndAlso cGrantCode.GrantIDExists(GarvadorApp.DataClient, oGrant.GrantID)) _
                OrElse (Not oGrant.IsNew AndAlso oGrant.UniqueIdentifier <> oGrant.GrantID AndAlso cGrantCode.GrantIDExists(GarvadorApp.DataClient, oGrant.GrantID)) Then
                ' A new record fails if its ID exists anywhere in storage. An existing record is
                ' checked only when its GrantID differs from its UniqueIdentifier. For example, a
                ' record stored as 5 and edited to 7 is looked up for 7. If it stays at 5, no
                ' lookup is made, because it would only find itself.
                ErrMsg = "The Grant ID you specified already exists, you must enter a different one."
            End If

            If ErrMsg <> String.Empty Then
                dgvData.Focus()
                dgvData.Rows(e.RowIndex).Selected = True

                dgvData.CurrentCell = dgvData.Rows(e.RowIndex).Cells(0)
            End If
        End If


        ' Marks the row invalid and reopens editing on the cell chosen above. Editing begins
        ' before the message box appears, so after OK the user is already editing the field that
        ' failed.
        If ErrMsg <> String.Empty Then
            e.IsValid = False
            dgvData.BeginEdit(True)
            MessageBox.Show(Me, ErrMsg, "New Grant Invalid", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub


    ''' <summary>
    ''' Opens the dialog modally with the same app object. A form shown with ShowDialog is not
    ''' disposed when it closes, so it is disposed explicitly once the dialog returns.
    ''' </summary>
    Private Sub btnGrantsByStaff_Click(sender As System.Object, e As System.EventArgs) Handles btnGrantsByStaff.Click
        Dim frm As New frmGrantsByStaff(GarvadorApp)
        frm.ShowDialog(Me)
        frm.Dispose()
    End Sub

End Class
