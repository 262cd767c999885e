' Provides a grid-based editor for community activity codes, loading every code into a bound
' collection and adding a blank new code when none exist. On load the three text columns are added
' before the collection is bound. Grid events then guard the data: any code whose ID is a member
' of the CommunityActivityCodes enum cannot be edited or deleted, and a code referenced in the
' Community Goal History table cannot be deleted. Validation requires a name, a non-default ID and
' an ID not already stored, and moves focus to the offending cell. F8 is routed to the same delete
' path as the Delete button.
Imports GARVADOR.Core
Imports GARVADOR.WindowsForms
Imports System.Windows.Forms


Public Class frmActivityTypeConfig
    Inherits GARVADORForm

    Public Sub New(ByRef _App As cApp)
        MyBase.New(_App, My.Resources.ManagerIcon)
        Me.InitializeComponent()
    End Sub


#Region " Form Methods "
    Private Sub BindForm()
        ' The collection is tied to the application's data client; CollectAll fills it before the
        ' empty check below.
        Dim l As CommunityActivityCodeCollection = New CommunityActivityCodeCollection(Me.GarvadorApp.DataClient)
        l.CollectAll()

        ' We're going to add a new item to the collection if the collection is empty.
        If l.Count = 0 Then l.Add(New CommunityActivityCode(Me.GarvadorApp.DataClient))

        ' The first-activation handler inspects this DataSource to decide where focus starts, so
        ' binding has to happen during Load.
        dgvData.DataSource = l
    End Sub

    Private Sub BuildGrid()
        Dim _col As DataGridViewTextBoxColumn
        With dgvData
            ' =====================================================================================
            '   ActivityID
            ' =====================================================================================
            _col = New DataGridViewTextBoxColumn
            _col.HeaderText = "ID"
            _col.DataPropertyName = "ActivityID"
            _col.Name = "ActivityID"
            ' Freezing ID and Activity keeps both columns in view while scrolling sideways;
            ' Description uses Fill to take the remaining width.
            _col.Frozen = True
            _col.AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCellsExceptHeader
            dgvData.AddColumn(_col)

            ' =====================================================================================
            '   Activity
            ' =====================================================================================
            _col = New DataGridViewTextBoxColumn
            _col.HeaderText = "Activity"
            _col.DataPropertyName = "Activity"
            _col.Name = "Activity"
            _col.Frozen = True
            _col.AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
            dgvData.AddColumn(_col)

            ' =====================================================================================
            '   Description
            ' =====================================================================================
            _col = New DataGridViewTextBoxColumn
            _col.HeaderText = "Description"
            _col.DataPropertyName = "Description"
            _col.Name = "Description"
            _col.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
            dgvData.AddColumn(_col)

        End With
    End Sub

#End Region

#Region "Activity Handlers"
    Private Sub frmActivityTypeConfig_FirstActivated() Handles MyBase.OnFirstActivated
        ' If I set the focus to the dgvData Grid, then it automatically puts the cursor into edit mode right away,
        ' ==========================================================================================================
        If dgvData.DataSource IsNot Nothing Then
            ' This matches exactly the blank code that BindForm adds to an empty collection, so
            ' the user starts in the ID cell of that row.
            If dgvData.DataSource.Count = 1 AndAlso dgvData.DataSource(0).IsNew Then

                dgvData.Focus()
                dgvData.Item(0, 0).Selected = True
            Else
                btnNew.Focus()
            End If
        End If
    End Sub

    Private Sub frmActivityTypeConfig_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        Select Case e.KeyCode
            Case Keys.F8
                e.Handled = True
                ' The delete handler is reused here, so F8 goes through the same BeforeDelete
                ' checks as the Delete button; Handled stops further key processing.
                btnDelete_Click(sender, e)
        End Select
    End Sub

    Private Sub frmActivityTypeConfig_Load(sender As Object, e As EventArgs) Handles Me.Load
        BuildGrid()
        BindForm()

    End Sub
#End Region

#Region " Control handlers "

    Private Sub btnNew_Click(sender As Object, e As EventArgs) Handles btnNew.Click
        dgvData.Add()
        dgvData.Focus()
        ' Cells(1) is the Activity column, the second one added in BuildGrid, so typing starts on
        ' the name of the newly appended last row.
        dgvData.CurrentCell = dgvData.Rows(dgvData.Rows.Count - 1).Cells(1)
        dgvData.BeginEdit(True)
    End Sub

    Private Sub btnDelete_Click(sender As Object, e As EventArgs) Handles btnDelete.Click
        ' Any deletion can still be cancelled in dgvData_BeforeDelete.
        dgvData.DeleteCurrent(True)
    End Sub

    Private Sub dgvData_BeforeDelete(sender As Object, e As WinFormControls.CollectionDataGridView.CancelEventArgs) Handles dgvData.BeforeDelete
        Dim o As CommunityActivityCode = TryCast(e.DbObject, CommunityActivityCode)

        If o IsNot Nothing Then
            ' ===========================================================================================
            '   Default, standard Activity Type IDs may not be deleted.
            ' ===========================================================================================
            If [Enum].IsDefined(GetType(GARVADOR.Core.Constants.CommunityActivityCodes), o.ActivityID) Then
                e.Cancel = True
                Exit Sub
            End If


            ' ===========================================================================================
            '   If this Activity Type is used in any Activities history, it cannot be deleted.
            ' ===========================================================================================
            Dim i As Object = GarvadorApp.DataClient.ExecuteScalar("select Count(*) from [Community Goal History] where ActivityID = " & o.ActivityID)
            ' A DBNull result is treated as zero, so the delete is allowed to go ahead.
            If IsDBNull(i) Then i = 0
            If Convert.ToInt32(i) > 0 Then
                e.Cancel = True
                MessageBox.Show(Me, "You cannot delete this Activity Type because there are Community Activities associated with it.", "Cannot Delete Activity Type", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If

        End If
    End Sub


    Private Sub dgvData_CellBeginEdit(sender As Object, e As WinFormControls.CollectionDataGridView.CancelEventArgs) Handles dgvData.CellBeginEdit
        Dim o As CommunityActivityCode = TryCast(e.DbObject, CommunityActivityCode)

        ' Applying the same enum check as BeforeDelete makes every cell of a predefined code
        ' read-only.
        If o IsNot Nothing AndAlso [Enum].IsDefined(GetType(GARVADOR.Core.Constants.CommunityActivityCodes), o.ActivityID) Then e.Cancel = True
    End Sub

    Private Sub dgvData_NeedNewObject(sender As Object, ByRef e As System.ComponentModel.AddingNewEventArgs) Handles dgvData.NeedNewObject
        Dim o As CommunityActivityCode = New CommunityActivityCode(GarvadorApp.DataClient)
        ' New rows get the same data client as the code that BindForm adds, so IDExists and saves
        ' work the same way for them.
        e.NewObject = o
    End Sub

    Private Sub dgvData_ValidateObject(sender As Object, e As WinFormControls.ValidateObjectEventArgs) Handles dgvData.ValidateObject
        Dim s As String = String.Empty
        Dim o As CommunityActivityCode = TryCast(e.DbObject, CommunityActivityCode)

        ' A missing or whitespace-only name fails first, and focus goes to the Activity cell
        ' (index 1).
        If o.Activity = Nothing OrElse o.Activity.Trim.Length = 0 Then
            s = "You must specify an Activity Type name."

            dgvData.Focus()
            dgvData.Rows(e.RowIndex).Selected = True
            dgvData.CurrentCell = dgvData.Rows(e.RowIndex).Cells(1)
            dgvData.BeginEdit(True)

        Else
            ' Comparing with Nothing checks against the type's default value, so a zero or default
            ' ID counts as missing.
            If o.ActivityID = Nothing Then
                s = "You must specify an Activity ID number."
            Else

                ' A new code fails if its ID is already stored. An existing code is checked only
                ' when its ID differs from UniqueIdentifier. For example, a code stored as 5 and
                ' edited to 7 fails if 7 exists, while one left at 5 skips the lookup.
                If (o.IsNew AndAlso CommunityActivityCode.IDExists(GarvadorApp.DataClient, o.ActivityID)) OrElse ((Not o.IsNew AndAlso o.UniqueIdentifier <> o.ActivityID) AndAlso CommunityActivityCode.IDExists(GarvadorApp.DataClient, o.ActivityID)) Then
                    s = "The Activity ID you specified already exists, you must enter a different one."
                End If

            End If

            If s <> String.Empty Then
                dgvData.Focus()
                dgvData.Rows(e.RowIndex).Selected = True
                ' Errors in this branch concern the ID, so focus goes to column 0 instead of the
                ' name.
                dgvData.CurrentCell = dgvData.Rows(e.RowIndex).Cells(0)
                dgvData.BeginEdit(True)
            End If

        End If

        ' ======================================================================================================
        '   Update UI state and display issues
        ' ======================================================================================================
        If s <> String.Empty Then
            ' Marking the object invalid keeps the row from being accepted, and the message
            ' appears after focus has moved to the cell that needs fixing.
            e.IsValid = False
            dgvData.BeginEdit(True)

            MessageBox.Show(Me, s, "New Activity Invalid", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
        End If
    End Sub
#End Region

End Class
