''' <summary>
''' Tests PasswordTextBox and its PasswordConfirm dialog. A text change made after the box already
''' holds a password is confirmed through that dialog. Host shows a form with the box focused and a
''' second button. ConfirmWith sets up how the next PasswordConfirm is answered: the password typed
''' and whether OK or Cancel is clicked. The tests then move the focus to the button and check
''' whether the box kept the new text or went back to the original.
''' </summary>
Public Class PasswordTests

    ''' <summary>
    ''' The handler finds the dialog's PasswordTextBox, types the given text, then clicks the button
    ''' captioned OK when ok is True and Cancel when it is False.
    ''' </summary>
    Private Shared Sub ConfirmWith(ByVal typed As String, ByVal ok As Boolean)
        Dialogs.AnswerNext(Of PasswordConfirm)(Sub(dlg)
                                                   Dialogs.Find(Of PasswordTextBox)(dlg).Text = typed
                                                   Dialogs.Find(Of Button)(dlg, Function(b) b.Text = If(ok, "OK", "Cancel")).PerformClick()
                                               End Sub)
    End Sub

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
    Public Sub A_changed_password_is_kept_once_the_confirm_dialog_matches()
        Using box As New PasswordTextBox, f As Form = Host(box)
            Dim changed As Integer = 0
            AddHandler box.PasswordChanged, Sub(s) changed += 1
            box.Text = "old"
            box.Text = "n3w"
            ' Until the dialog has matched the new text, the password counts as unconfirmed.
            Assert.False(box.PasswordConfirmed)

            ConfirmWith("n3w", True)
            Dialogs.Find(Of Button)(f).Focus()
            Assert.Equal("n3w", box.Text)
            Assert.True(box.PasswordConfirmed)
            ' The changed password is reported once, even though Text was set twice.
            Assert.Equal(1, changed)
        End Using
    End Sub

    <Fact>
    Public Sub A_cancelled_confirmation_restores_the_original_password()
        Using box As New PasswordTextBox, f As Form = Host(box)
            box.Text = "old"
            box.Text = "typo"
            ConfirmWith("typo", False)
            Dialogs.Find(Of Button)(f).Focus()
            ' Cancelling puts back the text held before the change.
            Assert.Equal("old", box.Text)
        End Using
    End Sub

    <Fact>
    Public Sub The_confirm_dialog_stays_open_while_the_passwords_differ()
        Dim answers As New List(Of DialogResult)
        ' The dialog is built with the password it expects. The first attempt differs only in the
        ' case of one letter.
        Using dlg As New PasswordConfirm("secret")
            Dialogs.AnswerNext(Of PasswordConfirm)(
                Sub(d)
                    Dialogs.Find(Of PasswordTextBox)(d).Text = "secreT"
                    ' The mismatch message is answered, then the right password is typed.
                    Dialogs.AnswerNext(Of Form)(Sub(msg) msg.Close(), Function(msg) msg IsNot d)
                    Dialogs.Find(Of Button)(d, Function(b) b.Text = "OK").PerformClick()
                    ' After the mismatch, DialogResult is still None, so the dialog stays open.
                    answers.Add(d.DialogResult)
                    Dialogs.Find(Of PasswordTextBox)(d).Text = "secret"
                    Dialogs.Find(Of Button)(d, Function(b) b.Text = "OK").PerformClick()
                End Sub)
            ' ShowDialog returns only after the second OK, made with the matching text, so the
            ' list holds None and then OK.
            answers.Add(dlg.ShowDialog())
        End Using
        Assert.Equal({DialogResult.None, DialogResult.OK}, answers.ToArray())
    End Sub

    Private Class KeyedPasswordTextBox
        Inherits PasswordTextBox
        ''' <summary>
        ''' The character as the message loop hands it on (WM_CHAR).
        ''' </summary>
        Public Sub Press(ByVal c As Char)
            ' The character code goes in wParam, and WndProc handles the message as if the key had
            ' been typed.
            WndProc(Message.Create(Handle, &H102, New IntPtr(AscW(c)), IntPtr.Zero))
        End Sub
    End Class

    <Fact>
    Public Sub A_password_is_confirmed_again_after_backspace_and_a_cancel_is_reported()
        Dim results As New List(Of DialogResult)
        Using box As New PasswordTextBox, f As Form = Host(box)
            ' PasswordConfirmResult reports how the dialog closed; a cancelled confirmation is
            ' reported once, as Cancel.
            AddHandler box.PasswordConfirmResult, Sub(s, r) results.Add(r)
            box.Text = "old"
            box.Text = "typo"
            ConfirmWith("typo", False)
            Dialogs.Find(Of Button)(f).Focus()
            Assert.Equal({DialogResult.Cancel}, results.ToArray())
            Assert.Equal("old", box.Text)
        End Using

        Using box As New KeyedPasswordTextBox, f As Form = Host(box)
            box.Text = "old"
            box.Text = "n3w"
            ConfirmWith("n3w", True)
            Dialogs.Find(Of Button)(f).Focus()
            Assert.True(box.PasswordConfirmed)
            ' The caret is placed at the end, so backspace removes the last character: "n3w"
            ' becomes "n3", and the password is unconfirmed again.
            box.Select(box.TextLength, 0)
            box.Press(ChrW(8))
            Assert.Equal("n3", box.Text)
            Assert.False(box.PasswordConfirmed)
            ' Put back, so that closing the form asks nothing.
            box.Text = "n3w"
        End Using
    End Sub
End Class
