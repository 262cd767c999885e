' A TextBox that accepts only digits, '.', backspace and, if allowed, a leading minus. KeyPress
' records whether a key passed and whether it was backspace; KeyUp then reads those flags to move
' the caret to the end or, after a backspace empties the box, refill it, and then clears them.
Option Strict On
Option Explicit On

Imports System.ComponentModel

Public Class txtNumericInput
    Inherits TextBox

    Private bKeyPress As Boolean = False
    Private bBackSpace As Boolean = False
    ''' <summary>
    ''' Zero means KeyPress applies no length limit.
    ''' </summary>
    Private maxInputLength As Integer = 0
    Private m_AllowZero As Boolean = True
    Private m_allowNegative As Boolean = False

    'Allows entry of '0' as a value
    <Category("Behavior")> _
    Public Property AllowZero As Boolean
        Get
            Return m_AllowZero
        End Get
        Set(ByVal value As Boolean)
            m_AllowZero = value
        End Set
    End Property

    ''' <summary>
    ''' If True, then negative numbers are permitted.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Category("Behavior"), Description("If True, then negative numbers are permitted.")> _
    Public Property AllowNegative As Boolean
        Get
            Return m_allowNegative
        End Get
        Set(ByVal value As Boolean)
            m_allowNegative = value
        End Set
    End Property

    Private Sub txtNumericInput_Enter(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Enter
        SelectAll()
    End Sub

    ''' <summary>
    ''' A key passes if the text is under the length limit and the key is a digit (48 to 57), '.'
    ''' (46), or '-' (45) typed at position 0 with AllowNegative on; backspace (8) passes at any
    ''' length, and every other key is swallowed through Handled.
    ''' </summary>
    Private Sub txtNumericInput_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress
        'Note: AllowNegative is only for use if the mask is not used. With a mask for negative numbers would be something like (99.99;-99.99;" ").
        If ((TextLength < maxInputLength OrElse maxInputLength = 0) AndAlso ((Asc(e.KeyChar) >= 48 AndAlso Asc(e.KeyChar) <= 57) OrElse Asc(e.KeyChar) = 46 OrElse (Asc(e.KeyChar) = 45 AndAlso AllowNegative AndAlso SelectionStart = 0)) OrElse Asc(e.KeyChar) = 8) Then
            bBackSpace = (Asc(e.KeyChar) = 8)
            bKeyPress = True
        Else
            e.Handled = True
        End If
    End Sub

    Private Sub txtNumericInput_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyUp
        If (bKeyPress = True And bBackSpace = False) Then
            SelectionStart = TextLength
        Else
            ' The box is refilled with "0" only when AllowZero is False.
            If (bBackSpace = True AndAlso Text = String.Empty AndAlso AllowZero = False) Then
                Text = "0"
            End If
        End If
        bBackSpace = False
        bKeyPress = False
    End Sub
End Class
