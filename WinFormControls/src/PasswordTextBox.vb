''' <summary>
''' Keeps the real password in a private StringBuilder while the underlying TextBox only ever shows
''' one mask character per typed character. Typed characters, paste, Delete and Backspace are
''' intercepted in ProcessCmdKey and ProcessKeyMessage, applied to the buffer at the caret, and then
''' passed on with the character swapped for the mask. The first value assigned through Text becomes
''' the original value. Undo restores that value, and leaving the control either asks for
''' confirmation through a PasswordConfirm dialog or raises PasswordChanged. Any edit that actually
''' changes the buffer clears the stored dialog result, so each new value must be confirmed again.
''' </summary>
Public Class PasswordTextBox
    Inherits System.Windows.Forms.TextBox

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        ' Runs the parameterless constructor first so the mask and key settings are applied, then
        ' registers with the designer container.
        MyClass.New()

        'Required for Windows.Forms Class Composition Designer support
        Container.Add(Me)

    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
    End Sub


    ''' <summary>
    ''' Raised after a change is confirmed in ConfirmPassword, or from OnLostFocus when the text
    ''' changed but no confirmation is requested.
    ''' </summary>
    Public Shadows Event PasswordChanged(ByVal sender As Object)
    ''' <summary>
    ''' Raised at the end of every ConfirmPassword call, including when the text is unchanged and
    ''' the result is simply OK.
    ''' </summary>
    Public Event PasswordConfirmResult(ByVal sender As Object, ByVal result As System.Windows.Forms.DialogResult)

#Region "Private Constants"
    Const WM_COPY As Integer = &H301
    Const WM_CUT As Integer = &H300
#End Region

#Region " Private Members "
    ''' <summary>
    ''' Holds the real characters, while MyBase.Text holds only mask characters of the same length.
    ''' </summary>
    Private m_internalBuffer As System.Text.StringBuilder = New System.Text.StringBuilder
    ''' <summary>
    ''' Set by the first Text assignment and cleared by Reset, so the next assignment after a Reset
    ''' becomes the new original value.
    ''' </summary>
    Private m_ValueInitialized As Boolean = False
    ''' <summary>
    ''' The last accepted value, which undo restores and change detection compares against.
    ''' </summary>
    Private m_sOriginalValue As String = Nothing
    Private m_bShowConfirm As Boolean = True
    Private m_bAllowBlank As Boolean = True
    ''' <summary>
    ''' None means the current text has not yet been confirmed, and it is reset to None whenever an
    ''' edit changes the buffer.
    ''' </summary>
    Private m_ConfirmDlgResult As Windows.Forms.DialogResult = Windows.Forms.DialogResult.None
    Private m_bAllowCopy As Boolean = False
#End Region

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.

        Me.PasswordChar = Convert.ToChar(&H25CF)
        Me.AcceptsReturn = True
        Me.CausesValidation = True
    End Sub

#Region " Public Properties "
    Public Property AllowCopy() As Boolean
        Get
            Return m_bAllowCopy
        End Get
        Set(ByVal Value As Boolean)
            m_bAllowCopy = Value
        End Set
    End Property

    Public Shared Shadows ReadOnly Property DefaultPasswordChar() As Char
        Get
            Return Convert.ToChar(&H25CF)
        End Get
    End Property

    Public Property ShowConfirm() As Boolean
        Get
            Return m_bShowConfirm
        End Get
        Set(ByVal Value As Boolean)
            m_bShowConfirm = Value
        End Set
    End Property

    Public ReadOnly Property ValueInitialized() As Boolean
        Get
            Return m_ValueInitialized
        End Get
    End Property

    Public ReadOnly Property PasswordConfirmed() As Boolean
        Get
            If ShowConfirm = False Then
                Return True
            Else
                ' Example with ShowConfirm on and AllowBlank off: an empty Text gives False, and
                ' "abc" differing from the original gives True only after the dialog returned OK.
                Return (
                    (AllowBlank = True OrElse Not String.IsNullOrWhiteSpace(Me.Text)) AndAlso
                    (
                        Me.Text = m_sOriginalValue OrElse
                        (
                            m_ConfirmDlgResult <> Windows.Forms.DialogResult.Cancel _
                            AndAlso (ShowConfirm = False _
                            Or m_ConfirmDlgResult = Windows.Forms.DialogResult.OK)
                        )
                    )
                )
            End If
        End Get
    End Property

    Public Property AllowBlank() As Boolean
        Get
            Return m_bAllowBlank
        End Get
        Set(ByVal Value As Boolean)
            m_bAllowBlank = Value
        End Set
    End Property

    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        ' Blocks the cut and copy window messages, such as those sent from the context menu,
        ' unless AllowCopy is set. The keyboard shortcuts are swallowed separately in
        ' ProcessCmdKey whatever AllowCopy says.
        If Not AllowCopy Then
            If m.Msg = WM_COPY OrElse m.Msg = WM_CUT Then
                Beep()
                Exit Sub
            Else
                MyBase.WndProc(m)
            End If
        Else
            MyBase.WndProc(m)
        End If
    End Sub

    Public Sub Reset()
        ' Clears the shown text, the buffer and the confirmation state, so the control behaves as
        ' if it were newly created.
        MyBase.Text = Nothing
        m_internalBuffer = New System.Text.StringBuilder
        m_ValueInitialized = False
        m_sOriginalValue = Nothing
        m_ConfirmDlgResult = Windows.Forms.DialogResult.None
    End Sub


    Public Function ConfirmPassword() As Boolean
        ' An unchanged value needs no dialog. Otherwise the dialog is skipped only when this exact
        ' text was already confirmed.
        If Me.Text = m_sOriginalValue Then
            'No value change nothing else necessary
            m_ConfirmDlgResult = Windows.Forms.DialogResult.OK
        Else
            If m_ConfirmDlgResult <> Windows.Forms.DialogResult.OK Then
                Using passconf As New PasswordConfirm(Me.Text)
                    m_ConfirmDlgResult = passconf.ShowDialog(Me.Parent)
                End Using
            End If

            If m_ConfirmDlgResult <> Windows.Forms.DialogResult.OK Then
                'User clicked Cancel we must discard the change
                Dim dlgResult As Windows.Forms.DialogResult = m_ConfirmDlgResult
                Me.DoUndo()
                m_ConfirmDlgResult = dlgResult
            Else
                'User has confirmed change, set confirmed value to current value
                m_sOriginalValue = Me.Text
                RaiseEvent PasswordChanged(Me)
            End If
        End If

        RaiseEvent PasswordConfirmResult(Me, m_ConfirmDlgResult)
        Return m_ConfirmDlgResult = DialogResult.OK
    End Function

    <System.ComponentModel.Localizable(False)> _
    Public Overrides Property Text() As String
        Get
            ' Callers always see the real password, never the mask characters.
            Return m_internalBuffer.ToString
        End Get
        Set(ByVal Value As String)
            ' The first assignment defines the original value used by undo and by change
            ' detection.
            If Not m_ValueInitialized Then
                m_sOriginalValue = Value
                m_ValueInitialized = True
            End If

            If String.Compare(Value, m_internalBuffer.ToString, False) <> 0 Then
                m_ConfirmDlgResult = Windows.Forms.DialogResult.None
            End If

            ' The buffer is rebuilt from Value, with MaxLength as its initial capacity. The base
            ' text becomes one DefaultPasswordChar per character, for example "abc" shows as three
            ' mask characters.
            m_internalBuffer = New System.Text.StringBuilder(Value, MaxLength)
            If Value <> Nothing Then
                MyBase.Text = "".PadRight(Value.Length, PasswordTextBox.DefaultPasswordChar)
            Else
                MyBase.Text = ""
            End If
        End Set
    End Property

    Public Overrides ReadOnly Property TextLength() As Integer
        Get
            ' Reports the length of the real buffer rather than the masked text.
            Return m_internalBuffer.Length
        End Get
    End Property
#End Region

#Region "Shift PasswordChar creation parameter style"
    Protected Overrides ReadOnly Property CreateParams() As CreateParams
        <Security.Permissions.SecurityPermission(Security.Permissions.SecurityAction.LinkDemand, UnmanagedCode:=True)> _
        Get
            Const ES_PASSWORD As Integer = &H20
            Dim cp As CreateParams = MyBase.CreateParams
            If Not Me.DesignMode Then
                ' Adds the native password style at run time only, so the designer still shows the
                ' text unmasked.
                cp.Style = cp.Style Or ES_PASSWORD
            End If
            Return cp
        End Get
    End Property
#End Region

#Region " Protected Overidden Functions "
    Protected Overrides Function ProcessCmdKey(ByRef msg As System.Windows.Forms.Message, ByVal keyData As System.Windows.Forms.Keys) As Boolean
        ' Paste is handled here so the real clipboard text goes into the buffer through
        ' ReplaceSelection. Returning True stops the base control from pasting the plain text
        ' itself.
        If keyData = (Keys.Control Or Keys.V) OrElse keyData = (Keys.Shift Or Keys.Insert) Then
            Dim data As IDataObject
            data = Clipboard.GetDataObject()
            If data.GetDataPresent(DataFormats.Text) Then
                ReplaceSelection(Convert.ToString(data.GetData(DataFormats.Text)))
                Return True
            End If

        ElseIf keyData = (Keys.Control Or Keys.C) OrElse _
                keyData = (Keys.Control Or Keys.Insert) OrElse _
                keyData = (Keys.Shift Or Keys.Delete) Then
            Return True

        ElseIf keyData = Keys.Delete Then
            ' Updates the buffer and then falls through to the base handling, which removes the
            ' matching mask characters.
            DeleteChar()

        ElseIf keyData = (Keys.Control Or Keys.Z) Or keyData = Keys.Escape Then

            ' Undo and Escape both restore the original value, but only after a value has been
            ' set. Otherwise the key goes to the base control.
            If m_ValueInitialized Then
                DoUndo()
                Return True
            End If

        End If

        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function

    Protected Overrides Function ProcessKeyMessage(ByRef m As System.Windows.Forms.Message) As Boolean
        Const WM_CHAR As Integer = &H102
        Const VK_BACKSPACE As Integer = &H8

        Select Case m.Msg
            Case WM_CHAR
                ' Backspace is recorded as a deletion. Other control characters are not recorded
                ' in the buffer.
                Dim c As Char = Convert.ToChar(m.WParam.ToInt32)
                Select Case m.WParam.ToInt32
                    Case VK_BACKSPACE
                        ProcessChar(c)
                    Case Else
                        If Not Char.IsControl(c) Then
                            ' The message keeps going with the mask character in place of the real
                            ' one, so the visible text gets the mask while ProcessChar stores the
                            ' real character.
                            m.WParam = New IntPtr(Convert.ToInt32(Me.PasswordChar))
                            ProcessChar(c)
                        End If
                End Select
        End Select

        Return Me.ProcessKeyEventArgs(m)
    End Function

    Protected Overrides Sub OnLostFocus(ByVal e As System.EventArgs)
        ' A changed, non-empty value needs confirmation when ShowConfirm is on. Any other change,
        ' including clearing the text, only raises PasswordChanged, and an unchanged empty value
        ' is reverted when blanks are not allowed.
        If ShowConfirm And Me.Text <> m_sOriginalValue And Me.TextLength > 0 Then
            ConfirmPassword()
        ElseIf Me.Text <> m_sOriginalValue Then
            RaiseEvent PasswordChanged(Me)
        ElseIf Not AllowBlank AndAlso TextLength = 0 Then
            DoUndo()
        End If

        MyBase.OnLostFocus(e)
    End Sub

    Protected Overrides Function IsInputKey(ByVal keyData As Keys) As Boolean
        If keyData = Keys.Return Or keyData = Keys.Return Then
            Return False
        End If
        Return MyBase.IsInputKey(keyData)
    End Function
#End Region

#Region "Private Procedures"
    Private Sub DoUndo()
        'Undo keystrokes; reset to original value
        Me.Text = m_sOriginalValue
        ' Selects the whole restored value so the next keystroke replaces it.
        Me.SelectionStart = 0
        Me.SelectionLength = Me.TextLength
        Me.Refresh()
    End Sub


    Private Sub DeleteChar()
        Dim startPos As Integer = Me.SelectionStart
        Dim selLength As Integer = Me.SelectionLength

        Dim oldText As String = m_internalBuffer.ToString

        ' With no selection this removes the character after the caret. At the end of the text
        ' nothing is removed.
        If selLength > 0 Then
            m_internalBuffer.Remove(startPos, selLength)
        ElseIf startPos < m_internalBuffer.Length Then
            m_internalBuffer.Remove(startPos, 1)
        End If

        If String.Compare(oldText, Me.Text, False) <> 0 Then
            m_ConfirmDlgResult = Windows.Forms.DialogResult.None
        End If
    End Sub


    Private Sub ReplaceSelection(ByVal s As String)
        Dim startPos As Integer = Me.SelectionStart
        Dim selLength As Integer = Me.SelectionLength

        Dim oldText As String = Me.Text

        If selLength > 0 Then
            ' Example: buffer "abcd" with caret 1 and two characters selected, pasting "XY" gives
            ' "aXYd" with the caret at 3.
            m_internalBuffer.Remove(startPos, selLength)
        End If

        ' Assigning through Text re-masks the visible text to the new length and rebuilds the
        ' buffer.
        Me.Text = m_internalBuffer.Insert(startPos, s).ToString
        If s <> Nothing Then
            Me.Select(startPos + s.Length, 0)
        End If

        If String.Compare(oldText, Me.Text, False) <> 0 Then
            m_ConfirmDlgResult = Windows.Forms.DialogResult.None
        End If
    End Sub


    Private Sub ProcessChar(ByVal c As Char)
        Dim startPos As Integer = Me.SelectionStart
        Dim selLength As Integer = Me.SelectionLength

        Dim oldText As String = Me.Text

        If selLength > 0 Then
            ' The selected range is removed first, so a typed character replaces the selection and
            ' a Backspace simply deletes it.
            If startPos >= 0 And startPos < Me.TextLength Then
                m_internalBuffer.Remove(startPos, selLength)
            End If

            If c = Convert.ToChar(8) Then
                'this is a delete operation 
                If String.Compare(oldText, Me.Text, False) <> 0 Then
                    m_ConfirmDlgResult = Windows.Forms.DialogResult.None
                End If
                Exit Sub
            End If
        Else
            If c = Convert.ToChar(8) Then
                'this is a delete operation 
                If startPos > 0 Then
                    ' With no selection, Backspace removes the character before the caret, for
                    ' example "abc" with caret 2 becomes "ac".
                    m_internalBuffer.Remove(startPos - 1, 1)
                    m_ConfirmDlgResult = Windows.Forms.DialogResult.None
                    Exit Sub
                Else
                    Exit Sub
                End If
            End If
        End If

        ' Once the buffer reaches MaxLength, new characters are dropped.
        If m_internalBuffer.Length >= Me.MaxLength Then
            Exit Sub
        End If
        ' Example: buffer "ab" with caret 1 and 'x' typed gives "axb".
        m_internalBuffer.Insert(startPos, c)
        If String.Compare(oldText, Me.Text, False) <> 0 Then
            m_ConfirmDlgResult = Windows.Forms.DialogResult.None
        End If
    End Sub
#End Region

End Class
