Option Strict On
Option Explicit On

Imports System.ComponentModel

''' <summary>
''' A masked phone box. Text excludes prompts and literals, so it holds digits only, e.g.
''' "5551234567".
''' </summary>
Public Class txtPhoneInput
    Inherits MaskedTextBox

    ''''''''''''''''''''''''''''
    'Define Variables
    ''''''''''''''''''''''''''''
    Dim m_sToolTipText As String = String.Empty
    Dim m_ToolTip As ToolTip
    Dim cErrColor As Color = Color.Red
    Dim cFontColor As Color = Color.Black
    ''' <summary>
    ''' When True, focus moves on as soon as a complete number has been entered.
    ''' </summary>
    Private m_bSendTabAfterValid As Boolean = True

    ''''''''''''''''''''''''''''''
    ' Additional Properties
    '''''''''''''''''''''''''''''''
    <DefaultValue(True)> _
    <Description("If True, then the next control in the tab order will get focus once a valid Phone Number has been input.")> _
    <Category("Behavior")> _
    Public Property SendTabAfterValid As Boolean
        Get
            Return m_bSendTabAfterValid
        End Get
        Set(value As Boolean)
            m_bSendTabAfterValid = value
        End Set
    End Property

    ''' <summary>
    ''' The text without prompts and literals, as the fixed TextMaskFormat gives it on .NET; Mono's
    ''' MaskedTextBox.Text ignores TextMaskFormat and keeps them.
    ''' </summary>
    Public Overrides Property Text() As String
        Get
            Return MaskedTextProvider.ToString(False, False)
        End Get
        Set(ByVal value As String)
            MyBase.Text = value
        End Set
    End Property

    Public ReadOnly Property FormattedText As String
        Get
            ' Text holds digits only, so the formatter receives e.g. "5551234567" rather than
            ' "(555) 123-4567".
            Return fenvibex.DataTools.StringFormatting.PhoneNumber(Text)
        End Get
    End Property
    Public Property ErrColor() As Color
        'The color that will be displayed if the text input doesn't match the mask.
        Get
            Return cErrColor
        End Get
        Set(ByVal Value As Color)
            cErrColor = Value
        End Set
    End Property
    Public Property FontColor() As Color
        'The color that will be displayed if the text input matches the mask.
        Get
            Return cFontColor
        End Get
        Set(ByVal Value As Color)
            cFontColor = Value
        End Set
    End Property
    Public Property ToolTipText() As String
        Get
            Return m_sToolTipText
        End Get
        Set(ByVal NewVal As String)
            m_sToolTipText = NewVal
            ' An empty or Nothing value creates no ToolTip and clears any existing one. The ToolTip
            ' is created once and reused.
            If (NewVal <> Nothing AndAlso NewVal.Length > 0) Then
                If (m_ToolTip Is Nothing) Then
                    m_ToolTip = New ToolTip
                    m_ToolTip.ShowAlways = True
                End If
                m_ToolTip.SetToolTip(Me, m_sToolTipText)
            ElseIf (m_ToolTip IsNot Nothing) Then
                m_ToolTip.SetToolTip(Me, String.Empty)
            End If
        End Set
    End Property

    Public ReadOnly Property IsValid As Boolean
        Get
            ' An empty box counts as valid. Otherwise ten digits are required, matching the ten
            ' digit positions of the mask.
            Return (Text = Nothing OrElse fenvibex.DataTools.StringFormatting.MakeNumeric(Text).Length = 10)
        End Get
    End Property
#Region "Hide Unnecessary Base Class Properties"

    ' Summary:
    '     Gets or sets the input mask that will be used to filter user input.
    ' Returns:
    '     A valid input mask that consists of a string of mask elements that can contain
    '     valid input and characters that display a literal within the control.
    Public Overloads Property Mask() As String
        Get
            ' The setters in this region are empty, so the mask settings made in New cannot be
            ' changed.
            Return MyBase.Mask
        End Get
        Set(ByVal value As String)
        End Set
    End Property

    ' Summary:
    '     Gets or sets a value that determines whether literals formatting characters
    '     are included in the returned value.
    ' Returns:
    '     One of the System.Windows.Forms.MaskFormat values. The default is System.Windows.Forms.MaskFormat.ExcludePromptAndLiterals.
    Public Overloads Property TextMaskFormat() As MaskFormat
        Get
            Return MyBase.TextMaskFormat
        End Get
        Set(ByVal value As MaskFormat)
        End Set
    End Property

    ' Summary:
    '     Gets or sets the character used to represent the absence of user input for
    '     all available mask elements in mask.
    ' Returns:
    '     The character that is used to prompt the user for input. The default is the
    '     underscore (_) character.
    ' 
    Public Overloads Property PromptChar() As String
        Get
            Return MyBase.PromptChar
        End Get
        Set(ByVal value As String)
        End Set
    End Property

    ' Summary:
    '     Gets or sets a value indicating that when prompt characters are displayed
    '     initially in the control, keyboard events equal to the SPACE character reset
    '     the current position in the mask to the first non-edit character in the mask.
    ' Returns:
    '     false if typing a space bar reinitializes the text box to the first editable
    '     position in the mask; true if typing a space bar inserts a space at the current
    '     location. The default is false.
    Public Overloads Property ResetOnSpace() As Boolean
        Get
            Return MyBase.ResetOnSpace
        End Get
        Set(ByVal value As Boolean)
        End Set
    End Property

    ' Summary:
    '     Indicates whether literals in the input mask are skipped when displaying the
    '     mask and retrieving user input.
    ' Returns:
    '     false if literals are not skipped; otherwise, true. The default is false.
    Public Overloads Property SkipLiterals() As Boolean
        Get
            Return MyBase.SkipLiterals
        End Get
        Set(ByVal value As Boolean)
        End Set
    End Property

    ' Summary:
    '     Gets or sets whether the prompt character should be treated as a valid input
    '     on the mask.
    ' Returns:
    '     true if the prompt character can be entered as a valid input by the end user;
    '     otherwise, false. The default is false.
    Public Overloads Property AllowPromptAsInput() As Boolean
        Get
            Return MyBase.AllowPromptAsInput
        End Get
        Set(ByVal value As Boolean)
        End Set
    End Property

    ' Summary:
    '     Gets or sets a value indicating that only ASCII characters are accepted as
    '     valid input.
    ' Returns:
    '     true if only ASCII characters are accepted as valid input; otherwise, false.
    '     The default is true.
    Public Overloads Property AsciiOnly() As Boolean
        Get
            Return MyBase.AsciiOnly
        End Get
        Set(ByVal value As Boolean)
        End Set
    End Property

    ' Summary:
    '     Gets or sets the insert key mode.
    ' Returns:
    '     One of the System.Windows.Forms.InsertKeyMode values. The default is System.Windows.Forms.InsertKeyMode.Default.
    Public Overloads Property InsertKeyMode() As InsertKeyMode
        Get
            Return MyBase.InsertKeyMode
        End Get
        Set(ByVal value As InsertKeyMode)
        End Set
    End Property

    ' Summary:
    '     Gets or sets a value indicating that a mask is validated position by position
    '     per keypress.
    ' Returns:
    '     true to test each mask position per keypress; otherwise, false. The default
    '     is false.
    Public Overloads Property RejectInputOnFirstFailure() As Boolean
        Get
            Return MyBase.RejectInputOnFirstFailure
        End Get
        Set(ByVal value As Boolean)
        End Set
    End Property

    ' Summary:
    '     Gets or sets whether to clear the existing value in the text box when the
    '     first prompt character is entered.
    ' Returns:
    '     true to clear the existing value in the editing area that displays as prompt
    '     characters when the insertion point is placed in the text box; otherwise,
    '     false. The default is false.
    Public Overloads Property ResetOnPrompt() As Boolean
        Get
            Return MyBase.ResetOnPrompt
        End Get
        Set(ByVal value As Boolean)
        End Set
    End Property
#End Region

    Protected Overloads Overrides Sub OnLeave(ByVal e As System.EventArgs)
        MyBase.OnLeave(e)
    End Sub

    ''' <summary>
    ''' Sets the error or normal colour and returns the validity. A message box appears only when
    ''' showMessage is True and ToolTipText is set. OnValidating, the only caller, passes False.
    ''' </summary>
    Private Function Validate(ByVal showMessage As Boolean) As Boolean

        Dim IsOK As Boolean = IsValid
        If Not IsOK Then

            ForeColor = cErrColor
            If (showMessage AndAlso ToolTipText.Length > 0) Then
                MessageBox.Show("You must enter a valid " & CStr(IIf(ToolTipText.Length > 0, ToolTipText, "value")) & ".", "Invalid Value Entered", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return IsOK
            End If
        Else
            ForeColor = cFontColor
        End If

        Return IsOK
    End Function

    ''''''''''''''''''''''''''''''''''''''''''''''''
    'EVENT: Constructor
    'PURPOSE: Initialize control settings with a standard mask so
    '         that it can be used as a drop-in replacement for a
    '         standard textbox. 
    ''''''''''''''''''''''''''''''''''''''''''''''''
    Public Sub New()
        ' The mask elements "9" in the area code are optional digits and "0" are required digits.
        ' Excluding prompts and literals keeps Text digits only, which IsValid and FormattedText
        ' rely on.
        MyBase.Mask = "(999) 000-0000"
        MyBase.TextMaskFormat = MaskFormat.ExcludePromptAndLiterals
        ' Makes the Validating event fire when focus leaves the box.
        CausesValidation = True
    End Sub

    Private Sub txtPhoneInput_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles Me.TextChanged
        ' Text.Length > 0 stops an empty box, which also counts as valid, from moving focus. Focus
        ' moves only while the box itself has focus and has a Parent.
        If SendTabAfterValid AndAlso Text.Length > 0 AndAlso IsValid AndAlso Focused AndAlso Me.Parent IsNot Nothing Then
            ' The arguments are forward, tab stops only, nested controls, and wrap around.
            Me.Parent.SelectNextControl(Me, True, True, True, True)
        End If
    End Sub

    ''' <summary>
    ''' The base runs first so that Validating subscribers are called. Any Cancel they set is then
    ''' replaced by this control's own result.
    ''' </summary>
    Protected Overrides Sub OnValidating(ByVal e As System.ComponentModel.CancelEventArgs)
        MyBase.OnValidating(e)

        e.Cancel = Not Validate(False)

    End Sub

End Class
