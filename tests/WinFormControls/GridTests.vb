Imports System.ComponentModel

Public Class GridTests

    Private Shared Function Shown(Of C As Control)(ByVal ctl As C) As Form
        Dim f As New Form With {.Width = 600, .Height = 400}
        ctl.Dock = DockStyle.Fill
        f.Controls.Add(ctl)
        f.Show()
        Return f
    End Function

    Private Shared Function People() As DataTable
        Dim t As New DataTable
        t.Columns.Add("ID", GetType(Integer))
        t.Columns.Add("Name", GetType(String))
        t.Rows.Add(1, "Ann")
        t.Rows.Add(2, "Bob")
        Return t
    End Function

    <Fact>
    Public Sub DataTableGridView_keeps_one_blank_row_made_by_InitializeNewObject()
        Using grid As New DataTableGridView, f As Form = Shown(grid)
            AddHandler grid.InitializeNewObject, Sub(s As Object, ByRef e As AddingNewEventArgs) CType(e.NewObject, DataRow)("ID") = 0
            grid.AllowUserToAddRows = True
            grid.AddColumn(New DataGridViewTextBoxColumn With {.DataPropertyName = "Name", .Name = "Name"})
            Dim table As DataTable = People()
            grid.DataSource = table
            Assert.Equal(3, table.Rows.Count)
            Assert.Equal(0, table.Rows(2)("ID"))
            ' Binding the same table again adds no second blank row.
            grid.DataSource = table
            Assert.Equal(3, table.Rows.Count)
            Assert.Equal(3, grid.Rows.Count)
        End Using
    End Sub

    <Fact>
    Public Sub DataTableGridView_deletes_through_BeforeDelete_asking_only_for_stored_rows()
        Using grid As New DataTableGridView, f As Form = Shown(grid)
            Dim vetoes As New List(Of Integer)
            AddHandler grid.BeforeDelete, Sub(s As Object, ByRef e As DataGridViewRowCancelEventArgs)
                                              e.Cancel = e.Row.Index = 0
                                              If e.Cancel Then vetoes.Add(e.Row.Index)
                                          End Sub
            grid.AllowUserToAddRows = True
            grid.AddColumn(New DataGridViewTextBoxColumn With {.DataPropertyName = "Name", .Name = "Name"})
            Dim table As DataTable = People()
            grid.DataSource = table
            Dim dgv As DataGridView = Dialogs.Find(Of DataGridView)(grid)
            Dim pressDelete = Sub(row As Integer)
                                  dgv.Focus()
                                  dgv.CurrentCell = dgv(0, row)
                                  ' The key as the message loop hands it on (WM_KEYDOWN).
                                  dgv.PreProcessMessage(Message.Create(dgv.Handle, &H100, New IntPtr(Keys.Delete), IntPtr.Zero))
                              End Sub

            pressDelete(0)
            Assert.Equal({0}, vetoes.ToArray())
            Assert.Equal(DataRowState.Unchanged, table.Rows(0).RowState)

            ' The blank row goes without a question, and a new blank row takes its place.
            pressDelete(2)
            Assert.Equal(3, table.Rows.Count)
            Assert.Equal(DataRowState.Added, table.Rows(2).RowState)

            Dialogs.AnswerMessageBox("Yes")
            pressDelete(1)
            Assert.Equal(DataRowState.Deleted, table.Rows(1).RowState)
        End Using
    End Sub

    Private Shared Function RecordGrid(ByVal list As BindingList(Of Record)) As CollectionDataGridView
        Dim grid As New CollectionDataGridView
        AddHandler grid.NeedNewObject, Sub(s As Object, ByRef e As AddingNewEventArgs) e.NewObject = New Record()
        grid.AllowUserToAddRows = True
        grid.AddColumn(New DataGridViewTextBoxColumn With {.DataPropertyName = "Name", .Name = "Name"})
        grid.DataSource = list
        Return grid
    End Function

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
            Assert.Equal(CollectionDataGridView.CheckForChangesResultValue.ChangesSaved, grid.CheckAllForChanges(False).Value)
            Assert.Equal({1, 1}, {blank.Adds, ann.Updates})
            Assert.Equal({blank}, added.ToArray())
            ' A saved new record brings the next blank one.
            Assert.Equal(3, list.Count)

            grid.BindingSource.Position = 0
            grid.DeleteCurrent(False)
            Assert.Equal(1, ann.Deletes)
            Assert.DoesNotContain(ann, list)
        End Using
    End Sub

    <Fact>
    Public Sub CollectionDataGridView_undoes_a_change_the_user_declines_and_keeps_a_vetoed_one()
        Dim ann As New Record("Ann"), bob As New Record("Bob")
        Dim list As New BindingList(Of Record) From {ann, bob}
        Using grid As CollectionDataGridView = RecordGrid(list), f As Form = Shown(grid)
            ann.Name = "Anne"
            Dialogs.AnswerMessageBox("No")
            Assert.Equal(CollectionDataGridView.CheckForChangesResultValue.ChangesCancelled, grid.CheckAllForChanges(True).Value)
            Assert.Equal("Ann", ann.Name)

            AddHandler grid.BeforeUpdate, Sub(s, e) e.Cancel = True
            bob.Name = "Robert"
            Assert.Equal(CollectionDataGridView.CheckForChangesResultValue.CannotSaveChanges, grid.CheckAllForChanges(False).Value)
            Assert.Equal({0, "Robert"}, New Object() {bob.Updates, bob.Name})
        End Using
    End Sub

    <Fact>
    Public Sub Number_column_takes_numbers_stores_a_cleared_cell_as_null_and_refuses_text()
        Dim t As New DataTable
        t.Columns.Add("SSA", GetType(Decimal))
        t.Rows.Add(1D)
        Using dgv As New DataGridView With {.AutoGenerateColumns = False, .AllowUserToAddRows = False}, f As Form = Shown(dgv)
            Dim col As New DataGridViewNumberTextColumn With {.DataPropertyName = "SSA", .Name = "SSA"}
            col.DefaultCellStyle.DataSourceNullValue = DBNull.Value
            col.DefaultCellStyle.NullValue = ""
            dgv.Columns.Add(col)
            dgv.DataSource = t
            Dim cell As DataGridViewCell = dgv(0, 0)
            cell.Value = "12.5"
            Assert.Equal(12.5D, t.Rows(0)("SSA"))
            ' A cell cleared in the editor comes here as the DataSourceNullValue.
            cell.Value = DBNull.Value
            Assert.Equal(DBNull.Value, t.Rows(0)("SSA"))
            cell.Value = "abc"
            Assert.Equal(DBNull.Value, t.Rows(0)("SSA"))
        End Using
    End Sub
End Class
