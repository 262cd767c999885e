Imports System.Drawing
Imports System.Drawing.Design
Imports System.Data
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports System.Windows.Forms.Design

''' <summary>
''' A DateTimePicker where an unchecked check box means "no date". In that state Value returns
''' DBNull and the field is blanked by a one-space custom format. The real formats are kept in
''' m_customFormat and m_format and put back when the box is checked.
''' </summary>
<System.Drawing.ToolboxBitmap(GetType(System.Windows.Forms.DateTimePicker)), _
System.ComponentModel.DefaultProperty("Value"), _
System.ComponentModel.DefaultEvent("ValueChanged"), _
System.ComponentModel.ToolboxItemFilter("System.Windows.Forms")> _
Public Class FlatDateTimePicker

#Region " API "

    Public Const WM_ERASEBKGND As Int32 = 20
    Public Const WM_PAINT As Int32 = 15
    Public Const WM_NC_PAINT As Int32 = &H85
    Public Const WM_PRINTCLIENT As Int32 = &H318
    Public Const WM_CHAR = &H102
    Public Const WM_LBUTTONDOWN = &H201

    Private Shared DropDownButtonWidth As Int32 = 17

    Public Declare Function SendMessage Lib "user32.dll" Alias "SendMessageA" (ByVal hwnd As IntPtr, ByVal wMsg As Int32, ByVal wParam As Int32, ByVal lParam As Int32) As Int32
    Declare Function GetWindowDC Lib "user32" (ByVal hWnd As IntPtr) As IntPtr
    Declare Function ReleaseDC Lib "user32" (ByVal hWnd As IntPtr, ByVal hDC As IntPtr) As Integer

#End Region

#Region " Fields "

    Private m_showingOrHidingText As Boolean
    Private m_checkedChangedHandlers As New System.Collections.ArrayList
    Private m_checkedChanged As EventHandler
    Private m_customFormatChanged As EventHandler
    Private m_customFormat As String
    Private m_format As DateTimePickerFormat
    Private m_showCheckBox As Boolean = True

#End Region

#Region " Constructors "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent call

        m_customFormat = MyBase.CustomFormat
        ' The formats are captured before anything blanks the display, so they can be restored
        ' later.
        m_format = MyBase.Format
        ' Unchecks the box only when ShowCheckBox is already on. Otherwise it just raises
        ' ValueChanged.
        Value = DBNull.Value

        Me.SetStyle(ControlStyles.DoubleBuffer, True)

    End Sub

    Shared Sub New()
        ' Measured once per process. The 17 above is used only until this runs, and the 2 extra
        ' pixels are added to the measured button width.
        ' Mono has no user32 combo-box info to measure; the 17 above stays there.
        If Type.GetType("Mono.Runtime") IsNot Nothing Then Return
        DropDownButtonWidth = ComboInfoHelper.GetComboDropDownWidth() + 2
    End Sub

#End Region

#Region " Events "

    ''' <summary>
    ''' Occurs when the value of the Checked property changes.
    ''' </summary>
    Public Event CheckedChanged As EventHandler

    ''' <summary>
    ''' Occurs when the CustomFormat property value changes.
    ''' </summary>
    Public Event CustomFormatChanged As EventHandler

#End Region

#Region " Properties "

    ''' <summary>
    ''' Gets or sets a value indicating whether a check box is displayed in the DateTimePicker control.
    ''' </summary>
    ''' <returns>true if a check box is displayed in the control; otherwise, false. The default is false.</returns>
    Public Shadows Property ShowCheckBox() As Boolean
        Get
            Return MyBase.ShowCheckBox
        End Get
        Set(ByVal Value As Boolean)
            MyBase.ShowCheckBox = Value
        End Set
    End Property

    ''' <summary>
    ''' Gets a value indicating whether a date/time value is actually selected and can be read from the <see cref="Value"/> or <see cref="Text"/> properties.
    ''' </summary>
    <System.ComponentModel.Bindable(True), _
    System.ComponentModel.Category("Behavior"), _
    System.ComponentModel.DefaultValue(True), _
    System.ComponentModel.Description("Determines if the check box is checked, indicating that the user has selected a value.") _
    > Public Shadows Property Checked() As Boolean
        Get
            ' Without a check box the control always counts as holding a value.
            If ShowCheckBox Then
                Return MyBase.Checked
            Else
                Return True
            End If
        End Get
        Set(ByVal Value As Boolean)
            ' Ignored while no check box is shown. The display is switched before CheckedChanged
            ' is raised, and ValueChanged comes last so bindings read the new state.
            If ShowCheckBox = True AndAlso Value <> Checked Then
                SetCheckBoxState(Value)
                OnCheckedChanged()
                KlugeFocusBug()
                OnValueChanged()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the custom format string representing the date and/or time displayed.
    ''' </summary>
    <System.ComponentModel.Category("Behavior"), _
    System.ComponentModel.DefaultValue(""), _
    System.ComponentModel.Description("The custom format string used to format the date and/or time displayed."), _
    System.ComponentModel.RefreshProperties(RefreshProperties.Repaint) _
    > Public Shadows Property CustomFormat() As String
        Get
            Return m_customFormat
        End Get
        Set(ByVal Value As String)
            If Value <> m_customFormat Then
                ' While unchecked the base keeps the blank format. The new format is only stored
                ' here and applied by SetCheckBoxState when the box is checked.
                If Checked Then
                    MyBase.CustomFormat = Value
                End If
                m_customFormat = Value
                OnCustomFormatChanged()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the date/time format used for the date/time displayed.
    ''' </summary>
    <System.ComponentModel.Category("Appearance"), _
    System.ComponentModel.DefaultValue(DateTimePickerFormat.Long), _
    System.ComponentModel.Description("Determines whether the date and/or time is displayed using standard or custom formatting."), _
    System.ComponentModel.RefreshProperties(RefreshProperties.Repaint) _
    > Public Shadows Property Format() As DateTimePickerFormat
        Get
            Return m_format
        End Get
        Set(ByVal Value As DateTimePickerFormat)
            If Value <> m_format Then
                If Checked Or ShowCheckBox = False Then
                    MyBase.Format = Value
                End If
                m_format = Value
                ' When the base format was set above, the base raises FormatChanged itself. When
                ' the value was only stored, the event is raised here.
                If Checked = False And ShowCheckBox = True Then OnFormatChanged()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the text associated with this control.
    ''' </summary>
    ''' <value>The text associated with this control. If null is specified, an <see cref="System.ArgumentNullException"/> is thrown.</value>
    ''' <exception cref="System.ArgumentNullException">if null is specified.</exception>
    ''' <remarks>If you specify empty string, then the <see cref="Checked"/> property will become false by force.
    ''' If the control has a check box and it is not checked, then an empty string is returned.</remarks>
    <System.ComponentModel.Browsable(False), _
    System.ComponentModel.DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
    System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced) _
    > Public Overrides Property Text() As String
        Get
            ' An unchecked box reads as empty text, matching the blank display.
            If Checked Or ShowCheckBox = False Then Return MyBase.Text
            Return String.Empty
        End Get
        Set(ByVal Value As String)
            ' throws an argument null exception if assigning null to ensure
            ' that code attemping to assign null to value does not
            ' proceed thinking it worked. Text is handled by the Data Binding
            ' code assigning null will cause it to think the assingment was succesfully
            ' completed, when it in fact did not.

            If Value Is Nothing Then
                Throw New ArgumentNullException(Nothing, "Argument cannot be null.")
            End If

            ' no need to process if there is no change in value
            If Value <> Text Then

                ' Value = "" could mean that user is trying to set or delete value
                If Value = String.Empty Then
                    ' An empty string means "no date". TextChanged is raised before unchecking,
                    ' which clears the value.
                    OnTextChanged()
                    Checked = False
                Else
                    MyBase.Text = Value
                End If

            End If

        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the <see cref="DateTime"/> value of the control as a <see cref="DateTime"/>.
    ''' </summary>
    ''' <remarks>
    ''' If no date/time is set, then you can assign a <see cref="DateTime.MinValue"/> or Nothing. This will automatically assign a <see cref="DBNull"/> value on the underlying object.
    ''' If a date/time is set, then the date will be returned; otherwise <see cref="DateTime.MinValue"/> is returned.
    ''' </remarks>
    Public Overloads Property DataBoundValue() As DateTime
        Get
            If Not System.Convert.IsDBNull(Value) AndAlso Value <> Nothing Then
                Return System.Convert.ToDateTime(Value)
            Else
                Return DateTime.MinValue
            End If
        End Get
        Set(ByVal value As DateTime)
            ' DateTime.MinValue stands for "no date" in both directions of DateTime binding.
            If value = DateTime.MinValue OrElse value = Nothing Then
                Me.Value = DBNull.Value
            Else
                Me.Value = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the date/time value assigned to the control.
    ''' </summary>
    ''' <remarks>
    ''' If the control shows a check box and <see cref="Checked"/> is false, then this property returns <see cref="DBNull.Value"/>.
    ''' If the value passed is <see cref="DBNull.Value"/> or null, then it sets the Checked property to false.
    ''' If the value passed is out of the range of the MinDate and MaxDate values,
    ''' then the control will follow the same process as if it was null.
    ''' </remarks>
    ''' <exception cref="System.ArgumentException">if the assigned value is not of type <see cref="DateTime"/> and not <see cref="DBNull.Value"/> or null</exception>
    <System.ComponentModel.Bindable(True), _
    System.ComponentModel.Category("Behavior"), _
    System.ComponentModel.Description("The date and/or time value (also can be DBNull)."), _
    System.ComponentModel.RefreshProperties(RefreshProperties.All) _
    > Public Shadows Property Value() As Object
        Get
            If Checked Or ShowCheckBox = False Then ' Checkbox = false then value is not bound to data - return DBNull.value
                Return MyBase.Value
            Else
                Return DBNull.Value
            End If
        End Get

        Set(ByVal newValue As Object)

            ' ignore set value calls with the same value
            If Me.Value.Equals(newValue) Then Exit Property

            ' Nothing and DBNull both clear the value. Without a check box nothing can be cleared,
            ' so the base value stays and only ValueChanged is raised.
            If Convert.IsDBNull(newValue) OrElse newValue = Nothing Then

                If ShowCheckBox Then
                    Checked = False
                End If

                'tell the system that the value has changed so binding is updated
                OnValueChanged()
                Exit Property

            ElseIf TypeOf (newValue) Is DateTime Then ' attempting to assign a date and time

                ' out of range values are not allowed - if out of range act as if null was passed
                If newValue < MinDate Or newValue > MaxDate Then
                    If ShowCheckBox Then
                        Checked = False
                    End If
                    OnValueChanged()
                    Exit Property
                Else

                    ' Assign value to control - checked property is set to true automatically when date/time selected
                    Try

                        Dim checkboxNotPreviouslyChecked As Boolean
                        ' Taken before the assignment, so the format restore and CheckedChanged
                        ' below run whenever the box was unchecked, even if Checked already reads
                        ' True afterwards.
                        checkboxNotPreviouslyChecked = Not Checked And ShowCheckBox

                        MyBase.Value = CDate(newValue)

                        'this actually sets the checked state
                        If ShowCheckBox Then Checked = True

                        If checkboxNotPreviouslyChecked Then
                            SetCheckBoxState(True)
                            OnCheckedChanged()
                            KlugeFocusBug()
                        End If

                        Exit Property

                    Catch ex As Exception
                        Throw ex
                    End Try

                End If
            Else ' When letting the value be some other value, it is explicitly specified that it takes a datetime - to prevent errors
                ' Any other type is rejected, so a wrong binding type fails instead of being
                ' dropped silently.
                Throw New ArgumentException("Argument must be a DateTime or DBNull.Value.")
            End If

        End Set
    End Property

#End Region

#Region " Functions "

    Private Function GetCheckBoxExtent() As Integer

        ' The check box hit area is taken as the font height of "X" in pixels, measured from the
        ' left edge.
        Using g As Graphics = Me.CreateGraphics
            Return Convert.ToInt32(g.MeasureString("X", Me.Font).Height)
        End Using

    End Function

    <Security.Permissions.UIPermission(Security.Permissions.SecurityAction.Demand)> _
    Private Sub KlugeFocusBug()
        Dim form As System.Windows.Forms.Control
        Dim activeControl As System.Windows.Forms.Control

        If Not Me.Focused Then
            form = Me.Parent
            ' Walks up to the nearest ContainerControl, because ActiveControl is tracked there.
            While form IsNot Nothing AndAlso TypeOf form IsNot ContainerControl
                form = form.Parent
            End While
            If form IsNot Nothing AndAlso TypeOf form Is ContainerControl Then
                activeControl = CType(form, ContainerControl).ActiveControl
                Me.Focus()
                If activeControl IsNot Nothing Then activeControl.Focus()
            End If
        End If
    End Sub

    Protected Overloads Sub OnCheckedChanged(ByVal e As EventArgs)

        If e Is Nothing Then Throw New ArgumentNullException("e", "Argument e cannot be null.")

        ' The keystroke is queued only while this control has focus, so it reaches this control.
        If Me.Focused AndAlso ShowCheckBox AndAlso Checked Then
            System.Windows.Forms.SendKeys.Send("{RIGHT}")
        End If

        RaiseEvent CheckedChanged(Me, e)

    End Sub

    Private Overloads Sub OnCheckedChanged()
        OnCheckedChanged(EventArgs.Empty)
    End Sub

    Protected Overloads Sub OnCustomFormatChanged(ByVal e As EventArgs)

        If e Is Nothing Then Throw New ArgumentNullException("e", "Argument e cannot be null.")

        RaiseEvent CustomFormatChanged(Me, e)

    End Sub

    Private Overloads Sub OnCustomFormatChanged()
        OnCustomFormatChanged(EventArgs.Empty)
    End Sub

    Protected Overrides Sub OnFormatChanged(ByVal e As EventArgs)
        ' Suppresses FormatChanged while SetCheckBoxState swaps formats internally, so subscribers
        ' see only real format changes.
        If Not Me.m_showingOrHidingText Then
            MyBase.OnFormatChanged(e)
        End If
    End Sub

    Private Overloads Sub OnFormatChanged()
        OnFormatChanged(EventArgs.Empty)
    End Sub

    Protected Overrides Sub OnKeyDown(ByVal e As KeyEventArgs)
        ' Opening the drop-down with F4 or Alt+Down checks the box first, so the chosen date is
        ' not hidden by the blank format.
        If (e.KeyCode = Keys.F4 AndAlso Not e.Alt) OrElse (e.KeyCode = Keys.Down AndAlso e.Alt) Then
            Me.Checked = True
        End If
        MyBase.OnKeyDown(e)
    End Sub

    Private Overloads Sub OnTextChanged()
        OnTextChanged(EventArgs.Empty)
    End Sub

    Private Overloads Sub OnValueChanged()
        OnValueChanged(EventArgs.Empty)
    End Sub

    Private Sub SetCheckBoxState(ByVal value As Boolean)

        Try

            ' The base state is set first, because the branch below reads Checked. Checked follows
            ' MyBase.Checked only while ShowCheckBox is on and otherwise reads True.
            MyBase.Checked = value
            SyncLock Me

                If Me.Checked Then
                    Me.m_showingOrHidingText = True
                    MyBase.CustomFormat = Me.m_customFormat
                    MyBase.Format = Me.m_format
                    Me.m_showingOrHidingText = False
                Else
                    Me.m_showingOrHidingText = True
                    ' The one-space custom format makes the field render blank.
                    MyBase.CustomFormat = " "
                    MyBase.Format = DateTimePickerFormat.Custom
                    Me.m_showingOrHidingText = False
                End If

            End SyncLock

        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    Private Sub Parent_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs)
        ' The handler removes itself, so the focus round trip runs once on the first parent paint
        ' after each parent change.
        RemoveHandler CType(sender, Control).Paint, AddressOf Parent_Paint
        KlugeFocusBug()
    End Sub

    Private Sub Me_ParentChanged(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.ParentChanged
        If Me.Parent IsNot Nothing Then
            AddHandler Parent.Paint, AddressOf Parent_Paint
        End If
    End Sub

#End Region

#Region " Overrides "

    ''' <summary>
    ''' Invalidates after the base handler so the blank or real display is repainted.
    ''' </summary>
    Protected Overloads Overrides Sub OnValueChanged(ByVal eventargs As System.EventArgs)

        ' everything in control depends on the value of checked box - which is accessed via the value property
        MyBase.OnValueChanged(eventargs)

        'Snubs the update illusion
        Me.Invalidate()

    End Sub

    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)

        ' Mono has no user32 window DC to draw the flat look on, so it paints the picker itself.
        If (m.Msg = WM_NC_PAINT OrElse m.Msg = WM_PAINT) AndAlso Type.GetType("Mono.Runtime") IsNot Nothing Then MyBase.WndProc(m) : Return
        Dim hDC As IntPtr = IntPtr.Zero, gr As Graphics = Nothing
        Select Case m.Msg
            ' The border is drawn here on the window DC and the base is not called, so the default
            ' border is not drawn.
            Case WM_NC_PAINT 'To draw a nice border
                hDC = GetWindowDC(Handle)
                gr = Graphics.FromHdc(hDC)

                SendMessage(Handle, WM_ERASEBKGND, hDC.ToInt32, 0)

                SendPrintClientMsg()
                PaintFlatControlBorder(Me, gr)

                m.Result = CType(1, IntPtr)

                ReleaseDC(m.HWnd, hDC)
                gr.Dispose()

            Case WM_PAINT 'To draw a flat drop down button
                ' The base paints first and is then drawn over. The 2-pixel rectangle in the back
                ' colour covers the inner edge, then the flat button and border are drawn.
                MyBase.WndProc(m)

                hDC = GetWindowDC(Handle)
                gr = Graphics.FromHdc(hDC)

                Dim brushColor As Color = BackColor

                If Not Enabled Then brushColor = SystemColors.Control

                Dim pen As New Pen(brushColor, 2)

                gr.DrawRectangle(pen, New Rectangle(2, 2, Width - 3, Height - 3))
                pen.Dispose()

                PaintFlatDropDown(Me, gr)
                PaintFlatControlBorder(Me, gr)

                ReleaseDC(m.HWnd, hDC)
                gr.Dispose()

            Case WM_CHAR
                Dim i As Int32 = m.WParam.ToInt32
                Dim c As Char = Convert.ToChar(i)
                ' Space toggles the box instead of reaching the base, but KeyPress is still raised.
                If i = Convert.ToInt32(Keys.Space) Then
                    'Handle the space bar by toggling
                    OnKeyPress(New System.Windows.Forms.KeyPressEventArgs(c))
                    Checked = Not Checked
                Else
                    MyBase.WndProc(m)
                End If
            Case WM_LBUTTONDOWN
                ' The low word of LParam is x and the high word is y. Shifting left then right by
                ' 16 sign-extends x, for example &H0014000A gives x = 10 and y = 20.
                Dim x As Int32 = m.LParam.ToInt32 << 16 >> 16
                Dim y As Int32 = m.LParam.ToInt32 >> 16
                ' A click inside the check box extent toggles it. Elsewhere an unchecked box has
                ' its real format restored before the base handles the click, and CheckedChanged
                ' is raised after.
                If ShowCheckBox AndAlso x <= GetCheckBoxExtent() Then
                    OnMouseDown(New System.Windows.Forms.MouseEventArgs( _
                        Windows.Forms.MouseButtons.Left, 1, x, y, 0))
                    Checked = Not Checked 'OnMouseUp will get called
                    Focus()
                Else
                    Dim check As Boolean = Not Checked
                    If check Then SetCheckBoxState(True)
                    MyBase.WndProc(m)
                    If check Then OnCheckedChanged()
                End If

            Case Else
                MyBase.WndProc(m)
        End Select

    End Sub

    Private Sub SendPrintClientMsg()
        Dim gr As Graphics = Me.CreateGraphics
        Dim hDC As IntPtr = gr.GetHdc

        SendMessage(Me.Handle, WM_PRINTCLIENT, hDC.ToInt32, 0)

        gr.ReleaseHdc(hDC)
        gr.Dispose()
    End Sub

#End Region

#Region " Graphics "

    Private Sub PaintFlatControlBorder(ByVal ctrl As Control, ByVal g As Graphics)
        Dim rc As Rectangle = New Rectangle(0, 0, ctrl.Width, ctrl.Height)

        ' The border is black only while the control is focused and enabled.
        If ctrl.Focused AndAlso ctrl.Enabled Then
            ControlPaint.DrawBorder(g, rc, Color.Black, ButtonBorderStyle.Solid)
        Else
            ControlPaint.DrawBorder(g, rc, SystemColors.ControlDark, ButtonBorderStyle.Solid)
        End If

    End Sub

    Public Shared Sub PaintFlatDropDown(ByVal ctrl As Control, ByVal g As Graphics)
        ' The button sits at the right edge, full height, using the measured width.
        Dim combo_rect As New Rectangle(ctrl.Width - DropDownButtonWidth, 0, DropDownButtonWidth, ctrl.Height)
        ControlPaint.DrawComboButton(g, combo_rect, ButtonState.Flat)
    End Sub

#End Region

#Region " Gotfocus/LostFocus "

    ''' <summary>
    ''' Repaints so the border colour follows the focus state.
    ''' </summary>
    Protected Overrides Sub OnLostFocus(ByVal e As System.EventArgs)
        MyBase.OnLostFocus(e)
        Me.Invalidate()
    End Sub

    Protected Overrides Sub OnGotFocus(ByVal e As System.EventArgs)
        MyBase.OnGotFocus(e)
        Me.Invalidate()
    End Sub

    Protected Overrides Sub OnResize(ByVal e As System.EventArgs)
        MyBase.OnResize(e)
        Me.Invalidate()
    End Sub

#End Region

    ''' <summary>
    ''' Used to find the width of the drop down button on the combo box
    ''' </summary>
    Friend Class ComboInfoHelper

        Private Structure RECT

            Public Left As Integer
            Public Top As Integer
            Public Right As Integer
            Public Bottom As Integer

        End Structure

        Private Structure ComboBoxInfo
            Public cbSize As Integer
            Public rcItem As RECT
            Public rcButton As RECT
            Public stateButton As IntPtr
            Public hwndCombo As IntPtr
            Public hwndEdit As IntPtr
            Public hwndList As IntPtr
        End Structure

        Private Declare Function GetComboBoxInfo Lib "user32" (ByVal hwndCombo As IntPtr, ByRef info As ComboBoxInfo) As Boolean

        Public Shared Function GetComboDropDownWidth() As Int32
            ' A temporary combo box is created only so it has a handle to query, and it is
            ' disposed right after.
            Dim combo As New System.Windows.Forms.ComboBox
            Dim ret As Int32 = GetComboDropDownWidth(combo.Handle)
            combo.Dispose()

            Return ret

        End Function

        Public Shared Function GetComboDropDownWidth(ByVal handle As IntPtr) As Int32

            Dim info As ComboBoxInfo
            info.cbSize = Marshal.SizeOf(info)

            GetComboBoxInfo(handle, info)

            ' The button width in pixels is right minus left.
            Return (info.rcButton.Right - info.rcButton.Left)

        End Function

    End Class

End Class
