''' <summary>
''' Modal prompt dialog that asks for a single value through one of several input controls, chosen
''' by the input kind given to the private constructor. Callers use the shared Show and ShowDialog
''' overloads, which all end in the fullest ShowDialog: it builds the form, sets prompt, title,
''' font, initial value and multi-line mode, shows it modally, copies Value out on OK and disposes
''' the form. The stored input kind is the shared state that Load, Value and the OK handler read to
''' pick the visible control, the control text comes from, and whether a password must be confirmed.
''' On first activation the form grows to fit a long prompt.
''' </summary>
Public Class InputBox

    Public Enum InputType
        Password = 0
        Text
        Numeric
        SSN
        PhoneNumber
    End Enum

    Private m_sPrompt As String = "Please enter value:"
    Public Property Title() As String
        Get
            Return Me.Text
        End Get
        Set(ByVal value As String)
            Me.Text = value
        End Set
    End Property
    ''' <summary>
    ''' The prompt lives in the label text, so setting it before the form activates lets the
    ''' Activated handler measure it.
    ''' </summary>
    Public Property Prompt() As String
        Get
            Return lblPrompt.Text
        End Get
        Set(ByVal value As String)
            lblPrompt.Text = value
        End Set
    End Property

    ''' <summary>
    ''' Set only by the constructor, and Type exposes it read-only, so the kind cannot change after
    ''' the matching control has been chosen.
    ''' </summary>
    Private m_InputType As InputType = InputType.Text

    Public ReadOnly Property [Type] As InputType
        Get
            Return m_InputType
        End Get
    End Property

    ''' <summary>
    ''' Reads and writes whichever text control matches the input kind, so a value set before the
    ''' dialog is shown lands in the control that Load will make visible; the Text kind uses the
    ''' plain text box through Case Else.
    ''' </summary>
    Public Property Value() As String
        Get
            Select Case m_InputType
                Case InputType.Numeric
                    Return txtNumeric.Text
                Case InputType.Password
                    Return txtPassword.Text
                Case InputType.PhoneNumber
                    Return txtPhoneNumber.Text
                Case InputType.SSN
                    Return txtSSN.Text
                Case Else
                    Return txtText.Text
            End Select
        End Get
        Set(ByVal value As String)
            Select Case m_InputType
                Case InputType.Numeric
                    txtNumeric.Text = value
                Case InputType.Password
                    txtPassword.Text = value
                Case InputType.PhoneNumber
                    txtPhoneNumber.Text = value
                Case InputType.SSN
                    txtSSN.Text = value
                Case Else
                    txtText.Text = value
            End Select
        End Set
    End Property

    Private m_bMultiLine As Boolean = False
    Public Property MultiLine As Boolean
        Get
            Return m_bMultiLine
        End Get
        Set(ByVal bMultiLine As Boolean)
            ' Acting only on a real change keeps the height scaling reversible: turning it on then
            ' off takes a 200-pixel form to 300 and back to 200, while repeated sets of the same
            ' value leave the height alone.
            If bMultiLine <> m_bMultiLine Then
                m_bMultiLine = bMultiLine

                If m_bMultiLine Then
                    txtText.Multiline = True
                    Me.Height = CInt(Me.Height * 1.5)
                    txtText.ScrollBars = ScrollBars.Vertical
                    ' With no default button, Enter in the multi-line box is not taken by OK.
                    Me.AcceptButton = Nothing
                Else
                    txtText.Multiline = False
                    Me.Height = CInt(Me.Height / 1.5)
                    txtText.ScrollBars = ScrollBars.None
                    ' Back in single-line mode, Enter again clicks OK.
                    Me.AcceptButton = btnOK
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Private, so forms are made only through the shared Show and ShowDialog methods. The password
    ''' control is set to ask for a confirmation entry, which the OK handler checks.
    ''' </summary>
    Private Sub New(ByVal inputType As InputType, Optional ByVal msgIcon As MessageBoxIcon = MessageBoxIcon.None)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        txtPassword.ShowConfirm = True

        If msgIcon = MessageBoxIcon.None Then
            pbIcon.Visible = False
        Else
            pbIcon.Visible = True
            ' MessageBoxIcon names share values (Hand equals Error and Stop, Information equals
            ' Asterisk, Exclamation equals Warning), so each of those maps here; Question and any
            ' other value get the question icon.
            Select Case msgIcon
                Case MessageBoxIcon.Hand
                    pbIcon.Image = SystemIcons.Error.ToBitmap
                Case MessageBoxIcon.Information
                    pbIcon.Image = SystemIcons.Information.ToBitmap
                Case MessageBoxIcon.Exclamation
                    pbIcon.Image = SystemIcons.Exclamation.ToBitmap
                Case Else
                    pbIcon.Image = SystemIcons.Question.ToBitmap
            End Select
        End If

        ' Stored after InitializeComponent; Load reads it later to show the matching control.
        m_InputType = inputType

    End Sub

    ''' <summary>
    ''' Enter or Return in the password box moves focus to OK rather than acting inside the password
    ''' control.
    ''' </summary>
    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, ByVal keyData As System.Windows.Forms.Keys) As Boolean
        If txtPassword.Focused = True And (keyData = Keys.Enter Or keyData = Keys.Return) Then
            btnOK.Focus()
        End If
    End Function

    ''' <summary>
    ''' Lets the prompt fitting run once, on the first activation, so reactivating the dialog does
    ''' not grow it again.
    ''' </summary>
    Private m_bActivated As Boolean = False
    Private Sub InputBox_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        If m_bActivated = False Then
            Dim g As Graphics = Graphics.FromHwnd(lblPrompt.Handle)
            ' Measures the prompt wrapped to the label's width with no height limit, giving the
            ' height the full text needs.
            Dim sz As SizeF = g.MeasureString(Me.Prompt, lblPrompt.Font, New SizeF(lblPrompt.Width, Single.MaxValue))

            ' Example: a label 60 high with 10 padding at top and bottom has 40 for text; a prompt
            ' that needs 70 grows the form by 30.
            Dim dHeight As Single = lblPrompt.Height - lblPrompt.Padding.Top - lblPrompt.Padding.Bottom
            If sz.Height > dHeight Then
                Me.Height = CInt(Me.Height + (sz.Height - dHeight))
            End If
            g.Dispose()
            m_bActivated = True
        End If
    End Sub

    Private Sub InputBox_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' Starts from the plain text box, so the Text kind keeps it.
        Dim ctlInputBox As Windows.Forms.Control = txtText

        Select Case m_InputType
            Case InputType.Numeric
                ctlInputBox = txtNumeric
            Case InputType.Password
                ctlInputBox = txtPassword
            Case InputType.PhoneNumber
                ctlInputBox = txtPhoneNumber
            Case InputType.SSN
                ctlInputBox = txtSSN
        End Select

        ' Only the chosen control is made visible and focused here, using the kind stored by the
        ' constructor.
        ctlInputBox.Visible = True
        ctlInputBox.Focus()

    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        ' For the password kind, OK closes only once the password control reports its confirmation
        ' matched; otherwise DialogResult None keeps the modal dialog open. Other kinds close with
        ' OK at once.
        If txtPassword.PasswordConfirmed = True Or [Type] <> InputType.Password Then
            Me.DialogResult = Windows.Forms.DialogResult.OK
        Else
            Me.DialogResult = Windows.Forms.DialogResult.None
        End If
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

    Public Overloads Shared Function ShowDialog(ByRef enteredValue As String, ByVal parentForm As Form, ByVal inputType As InputType, ByVal prompt As String, ByVal title As String, ByVal textFont As Font, ByVal initialValue As String, ByVal allowBlankPassword As Boolean, Optional ByVal icon As Windows.Forms.MessageBoxIcon = Windows.Forms.MessageBoxIcon.None, Optional ByVal multiLine As Boolean = False) As DialogResult

        ' Cleared first so any result other than OK hands back an empty string.
        enteredValue = String.Empty

        Dim frmInputBox As New InputBox(inputType, icon)

        frmInputBox.Prompt = prompt

        If inputType = InputType.Password Then
            frmInputBox.txtPassword.AllowBlank = allowBlankPassword
        End If
        ' Comparing a string with Nothing in VB treats Nothing as empty, so both a null and an
        ' empty title keep the existing caption; initialValue follows the same rule.
        If title <> Nothing Then frmInputBox.Title = title
        ' A font set on the form flows to child controls that do not set their own.
        If textFont IsNot Nothing Then frmInputBox.Font = textFont
        If initialValue <> Nothing Then frmInputBox.Value = initialValue
        ' MultiLine only resizes the form when the value differs from its starting False.
        frmInputBox.MultiLine = multiLine
        ' With no owner the dialog gets its own taskbar button.
        frmInputBox.ShowInTaskbar = parentForm Is Nothing

        Dim dlgResult As DialogResult = frmInputBox.ShowDialog(parentForm)
        If dlgResult = Windows.Forms.DialogResult.OK Then
            ' Value is read before disposal, from the control for the dialog's kind.
            enteredValue = frmInputBox.Value
        End If
        ' ToBitmap made a new bitmap in the constructor, so it is released here along with the
        ' form.
        If frmInputBox.pbIcon.Image IsNot Nothing Then frmInputBox.pbIcon.Image.Dispose()
        frmInputBox.Dispose()
        Return dlgResult
    End Function

    ''' <summary>
    ''' Uses no blank-password allowance and single-line mode.
    ''' </summary>
    Public Overloads Shared Function ShowDialog(ByRef enteredValue As String, ByVal parentForm As Form, ByVal inputType As InputType, ByVal prompt As String, ByVal title As String, ByVal textFont As Font, ByVal initialValue As String, Optional ByVal icon As Windows.Forms.MessageBoxIcon = Windows.Forms.MessageBoxIcon.None) As DialogResult
        Return ShowDialog(enteredValue, parentForm, inputType, prompt, title, textFont, initialValue, False, icon)
    End Function

    ''' <summary>
    ''' Leaves the initial value empty and keeps blank passwords disallowed.
    ''' </summary>
    Public Overloads Shared Function ShowDialog(ByRef enteredValue As String, ByVal parentForm As Form, ByVal inputType As InputType, ByVal prompt As String, ByVal title As String, ByVal textFont As Font, Optional ByVal icon As Windows.Forms.MessageBoxIcon = Windows.Forms.MessageBoxIcon.None, Optional ByVal multiLine As Boolean = False) As DialogResult
        Return ShowDialog(enteredValue, parentForm, inputType, prompt, title, textFont, Nothing, False, icon, multiLine)
    End Function

    ''' <summary>
    ''' Default font and no initial value.
    ''' </summary>
    Public Overloads Shared Function ShowDialog(ByRef enteredValue As String, ByVal parentForm As Form, ByVal inputType As InputType, ByVal prompt As String, ByVal title As String, Optional ByVal icon As Windows.Forms.MessageBoxIcon = Windows.Forms.MessageBoxIcon.None) As DialogResult
        Return ShowDialog(enteredValue, parentForm, inputType, prompt, title, Nothing, Nothing, False, icon)
    End Function

    ''' <summary>
    ''' The Show variants pass no owner form, so the dialog shows in the taskbar.
    ''' </summary>
    Public Shared Function Show(ByRef enteredValue As String, ByVal inputType As InputType, ByVal prompt As String, ByVal title As String, ByVal textFont As Font, ByVal initialValue As String, Optional ByVal icon As Windows.Forms.MessageBoxIcon = Windows.Forms.MessageBoxIcon.None) As DialogResult
        Return ShowDialog(enteredValue, Nothing, inputType, prompt, title, textFont, initialValue, icon)
    End Function

    Public Shared Function Show(ByRef enteredValue As String, ByVal inputType As InputType, ByVal prompt As String, ByVal title As String, ByVal textFont As Font, Optional ByVal icon As Windows.Forms.MessageBoxIcon = Windows.Forms.MessageBoxIcon.None) As DialogResult
        Return ShowDialog(enteredValue, Nothing, inputType, prompt, title, textFont, Nothing, icon)
    End Function

    Public Shared Function Show(ByRef enteredValue As String, ByVal inputType As InputType, ByVal prompt As String, ByVal title As String, Optional ByVal icon As Windows.Forms.MessageBoxIcon = Windows.Forms.MessageBoxIcon.None) As DialogResult
        Return ShowDialog(enteredValue, Nothing, inputType, prompt, title, Nothing, Nothing, icon)
    End Function

End Class
