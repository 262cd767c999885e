''' <summary>
''' Tests the phone, social security, numeric and date input boxes. The phone and date tests show a
''' real form so that focus can move into a box and out again. TypedNumber and TypedDate subclass
''' the boxes to call their protected OnKeyPress and OnKeyUp directly, feeding one key without a
''' message loop. The asserts check validity, the digits kept in Text, the formatted forms, and when
''' the date is taken.
''' </summary>
Public Class InputTests

    ''' <summary>
    ''' Six digits leave the phone box invalid and focused. Ten digits make it valid and move the
    ''' focus to the next box. An emptied box counts as valid.
    ''' </summary>
    <Fact>
    Public Sub Phone_box_keeps_digits_formats_them_and_moves_on_when_complete()
        Using f As New Form, phone As New txtPhoneInput, nextBox As New TextBox
            f.Controls.Add(phone)
            f.Controls.Add(nextBox)
            f.Show()
            phone.Focus()
            phone.Text = "555123"
            Assert.False(phone.IsValid)
            Assert.True(phone.Focused)

            phone.Text = "5551234567"
            Assert.True(phone.IsValid)
            ' Text holds the digits alone, as the searches and the bound HomePhone expect.
            Assert.Equal("5551234567", phone.Text)
            Assert.Equal("(555) 123-4567", phone.FormattedText)
            Assert.True(nextBox.Focused)

            phone.Text = ""
            Assert.Equal("", phone.Text)
            Assert.True(phone.IsValid)
        End Using
    End Sub

    <Fact>
    Public Sub Social_security_box_takes_nine_digits_or_nothing()
        Using ssn As New txtSocialInput
            ssn.Text = "123456789"
            Assert.True(ssn.IsValid)
            Assert.Equal("123456789", ssn.UnmaskedText)
            ssn.Text = "12345"
            Assert.False(ssn.IsValid)
            ssn.Text = ""
            Assert.True(ssn.IsValid)
        End Using
    End Sub

    ''' <summary>
    ''' Type returns True when the box let the character through, that is, when the handler left
    ''' e.Handled False.
    ''' </summary>
    Private Class TypedNumber
        Inherits txtNumericInput
        Public Function Type(ByVal c As Char) As Boolean
            Dim e As New KeyPressEventArgs(c)
            OnKeyPress(e)
            Return Not e.Handled
        End Function
    End Class

    <Fact>
    Public Sub Numeric_box_accepts_digits_point_and_a_leading_minus_only_when_allowed()
        Using box As New TypedNumber
            Assert.True(box.Type("7"c))
            Assert.True(box.Type("."c))
            ' ChrW(8) is backspace, which is let through so the user can delete.
            Assert.True(box.Type(ChrW(8)))
            Assert.False(box.Type("a"c))
            Assert.False(box.Type("-"c))
            box.AllowNegative = True
            ' Once AllowNegative is set, a minus is accepted with the caret at position 0.
            box.SelectionStart = 0
            Assert.True(box.Type("-"c))
        End Using
    End Sub

    Private Class TypedDate
        Inherits txtDateInput
        Public Sub Release(ByVal key As Keys)
            OnKeyUp(New KeyEventArgs(key))
        End Sub
    End Class

    <Fact>
    Public Sub Date_box_takes_the_typed_date_when_it_is_left()
        ' The typed text becomes the Date when the focus moves to the other box.
        Using f As New Form, box As New txtDateInput, other As New TextBox
            f.Controls.Add(box)
            f.Controls.Add(other)
            f.Show()
            box.Focus()
            box.Text = "03/04/2001"
            other.Focus()
            Assert.Equal(#3/4/2001#, box.Date)
        End Using
    End Sub

    ''' <summary>
    ''' Setting the same date twice raises DateChanged once. Emptying the text and releasing
    ''' Backspace resets Date to Date.MinValue.
    ''' </summary>
    <Fact>
    Public Sub Date_box_shows_its_date_and_an_emptied_box_clears_it()
        Using box As New TypedDate
            Dim changes As Integer = 0
            AddHandler box.DateChanged, Sub(s, e) changes += 1
            box.Date = #3/4/2001#
            Assert.Equal("03/04/2001", box.Text)
            box.Date = #3/4/2001#
            Assert.Equal(1, changes)

            box.Text = ""
            box.Release(Keys.Back)
            Assert.Equal(Date.MinValue, box.Date)
        End Using
    End Sub
End Class
