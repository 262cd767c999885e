Imports fenvibex.DataTools

Public Class ComboTests

    Private Shared Sub WithTable(ByVal body As Action(Of CDataClient, String))
        Dim dc As CDataClient = StandIn.NewClient()
        ' A random eight-hex-digit suffix keeps tables from separate tests or runs from colliding
        ' on the shared database.
        Dim table As String = "ComboTest" & Guid.NewGuid().ToString("N").Substring(0, 8)
        dc.ExecuteNonQuery("CREATE TABLE " & table & " (ID int, Name nvarchar(50))")
        Try
            ' ID 7 goes in before ID 3, so the ORDER BY clauses in the tests decide what comes
            ' first, not insertion order.
            dc.ExecuteNonQuery("INSERT INTO " & table & " (ID, Name) VALUES (7, 'Baker')")
            dc.ExecuteNonQuery("INSERT INTO " & table & " (ID, Name) VALUES (3, 'Adams')")
            body(dc, table)
        Finally
            dc.ExecuteNonQuery("DROP TABLE " & table)
        End Try
    End Sub

    <SqlFact>
    Public Sub Fill_puts_the_blank_first_and_FindByValue_matches_any_number_type()
        WithTable(Sub(dc, table)
                      Using f As New Form, ac As New AutoCompleteComboBox
                          f.Controls.Add(ac)
                          f.Show()
                          ' The text column is an unnamed expression, as in the login form's user list.
                          ac.Fill(dc, "SELECT ID, 'Dr ' + Name FROM " & table & " ORDER BY Name", True, -1, "(none)")

                          ' Index 0 is the blank entry, so Adams (ID 3) sits at 1 and Baker (ID 7)
                          ' at 2, which is why FindByValue(7) below must return 2.
                          Assert.Equal({"(none)", "Dr Adams", "Dr Baker"}, ac.Items.Cast(Of Object).Select(Function(i) ac.GetItemText(i)).ToArray())
                          ' frmLogin looks the saved user up as a UInt32.
                          Assert.Equal(2, ac.FindByValue(Convert.ToUInt32(7)))
                          Assert.Equal(-1, ac.FindByValue(99))
                          ac.SelectedValue = 3
                          Assert.Equal("Dr Adams", ac.Text)
                          ac.SelectedIndex = 0
                          ' Selecting the blank entry yields the -1 value that was passed to Fill.
                          Assert.Equal(-1, ac.SelectedValue)

                          ' A second fill replaces the items.
                          ac.Fill(dc, "SELECT ID, Name FROM " & table & " WHERE ID = 7", False, 0, "")
                          ' With the blank flag False, no blank entry is added and only the ID 7
                          ' row remains.
                          Assert.Equal(1, ac.Items.Count)
                      End Using
                  End Sub)
    End Sub

    <SqlFact>
    Public Sub GetDataSource_feeds_a_grid_combo_column_by_column_names()
        WithTable(Sub(dc, table)
                      Dim items = cComboBoxItem.GetDataSource(dc, "SELECT Name, ID FROM " & table & " ORDER BY ID", "ID", "Name", True, "")
                      ' The query returns Name before ID, so values are picked by column name; the
                      ' leading 0 is the blank entry's value.
                      Assert.Equal({0, 3, 7}, items.Select(Function(i) i.Value).ToArray())
                      Assert.Equal("Adams", items(1).Display)
                  End Sub)
    End Sub

    <Fact>
    Public Sub FunctionKeyUp_is_raised_for_function_keys_only()
        Dim keys As New List(Of Keys)
        Using ac As New KeyedCombo
            AddHandler ac.FunctionKeyUp, Sub(s, e) keys.Add(e.KeyCode)
            ac.Release(Windows.Forms.Keys.F9)
            ac.Release(Windows.Forms.Keys.A)
        End Using
        Assert.Equal({Windows.Forms.Keys.F9}, keys.ToArray())
    End Sub

    Private Class KeyedCombo
        Inherits AutoCompleteComboBox
        Public Sub Release(ByVal key As Keys)
            OnKeyUp(New KeyEventArgs(key))
        End Sub
    End Class

    <Fact>
    Public Sub Hours_list_binds_its_decimal_value()
        ' The list GARVADOR.WindowsForms.Constants.FillHours builds, bound the same way.
        Dim hours As New ArrayList From {New cComboBoxDecimalItem(-1D, ""), New cComboBoxDecimalItem(0.25D, "0:15"), New cComboBoxDecimalItem(7.75D, "7:45")}
        Using f As New Form, ac As New AutoCompleteComboBox
            f.Controls.Add(ac)
            f.Show()
            ac.DataSource = hours
            ac.ValueMember = "Value"
            ac.DisplayMember = "Display"
            ac.SelectedValue = 7.75D
            Assert.Equal("7:45", ac.Text)
            Assert.Equal(1, ac.FindByValue(0.25))
        End Using
    End Sub
End Class
