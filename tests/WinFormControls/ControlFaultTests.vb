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

    Private Class KeyedPasswordTextBox
        Inherits PasswordTextBox
        ''' <summary>
        ''' The character as the message loop hands it on (WM_CHAR).
        ''' </summary>
        Public Sub Press(ByVal c As Char)
            WndProc(Message.Create(Handle, &H102, New IntPtr(AscW(c)), IntPtr.Zero))
        End Sub
    End Class

    ''' <summary>
    ''' A form with the password box focused and a button to move the focus to.
    ''' </summary>
    Private Shared Function Host(ByVal box As PasswordTextBox) As Form
        Dim f As New Form
        f.Controls.Add(box)
        f.Controls.Add(New Button With {.Top = 40})
        f.Show()
        box.Focus()
        Return f
    End Function

    <Fact>
    Public Sub A_password_is_confirmed_again_after_backspace_and_a_cancel_is_reported()
        Dim results As New List(Of DialogResult)
        Using box As New PasswordTextBox, f As Form = Host(box)
            AddHandler box.PasswordConfirmResult, Sub(s, r) results.Add(r)
            box.Text = "old"
            box.Text = "typo"
            Dialogs.AnswerNext(Of PasswordConfirm)(Sub(dlg) Dialogs.Find(Of Button)(dlg, Function(b) b.Text = "Cancel").PerformClick())
            Dialogs.Find(Of Button)(f).Focus()
            Assert.Equal({DialogResult.Cancel}, results.ToArray())
            Assert.Equal("old", box.Text)
        End Using

        Using box As New KeyedPasswordTextBox, f As Form = Host(box)
            box.Text = "old"
            box.Text = "n3w"
            Dialogs.AnswerNext(Of PasswordConfirm)(Sub(dlg)
                                                       Dialogs.Find(Of PasswordTextBox)(dlg).Text = "n3w"
                                                       Dialogs.Find(Of Button)(dlg, Function(b) b.Text = "OK").PerformClick()
                                                   End Sub)
            Dialogs.Find(Of Button)(f).Focus()
            Assert.True(box.PasswordConfirmed)
            box.Select(box.TextLength, 0)
            box.Press(ChrW(8))
            Assert.Equal("n3", box.Text)
            Assert.False(box.PasswordConfirmed)
            ' Put back, so that closing the form asks nothing.
            box.Text = "n3w"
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
End Class
