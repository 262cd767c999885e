' Base form that remembers its window size per form Name, scales its controls when the user
' resizes it, and adds keyboard and focus behaviour. Load records the form's size and each
' container's size in m_ContainerSizes, keyed by GetHashCode, and hooks focus handlers on input
' controls. The first Activated applies the saved size. Each later Resize saves the size and, when
' ResizeControls allows it, scales every control from the recorded old size to the current one,
' then records the new sizes. Scaling depends on Load having run first, because both m_FormLoaded
' and the recorded sizes come from it. Alt+X closes the form, and Enter moves on like Tab or goes
' to the accept button.
Imports System.Windows.Forms
Imports GARVADOR.Core

''' <summary>
''' Base window for the business forms. Per form Name it keeps the last window size in
''' GarvadorApp.DefaultFormSizes, rescales child controls when the window is resized, and shades
''' tracked input fields until they get focus.
''' </summary>
Public Class GARVADORForm
    Inherits Form

    Public Delegate Sub OnFirstActivatedEventHandler()

    ''' <summary>
    ''' ShowWindow with SW_RESTORE (9) is the Win32 call that returns a minimized or maximized
    ''' window to its normal size and position.
    ''' </summary>
    Private Declare Function ShowWindow Lib "user32" (ByVal hwnd As Integer, ByVal nCmdShow As Integer) As Integer
    Private Const SW_RESTORE = 9

    Protected WithEvents GarvadorApp As cApp

    Private m_FormLoaded As Boolean = False
    Private m_Resizeable As Boolean = False
    Private m_FocusedControl As Control = Nothing
    Private m_LastFocusedControl As Control = Nothing
    Private m_FormActivated As Boolean = False
    Private m_szForm As Size = System.Drawing.Size.Empty
    Private m_FormClosing As Boolean = False
    ''' <summary>
    ''' Maps the hash code of the form or a container to its size at the last scaling. Each scaling
    ''' step reads the old size here and then writes the new one.
    ''' </summary>
    Private m_ContainerSizes As New Dictionary(Of Integer, Size)

    Public Event OnFirstActivated As OnFirstActivatedEventHandler

    ''' <summary>
    ''' A missing or DBNull "ResizeControls" entry counts as True, and so does any stored text that
    ''' isn't a valid Boolean. The result also requires a sizable border and a completed Load.
    ''' </summary>
    Protected Overridable Property ResizeControls() As Boolean
        Get
            Dim ret As Boolean = True

            If GarvadorApp.Defaults.Contains("ResizeControls") Then
                If GarvadorApp.Defaults("ResizeControls") IsNot DBNull.Value Then
                    ' On failure TryParse writes False into ret, which is why the next line puts
                    ' True back.
                    If Not Boolean.TryParse(CStr(GarvadorApp.Defaults("ResizeControls")), ret) Then
                        ret = True
                    End If
                End If
            End If

            Return ret AndAlso m_Resizeable AndAlso m_FormLoaded
        End Get
        Set(value As Boolean)
            If GarvadorApp.Defaults.Contains("ResizeControls") Then
                GarvadorApp.Defaults("ResizeControls") = value
            Else
                GarvadorApp.Defaults.Add("ResizeControls", value)
            End If
        End Set
    End Property

    Protected ReadOnly Property IsClosing() As Boolean
        Get
            Return m_FormClosing
        End Get
    End Property

    Protected ReadOnly Property FormLoaded() As Boolean
        Get
            Return m_FormLoaded
        End Get
    End Property

    Public ReadOnly Property FocusedControl() As Control
        Get
            Return m_FocusedControl
        End Get
    End Property

    Public ReadOnly Property LastFocusedControl() As Control
        Get
            Return m_LastFocusedControl
        End Get
    End Property

    ''' <summary>
    ''' KeyPreview lets the form's KeyDown and KeyPress handlers see keys before the focused control
    ''' does; the Alt+X and Enter handling depend on this.
    ''' </summary>
    Public Sub New(ByRef _oApp As cApp, ByVal formIcon As Icon)
        If formIcon IsNot Nothing Then Me.Icon = formIcon
        Me.GarvadorApp = _oApp

        Me.KeyPreview = True
        Me.StartPosition = FormStartPosition.CenterScreen
    End Sub

    ''' <summary>
    ''' Runs once per instance. m_Resizeable is already set, because Load fires before the first
    ''' Activated.
    ''' </summary>
    Private Sub GARVADORForm_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        If Not m_FormActivated Then
            m_FormActivated = True
            '---We need to ensure that if we are showing up that our screen is sized appropriately.
            If m_Resizeable Then
                ' An empty saved size, or one wider than the primary screen, maximizes the form
                ' instead of restoring it.
                If CType(GarvadorApp.DefaultFormSizes(Me.Name), System.Drawing.Size) = System.Drawing.Size.Empty OrElse CType(GarvadorApp.DefaultFormSizes(Me.Name), System.Drawing.Size).Width > System.Windows.Forms.Screen.PrimaryScreen.Bounds.Width Then
                    '---The form has never been saved or its default size is strangely wrong.  We maximize it.
                    Me.WindowState = FormWindowState.Maximized
                Else
                    Me.Size = GarvadorApp.DefaultFormSizes(Me.Name)

                    ' Clamps the size to the working area, which excludes the taskbar. If the form
                    ' then runs past the right or bottom edge, it is centered. Example: working
                    ' area 1920x1040, form 1600x900 at (500,300); 500+1600 = 2100 > 1920, so the
                    ' form is centered.
                    If Me.Width > System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Width Then Me.Width = System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Width
                    If Me.Height > System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Height Then Me.Height = System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Height

                    If Me.Location.X + Me.Size.Width > System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Width OrElse Me.Location.Y + Me.Size.Height > System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Height Then
                        modResize.CenterForm(Me)
                    End If
                End If
            End If

            ' Raised after sizing so handlers see the final size; non-resizable forms raise it
            ' too.
            RaiseEvent OnFirstActivated()
        End If
    End Sub

    ''' <summary>
    ''' Design time only: each button added to the form is given a size of 89x52.
    ''' </summary>
    Private Sub GARVADORForm_ControlAdded(ByVal sender As Object, ByVal e As System.Windows.Forms.ControlEventArgs) Handles Me.ControlAdded
        '---Make the buttons large enough.
        If Me.DesignMode AndAlso e.Control IsNot Nothing AndAlso TypeOf (e.Control) Is Button Then
            e.Control.Size = New Size(89, 52)
        End If
    End Sub

    ''' <summary>
    ''' m_FormClosing is set only by Alt+X, so a close cancelled by a handler makes IsClosing report
    ''' False again.
    ''' </summary>
    Protected Overrides Sub OnFormClosing(ByVal e As System.Windows.Forms.FormClosingEventArgs)
        MyBase.OnFormClosing(e)

        If e.Cancel Then
            m_FormClosing = False
        End If
    End Sub

    Private Sub GARVADORForm_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.Alt AndAlso e.KeyCode = Keys.X Then
            m_FormClosing = True
            Me.Close()
        End If
    End Sub

    Private Sub GARVADORForm_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        ' Both tests compare against 13, the Enter character.
        If Asc(e.KeyChar) = 13 Or Asc(e.KeyChar) = Keys.Enter Then
            '---If the form has an accept button, we prevent any other button from having focus, and hitting enter will fire the accept button's event.
            If Not m_Resizeable AndAlso Me.AcceptButton IsNot Nothing Then
                If sender IsNot Me.AcceptButton AndAlso Not TryCast(Me.AcceptButton, Button).Focused Then
                    e.Handled = True
                    TryCast(Me.AcceptButton, Button).Focus()
                End If
            Else
                ' Otherwise Enter acts like Tab. Because the handler is for Me.KeyPress, sender is
                ' this form.
                Dim bContinue As Boolean = True
                If TypeOf (sender) Is Form Then
                    Dim f As Form = CType(sender, Form)
                    If TypeOf (f.ActiveControl) Is TextBox AndAlso CType(f.ActiveControl, TextBox).Multiline Then
                        '---Hitting enter in a multiline textbox should not move the focus.
                        bContinue = False
                    End If
                    If bContinue Then
                        '- we first ensure that any edits are completed by tabbing the focus to the next control.
                        Dim frm As Form = TryCast(sender, Form)
                        If frm IsNot Nothing Then
                            If frm.ActiveControl IsNot Nothing Then
                                ' Arguments: forward, tab stops only, nested, wrap. Moving focus
                                ' away fires the current control's Leave and validation, which
                                ' commits its edit.
                                frm.SelectNextControl(frm.ActiveControl, True, True, True, True)
                            End If
                        End If
                        ' Marking the key handled stops the Enter character from reaching the
                        ' control.
                        e.Handled = True
                    End If
                End If
            End If
        End If
    End Sub

    Private Sub GARVADORForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        If Not Me.DesignMode Then
            ' The form's own size is recorded first; InitializeControls then adds the sizes of
            ' nested containers.
            m_ContainerSizes.Add(Me.GetHashCode, Me.Size)
            InitializeControls(Me.Controls)

            m_FormLoaded = True
            m_szForm = New Size(Me.Size.Width, Me.Size.Height)
            ' Only Sizable and SizableToolWindow borders count as resizable.
            m_Resizeable = Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable Or Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow
        End If
    End Sub

    Private Sub GARVADORForm_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        If Not Me.DesignMode Then
            ' Skipped while minimized, so a minimized size is never saved. Skipped before the
            ' first activation, so the initial layout is neither saved nor scaled.
            If Not (Me.WindowState = FormWindowState.Minimized) AndAlso m_FormActivated Then
                GarvadorApp.DefaultFormSizes(Me.Name) = Me.Size

                If Me.ResizeControls Then
                    Me.ResizeMe()
                End If
            End If

            ' Runs on every resize, minimized or not, and clears text selection in each
            ' auto-complete combo.
            FixAutoCompletes(Me.Controls)
        End If
    End Sub

    ''' <summary>
    ''' A panel docked to Fill is brought to the front to cover the form while controls move, and
    ''' DoEvents lets it paint. The new form size is recorded only after the loop, so every
    ''' top-level control scales from the same old size, e.g. 800x600 to 1000x600.
    ''' </summary>
    Private Sub ResizeMe()
        Dim pnl As New Panel
        pnl.Dock = DockStyle.Fill
        Me.Controls.Add(pnl)
        pnl.BringToFront()
        Application.DoEvents()

        For Each c As Control In Me.Controls
            Dim szContainer As Size = m_ContainerSizes.Item(Me.GetHashCode)
            If szContainer <> Me.Size Then
                ResizeControl(c, szContainer, Me.Size)

                If c.HasChildren Then
                    resizeChildren(c)
                End If
            End If
        Next

        m_ContainerSizes.Item(Me.GetHashCode) = Me.Size
        Application.DoEvents()

        Me.Controls.Remove(pnl)
        pnl.Dispose()
    End Sub

    Private Delegate Sub resizeChildren_delegate(ByVal parent As Control)
    ''' <summary>
    ''' Calls from another thread are re-posted to the UI thread. szMe still holds the form's old
    ''' size here, because ResizeMe records the new one only after its loop.
    ''' </summary>
    Private Sub resizeChildren(ByVal parent As Control)
        If parent.InvokeRequired Then
            Dim del As resizeChildren_delegate = AddressOf resizeChildren
            Me.BeginInvoke(del, parent)
        Else
            If m_ContainerSizes.ContainsKey(parent.GetHashCode) Then
                ' Hidden while its children move, to avoid a repaint for each child. One that is hidden,
                ' or lies in a container hidden here, is left as it is.
                Dim wasVisible As Boolean = parent.Visible
                If wasVisible Then parent.Visible = False
                Dim szContainer As Size = m_ContainerSizes.Item(parent.GetHashCode)
                Dim szMe As Size = m_ContainerSizes.Item(Me.GetHashCode)

                For Each c As Control In parent.Controls
                    ' A container recorded with zero width or height gives no usable ratio, so its
                    ' children use the form's old and new size instead.
                    If szContainer.Width = 0 OrElse szContainer.Height = 0 Then
                        ResizeControl(c, szMe, Me.Size)
                    Else
                        ResizeControl(c, szContainer, parent.Size)
                    End If
                    If c.HasChildren Then resizeChildren(c)
                Next

                If wasVisible Then parent.Visible = True
            End If
            ' The Item setter adds the key when it is missing, so a container created after Load
            ' is not scaled now but is recorded for the next resize.
            m_ContainerSizes.Item(parent.GetHashCode) = parent.Size
        End If
    End Sub

    Private Sub InitializeControls(ByVal controls As Control.ControlCollection)
        For Each c As Control In controls
            ' Only these four control types, and only those present at Load, get the grey shading
            ' and the focus handlers.
            If TypeOf (c) Is ComboBox Or TypeOf (c) Is ListBox Or TypeOf (c) Is TextBox Or TypeOf (c) Is MaskedTextBox Then
                c.BackColor = SystemColors.Control
                AddHandler c.GotFocus, AddressOf Control_GotFocus
                AddHandler c.LostFocus, AddressOf Control_LostFocus
            End If

            ' Every control that has children counts as a container and gets its size recorded
            ' before its children are visited.
            If c.HasChildren Then
                m_ContainerSizes.Add(c.GetHashCode, c.Size)
                InitializeControls(c.Controls)
            End If
        Next
    End Sub

    Private Sub FixAutoCompletes(ByVal controls As Control.ControlCollection)
        For Each c As Control In controls
            ' An AutoCompleteComboBox's own children are not searched.
            If TypeOf (c) Is WinFormControls.AutoCompleteComboBox Then
                CType(c, WinFormControls.AutoCompleteComboBox).SelectionLength = 0
            ElseIf c.HasChildren Then
                FixAutoCompletes(c.Controls)
            End If
        Next
    End Sub

    Private Sub Control_GotFocus(ByVal sender As Object, ByVal e As EventArgs)
        ' The previous control changes only when focus moves to a different control, so refocusing
        ' the same control keeps LastFocusedControl.
        If Not sender Is m_FocusedControl Then
            m_LastFocusedControl = m_FocusedControl
        End If
        m_FocusedControl = sender

        If TypeOf (sender) Is Windows.Forms.Control Then CType(sender, Windows.Forms.Control).BackColor = System.Drawing.Color.White
        If TypeOf (sender) Is ComboBox Then
            ' A combo box that gets focus opens its drop-down list straight away.
            CType(sender, ComboBox).DroppedDown = True
        End If
    End Sub

    Private Sub Control_LostFocus(ByVal sender As Object, ByVal e As EventArgs)
        ' Returns the control to the grey shade that InitializeControls gave it.
        If TypeOf (sender) Is Windows.Forms.Control Then CType(sender, Windows.Forms.Control).BackColor = SystemColors.Control
    End Sub

    Public Sub RestoreWindowState()
        ' Restores this form from the minimized or maximized state.
        ShowWindow(Me.Handle.ToInt64, SW_RESTORE)
    End Sub

    Public Shared Sub RestoreWindowState(ByVal handle As Long)
        ' Restores any window by its handle; being Shared, it needs no form instance.
        ShowWindow(handle, SW_RESTORE)
    End Sub
End Class
