''' <summary>
''' Splits a ten-digit phone number across three text boxes of 3, 3 and 4 digits. Keystrokes other
''' than digits and Backspace are discarded, filling the first or second box moves focus to the next
''' box, and Backspace in an empty box moves back one box and deletes its last digit. PhoneNumber
''' joins the three boxes, and only takes a value that is numeric and exactly ten characters long
''' once trimmed.
''' </summary>
Public Class PhoneNumberInput

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub PhoneNumberInput_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    ''' <summary>
    ''' Entering the control always starts input in the area code box.
    ''' </summary>
    Private Sub PhoneNumberInput_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Enter

        txtAreaCode.Focus()

    End Sub

    ''' <summary>
    ''' Checked on KeyUp so the length already includes the key just typed.
    ''' </summary>
    Private Sub txtAreaCode_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtAreaCode.KeyUp

        If txtAreaCode.Text.Length = 3 Then
            txtCityCode.Focus()
        End If

    End Sub

    Private Sub txtCityCode_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtCityCode.KeyUp

        If txtCityCode.Text.Length = 3 Then
            txtSubCode.Focus()
        End If

    End Sub

    ''' <summary>
    ''' Marking the key handled stops the box from inserting it. Backspace is let through so digits
    ''' can still be erased.
    ''' </summary>
    Private Sub txtAreaCode_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtAreaCode.KeyPress

        If Not IsNumeric(e.KeyChar) AndAlso e.KeyChar <> vbBack Then
            e.Handled = True
        End If

    End Sub
    Private Sub txtCityCode_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtCityCode.KeyPress

        If Not IsNumeric(e.KeyChar) AndAlso e.KeyChar <> vbBack Then
            e.Handled = True
        End If


    End Sub

    Private Sub txtSubCode_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtSubCode.KeyPress

        If Not IsNumeric(e.KeyChar) AndAlso e.KeyChar <> vbBack Then
            e.Handled = True
        End If

    End Sub

    Private Sub txtCityCode_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtCityCode.KeyDown

        ' Only reacts when this box is already empty. The previous box then loses its last digit
        ' and gets the caret at its end.
        If txtCityCode.Text.Length = 0 And e.KeyCode = Keys.Back Then
            If txtAreaCode.Text.Length > 0 Then
                txtAreaCode.Text = txtAreaCode.Text.Substring(0, txtAreaCode.Text.Length - 1)
            End If
            txtAreaCode.Focus()
            txtAreaCode.SelectionStart = txtAreaCode.Text.Length
        End If


    End Sub

    Private Sub txtSubCode_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtSubCode.KeyDown

        If txtSubCode.Text.Length = 0 And e.KeyCode = Keys.Back Then
            If txtCityCode.Text.Length > 0 Then
                txtCityCode.Text = txtCityCode.Text.Substring(0, txtCityCode.Text.Length - 1)
            End If
            txtCityCode.Focus()
            txtCityCode.SelectionStart = txtCityCode.Text.Length
        End If

    End Sub

    Public Property PhoneNumber() As String
        Get
            Return txtAreaCode.Text + txtCityCode.Text + txtSubCode.Text
        End Get
        Set(ByVal Value As String)
            ' Input that is not numeric or not exactly ten characters after trimming is ignored
            ' and leaves the boxes unchanged. For example "5551234567" gives "555", "123" and
            ' "4567".
            If IsNumeric(Trim(Value)) Then
                If Trim(Value).Length = 10 Then
                    txtAreaCode.Text = Trim(Value).Substring(0, 3)
                    txtCityCode.Text = Trim(Value).Substring(3, 3)
                    txtSubCode.Text = Trim(Value).Substring(6, 4)
                End If
            End If
        End Set
    End Property

End Class
