Imports System.ComponentModel

Public Class ControlFaultTests

    <Fact>
    Public Sub Controls_without_a_DataSource_new_row_or_parent_throw_no_null_reference()
        ' A form whose grid was never bound closes.
        Dim f As New Form
        f.Controls.Add(New CollectionDataGridView)
        f.Show()
        f.Close()
        Assert.True(f.IsDisposed)

        ' A handler that declines the blank row lets a table with rows be bound.
        Using grid As New DataTableGridView
            AddHandler grid.InitializeNewObject, Sub(s As Object, ByRef e As AddingNewEventArgs) e.NewObject = Nothing
            grid.AllowUserToAddRows = True
            Dim table As New DataTable
            table.Columns.Add("Name", GetType(String))
            table.Rows.Add("Ann")
            grid.DataSource = table
            Assert.Equal(1, table.Rows.Count)
        End Using

        ' A phone number loaded in code before the box is placed on a form.
        Using phone As New txtPhoneInput
            phone.Text = "5551234567"
            Assert.True(phone.IsValid)
        End Using
    End Sub

    <Fact>
    Public Sub DataTableGridView_focuses_the_new_blank_row_of_a_sorted_grid()
        Using grid As New DataTableGridView, f As New Form
            grid.Dock = DockStyle.Fill
            f.Controls.Add(grid)
            f.Show()
            grid.AllowUserToAddRows = True
            grid.AddColumn(New DataGridViewTextBoxColumn With {.DataPropertyName = "Name", .Name = "Name"})
            Dim table As New DataTable
            table.Columns.Add("Name", GetType(String))
            table.Rows.Add("Bob")
            table.Rows.Add("Ann")
            grid.DataSource = table
            Dim dgv As DataGridView = Dialogs.Find(Of DataGridView)(grid)
            dgv.Sort(dgv.Columns(0), ListSortDirection.Ascending)
            ' Sorted as the blank row, Ann and Bob; the blank row is deleted and a new one takes
            ' its place and the focus.
            dgv.Focus()
            dgv.CurrentCell = dgv(0, 0)
            dgv.PreProcessMessage(Message.Create(dgv.Handle, &H100, New IntPtr(Keys.Delete), IntPtr.Zero))
            Assert.Equal(DataRowState.Added, CType(grid.BindingSource.Current, DataRowView).Row.RowState)
        End Using
    End Sub

    <Fact>
    Public Sub ProgressBarEx_shows_a_value_past_the_Integer_range()
        ' A transfer of a 3 GB file, two thirds done.
        Using bar As New ProgressBarEx
            bar.Maximum = 3000000000L
            bar.Value = 2000000000L
            Assert.Equal(2000000000L, bar.Value)
        End Using
    End Sub

    <Fact>
    Public Sub FileListView_declares_as_default_each_value_it_starts_with()
        ' The designer saves only values that differ from the declared default, so a default
        ' that differs from the start value is lost on reload.
        Using lv As New FileListView
            For Each p In GetType(FileListView).GetProperties(Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance Or Reflection.BindingFlags.DeclaredOnly)
                Dim d = CType(Attribute.GetCustomAttribute(p, GetType(DefaultValueAttribute)), DefaultValueAttribute)
                If d IsNot Nothing Then Assert.True(Equals(d.Value, p.GetValue(lv, Nothing)), p.Name)
            Next
        End Using
    End Sub
End Class
