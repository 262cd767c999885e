' A DateTimePicker that can hold no date. Value is a nullable DateTime, and while the check box is
' shown and unchecked the control reports Nothing and blanks its display by switching the base
' format to a one-space custom format. The shadowed Format and CustomFormat keep the caller's
' choice in private fields and push it into the base only while a date is shown. SetCheckBoxState
' applies or hides that choice, and the Checked, Value, key and mouse paths all go through it
' before raising CheckedChanged and ValueChanged. WndProc intercepts paint messages to draw a flat
' border and drop-down button on the window DC, and turns spacebar presses and left clicks on the
' check box into toggles, using a combo-button width measured once per process by the nested
' helper.
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Drawing
Imports System.Runtime.InteropServices
Imports System.Security.Permissions
Imports System.Windows.Forms

<ToolboxBitmap(GetType(DateTimePicker)), ToolboxItemFilter("System.Windows.Forms"), DefaultProperty("Value"), DefaultEvent("ValueChanged")>
Partial Public Class NullableDateTimePicker
    Inherits DateTimePicker

#Region "Windows API calls" ' give access to backcolor

    ''' <summary>
    ''' WndProc intercepts the two paint messages to draw the flat look, and sends WM_ERASEBKGND and
    ''' WM_PRINTCLIENT to the control's own handle during non-client painting.
    ''' </summary>
    Public Const WM_ERASEBKGND As Integer = &H14

    Public Const WM_PAINT As Integer = &HF

    Public Const WM_NC_PAINT As Integer = &H85

    'These messages are defined in the winuser.h include file
    ' available from from Microsoft

    Public Const WM_PRINTCLIENT As Integer = &H318

    ''' <summary>
    ''' The wParam of this message carries the character code, which WndProc compares with
    ''' Keys.Space (32) to toggle the check box.
    ''' </summary>
    Public Const WM_CHAR As Integer = 258 ' character entered via the keyboard

    ''' <summary>
    ''' The lParam packs the client x coordinate in its low 16 bits and y in its high 16 bits.
    ''' </summary>
    Public Const WM_LBUTTONDOWN As Integer = &H201 ' left mouse button down

    ''' <summary>
    ''' Every call here targets this control's own handle, and DC handles are narrowed with ToInt32
    ''' to fit the Integer parameters.
    ''' </summary>
    Public Declare Function SendMessage Lib "user32.dll" Alias "SendMessageA" (ByVal hwnd As IntPtr, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer

    ''' <summary>
    ''' The DC covers the whole window, non-client area included, so drawing at (0,0) lands on the
    ''' outer edge; every use in WndProc is paired with ReleaseDC.
    ''' </summary>
    Public Declare Function GetWindowDC Lib "user32" (ByVal hWnd As IntPtr) As IntPtr

    Public Declare Function ReleaseDC Lib "user32" (ByVal hWnd As IntPtr, ByVal hDC As IntPtr) As Integer

#End Region 'constants defined in winuser.h

#Region "Private members"
    ' this value is used for determining the width
    ' of the drop down button

    Private Shared DropDownButtonWidth As Integer = 17
    ''' <summary>
    ''' Set only while SetCheckBoxState rewrites the base formats, so that OnFormatChanged can
    ''' swallow the FormatChanged events those internal swaps cause.
    ''' </summary>
    Private m_showingOrHidingText As Boolean
    Private m_checkedChangedHandlers As ArrayList = New ArrayList()
    Private m_checkedChanged As EventHandler
    Private m_customFormatChanged As EventHandler
    ''' <summary>
    ''' m_customFormat and m_format hold the caller's settings; the base properties hold them only
    ''' while a date is displayed, and hold " " and Custom while blank.
    ''' </summary>
    Private m_customFormat As String
    Private m_format As DateTimePickerFormat
    Private m_showCheckBox As Boolean = True
#End Region

#Region "Events"
    Public Event CheckedChanged As EventHandler

    Public Event CustomFormatChanged As EventHandler
#End Region

#Region "Construction and destruction"
    Shared Sub New()
        ' This is computed once per process: the width of the native drop-down button plus 2
        ' pixels.
        ' Mono has no user32 combo-box info to measure; the 17 above stays there.
        If Type.GetType("Mono.Runtime") IsNot Nothing Then Return
        ' A measured button of 15 pixels, for example, gives a width of 17.
        DropDownButtonWidth = ComboInfoHelper.GetComboDropDownWidth() + 2
    End Sub

    Public Sub New()
        MyBase.New()

        ' required for Windows.Forms Class Composition Designer support
        InitializeComponent()

        ' Read before Value = Nothing can blank the base display, so the fields capture the real
        ' format rather than " " and Custom.
        m_customFormat = MyBase.CustomFormat
        m_format = MyBase.Format

        ' With the check box shown this sets Checked to False and blanks the display; without it,
        ' only ValueChanged is raised and the base date stays visible.
        Value = Nothing

        'Set to avoid the toolbar or other background color from being used
        Me.SetStyle(ControlStyles.DoubleBuffer, True)
    End Sub

#End Region

#Region "Properties"
    ''' <summary>
    ''' Passes straight through to the base, but Checked, Value, Text and Format all branch on it,
    ''' so while it is False the control always reports a date.
    ''' </summary>
    Public Shadows Property ShowCheckBox() As Boolean
        Get
            Return MyBase.ShowCheckBox
        End Get
        Set(ByVal value As Boolean)
            MyBase.ShowCheckBox = value
        End Set
    End Property

    ''' <summary>
    ''' Without a check box this reads True. The setter acts only when the box is shown and the
    ''' state changes, and raises ValueChanged last because the Value getter's result depends on the
    ''' new check state.
    ''' </summary>
    <Bindable(True), Category("Behavior"), DefaultValue(True), Description("Determines if the check box is checked, indicating that the user has selected a value.")>
    Public Shadows Property Checked() As Boolean
        Get
            If ShowCheckBox Then
                Return MyBase.Checked
            Else
                Return True
            End If
        End Get
        Set(ByVal value As Boolean)
            If ShowCheckBox AndAlso value <> Checked Then
                SetCheckBoxState(value)
                OnCheckedChanged()
                KlugeFocusBug()
                OnValueChanged()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Always stored, but written to the base only while checked, so an unchecked control keeps its
    ''' blank " " until SetCheckBoxState(True) copies m_customFormat back.
    ''' </summary>
    <Category("Behavior"), DefaultValue(""), Description("The custom format string used to format the date and/or time displayed."), RefreshProperties(RefreshProperties.Repaint)>
    Public Shadows Property CustomFormat() As String
        Get
            Return m_customFormat
        End Get
        Set(ByVal value As String)
            If value <> m_customFormat Then
                If Checked Then
                    MyBase.CustomFormat = value
                End If
                m_customFormat = value
                OnCustomFormatChanged()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Written to the base only when a date is displayed; in the unchecked case the base is
    ''' untouched and raises nothing, so the setter raises FormatChanged itself.
    ''' </summary>
    <Category("Appearance"), DefaultValue(DateTimePickerFormat.Long), Description("Determines whether the date and/or time is displayed using standard or custom formatting."), RefreshProperties(RefreshProperties.Repaint)>
    Public Shadows Property Format() As DateTimePickerFormat
        Get
            Return m_format
        End Get
        Set(ByVal value As DateTimePickerFormat)
            If value <> m_format Then
                If Checked Or Not ShowCheckBox Then
                    MyBase.Format = value
                End If
                m_format = value
                If Not Checked And ShowCheckBox Then
                    OnFormatChanged()
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Empty while the box is shown and unchecked, matching the blank display. Setting an empty
    ''' string clears the date, Nothing throws, and any other text goes to the base for parsing.
    ''' </summary>
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), EditorBrowsable(EditorBrowsableState.Advanced)>
    Public Overrides Property Text() As String
        Get
            If Checked Or Not ShowCheckBox Then
                Return MyBase.Text
            Else
                Return String.Empty
            End If
        End Get
        Set(ByVal value As String)
            If value Is Nothing Then
                Throw New ArgumentNullException(Nothing, "Argument cannot be null.")
            End If
            If value <> Text Then
                ' Without a check box, Checked = False has no effect, so the displayed text stays
                ' although TextChanged was raised.
                If value = String.Empty Then
                    OnTextChanged()
                    Checked = False
                    Return
                End If
                MyBase.Text = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' A binding-friendly view of Value that also treats DateTime.MinValue as no date, so a source
    ''' supplying MinValue clears the control.
    ''' </summary>
    Public Property DataBoundValue() As DateTime?
        Get
            If Value.HasValue Then
                Return Value
            Else
                Return Nothing
            End If
        End Get
        Set(ByVal newValue As DateTime?)
            ' Comparing Nothing with MinValue yields Nothing, which If treats as False, so the
            ' HasValue test still catches a null value.
            If newValue = DateTime.MinValue OrElse Not newValue.HasValue Then
                Value = Nothing
                Return
            End If
            Value = newValue
        End Set
    End Property

    ''' <summary>
    ''' Nothing while the box is shown and unchecked; otherwise the base date.
    ''' </summary>
    <Bindable(True), Category("Behavior"), Description("The date and/or time value."), RefreshProperties(RefreshProperties.All)>
    Public Shadows Property Value() As DateTime?
        Get
            If Checked Or Not ShowCheckBox Then
                Return MyBase.Value
            Else
                Return Nothing
            End If
        End Get
        Set(ByVal newValue As DateTime?)
            ' Nullable Equals compares null states as well as dates, so re-assigning the current
            ' value, null included, raises no event.
            If Not Value.Equals(newValue) Then
                If Not newValue.HasValue Then
                    If ShowCheckBox Then
                        Checked = False
                    End If
                    OnValueChanged()
                    Return
                End If

                ' Out-of-range dates do not reach the base; with a check box they clear the
                ' control, and without one the old date stays while ValueChanged is still raised.
                If newValue < MinDate OrElse newValue > MaxDate Then
                    If ShowCheckBox Then
                        Checked = False
                    End If
                    OnValueChanged()
                    Return
                End If

                Try
                    ' Captured before the base value is written, because the following steps turn
                    ' Checked on.
                    Dim wasUnchecked As Boolean = Not Checked And ShowCheckBox
                    MyBase.Value = newValue.Value
                    If ShowCheckBox Then
                        Checked = True
                    End If
                    If wasUnchecked Then
                        SetCheckBoxState(True)
                        OnCheckedChanged()
                        KlugeFocusBug()
                    End If
                Catch ex As Exception
                    Throw ex
                End Try
            End If
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Approximates the check box width by the font's line height, e.g. a height of 13.6 rounds to
    ''' 14, so clicks at x of 14 or less toggle. A Graphics is created on each call.
    ''' </summary>
    Private Function GetCheckBoxExtent() As Integer
        Using g As Graphics = Me.CreateGraphics()
            Return Convert.ToInt32(g.MeasureString("X", Me.Font).Height)
        End Using
    End Function

#Region "Helper Methods"
    <UIPermission(SecurityAction.Demand)>
    Private Sub KlugeFocusBug()
        If Not Me.Focused Then
            Dim parentControl As Control = Me.Parent
            Do While parentControl IsNot Nothing AndAlso Not TypeOf parentControl Is ContainerControl
                parentControl = parentControl.Parent
            Loop
            Dim container As ContainerControl = TryCast(parentControl, ContainerControl)
            If container IsNot Nothing Then
                Dim activeCtrl As Control = container.ActiveControl
                Me.Focus()
                If activeCtrl IsNot Nothing Then
                    activeCtrl.Focus()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' When the focused control becomes checked, a Right-arrow keystroke is queued to the focused
    ''' window before the event is raised.
    ''' </summary>
    Protected Sub OnCheckedChanged(ByVal e As EventArgs)
        If e Is Nothing Then
            Throw New ArgumentNullException("e", "Argument e cannot be null.")
        End If
        If Me.Focused AndAlso ShowCheckBox AndAlso Checked Then
            SendKeys.Send("{RIGHT}")
        End If
        RaiseEvent CheckedChanged(Me, e)
    End Sub

    Private Sub OnCheckedChanged()
        OnCheckedChanged(EventArgs.Empty)
    End Sub

    Protected Sub OnCustomFormatChanged(ByVal e As EventArgs)
        If e Is Nothing Then
            Throw New ArgumentNullException("e", "Argument e cannot be null.")
        End If
        RaiseEvent CustomFormatChanged(Me, e)
    End Sub

    Private Sub OnCustomFormatChanged()
        OnCustomFormatChanged(EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Suppressed during SetCheckBoxState's swaps, so only real format changes reach FormatChanged
    ''' subscribers.
    ''' </summary>
    Protected Overrides Sub OnFormatChanged(ByVal e As EventArgs)
        If Not m_showingOrHidingText Then
            MyBase.OnFormatChanged(e)
        End If
    End Sub

    Private Overloads Sub OnFormatChanged()
        OnFormatChanged(EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' F4 and Alt+Down open the calendar, so the control is checked first and the picker shows a
    ''' date; the key still goes to the base so the drop-down opens.
    ''' </summary>
    Protected Overrides Sub OnKeyDown(ByVal e As KeyEventArgs)
        If (e.KeyCode = Keys.F4 AndAlso Not e.Alt) OrElse (e.KeyCode = Keys.Down AndAlso e.Alt) Then
            Checked = True
        End If
        MyBase.OnKeyDown(e)
    End Sub

    ''' <summary>
    ''' Parameterless overloads let the property setters raise the events with EventArgs.Empty.
    ''' </summary>
    Private Overloads Sub OnTextChanged()
        OnTextChanged(EventArgs.Empty)
    End Sub

    Private Overloads Sub OnValueChanged()
        OnValueChanged(EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Writes the base check first, then reads Checked back: with the box shown it equals
    ''' checkState, and without it Checked is always True, so the saved formats are restored.
    ''' CustomFormat is set before Format so that the switch to Custom already has its string.
    ''' </summary>
    Private Sub SetCheckBoxState(ByVal checkState As Boolean)
        Try
            MyBase.Checked = checkState
            SyncLock Me
                If Checked Then
                    m_showingOrHidingText = True
                    MyBase.CustomFormat = m_customFormat
                    MyBase.Format = m_format
                    m_showingOrHidingText = False
                Else
                    m_showingOrHidingText = True
                    MyBase.CustomFormat = " "
                    MyBase.Format = DateTimePickerFormat.Custom
                    m_showingOrHidingText = False
                End If
            End SyncLock
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' A one-shot handler that unsubscribes on the parent's first paint and then runs KlugeFocusBug
    ''' once.
    ''' </summary>
    Private Sub Parent_Paint(ByVal sender As Object, ByVal e As PaintEventArgs)
        RemoveHandler CType(sender, Control).Paint, AddressOf Parent_Paint
        KlugeFocusBug()
    End Sub

    ''' <summary>
    ''' Subscribes to each new parent; a previous parent's handler is removed only once that parent
    ''' has painted.
    ''' </summary>
    Private Sub Me_ParentChanged(ByVal sender As Object, ByVal e As EventArgs) Handles Me.ParentChanged
        If Me.Parent IsNot Nothing Then
            AddHandler Me.Parent.Paint, AddressOf Parent_Paint
        End If
    End Sub
#End Region

#Region "Overridden Methods"
    ''' <summary>
    ''' Invalidate queues a WM_PAINT so the flat overlay in WndProc is redrawn after the value
    ''' changes.
    ''' </summary>
    Protected Overrides Sub OnValueChanged(ByVal eventargs As System.EventArgs)
        MyBase.OnValueChanged(eventargs)
        'This allows us to receive message that caused us to repaint
        '(like change from focused to losing focus)
        Me.Invalidate()
    End Sub

    Protected Overrides Sub WndProc(ByRef m As Message)

        ' Mono has no user32 window DC to draw the flat look on, so it paints the picker itself.
        If (m.Msg = WM_NC_PAINT OrElse m.Msg = WM_PAINT) AndAlso Type.GetType("Mono.Runtime") IsNot Nothing Then MyBase.WndProc(m) : Return
        ' Used only by the two paint cases, which release the DC and dispose the Graphics before
        ' returning.
        Dim hdc As IntPtr = IntPtr.Zero
        Dim desktopGraphics As Graphics = Nothing

        Select Case m.Msg

            Case WM_NC_PAINT

                ' Paints the whole window through its window DC: erase the background, have the
                ' control print its client area, then draw the border. Setting the result and
                ' returning without the base skips the default non-client frame.
                hdc = GetWindowDC(Me.Handle)

                desktopGraphics = Graphics.FromHdc(hdc)

                ' erase background

                SendMessage(Me.Handle, WM_ERASEBKGND, hdc.ToInt32(), 0)

                ' Send print client

                SendPrintClientMsg()

                ' paint control border

                PaintFlatControlBorder(Me, desktopGraphics)

                ' signal msg has been processed

                m.Result = New IntPtr(1)

                ReleaseDC(m.HWnd, hdc)
                desktopGraphics.Dispose()
                Return

            Case WM_PAINT

                ' The base paints first so the ring, button and border below are drawn on top of
                ' it.
                MyBase.WndProc(m)

                hdc = GetWindowDC(Me.Handle)

                desktopGraphics = Graphics.FromHdc(hdc)
                ' The 2-pixel pen over the rectangle at (2,2) sized Width-3 by Height-3 covers the
                ' band just inside the border; a 120x21 control, for example, gets the rectangle
                ' (2,2,117,18).
                Dim paintColor As Color = Me.BackColor

                ' A disabled control gets the system control color, so the band matches the
                ' disabled face.
                If Not Me.Enabled Then
                    paintColor = SystemColors.Control
                End If

                Dim pen As Pen = New Pen(paintColor, 2.0F)

                ' Now draw a rectangle over the client area
                desktopGraphics.DrawRectangle(pen, New Rectangle(2, 2, Me.Width - 3, Me.Height - 3))
                pen.Dispose()

                ' Paint over the Drop Down button

                PaintFlatDropDown(Me, desktopGraphics)

                ' Painting the borders here is the best decision

                PaintFlatControlBorder(Me, desktopGraphics)

                ReleaseDC(m.HWnd, hdc)
                desktopGraphics.Dispose()
                Return

            Case WM_CHAR

                ' A space is not passed to the base: KeyPress is raised by hand and Checked is
                ' toggled. Every other character goes to the base.
                Dim keyChar As Char
                Dim keyInteger As Integer = m.WParam.ToInt32()
                keyChar = Convert.ToChar(keyInteger)

                ' If Spacebar was pressed
                If (keyInteger = Convert.ToInt32(Keys.Space)) Then
                    Me.OnKeyPress(New KeyPressEventArgs(keyChar))
                    Me.Checked = Not Me.Checked
                Else
                    MyBase.WndProc(m)
                End If
                Return


            Case WM_LBUTTONDOWN

                ' Shifting left then arithmetically right sign-extends the low word, keeping
                ' negative x negative; for example, an lParam of &H000A0005 gives x 5 and y 10.
                Dim xPos As Integer = m.LParam.ToInt32() << 16 >> 16 'Lo 16-bits of LParam
                Dim yPos As Integer = m.LParam.ToInt32() >> 16 'Hi 16-bits of LParam

                ' With a check box shown, clicks at or left of its extent toggle the state, and
                ' other clicks go to the base for the calendar.
                If Me.ShowCheckBox AndAlso xPos <= Me.GetCheckBoxExtent() Then

                    ' The base never sees this click, so MouseDown is raised by hand before
                    ' Checked is toggled.
                    Me.OnMouseDown(New MouseEventArgs(MouseButtons.Left, 1, _
               xPos, yPos, 0))
                    ' Clicking on the thin checkbox always works, regardless of focus
                    Me.Checked = Not Me.Checked
                    Me.Focus()

                Else

                    ' if the checkbox is unchecked, check it

                    Dim clickedToSelect As Boolean = Not Me.Checked

                    ' The formats are restored before the base handles the click, so the calendar
                    ' opens on a visible date; without a check box, Checked is always True and
                    ' this step is skipped.
                    If clickedToSelect Then

                        ' Showing calendar does not check the CheckBox

                        SetCheckBoxState(True)

                    End If

                    ' Note - the baseclass menu pops up when 

                    ' base.WndProc is called

                    MyBase.WndProc(m)

                    ' if an unchecked box is clicked

                    If clickedToSelect Then
                        ' Raised only after the base has returned from processing the click.
                        OnCheckedChanged()
                    End If

                End If
                Return

            Case Else
                ' All other messages get default handling.
                MyBase.WndProc(m)
                Return

        End Select

    End Sub

    ''' <summary>
    ''' Gets a client DC from CreateGraphics and asks the control to paint its client area into it
    ''' through WM_PRINTCLIENT; the HDC is released before the Graphics is disposed, as GetHdc
    ''' requires.
    ''' </summary>
    Private Sub SendPrintClientMsg()

        'See 
        ' http://discuss.develop.com/archives/wa.exe?A2=ind9912&L=DOTNET&P=30704

        ' for WM_PRINTCLIENT example to be using Graphics
        Dim cDesktop As Graphics = Me.CreateGraphics()

        'Grab DC to pass through to SendMessage call
        Dim kludgeHDC As IntPtr = cDesktop.GetHdc()

        'Send WM_PRINTCLIENT message to Childwindow which will borrow
        'the DC 
        SendMessage(Me.Handle, WM_PRINTCLIENT, kludgeHDC.ToInt32(), 0)

        'Get rid of this temporary DC
        cDesktop.ReleaseHdc(kludgeHDC)

        cDesktop.Dispose()

    End Sub

    ''' <summary>
    ''' Draws a one-pixel solid border around the whole window: ControlDark when the control is
    ''' unfocused or disabled, black when it is focused and enabled.
    ''' </summary>
    Private Sub PaintFlatControlBorder(ByVal ctrl As Control, ByVal g As Graphics)

        Dim outsideRect As New Rectangle(0, 0, ctrl.Width, ctrl.Height)

        If ((Not ctrl.Focused)) OrElse (Not ctrl.Enabled) Then
            ControlPaint.DrawBorder(g, outsideRect, SystemColors.ControlDark, ButtonBorderStyle.Solid)
        Else
            'painting focused border outside the control will destroy Vista style rendering'
            ControlPaint.DrawBorder(g, outsideRect, Color.Black, ButtonBorderStyle.Solid)
        End If

    End Sub

    ''' <summary>
    ''' Covers the rightmost DropDownButtonWidth pixels at full height; for example, a 120-wide
    ''' control with a width of 19 gets a button at x 101.
    ''' </summary>
    Public Shared Sub PaintFlatDropDown(ByVal ctrl As Control, ByVal g As Graphics)

        ' allways focused because it is fictive combobox

        Dim ddRect As New Rectangle(ctrl.Width - DropDownButtonWidth, 0, _
       DropDownButtonWidth, ctrl.Height)

        ControlPaint.DrawComboButton(g, ddRect, ButtonState.Flat)

    End Sub

    ''' <summary>
    ''' Each invalidation leads to a WM_PAINT, so the border color follows focus changes and the
    ''' overlay geometry follows resizes.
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

#Region "Internal Class : Combo Info class which provides information"
    ''' <summary>
    ''' Measures the native combo-box drop-down button through GetComboBoxInfo.
    ''' </summary>
    Friend Class ComboInfoHelper

        ''' <summary>
        ''' Four 32-bit integers in Win32 RECT order, so the structure marshals directly.
        ''' </summary>
        Private Structure RECT
            Public Left, Top, Right, Bottom As Integer
        End Structure

        ''' <summary>
        ''' Fields mirror COMBOBOXINFO in order; cbSize must hold the marshaled size before the
        ''' call.
        ''' </summary>
        Private Structure ComboBoxInfo

            Public cbSize As Integer

            Public rcItem As RECT

            Public rcButton As RECT

            Public stateButton As IntPtr

            Public hwndCombo As IntPtr

            Public hwndEdit As IntPtr

            Public hwndList As IntPtr

        End Structure

#Region " NAVTIVE METHODS "

        Private Declare Function GetComboBoxInfo Lib "user32" _
        (ByVal hwndCombo As IntPtr, ByRef info As ComboBoxInfo) As Boolean

#End Region

        ''' <summary>
        ''' Reading Handle forces creation of the temporary ComboBox's native window, and Dispose
        ''' destroys it after measuring.
        ''' </summary>
        Public Shared Function GetComboDropDownWidth() As Integer

            'Create instance and get it's internal handle

            Dim temp As New ComboBox

            Dim width As Integer = ComboInfoHelper.GetComboDropDownWidth(temp.Handle)

            'Release instance
            temp.Dispose()

            Return width

        End Function

        Public Shared Function GetComboDropDownWidth(ByVal handle As _
        IntPtr) As Integer

            ' Get DateTimePicker internal information

            Dim cbi As New ComboBoxInfo

            cbi.cbSize = Marshal.SizeOf(cbi)

            ' The Boolean result is ignored; on failure rcButton stays zero, the width returned is
            ' 0, and DropDownButtonWidth becomes 2.
            ComboInfoHelper.GetComboBoxInfo(handle, cbi)

            ' The button width is Right minus Left of its rectangle.
            Return cbi.rcButton.Right - cbi.rcButton.Left

        End Function

    End Class

#End Region 'get combo drop down width

End Class
