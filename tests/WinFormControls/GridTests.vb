Imports System.ComponentModel

''' <summary>
''' Shown docks the control to fill a 600 by 400 form and shows that form, so the control gets a
''' window handle and can take focus before the test drives it.
''' </summary>
Public Class GridTests

    Private Shared Function Shown(Of C As Control)(ByVal ctl As C) As Form
        Dim f As New Form With {.Width = 600, .Height = 400}
        ctl.Dock = DockStyle.Fill
        f.Controls.Add(ctl)
        f.Show()
        Return f
    End Function

    ''' <summary>
    ''' People builds two stored rows, with IDs 1 and 2, and no primary key; once the grid adds its
    ''' blank row, the table holds 3 rows.
    ''' </summary>
    Private Shared Function People() As DataTable
        Dim t As New DataTable
        t.Columns.Add("ID", GetType(Integer))
        t.Columns.Add("Name", GetType(String))
        t.Rows.Add(1, "Ann")
        t.Rows.Add(2, "Bob")
        Return t
    End Function

    ''' <summary>
    ''' Binding with AllowUserToAddRows makes the grid add one blank row to the table, and
    ''' InitializeNewObject fills that row: 2 stored rows + 1 blank = 3, and row index 2 has ID 0.
    ''' </summary>
    <Fact>
    Public Sub DataTableGridView_keeps_one_blank_row_made_by_InitializeNewObject()
        Using grid As New DataTableGridView, f As Form = Shown(grid)
            ' The event hands the new object over as Object, so the handler casts it to DataRow
            ' before writing the ID column.
            AddHandler grid.InitializeNewObject, Sub(s As Object, ByRef e As AddingNewEventArgs) CType(e.NewObject, DataRow)("ID") = 0
            grid.AllowUserToAddRows = True
            ' Only Name is shown, so the ID column of the blank row gets a value only through the
            ' handler above.
            grid.AddColumn(New DataGridViewTextBoxColumn With {.DataPropertyName = "Name", .Name = "Name"})
            Dim table As DataTable = People()
            grid.DataSource = table
            Assert.Equal(3, table.Rows.Count)
            Assert.Equal(0, table.Rows(2)("ID"))
            ' Binding the same table again adds no second blank row.
            grid.DataSource = table
            Assert.Equal(3, table.Rows.Count)
            ' The grid's own row count matches the table's, so the blank row is shown once and is
            ' not duplicated.
            Assert.Equal(3, grid.Rows.Count)
        End Using
    End Sub

    ''' <summary>
    ''' BeforeDelete is raised for stored rows, and the handler can veto it; the blank row is
    ''' removed without the event, and a stored row is marked Deleted once the Yes/No question is
    ''' answered.
    ''' </summary>
    <Fact>
    Public Sub DataTableGridView_deletes_through_BeforeDelete_asking_only_for_stored_rows()
        Using grid As New DataTableGridView, f As Form = Shown(grid)
            Dim vetoes As New List(Of Integer)
            ' Only row 0 is cancelled, and vetoes records each cancelled index, so the list shows
            ' which row reached the handler and was refused.
            AddHandler grid.BeforeDelete, Sub(s As Object, ByRef e As DataGridViewRowCancelEventArgs)
                                              e.Cancel = e.Row.Index = 0
                                              If e.Cancel Then vetoes.Add(e.Row.Index)
                                          End Sub
            grid.AllowUserToAddRows = True
            grid.AddColumn(New DataGridViewTextBoxColumn With {.DataPropertyName = "Name", .Name = "Name"})
            Dim table As DataTable = People()
            grid.DataSource = table
            ' Keys must go to the inner DataGridView that Dialogs.Find locates under grid, not to
            ' the wrapper control.
            Dim dgv As DataGridView = Dialogs.Find(Of DataGridView)(grid)
            ' pressDelete gives the inner grid the focus and makes column 0 of the given row
            ' current, so the Delete key acts on that row.
            Dim pressDelete = Sub(row As Integer)
                                  dgv.Focus()
                                  dgv.CurrentCell = dgv(0, row)
                                  ' The key as the message loop hands it on (WM_KEYDOWN).
                                  dgv.PreProcessMessage(Message.Create(dgv.Handle, &H100, New IntPtr(Keys.Delete), IntPtr.Zero))
                              End Sub

            pressDelete(0)
            Assert.Equal({0}, vetoes.ToArray())
            ' The veto left row 0 untouched, so its state is still Unchanged.
            Assert.Equal(DataRowState.Unchanged, table.Rows(0).RowState)

            ' The blank row goes without a question, and a new blank row takes its place.
            pressDelete(2)
            ' The count stays at 3 because the old blank row went and a new one took index 2, and
            ' that new row is in the Added state.
            Assert.Equal(3, table.Rows.Count)
            Assert.Equal(DataRowState.Added, table.Rows(2).RowState)

            ' The Yes answer is set up before the key press that raises the delete question for
            ' stored row 1.
            Dialogs.AnswerMessageBox("Yes")
            pressDelete(1)
            ' A deleted DataRow stays in the table in the Deleted state, which is why index 1 can
            ' still be read after the delete.
            Assert.Equal(DataRowState.Deleted, table.Rows(1).RowState)
        End Using
    End Sub

    ''' <summary>
    ''' NeedNewObject supplies a Record built with no stored name, so the record is new and has ID
    ''' 0; with AllowUserToAddRows set, binding puts that blank record into the list.
    ''' </summary>
    Private Shared Function RecordGrid(ByVal list As BindingList(Of Record)) As CollectionDataGridView
        Dim grid As New CollectionDataGridView
        AddHandler grid.NeedNewObject, Sub(s As Object, ByRef e As AddingNewEventArgs) e.NewObject = New Record()
        grid.AllowUserToAddRows = True
        grid.AddColumn(New DataGridViewTextBoxColumn With {.DataPropertyName = "Name", .Name = "Name"})
        grid.DataSource = list
        Return grid
    End Function

    ''' <summary>
    ''' One stored record plus the blank one gives 2 items. CheckAllForChanges saves both, and
    ''' saving the new record brings a third, blank item.
    ''' </summary>
    <Fact>
    Public Sub CollectionDataGridView_adds_saves_and_deletes_through_the_records()
        Dim ann As New Record("Ann")
        Dim list As New BindingList(Of Record) From {ann}
        Using grid As CollectionDataGridView = RecordGrid(list), f As Form = Shown(grid)
            Dim added As New List(Of Object)
            AddHandler grid.AfterAddNew, Sub(s, o) added.Add(o)
            Assert.Equal(2, list.Count)
            Dim blank As Record = list(1)
            Assert.True(blank.IsNew)

            blank.Name = "Bob"
            ann.Name = "Anne"
            ' No message box answer is set up for this call, and both records are saved without
            ' one.
            Assert.Equal(CollectionDataGridView.CheckForChangesResultValue.ChangesSaved, grid.CheckAllForChanges(False).Value)
            ' Each counter counts one call: Add for the new record now named Bob, and Update for
            ' the stored record renamed from Ann to Anne.
            Assert.Equal({1, 1}, {blank.Adds, ann.Updates})
            Assert.Equal({blank}, added.ToArray())
            ' A saved new record brings the next blank one.
            Assert.Equal(3, list.Count)

            ' Position 0 makes the stored record current, so DeleteCurrent acts on it and not on a
            ' blank row.
            grid.BindingSource.Position = 0
            grid.DeleteCurrent(False)
            Assert.Equal(1, ann.Deletes)
            ' The delete calls Record.Delete once and also removes the record from the bound list.
            Assert.DoesNotContain(ann, list)
        End Using
    End Sub

    ''' <summary>
    ''' If the user answers No to the save question, the change is undone. If a BeforeUpdate handler
    ''' cancels the save, the change stays and the result reports that it could not be saved.
    ''' </summary>
    <Fact>
    Public Sub CollectionDataGridView_undoes_a_change_the_user_declines_and_keeps_a_vetoed_one()
        Dim ann As New Record("Ann"), bob As New Record("Bob")
        Dim list As New BindingList(Of Record) From {ann, bob}
        Using grid As CollectionDataGridView = RecordGrid(list), f As Form = Shown(grid)
            ann.Name = "Anne"
            ' No answers the question that CheckAllForChanges(True) raises. The name then goes
            ' back to Ann, the value Record.ReLoad restores from its saved copy.
            Dialogs.AnswerMessageBox("No")
            Assert.Equal(CollectionDataGridView.CheckForChangesResultValue.ChangesCancelled, grid.CheckAllForChanges(True).Value)
            Assert.Equal("Ann", ann.Name)

            ' The handler cancels every update, so bob gets no Update call and keeps the name
            ' Robert.
            AddHandler grid.BeforeUpdate, Sub(s, e) e.Cancel = True
            bob.Name = "Robert"
            Assert.Equal(CollectionDataGridView.CheckForChangesResultValue.CannotSaveChanges, grid.CheckAllForChanges(False).Value)
            Assert.Equal({0, "Robert"}, New Object() {bob.Updates, bob.Name})
        End Using
    End Sub

    ' The grid as a user moves in it: a cell is edited, then another row is made current.
    Private Shared Sub Type(ByVal dgv As DataGridView, ByVal row As Integer, ByVal text As String)
        ' Type leaves the cell in edit mode without committing. The row is checked and saved only
        ' when the caller later moves the current cell or the focus.
        dgv.CurrentCell = dgv(0, row)
        ' BeginEdit creates the EditingControl, and its Text is then replaced with the typed
        ' value.
        dgv.BeginEdit(True)
        dgv.EditingControl.Text = text
    End Sub

    <Fact>
    Public Sub CollectionDataGridView_checks_and_saves_a_new_row_when_it_is_left()
        Dim list As New BindingList(Of Record) From {New Record("Ann")}
        Using grid As CollectionDataGridView = RecordGrid(list), other As New TextBox, f As Form = Shown(grid)
            f.Controls.Add(other)
            ' The check refuses names of one character: "B" (length 1) fails and "Bob" (length 3)
            ' passes.
            AddHandler grid.ValidateObject, Sub(s, e) e.IsValid = CType(e.DbObject, Record).Name.Length > 1
            Dim dgv As DataGridView = Dialogs.Find(Of DataGridView)(grid)
            ' list(1) is the blank record that RecordGrid's AllowUserToAddRows added when the list
            ' was bound.
            Dim bob As Record = list(1)
            dgv.Focus()

            ' A refused row is not saved and is made current again.
            Type(dgv, 1, "B")
            dgv.CurrentCell = dgv(0, 0)
            ' DoEvents lets queued work run. After it, the refused row 1 is current again (Y = 1)
            ' and Add was never called (0).
            Application.DoEvents()
            Assert.Equal({0, 1}, {bob.Adds, dgv.CurrentCellAddress.Y})

            Type(dgv, 1, "Bob")
            dgv.CurrentCell = dgv(0, 0)
            ' A valid row is saved during the move itself, without DoEvents: Adds becomes 1.
            Assert.Equal(1, bob.Adds)

            ' A second new row is saved as the focus leaves the grid, before another is added.
            grid.Add()
            ' grid.Add appended the new record at index 2, and that row is the one typed into.
            Dim cy As Record = list(2)
            Type(dgv, 2, "Cy")
            ' Moving focus to the other TextBox leaves the grid, and that alone saves the new
            ' record.
            other.Focus()
            Assert.Equal(1, cy.Adds)
        End Using
    End Sub

    <Fact>
    Public Sub CollectionDataGridView_keeps_one_row_a_record_when_a_list_keyed_by_ID_saves_it()
        ' Records that take their ID before they are stored keep their place in such a list.
        Dim list As New RecordsByID
        list.Add(New Record("Ann"))
        Using grid As New CollectionDataGridView, f As Form = Shown(grid)
            ' Each new record takes an ID before it is stored: with one record in the list, 900 +
            ' 1 = 901. Record.Add keeps a nonzero ID, so the record keeps its key when saved.
            AddHandler grid.NeedNewObject, Sub(s As Object, ByRef e As AddingNewEventArgs) e.NewObject = New Record(Nothing, 900 + list.Count)
            grid.AddColumn(New DataGridViewTextBoxColumn With {.DataPropertyName = "Name", .Name = "Name"})
            grid.DataSource = list
            ' AllowUserToAddRows is not set here, so the only new row is the one grid.Add makes.
            grid.Add()
            Dim dgv As DataGridView = Dialogs.Find(Of DataGridView)(grid)
            dgv.Focus()
            Type(dgv, 1, "Bob")
            dgv.CurrentCell = dgv(0, 0)
            Assert.Equal(1, CType(list(1), Record).Adds)
            ' After the save, the grid shows exactly as many rows as the ID-keyed list holds, with
            ' no row doubled or lost.
            Assert.Equal(list.Count, dgv.Rows.Count)
        End Using
    End Sub

    ''' <summary>
    ''' ValidateRow runs when a row is left, and only a row that passes raises CurrentDataChanged
    ''' with its index. Leaving the grid does the same for the current row.
    ''' </summary>
    <Fact>
    Public Sub DataTableGridView_checks_a_row_when_it_is_left_and_then_hands_its_change_on()
        Using grid As New DataTableGridView, other As New TextBox, f As Form = Shown(grid)
            f.Controls.Add(other)
            Dim changed As New List(Of Integer)
            ' Only a Name of exactly "?" is refused.
            AddHandler grid.ValidateRow, Sub(s, e) e.IsValid = e.Row("Name").ToString() <> "?"
            AddHandler grid.CurrentDataChanged, Sub(s, row) changed.Add(row)
            grid.AddColumn(New DataGridViewTextBoxColumn With {.DataPropertyName = "Name", .Name = "Name"})
            Dim table As DataTable = People()
            grid.DataSource = table
            Dim dgv As DataGridView = Dialogs.Find(Of DataGridView)(grid)
            dgv.Focus()

            Type(dgv, 0, "?")
            dgv.CurrentCell = dgv(0, 1)
            Application.DoEvents()
            Assert.Empty(changed)
            ' The refused row stays current (Y = 0), and no change is handed on.
            Assert.Equal(0, dgv.CurrentCellAddress.Y)

            Type(dgv, 0, "Anne")
            dgv.CurrentCell = dgv(0, 1)
            Application.DoEvents()
            ' The valid edit of row 0 is handed on once, when row 0 is left.
            Assert.Equal({0}, changed.ToArray())

            ' Leaving the grid checks and hands on the row shown.
            Type(dgv, 1, "Bo")
            other.Focus()
            Assert.Equal({0, 1}, changed.ToArray())
            ' Both edits reached the table as well as the grid.
            Assert.Equal({"Anne", "Bo"}, {table.Rows(0)("Name"), table.Rows(1)("Name")})
        End Using
    End Sub

    ''' <summary>
    ''' A combo choice is stored as its ValueMember rather than its display text. Clearing a text
    ''' cell stores DBNull instead of the 5.0 set on the new row.
    ''' </summary>
    <Fact>
    Public Sub Grid_stores_a_combo_choice_as_its_value_and_a_cleared_cell_as_null()
        Using grid As New DataTableGridView, f As Form = Shown(grid)
            AddHandler grid.InitializeNewObject, Sub(s As Object, ByRef e As AddingNewEventArgs) CType(e.NewObject, DataRow)("Share") = 5.0
            grid.AllowUserToAddRows = True
            ' DisplayMember and ValueMember name the properties of each list item that are shown
            ' and stored.
            Dim orgs As New DataGridViewComboBoxColumn With {.DataPropertyName = "OrganizationID", .Name = "OrganizationID", .DisplayMember = "Display", .ValueMember = "Value"}
            orgs.DataSource = New List(Of cComboBoxItem) From {New cComboBoxItem(1, "Alpha House"), New cComboBoxItem(2, "Tacoma Food Bank")}
            grid.AddColumn(orgs)
            grid.AddColumn(New DataGridViewTextBoxColumn With {.DataPropertyName = "Share", .Name = "Share"})
            ' DataSourceNullValue is what a null cell writes to the data source, and NullValue is
            ' what a null value shows as. Pairing DBNull with "" makes an emptied cell store
            ' DBNull.
            For Each col As DataGridViewColumn In grid.Columns
                col.DefaultCellStyle.DataSourceNullValue = DBNull.Value
                col.DefaultCellStyle.NullValue = ""
            Next
            Dim table As New DataTable
            table.Columns.Add("OrganizationID", GetType(Integer))
            table.Columns.Add("Share", GetType(Double))
            ' The table has no rows, so row 0 of the grid is its new row; editing it adds
            ' table.Rows(0).
            grid.DataSource = table
            Dim dgv As DataGridView = Dialogs.Find(Of DataGridView)(grid)
            dgv.Focus()

            dgv.CurrentCell = dgv(0, 0)
            dgv.BeginEdit(True)
            ' Index 1 is the second item, built with value 2. EndEdit commits the choice, so the
            ' table stores 2.
            CType(dgv.EditingControl, ComboBox).SelectedIndex = 1
            grid.EndEdit()
            Assert.Equal(2, table.Rows(0)("OrganizationID"))

            dgv.CurrentCell = dgv(1, 0)
            dgv.BeginEdit(True)
            dgv.EditingControl.Text = ""
            grid.EndEdit()
            ' The cleared text is stored as DBNull, replacing the 5.0 that InitializeNewObject
            ' set.
            Assert.Equal(DBNull.Value, table.Rows(0)("Share"))
        End Using
    End Sub

    <Fact>
    Public Sub Number_column_takes_numbers_stores_a_cleared_cell_as_null_and_refuses_text()
        Dim t As New DataTable
        t.Columns.Add("SSA", GetType(Decimal))
        t.Rows.Add(1D)
        ' Columns are not generated, so SSA is the only column. With no new row, row 0 is the one
        ' stored row.
        Using dgv As New DataGridView With {.AutoGenerateColumns = False, .AllowUserToAddRows = False}, f As Form = Shown(dgv)
            Dim col As New DataGridViewNumberTextColumn With {.DataPropertyName = "SSA", .Name = "SSA"}
            col.DefaultCellStyle.DataSourceNullValue = DBNull.Value
            col.DefaultCellStyle.NullValue = ""
            dgv.Columns.Add(col)
            dgv.DataSource = t
            Dim cell As DataGridViewCell = dgv(0, 0)
            cell.Value = "12.5"
            ' The text "12.5" is parsed into the Decimal column as 12.5.
            Assert.Equal(12.5D, t.Rows(0)("SSA"))
            ' A cell cleared in the editor comes here as the DataSourceNullValue.
            cell.Value = DBNull.Value
            Assert.Equal(DBNull.Value, t.Rows(0)("SSA"))
            cell.Value = "abc"
            ' Text that is not a number does not reach the table, which still holds DBNull.
            Assert.Equal(DBNull.Value, t.Rows(0)("SSA"))
        End Using
    End Sub
End Class
