''' <summary>
''' Checks the extended message box and input box by showing each one modally and answering it
''' through Dialogs.AnswerNext. AnswerNext must be armed before the Show call, because that call
''' blocks until the window closes. Click finds a button by its caption with the ampersand mnemonic
''' marker removed, so "&amp;Delete" matches "Delete". Each test then asserts the returned result
''' and any value written back.
''' </summary>
Public Class DialogTests

    Private Shared Sub Click(ByVal window As Form, ByVal text As String)
        Dialogs.Find(Of Button)(window, Function(b) b.Text.Replace("&", "") = text).PerformClick()
    End Sub

    <Fact>
    Public Sub MessageBoxEx_answers_Delete_or_Create_from_the_edit_delete_buttons()
        ' D-Encrypt's schedule prompt goes on to create or edit on Create, and deletes on Delete.
        Dialogs.AnswerNext(Of MessageBoxEx)(Sub(mb) Click(mb, "Delete"))
        Assert.Equal(DialogResultEx.Delete, MessageBoxEx.Show(Nothing, "Edit or delete?", "Already Exists", MessageBoxButtonsEx.EditDeleteCancel, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1))
        ' The Edit button's answer is DialogResultEx.Create.
        Dialogs.AnswerNext(Of MessageBoxEx)(Sub(mb) Click(mb, "Edit"))
        Assert.Equal(DialogResultEx.Create, MessageBoxEx.Show(Nothing, "Edit or delete?", "Already Exists", MessageBoxButtonsEx.EditDeleteCancel, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1))
    End Sub

    <Fact>
    Public Sub MessageBoxEx_closed_without_a_button_answers_Cancel_and_keeps_dont_ask_again()
        Using mb As New MessageBoxEx(True)
            Dialogs.AnswerNext(Of MessageBoxEx)(Sub(m)
                                                    Dialogs.Find(Of CheckBox)(m).Checked = True
                                                    ' Closing the window without a button must still
                                                    ' answer Cancel, and the ticked check box must carry
                                                    ' over into DontAskAgain after the dialog ends.
                                                    m.Close()
                                                End Sub)
            Assert.Equal(DialogResultEx.Cancel, mb.ShowDialog(Nothing, "Go on?", "Question", MessageBoxButtonsEx.YesNoCancel, MessageBoxIcon.None, MessageBoxDefaultButton.Button2))
            Assert.True(mb.DontAskAgain)
        End Using
    End Sub

    <Fact>
    Public Sub InputBox_returns_the_value_of_its_kind_of_editor()
        Dim value As String = Nothing
        Dialogs.AnswerNext(Of InputBox)(Sub(ib)
                                            Dialogs.Find(Of txtNumericInput)(ib).Text = "42"
                                            Click(ib, "OK")
                                        End Sub)
        Assert.Equal(DialogResult.OK, InputBox.ShowDialog(value, Nothing, InputBox.InputType.Numeric, "How many?", "Count"))
        ' value is passed by reference and receives the numeric editor's text on OK.
        Assert.Equal("42", value)

        Dialogs.AnswerNext(Of InputBox)(Sub(ib) Click(ib, "Cancel"))
        Assert.Equal(DialogResult.Cancel, InputBox.ShowDialog(value, Nothing, InputBox.InputType.Text, "Name?", "Name", Nothing, "Ann"))
        ' Cancel clears value to an empty string even though "Ann" was given as the starting text.
        Assert.Equal("", value)
    End Sub

    <Fact>
    Public Sub InputBox_keeps_an_unconfirmed_password_open()
        Dim stillOpen As Boolean
        Dim value As String = Nothing
        Dialogs.AnswerNext(Of InputBox)(Sub(ib)
                                            Dialogs.Find(Of PasswordTextBox)(ib).Text = "pw"
                                            Click(ib, "OK")
                                            ' Read before Cancel: after OK with only the first
                                            ' password box filled, the window must still be
                                            ' visible.
                                            stillOpen = ib.Visible
                                            Click(ib, "Cancel")
                                        End Sub)
        Assert.Equal(DialogResult.Cancel, InputBox.ShowDialog(value, Nothing, InputBox.InputType.Password, "Password?", "Logon"))
        Assert.True(stillOpen)
    End Sub
End Class
