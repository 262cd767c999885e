''' <summary>
''' A message box whose button sets include Edit / Delete / Cancel and whose answer is a
''' DialogResultEx. It can also offer a "Don't ask me again" check box.
''' </summary>
Public Class MessageBoxEx
    Inherits Form

    ''' <summary>
    ''' The answer ShowDialog returns. Each ShowDialog call resets it to Cancel or None before the
    ''' box opens, and the Click handler of a button overwrites it with that button's answer.
    ''' </summary>
    Private m_Result As DialogResultEx = DialogResultEx.None
    Private pbIcon As New PictureBox
    Private lblText As New Label
    Private pnlButtons As New FlowLayoutPanel
    Private chkDontAsk As New CheckBox

    Public Sub New()
        Me.New(False)
    End Sub

    ''' <summary>
    ''' The check box shows only when showDontAskAgain is True. The layout is fixed to a 400 by 150
    ''' client area, and ShowDialog fills the button panel anew on each call.
    ''' </summary>
    Public Sub New(ByVal showDontAskAgain As Boolean)
        MyBase.New()
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MinimizeBox = False
        Me.MaximizeBox = False
        Me.ShowInTaskbar = False
        Me.StartPosition = FormStartPosition.CenterParent
        Me.ClientSize = New Size(400, 150)

        pbIcon.SetBounds(12, 12, 32, 32)
        lblText.SetBounds(56, 12, 332, 70)
        chkDontAsk.Text = "Don't ask me again"
        chkDontAsk.SetBounds(12, 84, 376, 20)
        chkDontAsk.Visible = showDontAskAgain
        ' With right-to-left flow, the first button added sits at the right edge and each later
        ' one goes to its left.
        pnlButtons.FlowDirection = FlowDirection.RightToLeft
        pnlButtons.Dock = DockStyle.Bottom
        pnlButtons.Height = 40
        Me.Controls.AddRange(New Control() {pbIcon, lblText, chkDontAsk, pnlButtons})
    End Sub

    ''' <summary>
    ''' Whether "Don't ask me again" was ticked.
    ''' </summary>
    Public ReadOnly Property DontAskAgain() As Boolean
        Get
            Return chkDontAsk.Checked
        End Get
    End Property

    ''' <summary>
    ''' The box is built with False, so callers of this shared method never see the check box. The
    ''' Using block disposes the form once the answer has been read.
    ''' </summary>
    Public Shared Function Show(ByVal owner As IWin32Window, ByVal text As String, ByVal caption As String, ByVal buttons As MessageBoxButtonsEx, ByVal icon As MessageBoxIcon, ByVal defaultButton As MessageBoxDefaultButton) As DialogResultEx
        Using mb As New MessageBoxEx(False)
            Return mb.ShowDialog(owner, text, caption, buttons, icon, defaultButton)
        End Using
    End Function

    ''' <summary>
    ''' Shows the message and returns the answer of the button clicked; closing the box any other
    ''' way answers Cancel where the set has a Cancel button, else None.
    ''' </summary>
    Public Overloads Function ShowDialog(ByVal owner As IWin32Window, ByVal text As String, ByVal caption As String, ByVal buttons As MessageBoxButtonsEx, ByVal icon As MessageBoxIcon, ByVal defaultButton As MessageBoxDefaultButton) As DialogResultEx
        Me.Text = caption
        lblText.Text = text
        ' Error and Stop share Hand's value, Warning shares Exclamation's and Asterisk shares
        ' Information's, so they land in those cases; Question and any other value reach Case
        ' Else.
        Select Case icon
            Case MessageBoxIcon.None
                pbIcon.Visible = False
            Case MessageBoxIcon.Hand
                pbIcon.Image = SystemIcons.Error.ToBitmap
            Case MessageBoxIcon.Information
                pbIcon.Image = SystemIcons.Information.ToBitmap
            Case MessageBoxIcon.Exclamation
                pbIcon.Image = SystemIcons.Exclamation.ToBitmap
            Case Else
                pbIcon.Image = SystemIcons.Question.ToBitmap
        End Select

        Dim answers As DialogResultEx()
        Select Case buttons
            Case MessageBoxButtonsEx.OKCancel
                answers = {DialogResultEx.OK, DialogResultEx.Cancel}
            Case MessageBoxButtonsEx.AbortRetryIgnore
                answers = {DialogResultEx.Abort, DialogResultEx.Retry, DialogResultEx.Ignore}
            Case MessageBoxButtonsEx.YesNoCancel
                answers = {DialogResultEx.Yes, DialogResultEx.No, DialogResultEx.Cancel}
            Case MessageBoxButtonsEx.YesNo
                answers = {DialogResultEx.Yes, DialogResultEx.No}
            Case MessageBoxButtonsEx.RetryCancel
                answers = {DialogResultEx.Retry, DialogResultEx.Cancel}
            Case MessageBoxButtonsEx.EditDeleteCancel
                answers = {DialogResultEx.Edit, DialogResultEx.Delete, DialogResultEx.Cancel}
            Case Else
                answers = {DialogResultEx.OK}
        End Select

        ' Clearing removes the buttons of an earlier call, so a box shown twice does not stack two
        ' sets.
        pnlButtons.Controls.Clear()
        ' For YesNoCancel, closing from the title bar answers Cancel; for YesNo, which has no
        ' Cancel, it answers None.
        m_Result = If(Array.IndexOf(answers, DialogResultEx.Cancel) > -1, DialogResultEx.Cancel, DialogResultEx.None)
        ' The panel runs right to left, so the buttons are added last first.
        For i As Integer = answers.Length - 1 To 0 Step -1
            ' The answer is declared inside the loop body, so each handler captures its own value
            ' rather than the last one.
            Dim answer As DialogResultEx = answers(i)
            Dim btn As New Button
            btn.Text = ButtonText(answer)
            ' Closing a modal form ends MyBase.ShowDialog, which lets the function return the
            ' m_Result just set.
            AddHandler btn.Click, Sub()
                                      m_Result = answer
                                      Me.Close()
                                  End Sub
            pnlButtons.Controls.Add(btn)
            ' MessageBoxDefaultButton's Button1, Button2 and Button3 are 0, &H100 and &H200, so
            ' dividing by &H100 gives the answer index 0, 1 or 2. Button2 with YesNoCancel gives
            ' 1, so No becomes the AcceptButton. An index past the set, such as Button3 with
            ' OKCancel, leaves no AcceptButton set.
            If i = CInt(defaultButton) \ &H100 Then Me.AcceptButton = btn
        Next

        ' The standard DialogResult returned here is ignored; the answer comes only from m_Result.
        MyBase.ShowDialog(owner)
        Return m_Result
    End Function

    ''' <summary>
    ''' The "&amp;" marks the letter used as the Alt access key; OK and Cancel have none. Every
    ''' answer in ShowDialog's sets except Delete has its own case, so only Delete falls to Case
    ''' Else.
    ''' </summary>
    Private Shared Function ButtonText(ByVal answer As DialogResultEx) As String
        Select Case answer
            Case DialogResultEx.OK : Return "OK"
            Case DialogResultEx.Cancel : Return "Cancel"
            Case DialogResultEx.Abort : Return "&Abort"
            Case DialogResultEx.Retry : Return "&Retry"
            Case DialogResultEx.Ignore : Return "&Ignore"
            Case DialogResultEx.Yes : Return "&Yes"
            Case DialogResultEx.No : Return "&No"
            Case DialogResultEx.Edit : Return "&Edit"
            Case Else : Return "&Delete"
        End Select
    End Function
End Class
