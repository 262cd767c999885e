' A list-view control that browses a remote FTP folder, shows its entries, opens folders on
' double-click and downloads files to a local path the user picks. Connect replaces any existing
' client and resolves the starting folder. GetListing stores the target folder and starts a thread
' that only posts back to the UI thread, where the listing is fetched and the rows are rebuilt. A
' download passes its target to the worker through two fields that must be set before its thread
' starts. Client events are re-raised as this control's own events, so the host can show status,
' progress and errors.
Imports fenvibex.DataTools.Ftp
Imports System.IO
Imports System.Threading
Imports System.Windows.Forms

Public Class FtpListView

    ''' <summary>
    ''' WithEvents lets the Handles clauses below forward the client's error, progress and message
    ''' events. Any new client assigned here, through the property or in Connect, is wired up
    ''' automatically.
    ''' </summary>
    Private WithEvents m_ftpClient As FtpClient = Nothing
    ''' <summary>
    ''' An empty value means the folder is unknown, so the listing step asks the server for its
    ''' current folder first.
    ''' </summary>
    Private m_workingFolder As String = ""
    ''' <summary>
    ''' Built once from the control's font at construction, so later Font changes do not reach
    ''' directory rows.
    ''' </summary>
    Private m_directoryFont As Font

    Public Event WorkingFolderChanged(sender As FtpListView, newWorkingFolder As String)
    Public Event StatusMessage(sender As FtpListView, message As String)
    Public Event FtpError(sender As FtpListView, args As FtpErrorEventArgs)
    Public Event DownloadProgress(sender As FtpListView, args As FtpProgressEventArgs)
    Public Event DownloadComplete(sender As FtpListView, success As Boolean, localFileName As String)

    Public Property FtpClient As FtpClient
        Get
            Return m_ftpClient
        End Get
        Set(value As FtpClient)
            ' The previous client is not disposed here, unlike in Connect.
            m_ftpClient = value
        End Set
    End Property

    Public ReadOnly Property WorkingFolder As String
        Get
            Return m_workingFolder
        End Get
    End Property

    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        m_directoryFont = New Font(Me.Font, FontStyle.Bold)
    End Sub

    ''' <summary>
    ''' Returns True only when GetWorkingFolder succeeds for startingRemotePath; m_workingFolder is
    ''' passed as the target for the resolved path. Every exception, including one from constructing
    ''' the client, is reported through FtpError and yields False.
    ''' </summary>
    Public Function Connect(credentials As FtpCredentials, startingRemotePath As String) As Boolean
        Dim success As Boolean = False

        Try
            If (m_ftpClient IsNot Nothing) Then
                m_ftpClient.Dispose()
            End If

            m_ftpClient = New FtpClient(credentials.Server, credentials.UserName, credentials.Password)
            RaiseEvent StatusMessage(Me, "Connecting...")
            ' Lets the host repaint the status text before the blocking server call.
            Application.DoEvents()

            success = m_ftpClient.GetWorkingFolder(startingRemotePath, m_workingFolder, True)
        Catch ex As Exception
            ' Calls the handler directly, so host code sees connection failures through the same
            ' FtpError event as client errors.
            m_ftpClient_FtpError(m_ftpClient, New FtpErrorEventArgs("An error has occurred while trying to connect.", ex, Nothing))
        End Try

        Return success
    End Function

    ''' <summary>
    ''' Clears the rows but keeps m_workingFolder.
    ''' </summary>
    Public Sub Disconnect()
        If (m_ftpClient IsNot Nothing) Then
            m_ftpClient.Dispose()
            m_ftpClient = Nothing
        End If

        Me.Items.Clear()
    End Sub

    ''' <summary>
    ''' Does nothing when there is no client. The default empty folder makes the listing resolve the
    ''' server's current folder.
    ''' </summary>
    Public Sub GetListing(Optional workingFolder As String = "")
        If (Me.FtpClient IsNot Nothing) Then
            m_workingFolder = workingFolder

            Dim t As Thread
            t = New Thread(AddressOf getListingThread)
            t.Start()
        End If
    End Sub

    Private Sub addItem(item As FtpItem, Optional atIndex As Integer = -1)
        Dim lvItem As ListViewItem

        lvItem = New ListViewItem(item.Name)
        lvItem.Tag = item
        lvItem.SubItems.Add(IIf(item.IsDirectory, "", fenvibex.DataTools.Ftp.FtpClient.FormatFileSize(item.Size)))
        ' DateTime.MinValue is treated as an unknown date and leaves the column blank.
        lvItem.SubItems.Add(IIf(item.Created = DateTime.MinValue, "", item.Created))

        If (item.IsDirectory) Then
            lvItem.Font = m_directoryFont
            lvItem.ForeColor = Color.Blue
        End If

        ' Any index of -1 or below appends; the listing passes 0 to put the parent entry first.
        If (atIndex <= -1) Then
            Me.Items.Add(lvItem)
        Else
            Me.Items.Insert(atIndex, lvItem)
        End If
    End Sub

    Private Sub FtpListView_DoubleClick(sender As Object, e As EventArgs) Handles Me.DoubleClick
        If (Me.SelectedItems.Count = 1) Then
            Dim item As FtpItem

            ' Tag holds the FtpItem stored by addItem.
            item = Me.SelectedItems(0).Tag()

            If (item IsNot Nothing) Then
                RaiseEvent StatusMessage(Me, "")
                If (item.IsDirectory) Then
                    Dim path As String

                    path = m_workingFolder
                    ' Goes up one level by trimming the last three characters and then cutting at
                    ' the last slash: "/pub/docs/.." gives "/pub/docs", then "/pub". "/pub/.."
                    ' gives "/pub", then the empty string, which becomes the root "/".
                    If (item.FullName.EndsWith("..")) Then
                        path = item.FullName.Substring(0, item.FullName.Length - 3)
                        path = path.Substring(0, path.LastIndexOf("/"))
                        If (path.Length = 0) Then
                            path = "/"
                        End If
                    Else
                        path = item.FullName
                    End If

                    Me.GetListing(path)
                Else
                    Dim dialog As SaveFileDialog
                    dialog = New SaveFileDialog
                    dialog.CheckFileExists = False
                    dialog.FileName = item.Name
                    dialog.OverwritePrompt = True
                    dialog.RestoreDirectory = True
                    dialog.Title = "Download File"
                    If (dialog.ShowDialog(Me) = DialogResult.OK) Then
                        ' The control stays disabled until downloadFile's Finally block, which
                        ' blocks a second download from overwriting the fields below.
                        Me.Enabled = False
                        m_downloadLocalFileName = dialog.FileName
                        m_downloadItem = item
                        Dim t As Thread
                        t = New Thread(AddressOf downloadFile)
                        t.Start()
                    End If
                End If
            End If
        End If
    End Sub

    Private Sub m_ftpClient_FtpError(sender As Object, e As FtpErrorEventArgs) Handles m_ftpClient.FtpError
        RaiseEvent FtpError(Me, e)
    End Sub

    Private Sub m_ftpClient_FtpProgress(sender As Object, e As FtpProgressEventArgs) Handles m_ftpClient.FtpProgress
        RaiseEvent DownloadProgress(Me, e)
    End Sub

    Private Sub m_ftpClient_FtpProgressMessage(sender As Object, e As FtpProgressMessageEventArgs) Handles m_ftpClient.FtpProgressMessage
        RaiseEvent StatusMessage(Me, e.Message)
    End Sub

    Private Sub FtpListView_KeyUp(sender As Object, e As KeyEventArgs) Handles Me.KeyUp
        If (e.KeyCode = Keys.F5) Then
            ' Refreshes the current folder; if it is still empty, the listing resolves it from the
            ' server.
            Me.GetListing(m_workingFolder)
        End If
    End Sub

#Region "Get listing thread"

    Private Delegate Sub delegate_getListingThread()
    ''' <summary>
    ''' When called from the worker thread, it posts itself to the UI thread and returns. The posted
    ''' call then does all control updates and FTP calls on the UI thread, with DoEvents keeping the
    ''' UI painting between steps.
    ''' </summary>
    Private Sub getListingThread()
        If (Me.InvokeRequired) Then
            Dim d As delegate_getListingThread
            d = New delegate_getListingThread(AddressOf getListingThread)
            Me.BeginInvoke(d)
        Else
            Me.Cursor = Cursors.WaitCursor
            Me.Enabled = False
            Application.DoEvents()

            Try
                Dim success As Boolean = True

                If (m_workingFolder = "") Then
                    RaiseEvent StatusMessage(Me, "Retrieving remote path...")
                    Application.DoEvents()
                    success = Me.FtpClient.GetWorkingFolder("", m_workingFolder, True)
                End If

                If (success) Then
                    Dim items As SortedList(Of String, FtpItem)

                    items = New SortedList(Of String, FtpItem)
                    RaiseEvent StatusMessage(Me, "Getting directory listing...")
                    Application.DoEvents()

                    ' The pattern's negative lookbehind hides names ending in ".sha"; those
                    ' companion files are fetched along with ".enc" downloads instead.
                    If (Me.FtpClient.GetDirectoryListing(m_workingFolder, True, items, "^.*(?<!\.sha)$")) Then
                        ' Rows are cleared only after a successful listing, so a failed listing
                        ' leaves the old rows in place.
                        Me.Items.Clear()
                        Me.BeginUpdate()
                        Dim containsParent As Boolean = False
                        For Each item As FtpItem In items.Values
                            If (Not String.IsNullOrEmpty(item.Name)) Then
                                addItem(item)
                                If (item.Name = "..") Then containsParent = True
                            End If
                        Next
                        ' Adds a ".." entry at the top when the server sent none and the folder is
                        ' not the root, so the user can always go up.
                        If (Not containsParent) AndAlso (m_workingFolder <> "/") Then
                            Dim parentFolderItem As FtpItem
                            parentFolderItem = New FtpItem(m_workingFolder, "..")
                            parentFolderItem.Name = ".."
                            parentFolderItem.IsDirectory = True
                            addItem(parentFolderItem, 0)
                        End If
                        Me.EndUpdate()
                        Me.AutoResizeColumns(System.Windows.Forms.ColumnHeaderAutoResizeStyle.ColumnContent)
                        Dim totalWidth As Integer = 0
                        For i As Integer = 0 To Me.Columns.Count - 1
                            totalWidth += Me.Columns(i).Width
                        Next
                        ' Half of any spare width goes to the name column: with a client width of
                        ' 500 and columns totalling 300, the first column grows by 100.
                        If (totalWidth < Me.ClientSize.Width) Then
                            Me.Columns(0).Width += (Me.ClientSize.Width - totalWidth) * 0.5
                        End If

                        RaiseEvent WorkingFolderChanged(Me, m_workingFolder)
                        RaiseEvent StatusMessage(Me, "Done.")
                        ' Zero progress tells the host to reset any progress display.
                        RaiseEvent DownloadProgress(Me, New FtpProgressEventArgs(0, 0))
                    End If
                Else
                    ' Shown only when resolving the folder failed; a failed listing call gives no
                    ' message.
                    MessageBox.Show(Me, "Unable to get directory listing.", "", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
            Catch ex As Exception
                m_ftpClient_FtpError(m_ftpClient, New FtpErrorEventArgs("An error has occurred while trying to get the directory listing.", ex, Nothing))
            Finally
                Me.Cursor = Cursors.Default
                Me.Enabled = True
            End Try
        End If
    End Sub

#End Region

#Region "Download file thread"

    ''' <summary>
    ''' Set by the double-click handler before the download thread starts.
    ''' </summary>
    Private m_downloadLocalFileName As String
    Private m_downloadItem As FtpItem
    Private Delegate Sub delegate_downloadFile()
    ''' <summary>
    ''' Uses the same repost-to-UI-thread pattern as the listing. GetFile exceptions are not caught
    ''' here: Finally re-enables the control and the exception propagates.
    ''' </summary>
    Private Sub downloadFile()
        If (Me.InvokeRequired) Then
            Dim d As delegate_downloadFile
            d = New delegate_downloadFile(AddressOf downloadFile)
            Me.BeginInvoke(d)
        Else
            Application.DoEvents()

            Try
                If (Me.FtpClient.GetFile(Me.WorkingFolder, m_downloadItem.Name, New System.IO.FileInfo(m_downloadLocalFileName), True)) Then
                    ' Local timestamps copy the remote creation date; setFileTime swallows any
                    ' failure, such as an unrepresentable date.
                    setFileTime(m_downloadLocalFileName, m_downloadItem.Created)
                    ' For ".enc" files, the ".sha" file with the same base name in the same remote
                    ' folder is saved beside the local file. Remote "data.enc" saved as
                    ' "C:\out\copy.enc" fetches "data.sha" into "C:\out\copy.sha". The comparison
                    ' is case-sensitive, and a failure here does not change the reported success.
                    If (Path.GetExtension(m_downloadItem.Name) = ".enc") Then
                        'download sha file
                        Try
                            Dim localShaFileName = Path.GetDirectoryName(m_downloadLocalFileName) & Path.DirectorySeparatorChar & Path.GetFileNameWithoutExtension(m_downloadLocalFileName) & ".sha"
                            Me.FtpClient.GetFile(Me.WorkingFolder, Path.GetFileNameWithoutExtension(m_downloadItem.Name) & ".sha", New System.IO.FileInfo(localShaFileName), True)
                            setFileTime(localShaFileName, m_downloadItem.Created)
                        Catch
                        End Try
                    End If

                    RaiseEvent DownloadComplete(Me, True, m_downloadLocalFileName)
                Else
                    RaiseEvent DownloadComplete(Me, False, m_downloadLocalFileName)
                End If
            Finally
                Me.Enabled = True
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Sets the creation, access and write times in order; the first failure skips the remaining
    ''' ones and is ignored.
    ''' </summary>
    Private Sub setFileTime(localFileName As String, useDate As DateTime)
        Try
            File.SetCreationTime(localFileName, useDate)
            File.SetLastAccessTime(localFileName, useDate)
            File.SetLastWriteTime(localFileName, useDate)
        Catch ex As Exception
        End Try
    End Sub

#End Region

End Class
