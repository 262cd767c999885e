' Runs a folder browser and, when NewUI is on, scrolls the dialog's selected tree item into view.
' DoBrowse resets the retry state and starts a 500 ms timer before calling the base DoBrowse. On
' each tick the timer finds the top-level window by its caption, then the tree view through two
' dialog-item lookups, then the selected item, and asks the tree to make that item visible. The
' window and item handles are cached across ticks. ShowDialog passes SelectedPath in, stores the
' returned path, and maps it to OK or Cancel.
Imports System.Runtime.InteropServices
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Windows.Forms
Imports System.Windows.Forms.Design
Imports System.Drawing
Imports System.Drawing.Design
Imports System.Timers
Imports fenvibex.DataTools

#Region " fenvibex.FolderBrowserEx "

Public Class FolderBrowserEx : Inherits FolderBrowser

#Region " Controls "

    Private WithEvents m_Timer As System.Timers.Timer = Nothing
    ''' <summary>
    ''' Ticks left before giving up; DoBrowse sets it back to 4 and each tick lowers it by one while
    ''' it is above zero.
    ''' </summary>
    Private m_TimerRetries As Integer = 4

#End Region

#Region " Main Code "

    Const _retryInterval As Integer = 500

    Public SelectedPath As String = String.Empty

    ''' <summary>
    ''' Matched exactly against the window caption; FindWindow is given Nothing as the class name,
    ''' so any class matches.
    ''' </summary>
    Const _topLevelSearchString As String = "Browse For Folder"
    Const _dlgItemBrowseControl As Integer = 0
    Const _dlgItemTreeView As Integer = 100

    Dim m_treeviewHwnd As IntPtr = IntPtr.Zero
    Dim m_treeviewItem As IntPtr = IntPtr.Zero

    ''' <summary>
    ''' With the 500 ms interval and 4 retries, ticks come at about 500, 1000, 1500 and 2000 ms; if
    ''' none succeeds, the tick at about 2500 ms takes the Else branch.
    ''' </summary>
    Private Sub m_Timer_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles m_Timer.Elapsed
        If m_TimerRetries > 0 Then
            m_TimerRetries -= 1

            If m_treeviewHwnd = IntPtr.Zero Then
                ' Find the top-level window
                Dim topHwnd As IntPtr = WindowsAPI.FindWindow(Nothing, _topLevelSearchString)
                ' Next, find the dlgItemBrowseControl window
                If Not (topHwnd = IntPtr.Zero) Then
                    Dim dlgItemBrowseControlHwnd As IntPtr = WindowsAPI.GetDlgItem(topHwnd, _dlgItemBrowseControl)
                    ' This window contains the TreeView as a child - get it
                    If Not (dlgItemBrowseControlHwnd = IntPtr.Zero) Then
                        m_treeviewHwnd = WindowsAPI.GetDlgItem(dlgItemBrowseControlHwnd, _dlgItemTreeView)
                    End If
                End If
            End If

            If Not (m_treeviewHwnd = IntPtr.Zero) Then
                ' Now that we have the TreeView handle, get the handle of the HTREEITEM
                If m_treeviewItem = IntPtr.Zero Then
                    ' TVGN_CARET asks for the tree view's currently selected item.
                    m_treeviewItem = WindowsAPI.SendMessage(New HandleRef(Nothing, m_treeviewHwnd), WindowsAPI.TVM_GETNEXTITEM, New IntPtr(WindowsAPI.TVGN_CARET), IntPtr.Zero)
                End If
            End If

            If Not (m_treeviewItem = IntPtr.Zero) Then
                ' Once we have the HTREEITEM, bring it into view
                Dim retVal As Integer = WindowsAPI.SendMessage(New HandleRef(Nothing, m_treeviewHwnd), WindowsAPI.TVM_ENSUREVISIBLE, IntPtr.Zero, m_treeviewItem)
                ' A nonzero result ends polling; retries are set to zero and the timer stops, so
                ' the keystroke fallback never runs.
                If Not (retVal = 0) Then
                    m_TimerRetries = 0
                    m_Timer.Stop()
                End If
            End If
        Else
            m_Timer.Stop()

            ' Reached only after every retry has failed; the keys go to whichever window has
            ' focus.
            SendKeys.SendWait("{TAB}{TAB}{DOWN}{DOWN}{UP}{UP}")
        End If
    End Sub

    Public Overloads Function ShowDialog() As System.Windows.Forms.DialogResult

        SelectedPath = DoBrowse(SelectedPath)

        ' An empty or Nothing path gives Cancel; any other path gives OK.
        Return IIf(String.IsNullOrEmpty(SelectedPath), System.Windows.Forms.DialogResult.Cancel, System.Windows.Forms.DialogResult.OK)

    End Function

    Protected Overloads Overrides Function DoBrowse(ByVal startPath As String) As String
        If MyBase.NewUI Then
            m_TimerRetries = 4
            m_treeviewHwnd = IntPtr.Zero
            m_treeviewItem = IntPtr.Zero
            ' Disposes the timer left from an earlier call; assigning the WithEvents field moves
            ' the Elapsed handler to the new timer.
            If m_Timer IsNot Nothing Then
                m_Timer.Dispose()
            End If
            m_Timer = New System.Timers.Timer(_retryInterval)
            m_Timer.Start()
        End If

        Return MyBase.DoBrowse(startPath)
    End Function

#End Region

#Region " Constructor "

    Public Sub New(ByVal owner As IWin32Window, _
                   Optional ByVal description As String = Nothing, _
                   Optional ByVal defaultFolderPath As String = Nothing, _
                   Optional ByVal showNewFolderButton As Boolean = True, _
                   Optional ByVal showStatus As Boolean = True)
        MyBase.New(owner.Handle)
        MyBase.Title = description
        ' Becomes the start path that ShowDialog passes to DoBrowse.
        SelectedPath = defaultFolderPath
        MyBase.NewUI = showNewFolderButton
        MyBase.ShowStatus = showStatus
    End Sub

    Public Sub New(Optional ByVal description As String = Nothing, _
                   Optional ByVal defaultFolderPath As String = Nothing, _
                   Optional ByVal showNewFolderButton As Boolean = True, _
                   Optional ByVal showStatus As Boolean = True)
        MyBase.New(IntPtr.Zero)
        MyBase.Title = description
        SelectedPath = defaultFolderPath
        MyBase.NewUI = showNewFolderButton
        MyBase.ShowStatus = showStatus
    End Sub

#End Region

End Class
#End Region
