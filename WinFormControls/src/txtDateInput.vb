Option Explicit On

Imports System.ComponentModel

''' <summary>
''' A masked date box. Date holds Date.MinValue while the box is empty, and DateChanged is raised
''' whenever the held date is replaced or cleared.
''' </summary>
<DefaultBindingProperty("Date"), Bindable(True)> _
Public Class txtDateInput
    Inherits MaskedTextBox

    Private m_Date As Date = Nothing
    Private m_sToolTipText As String = "date"
    Private m_ToolTip As ToolTip
    Private m_cErrColor As Color = Color.Red
    Private m_cFontColor As Color = Color.Black
    Private m_AllowFutureDate As Boolean = False
    ' Set once TypeValidationCompleted has been handled for the current validation.
    Private m_bTypeValidated As Boolean = False

    Public Event DateChanged As EventHandler

    ' Summary:
    '     Gets or sets a date from the user.
    ' Returns:
    '     The date of the control.
    <Browsable(True), Bindable(True)> _
    <Description("The actual date value.")> _
    Public Property [Date]() As DateTime
        Get
            Return m_Date
        End Get
        Set(ByVal value As DateTime)
            ' Assigning the same date does nothing and raises no event.
            If (m_Date <> value) Then
                ' m_Date is stored before Text is set. Clearing Text re-enters this setter from
                ' TextChanged, and the equality check then stops the nested call.
                m_Date = value
                If (value <> Date.MinValue) Then
                    Text = value.ToString("MM/dd/yyyy")
                Else
                    Text = ""
                End If
                RaiseEvent DateChanged(Me, EventArgs.Empty)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Whether or not to allow a date that is in the future to be entered.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Description("Whether or not to allow a date that is in the future to be entered."), Category("Behavior")> _
    Public Property AllowFutureDate As Boolean
        Get
            Return m_AllowFutureDate
        End Get
        Set(ByVal value As Boolean)
            m_AllowFutureDate = value
        End Set
    End Property

    <Description("The text of the ToolTip shown when hovering over the box. Also the text used to describe the value in an error MessageBox.")> _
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

    ' Summary:
    '     Gets the text with the literals stripped off.
    ' Returns:
    '     The text within the masked text box with all inserted literals removed.
    Private ReadOnly Property UnmaskedText() As String
        Get
            ' Example: "03/15/2020" gives "03152020". The result is empty when no digits have been
            ' entered, and the handlers below treat that as a cleared date.
            Return Text.Replace("/", "").Replace(" ", "").Trim()
        End Get
    End Property

    ''' <summary>
    ''' The ForeColor when an invalid value is entered.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Description("The ForeColor when an invalid value is entered."), Category("Appearance")> _
    Public Property ErrColor As Color
        Get
            Return m_cErrColor
        End Get
        Set(ByVal value As Color)
            m_cErrColor = value
        End Set
    End Property

    ' Summary:
    '     Occurs when the collection of System.Windows.Forms.Binding objects for this
    '     System.Windows.Forms.ControlBindingsCollection changes.
    ' Parameters:
    '   sender:
    '     The source of the event.
    '
    '   e:
    '     An System.ComponentModel.CollectionChangeEventArgs that contains the event
    '     data.
    Private Sub DataBindings_CollectionChanged(ByVal sender As Object, ByVal e As System.ComponentModel.CollectionChangeEventArgs)
        If (TypeOf (e.Element) Is Binding) Then
            Select Case e.Action
                Case CollectionChangeAction.Add
                Case Else

            End Select
        End If
    End Sub

    ''' <summary>
    ''' If digits are present, everything is selected so typing replaces them. Otherwise the caret
    ''' goes to the first position.
    ''' </summary>
    Private Sub txtDateInput_Focus(ByVal sender As Object, ByVal e As EventArgs) Handles Me.GotFocus
        If UnmaskedText.Length > 0 Then
            SelectAll()
        Else
            SelectionStart = 0
        End If
    End Sub

    Private Sub txtDateInput_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        ' "/" or "-" moves the caret one position right with a simulated key press.
        If CStr(e.KeyChar) = "/" Or CStr(e.KeyChar) = "-" Then
            SendKeys.Send("{RIGHT}")
        ElseIf UnmaskedText = Nothing Then
            m_Date = Date.MinValue
            RaiseEvent DateChanged(Me, EventArgs.Empty)
        End If
    End Sub

    Private Sub txtDateInput_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
        ' KeyUp sees the text after the edit, so deleting the last digit clears the date here.
        ' DateChanged is raised on every key release while the box is empty, even when the date
        ' was already cleared.
        If UnmaskedText = Nothing Then
            m_Date = Date.MinValue
            RaiseEvent DateChanged(Me, EventArgs.Empty)
        End If
    End Sub

    Private Sub txtDateInput_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.TextChanged
        ' Clearing Text from code goes through the Date setter, which raises DateChanged only if a
        ' date was held.
        If Text = String.Empty Then
            [Date] = Date.MinValue
        End If
    End Sub

    ''' <summary>
    ''' The base raises TypeValidationCompleted before Validating when the box is left; where it
    ''' raises none (Mono's MaskedTextBox), the typed text is parsed here as the base would parse it
    ''' and handed to the same handler, whose Cancel keeps the focus in the box.
    ''' </summary>
    Private Sub txtDateInput_Validating(ByVal sender As Object, ByVal e As CancelEventArgs) Handles Me.Validating
        If m_bTypeValidated Then
            m_bTypeValidated = False
            Return
        End If
        Dim parsed As Date = Date.MinValue
        Dim isValidInput As Boolean = MaskCompleted AndAlso Date.TryParse(Text, parsed)
        Dim args As New TypeValidationEventArgs(ValidatingType, isValidInput, If(isValidInput, CObj(parsed), Nothing), Nothing)
        txtDateInput_TypeValidationCompleted(Me, args)
        m_bTypeValidated = False
        e.Cancel = args.Cancel
    End Sub

    Private Sub txtDateInput_TypeValidationCompleted(ByVal sender As Object, ByVal e As System.Windows.Forms.TypeValidationEventArgs) Handles Me.TypeValidationCompleted
        m_bTypeValidated = True
        Dim bValid As Boolean = False
        Dim dtCurrentDay As Date = Date.MinValue
        ' The time part is dropped so the comparison below is by calendar day only.
        If m_Date <> Date.MinValue Then
            dtCurrentDay = New Date(m_Date.Year, m_Date.Month, m_Date.Day)
        End If
        ' A Nothing ReturnValue converts to Date.MinValue through CType.
        If (dtCurrentDay = Date.MinValue OrElse dtCurrentDay <> e.ReturnValue) Then
            m_Date = CType(e.ReturnValue, Date)
            RaiseEvent DateChanged(Me, EventArgs.Empty)
        End If
        If (e.IsValidInput) Then

            bValid = dateWithinValidRange(m_Date)

            ' Two-digit year handling. If the parsed year is in the future, or otherwise fails the
            ' range check, 100 years are taken off, e.g. 2025 becomes 1925. This relies on Text
            ' keeping its "/" literals (IncludeLiterals). bValid is set to True without running
            ' the range check again.
            If AllowFutureDate = False And bValid = False Then
                Dim iLastSlash As Integer = Text.LastIndexOf("/")
                If iLastSlash > -1 Then
                    Dim sYear As String = Text.Substring(iLastSlash + 1)
                    If sYear <> Nothing AndAlso sYear.Trim().Length = 2 Then
                        m_Date = New Date(m_Date.Year - 100, m_Date.Month, m_Date.Day)
                        bValid = True
                        RaiseEvent DateChanged(Me, EventArgs.Empty)
                    End If
                End If
            End If

        ElseIf (UnmaskedText.Length > 0) Then

            ' This path is for text that does not fill the mask. The displayed text is parsed with
            ' the current culture and still has to pass the range check.
            Dim dtTest As DateTime = Date.MinValue
            bValid = Date.TryParse(Text, dtTest) AndAlso dateWithinValidRange(dtTest)
            If bValid Then
                m_Date = dtTest
                RaiseEvent DateChanged(Me, EventArgs.Empty)
            End If
        Else
            ' An empty box counts as valid, and the date stays Date.MinValue.
            bValid = True
        End If

        ' Setting e.Cancel keeps focus in the box until the date is corrected or cleared.
        If bValid = False Then
            MessageBox.Show("Please enter a valid " & ToolTipText & ".", "Date Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            e.Cancel = True
            MyBase.ForeColor = ErrColor
        Else
            ' ForeColor here is the overridden property holding the configured colour.
            ' MyBase.ForeColor is the colour actually painted, so this undoes the error colour.
            MyBase.ForeColor = ForeColor
            ' Reformats to MM/dd/yyyy, so a two-digit year is shown with four digits.
            If (m_Date <> Date.MinValue) Then MyBase.Text = m_Date.ToString("MM/dd/yyyy")
        End If
    End Sub

#Region "Hide Unnecessary Base Class Properties"

    ' Summary:
    '     Gets or sets the input mask that will be used to filter user input.
    ' Returns:
    '     A valid input mask that consists of a string of mask elements that can contain
    '     valid input and characters that display a literal within the control.
    <DefaultValue("99/99/9999"), Browsable(False)> Public Overloads Property Mask() As String
        Get
            ' The setters in this region are empty, so the mask settings made in New cannot be
            ' changed from the designer or from code.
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
    <DefaultValue(2), Browsable(False)> Public Overloads Property TextMaskFormat() As MaskFormat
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
    <DefaultValue("_"), Browsable(False)> Public Overloads Property PromptChar() As String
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
    <DefaultValue(False), Browsable(False)> _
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
    <DefaultValue(False), Browsable(False)> _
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
    <DefaultValue(False), Browsable(False)> _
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
    <DefaultValue(True), Browsable(False)> _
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
    <DefaultValue(1), Browsable(False)> _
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
    <DefaultValue(False), Browsable(False)> _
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
    <DefaultValue(False), Browsable(False)> _
    Public Overloads Property ResetOnPrompt() As Boolean
        Get
            Return MyBase.ResetOnPrompt
        End Get
        Set(ByVal value As Boolean)
        End Set
    End Property

    ' Summary:
    '     Gets or sets the type (class) for which to perform validation.
    ' Returns:
    '     A System.Type for a class to parse the string from the text input to setting
    '     the Text property. For example, typeof(System.Int32). The default is System.String.
    <DefaultValue(GetType(Date)), Browsable(False)> _
    Public Overloads Property ValidatingType() As Type
        Get
            Return MyBase.ValidatingType
        End Get
        Set(ByVal value As Type)
        End Set
    End Property
#End Region

    ''' <summary>
    ''' This stores the colour without applying it to the base control. The painted colour changes
    ''' only in TypeValidationCompleted.
    ''' </summary>
    Public Overrides Property ForeColor() As Color
        Get
            Return m_cFontColor
        End Get
        Set(ByVal value As Color)
            m_cFontColor = value
        End Set
    End Property

    ''' <summary>
    ''' Valid dates are strictly after 1/1/1900 and, unless future dates are allowed, before now.
    ''' Date.MinValue is never valid. For example, 1/1/1900 is rejected and 1/2/1900 is accepted. A
    ''' parsed date of today has a midnight time, so it passes.
    ''' </summary>
    Private Function dateWithinValidRange(ByVal d As Date) As Boolean
        Return (d <> Date.MinValue AndAlso (d < Date.Now Or AllowFutureDate) And d > #1/1/1900#)
    End Function

    ''' <summary>
    ''' IncludeLiterals keeps the slashes in Text that UnmaskedText strips and the two-digit-year
    ''' check looks for. ValidatingType makes the base parse the text and raise
    ''' TypeValidationCompleted.
    ''' </summary>
    Public Sub New()
        AddHandler DataBindings.CollectionChanged, AddressOf DataBindings_CollectionChanged
        MyBase.TextMaskFormat = MaskFormat.IncludeLiterals
        MyBase.Mask = "99/99/9999"
        MyBase.PromptChar = "_"c
        MyBase.ResetOnSpace = False
        MyBase.SkipLiterals = False
        MyBase.AllowPromptAsInput = False
        MyBase.AsciiOnly = True
        MyBase.InsertKeyMode = Windows.Forms.InsertKeyMode.Insert
        MyBase.RejectInputOnFirstFailure = False
        MyBase.ResetOnPrompt = False
        MyBase.ValidatingType = GetType(DateTime)
    End Sub

End Class
