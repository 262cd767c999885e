Option Strict On
Option Explicit On

Imports System.ComponentModel

''' <summary>
''' A masked social-security-number box. Text excludes prompts and literals, so a complete entry
''' reads e.g. "123456789".
''' </summary>
Public Class txtSocialInput
    Inherits MaskedTextBox

    ''''''''''''''''''''''''''''
    'Define Variables
    ''''''''''''''''''''''''''''
    Dim m_sToolTipText As String = String.Empty
    Dim m_ToolTip As ToolTip
    Dim cErrColor As Color = Color.Red
    Dim cFontColor As Color = Color.Black

    ''''''''''''''''''''''''''''''''''''''''''''''''
    'PROPERTY: ToolTipText
    'PURPOSE: Sets/returns the text of the ToolTip shown when
    '         hovering over the box. Ensures that the ToolTip
    '         is created if it is empty, and only created once.
    ''''''''''''''''''''''''''''''''''''''''''''''''
    Public Property ToolTipText() As String
        Get
            Return m_sToolTipText
        End Get
        Set(ByVal NewVal As String)
            m_sToolTipText = NewVal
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

    ''' <summary>
    ''' Valid text is selected whole so typing replaces it. Otherwise the caret goes after the last digit so
    ''' entry can continue.
    ''' </summary>
    Private Sub txtSocialInput_Enter(ByVal sender As Object, ByVal e As EventArgs) Handles Me.GotFocus
        If Text.Length >= 1 Then
            If IsValid Then
                SelectAll()
            Else
                PutCaretAfterLastDigit()
            End If
        End If
    End Sub

    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    'PROPERTY: UnmaskedText
    'PURPOSE: Override the UnmaskedText property so that it
    '         returns the text without literals.
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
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

    Public Shadows Property UnmaskedText() As String
        Get
            ' This returns Text, which already has no literals because of the fixed
            ' TextMaskFormat. The setter recolours the box without showing a message.
            Return Text
        End Get
        Set(ByVal Value As String)
            Text = Value
            Validate(False)
        End Set
    End Property

    ''''''''''''''''''''''''''''''''''''''''''''''''''
    'PROPERTY: ErrColor
    'PURPOSE: The color that will be displayed if the text
    '         input doesn't match the mask.
    ''''''''''''''''''''''''''''''''''''''''''''''''''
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

    ''''''''''''''''''''''''''''''''''''''''''''''''
    'EVENT: Leave
    'PURPOSE: If the input text no longer matches the mask,
    '         provide visual feedback and display ToolTipText
    '         if present.
    ''''''''''''''''''''''''''''''''''''''''''''''''
    Private Sub txtSocialInput_Leave(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Leave

        ' With invalid input, Validate calls Focus, which pulls focus back into the box.
        Validate(True)

    End Sub

    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    'PROPERTY: IsValid
    'PURPOSE: Returns TRUE if the text is empty or consists of
    '         nine digits, else FALSE.
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public ReadOnly Property IsValid As Boolean
        Get
            ' Valid means empty, or exactly nine characters, e.g. "123456789".
            Dim IsOK As Boolean = (UnmaskedText = Nothing OrElse UnmaskedText.Length = 0 OrElse UnmaskedText.Length = 9)

            If IsOK Then
                ' The "#" mask element also accepts spaces and plus or minus signs, so every
                ' character is checked to be a digit.
                For Each c As Char In UnmaskedText
                    If Not Char.IsDigit(c) Then
                        IsOK = False
                        Exit For
                    End If
                Next
            End If

            Return IsOK

        End Get
    End Property

    ''' <summary>
    ''' Puts the caret after the last digit, with nothing selected.
    ''' </summary>
    Private Sub PutCaretAfterLastDigit()
        ' Text counts digits only, but SelectionStart counts display positions, which
        ' include dashes after the 3rd and 5th digits. The order of the two steps matters.
        ' For example, 5 digits become 6 and then 7, and 3 digits become 4. With the steps
        ' swapped, 4 digits would become 6 instead of 5.
        SelectionStart = Text.Length
        If SelectionStart > 4 Then
            SelectionStart += 1
        End If
        If SelectionStart > 2 Then
            SelectionStart += 1
        End If
        SelectionLength = 0
    End Sub

    ''' <summary>
    ''' Sets the error or normal colour. When showMessage is True, it also refocuses the box, places
    ''' the caret after the last digit and shows the message.
    ''' </summary>
    Private Sub Validate(ByVal showMessage As Boolean)

        If Not IsValid Then

            ForeColor = cErrColor
            If (showMessage) Then
                Focus()
                PutCaretAfterLastDigit()

                ' The message is shown only when ToolTipText is set.
                If (Not String.IsNullOrEmpty(ToolTipText)) Then
                    MessageBox.Show("You must enter a valid " & CStr(IIf(ToolTipText.Length > 0, ToolTipText, "value")) & ".", "Invalid Value Entered", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End If

            End If
        Else
            ForeColor = cFontColor
        End If

    End Sub

#Region "Hide Unnecessary Base Class Properties"
    ' Summary:
    '     Gets or sets the input mask that will be used to filter user input.
    ' Returns:
    '     A valid input mask that consists of a string of mask elements that can contain
    '     valid input and characters that display a literal within the control.
    Public Shadows Property Mask() As String
        Get
            ' The setters in this region are empty, so the mask settings made in New cannot be
            ' changed.
            Return MyBase.Mask
        End Get
        Set(ByVal Value As String)
        End Set
    End Property
    ' Summary:
    '     Gets or sets a value that determines whether literals formatting characters
    '     are included in the returned value.
    ' Returns:
    '     One of the System.Windows.Forms.MaskFormat values. The default is System.Windows.Forms.MaskFormat.ExcludePromptAndLiterals.
    Public Shadows Property TextMaskFormat() As MaskFormat
        Get
            Return MyBase.TextMaskFormat
        End Get
        Set(ByVal Value As MaskFormat)
        End Set
    End Property
    ''''''''''''''''''''''''''''''''''''''''''''''
    'Hide Mask Properties
    ''''''''''''''''''''''''''''''''''''''''''''''
    ' Summary:
    '     Gets or sets the character used to represent the absence of user input for
    '     all available mask elements in mask.
    ' Returns:
    '     The character that is used to prompt the user for input. The default is the
    '     underscore (_) character.
    Public Shadows Property PromptChar() As String
        Get
            Return MyBase.PromptChar
        End Get
        Set(ByVal Value As String)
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
    Public Shadows Property ResetOnSpace() As Boolean
        Get
            Return MyBase.ResetOnSpace
        End Get
        Set(ByVal Value As Boolean)
        End Set
    End Property
    ' Summary:
    '     Indicates whether literals in the input mask are skipped when displaying the
    '     mask and retrieving user input.
    ' Returns:
    '     false if literals are not skipped; otherwise, true. The default is false.
    Public Shadows Property SkipLiterals() As Boolean
        Get
            Return MyBase.SkipLiterals
        End Get
        Set(ByVal Value As Boolean)
        End Set
    End Property
    ' Summary:
    '     Gets or sets whether the prompt character should be treated as a valid input
    '     on the mask.
    ' Returns:
    '     true if the prompt character can be entered as a valid input by the end user;
    '     otherwise, false. The default is false.
    Public Shadows Property AllowPromptAsInput() As Boolean
        Get
            Return MyBase.AllowPromptAsInput
        End Get
        Set(ByVal Value As Boolean)
        End Set
    End Property
    ' Summary:
    '     Gets or sets a value indicating that only ASCII characters are accepted as
    '     valid input.
    ' Returns:
    '     true if only ASCII characters are accepted as valid input; otherwise, false.
    '     The default is true.
    Public Shadows Property AsciiOnly() As Boolean
        Get
            Return MyBase.AsciiOnly
        End Get
        Set(ByVal Value As Boolean)
        End Set
    End Property
    ' Summary:
    '     Gets or sets the insert key mode.
    ' Returns:
    '     One of the System.Windows.Forms.InsertKeyMode values. The default is System.Windows.Forms.InsertKeyMode.Default.
    Public Shadows Property InsertKeyMode() As InsertKeyMode
        Get
            Return MyBase.InsertKeyMode
        End Get
        Set(ByVal Value As InsertKeyMode)
        End Set
    End Property
    ' Summary:
    '     Gets or sets a value indicating that a mask is validated position by position
    '     per keypress.
    ' Returns:
    '     true to test each mask position per keypress; otherwise, false. The default
    '     is false.
    Public Shadows Property RejectInputOnFirstFailure() As Boolean
        Get
            Return MyBase.RejectInputOnFirstFailure
        End Get
        Set(ByVal Value As Boolean)
        End Set
    End Property
    ' Summary:
    '     Gets or sets whether to clear the existing value in the text box when the
    '     first prompt character is entered.
    ' Returns:
    '     true to clear the existing value in the editing area that displays as prompt
    '     characters when the insertion point is placed in the text box; otherwise,
    '     false. The default is false.
    Public Shadows Property ResetOnPrompt() As Boolean
        Get
            Return MyBase.ResetOnPrompt
        End Get
        Set(ByVal Value As Boolean)
        End Set
    End Property
#End Region

    Public Sub New()
        'Insures that the mask will be '###-##-####'. Use this control simply as a drop-in replacement.
        MyBase.TextMaskFormat = MaskFormat.ExcludePromptAndLiterals
        MyBase.Mask = "###-##-####"
        MyBase.PromptChar = "_"c
        MyBase.ResetOnSpace = False
        ' SkipLiterals lets typing step over the dashes.
        MyBase.SkipLiterals = True
        MyBase.AllowPromptAsInput = False
        MyBase.AsciiOnly = True
        MyBase.InsertKeyMode = Windows.Forms.InsertKeyMode.Insert
        ' Inserted or pasted text is rejected from its first invalid character onwards.
        MyBase.RejectInputOnFirstFailure = True
        MyBase.ResetOnPrompt = False
    End Sub
End Class
