Imports System.Drawing
Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.IO
Imports Scripting
Imports System.Diagnostics
Imports System.Collections.Generic
Imports System.Runtime.InteropServices
''' <summary>
''' ExplorerTreeView Class, inherits from TreeView
''' </summary>
<Obsolete("ExplorerTreeView is obselete, you should use ExpTree instead.", True), Designer("ExplorerTreeViewDesigner", "System.ComponentModel.Design.IRootDesigner"), Description("Explorer TreeView Control")> _
Public Class ExplorerTreeView
    Inherits TreeView

    Protected Class ExplorerTreeViewDesigner
    End Class

#Region "Declarations"
    Private m_bHideCheckEvent As Boolean = False
    Private m_hshFileIcons As Hashtable
    Private m_hshDriveIcons As Hashtable
    Private m_ilExplorer As ImageList
    Private m_SelectedNodes As String()
    Private m_sLimitToFilePatterns As ArrayList
    Private m_bShowFoldersOnly As Boolean = False
    ''' <summary>
    ''' Keys into the Hashtable held in each node's Tag. ISDIR and TRAVCHK values are stored as
    ''' the strings "True" and "False", not as Booleans.
    ''' </summary>
    Public Enum TagItem
        TRAVCHK = 1
        PATH = 2
        ISDIR = 3
    End Enum
#End Region


#Region "Events"
    Public Event SelectionMade(ByVal sender As Object, ByVal e As TreeViewEventArgs)
    Public Event NodeChecked(ByVal sender As Object, ByVal e As TreeViewEventArgs)
    Public Event NodeUnchecked(ByVal sender As Object, ByVal e As TreeViewEventArgs)
#End Region

#Region "Properties"

    ''' <summary>
    ''' Property SelectedNodes As String()
    ''' </summary>
    Public Property SelectedNodes() As String()
        Get
            Return m_SelectedNodes
        End Get
        Set(ByVal Value As String())
            ' Assigning Nothing stores it but leaves the current check marks as they are. Any
            ' other value re-applies check marks to every loaded node without raising
            ' NodeChecked or NodeUnchecked.
            m_SelectedNodes = Value
            If Not IsNothing(m_SelectedNodes) Then
                SetSelectedNodes(Me.Nodes)
            End If
        End Set
    End Property


    ''' <summary>
    ''' Property LimitToFilePatterns As ArrayList
    ''' </summary>
    ''' <remarks>Permitted glob patterns</remarks>
    Public ReadOnly Property LimitToFilePatterns() As ArrayList
        Get

            ' Created lazily, so this never returns Nothing. Entries are search patterns
            ' passed to Directory.GetFiles, one at a time.
            If m_sLimitToFilePatterns Is Nothing Then
                m_sLimitToFilePatterns = New ArrayList
            End If
            Return m_sLimitToFilePatterns
        End Get
    End Property


    ''' <summary>
    ''' Property ShowFoldersOnly As Boolean
    ''' </summary>
    Public Property ShowFoldersOnly() As Boolean
        Get
            Return m_bShowFoldersOnly
        End Get
        Set(ByVal Value As Boolean)
            ' Only folders populated after the change are affected. Call FillExplorer to
            ' rebuild the existing nodes.
            m_bShowFoldersOnly = Value
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Sub SelectNode
    ''' </summary>
    ''' <param name="_FullPath"></param>
    Public Sub SelectNode(ByVal _FullPath As String)
        Dim sw As New Stopwatch
        sw.Start()
        Dim fsi As FileSystemInfo
        If File.Exists(_FullPath) Then
            fsi = New FileInfo(_FullPath)
        Else
            fsi = New DirectoryInfo(_FullPath)
        End If
        ' FullName turns a relative path into an absolute one so it can be prefix-matched
        ' against node paths; an existing file becomes FileInfo and anything else
        ' DirectoryInfo.
        _selectNode(Me.Nodes, fsi.FullName)
        sw.Stop()
    End Sub

    ''' <summary>
    ''' Sub _selectNode
    ''' </summary>
    ''' <param name="nodes"></param>
    ''' <param name="_FullPath"></param>
    Private Sub _selectNode(ByVal nodes As TreeNodeCollection, ByVal _FullPath As String)
        Dim subnodes As TreeNodeCollection = Nothing
        Dim oHash As Hashtable = Nothing
        ' Walks down one level per call: the first node whose path is a prefix of the target
        ' is expanded and selected, and its children are searched next. Expanding first
        ' matters, because BeforeExpand loads the level below the children.
        For Each tn As TreeNode In nodes
            oHash = DirectCast(tn.Tag, Hashtable)
            If Not IsNothing(oHash) Then
                Dim sNodePath As String = CStr(oHash(TagItem.PATH))
                If _FullPath = sNodePath OrElse _FullPath.StartsWith(sNodePath.TrimEnd(Path.DirectorySeparatorChar) & Path.DirectorySeparatorChar) Then
                    tn.Expand()
                    Me.SelectedNode = tn
                    subnodes = tn.Nodes
                    Exit For
                End If
            End If
        Next
        ' oHash still holds the matched node's tag here because of Exit For. The walk stops
        ' when no node matches or the matched path equals the target exactly.
        If Not IsNothing(subnodes) AndAlso _FullPath <> oHash(TagItem.PATH) Then
            _selectNode(subnodes, _FullPath)
        End If
    End Sub


    ''' <summary>
    ''' Function FindSelectedNode As Boolean
    ''' </summary>
    ''' <param name="_Path"></param>
    ''' <remarks>Do we need to show this in the Checked state</remarks>
    Private Function FindSelectedNode(ByVal _Path As String) As Boolean
        Dim bFound As Boolean = False
        Dim i As Integer = 0
        If Not IsNothing(m_SelectedNodes) Then
            ' Comparison is exact and case-sensitive, so entries must match node paths in
            ' form. Drive roots end with a separator ("C:\") and folders come from
            ' DirectoryInfo.FullName. Nothing or an empty array returns False.
            While Not bFound And (i < m_SelectedNodes.Length)
                If m_SelectedNodes(i) = _Path Then bFound = True
                i = i + 1
            End While
        End If
        Return bFound
    End Function


    ''' <summary>
    ''' Sub SetSelectedNodes
    ''' </summary>
    ''' <param name="_Nodes"></param>
    Private Sub SetSelectedNodes(ByVal _Nodes As TreeNodeCollection)
        For Each _Node As TreeNode In _Nodes
            ' DirectCast assumes every node carries a Hashtable tag, which holds for all nodes
            ' this control adds.
            DirectCast(_Node.Tag, Hashtable)(TagItem.TRAVCHK) = Boolean.FalseString

            'Flag that we don't want to fire the checkstate change event
            m_bHideCheckEvent = True

            If FindSelectedNode(DirectCast(_Node.Tag, Hashtable)(TagItem.PATH)) Then
                _Node.Checked = True
            Else
                _Node.Checked = False
            End If
            If _Node.GetNodeCount(False) > 0 Then
                Call SetSelectedNodes(_Node.Nodes)
            End If
        Next
    End Sub
    '
    'Sub New
    ' 
    'NOTES: constructor of the class
    '

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        m_hshFileIcons = New Hashtable
        m_hshDriveIcons = New Hashtable
        m_ilExplorer = New ImageList
    End Sub

    '
    'sub OnCreateControl
    'NOTES: Called once the control has been initialised
    '       Set up the treeview control, including it's imagelist
    '       and connected to the filesystem
    '
    Protected Overrides Sub OnCreateControl()
        MyBase.OnCreateControl()
        ' The tree is filled only once the control is created, so SelectedNodes and the
        ' filters set before that take effect on the first fill.
        FillExplorer()
    End Sub
    '
    'Sub FillExplorer
    'NOTES: Fill the Tree control with from the filesystem and
    '       any network connections
    '       GETS slow for high volumn networks
    '

    Public Sub FillExplorer()
        Dim imageIndex As Integer
        Dim node As TreeNode
        Dim fso As New Scripting.FileSystemObject
        Dim drv As Drive

        Dim htbench As New Hashtable
        Dim sw As New Stopwatch

        Me.ImageList = Me.m_ilExplorer
        ' Clearing removes all nodes, but the icon caches and image list persist, so existing
        ' image indexes stay valid across refills.
        Me.Nodes.Clear()
        For Each drv In fso.Drives
            sw.Start()
            node = Me.Nodes.Add(getDriveDisplayName(drv))
            node.Tag = New Hashtable
            ' Type 3 is a remote drive, keyed by its share name. Other drives use the drive
            ' path, for example "C:" plus the separator gives "C:\".
            If drv.DriveType = 3 Then ' Remote:
                DirectCast(node.Tag, Hashtable)(TagItem.PATH) = drv.ShareName + Path.DirectorySeparatorChar
            Else
                DirectCast(node.Tag, Hashtable)(TagItem.PATH) = drv.Path + Path.DirectorySeparatorChar
            End If
            DirectCast(node.Tag, Hashtable)(TagItem.ISDIR) = Boolean.TrueString

            ' With no preselection every node is left unchecked. Otherwise a path found in
            ' SelectedNodes is checked without raising NodeChecked.
            If m_SelectedNodes Is Nothing Then
                DirectCast(node.Tag, Hashtable)(TagItem.TRAVCHK) = Boolean.TrueString
            ElseIf FindSelectedNode(DirectCast(node.Tag, Hashtable)(TagItem.PATH)) Then
                DirectCast(node.Tag, Hashtable)(TagItem.TRAVCHK) = Boolean.FalseString
                'Flag that we don't want to fire the checkstate change event
                m_bHideCheckEvent = True
                node.Checked = True
            Else
                DirectCast(node.Tag, Hashtable)(TagItem.TRAVCHK) = Boolean.TrueString
            End If
            imageIndex = getImageIndex(drv.Path)

            With node
                .ImageIndex = imageIndex
                .SelectedImageIndex = imageIndex
            End With

            addToTree(node, DirectCast(node.Tag, Hashtable)(TagItem.PATH))
            sw.Stop()
            ' htbench.Add throws on a duplicate key, so each drive display name must be
            ' unique.
            htbench.Add(node.Text, sw.Elapsed.ToString)

        Next
        fso = Nothing
    End Sub
    '
    'Sub addToTree
    'NOTES: add nodes to the treeview control as they are
    '       selected by the user.  This stops huge overheads
    '

    Private Sub addToTree(ByRef _rootNode As TreeNode, ByVal _strPath As String)
        ' Any exception, for example a drive that is not ready or a folder that cannot be
        ' read, ends the scan silently. The node keeps whatever children were added before the
        ' failure.
        Try

            Dim fi As FileInfo
            Dim nd As TreeNode
            Dim di As DirectoryInfo
            ' Folders are added before files, so they appear first under each node.
            For Each strPath As String In Directory.GetDirectories(_strPath)
                di = New DirectoryInfo(strPath)
                nd = _rootNode.Nodes.Add(di.Name)
                nd.ImageIndex = getImageIndex(strPath)
                nd.SelectedImageIndex = nd.ImageIndex
                nd.Tag = New Hashtable
                DirectCast(nd.Tag, Hashtable)(TagItem.PATH) = di.FullName
                DirectCast(nd.Tag, Hashtable)(TagItem.ISDIR) = Boolean.TrueString
                If m_SelectedNodes Is Nothing Then
                    DirectCast(nd.Tag, Hashtable)(TagItem.TRAVCHK) = Boolean.TrueString
                ElseIf FindSelectedNode(di.FullName) Then
                    DirectCast(nd.Tag, Hashtable)(TagItem.TRAVCHK) = Boolean.FalseString
                    'Flag that we don't want to fire the checkstate change event
                    m_bHideCheckEvent = True
                    nd.Checked = True
                Else
                    DirectCast(nd.Tag, Hashtable)(TagItem.TRAVCHK) = Boolean.TrueString
                End If
            Next
            If Not Me.ShowFoldersOnly Then
                ' An empty pattern list temporarily gets "*" so every file is listed. It is
                ' removed again below, so callers still see an empty list.
                If (Me.LimitToFilePatterns.Count = 0) Then
                    Me.LimitToFilePatterns.Add("*")
                End If
                For Each sPattern As String In Me.LimitToFilePatterns
                    Dim saFiles() As String
                    saFiles = Directory.GetFiles(_strPath, sPattern)
                    For Each strPath As String In saFiles
                        fi = New FileInfo(strPath)
                        nd = _rootNode.Nodes.Add(fi.Name)
                        nd.ImageIndex = getImageIndex(strPath)
                        nd.SelectedImageIndex = nd.ImageIndex
                        nd.Tag = New Hashtable
                        DirectCast(nd.Tag, Hashtable)(TagItem.PATH) = fi.FullName
                        DirectCast(nd.Tag, Hashtable)(TagItem.ISDIR) = Boolean.FalseString
                        If m_SelectedNodes Is Nothing Then
                            DirectCast(nd.Tag, Hashtable)(TagItem.TRAVCHK) = Boolean.TrueString
                        ElseIf FindSelectedNode(fi.FullName) Then
                            DirectCast(nd.Tag, Hashtable)(TagItem.TRAVCHK) = Boolean.FalseString
                            'Flag that we don't want
                            'to fire the checkstate change event
                            m_bHideCheckEvent = True
                            nd.Checked = True
                        Else
                            DirectCast(nd.Tag, Hashtable)(TagItem.TRAVCHK) = Boolean.TrueString
                        End If
                    Next
                Next
                If Me.LimitToFilePatterns.Contains("*") AndAlso (Me.LimitToFilePatterns.Count = 1) Then
                    Me.LimitToFilePatterns.Remove("*")
                End If

            End If
        Catch
        End Try
    End Sub
    '
    'Function getDriveDisplayName
    '
    'NOTES:The name of the drive used to identify the root directory
    '       varies depending on the drive type.
    '       Base name on drive type and volume name
    '
    Private Function getDriveDisplayName(ByRef _Drive As Scripting.Drive) As String
        Dim strName As String = String.Empty
        Dim strDisplayName As String = String.Empty
        Select Case _Drive.DriveType
            'CDRom = 4, Fixed = 2, Network = 3, RAMDisk = 5, Removable = 1, Unknown = 0
            Case DriveTypeConst.Removable      'Floppy Disk
                strName = "Floppy Disk"
            Case DriveTypeConst.Fixed         'Local Disk
                strName = "Local Disk"
            Case DriveTypeConst.Remote         'Network Drive
                If Not _Drive.ShareName = String.Empty Then
                    strName = _Drive.ShareName
                Else
                    strName = "Remote Disk"
                End If
            Case DriveTypeConst.CDRom        'Compact Disk
                strName = "Compact Disk"
        End Select
        ' A ready non-remote drive with a volume label shows the label instead of the type
        ' name. For example, an unlabelled fixed drive C: shows "Local Disk [C:]".
        If (_Drive.IsReady) AndAlso ((Not _Drive.VolumeName = String.Empty) And (Not _Drive.DriveType = 3)) Then
            strName = _Drive.VolumeName
        End If
        If Not strName = String.Empty Then
            If Not _Drive.Path = String.Empty Then
                strDisplayName = strName + " [" + _Drive.Path + "]"
            Else
                strDisplayName = strName
            End If
        Else
            ' Drive types with no case above, such as RAM disk or unknown, fall back to the
            ' bare drive path.
            strDisplayName = _Drive.Path
        End If
        Return strDisplayName
    End Function 'getDriveDisplayName

    'BeforeExpand
    '
    Private Sub ExplorerTreeView_BeforeExpand(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewCancelEventArgs) Handles Me.BeforeExpand
        Dim nd As TreeNode
        Dim parentNode As TreeNode = e.Node
        ' A checked node cannot be expanded.
        If parentNode.Checked Then
            e.Cancel = True
        Else
            ' Length > 3 skips drive roots such as "C:\" (3 characters), so drive icons are
            ' not fetched again.
            If DirectCast(parentNode.Tag, Hashtable)(TagItem.PATH).Trim.Length > 3 Then
                parentNode.ImageIndex = getImageIndex(DirectCast(parentNode.Tag, Hashtable)(TagItem.PATH).Trim)
                parentNode.SelectedImageIndex = parentNode.ImageIndex
            End If
            Me.Cursor = Cursors.WaitCursor
            ' Children are filled one level ahead so they show expand buttons. A child still
            ' having no nodes, such as an empty folder, is scanned again on every expand.
            For Each nd In parentNode.Nodes
                If nd.GetNodeCount(False) = 0 Then
                    addToTree(nd, DirectCast(nd.Tag, Hashtable)(TagItem.PATH))
                End If
            Next
            Me.Cursor = Cursors.Default
        End If
    End Sub


    'BeforeCollapse
    '

    Private Sub ExplorerTreeView_BeforeCollapse(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewCancelEventArgs) Handles Me.BeforeCollapse
        Dim parentNode As TreeNode = e.Node
        If DirectCast(parentNode.Tag, Hashtable)(TagItem.PATH).Trim.Length > 3 Then
            parentNode.ImageIndex = getImageIndex(DirectCast(parentNode.Tag, Hashtable)(TagItem.PATH).Trim)
            parentNode.SelectedImageIndex = parentNode.ImageIndex
        End If
    End Sub

    '
    'Sub ExplorerTreeView_AfterSelect
    'NOTES: Event handler for when node selected
    '

    Private Sub ExplorerTreeView_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles Me.AfterSelect
        RaiseEvent SelectionMade(sender, e)
    End Sub
    '
    'Function getImageIndex
    'NOTES: Returns an index to the treeview image list
    '       Ensures that there are no identical images in the image list
    '       by keeping track of them in a hashtable and retrieving the previously
    '       added index
    '
    Private Function getImageIndex(ByVal fullFileName As String) As Integer
        Dim shIcon As Icon
        ' Index 0 is returned when no icon can be obtained.
        Dim imageIndex As Integer = 0
        If File.Exists(fullFileName) Then
            Dim Extn As String = ""
            ' The cache key runs from the first "." in the full path to the end, so
            ' "C:\docs\report.txt" gives ".txt". Files with no dot share the key "".
            If fullFileName.IndexOf(".") >= 0 Then
                Extn = fullFileName.Substring(fullFileName.IndexOf("."), fullFileName.Length - fullFileName.IndexOf("."))
            End If
            If Not m_hshFileIcons.Contains(Extn) Then
                shIcon = ShellIcon.GetSmallIcon(fullFileName)
                If Not shIcon Is Nothing Then
                    ' The index is taken as Images.Count before the Add, so it equals the new
                    ' image's position.
                    imageIndex = m_ilExplorer.Images.Count
                    m_hshFileIcons.Add(Extn, imageIndex)
                    m_ilExplorer.Images.Add(shIcon)
                End If
            Else
                imageIndex = CInt(m_hshFileIcons(Extn))
            End If
        Else
            ' Folders and drives are looked up by path rather than by extension and cached
            ' under the Icon object.
            shIcon = ShellIcon.GetSmallIcon(fullFileName)
            If Not shIcon Is Nothing Then
                If Not m_hshDriveIcons.Contains(shIcon) Then
                    imageIndex = m_ilExplorer.Images.Count
                    m_hshDriveIcons.Add(shIcon, imageIndex)
                    m_ilExplorer.Images.Add(shIcon)
                Else
                    imageIndex = CInt(m_hshDriveIcons(shIcon))
                End If
            End If
        End If
        Return imageIndex
    End Function

    '
    'Sub ExplorerTreeView_AfterCheck
    'NOTES: There seems to be a bug in treeview which causes this
    '       event handler to fire once for EACH child node AS
    '       THIS SUB IS FIRED EVERY TIME A node is checked
    '
    Private Sub ExplorerTreeView_AfterCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles Me.AfterCheck
        Dim parentNode As TreeNode = e.Node
        If Not m_bHideCheckEvent Then
            'Only do this if this is not a treeview event
            '(ie raised by the FillTree procedure)
            If parentNode.IsExpanded Then parentNode.Collapse()
            If parentNode.Checked Then
                RaiseEvent NodeChecked(sender, e)
            Else
                RaiseEvent NodeUnchecked(sender, e)
            End If
        End If
        m_bHideCheckEvent = False
    End Sub

End Class
#Region "Shell Information"
Public Class ShellIcon
    '
    ' Class to hold the Win32 API for retrieving a SHFILEINFO and icon
    '

    '
    ' this struct defines the SHFILEINFO structure to receive information from
    ' the SHGetFileInfo() function
    '
    Private Structure SHFILEINFO
        ' a handle to the icon that represents the file

        Public hIcon As IntPtr
        ' the index of the icon image within the system image list

        Public iIcon As Integer
        ' an array of values that indicates the attributes of the file object

        Public dwAttributes As Integer
        ' the display name of the file as it appears in the Windows Shell

        <MarshalAs(UnmanagedType.LPStr)> _
        Public szDisplayName As String
        ' the string name of the file object type

        <MarshalAs(UnmanagedType.LPStr)> _
        Public szTypeName As String
    End Structure

    '
    ' Path to file to get the icon for. The ByVal String declaration uses
    ' the vbByRefStr marshaling to convert it to the type required
    ' when calling the Win32 API.
    '
    Private Declare Auto Function SHGetFileInfo Lib "shell32" ( _
    ByVal pszPath As String, _
    ByVal dwFileAttributes As Integer, _
    ByRef psfi As SHFILEINFO, _
    ByVal cbFileInfo As Integer, _
    ByVal uFlags As Integer) As Integer

    Private Declare Function DestroyIcon Lib "user32" (ByVal hIcon As IntPtr) As Boolean

    Const SHGFI_SMALLICON As Integer = &H1
    Const SHGFI_LARGEICON As Integer = &H0
    Const SHGFI_ICON As Integer = &H100
    Const SHGFI_USEFILEATTRIBUTES As Integer = &H10

    '
    ' This fxn is used to return the small icon for the file which is in the passed FileSystemInfo object.
    '
    Public Shared Function GetSmallIcon(ByVal fsi As FileSystemInfo) As Icon
        Dim smallIcon As Icon
        Dim shinfo As New SHFILEINFO
        Dim cbFileInfo As Integer = Marshal.SizeOf(shinfo)
        ' SHGFI_USEFILEATTRIBUTES makes the shell choose the icon from the name and the
        ' attributes passed in, rather than by reading the file.
        Dim uFlags As Integer = SHGFI_ICON Or SHGFI_USEFILEATTRIBUTES Or SHGFI_SMALLICON
        Try
            SHGetFileInfo(fsi.FullName, fsi.Attributes, shinfo, _
                           cbFileInfo, uFlags)
            ' Any exception leaves the result Nothing, which callers treat as no icon.
            smallIcon = System.Drawing.Icon.FromHandle(shinfo.hIcon)
        Catch ex As Exception
            smallIcon = Nothing
        End Try
        Return smallIcon
    End Function

    '
    ' This fxn is used to return the small icon for the file whose fully
    ' qualified name is passed to the the method as an argument.
    '
    Public Shared Function GetSmallIcon(ByVal fullFileName As String) As Icon
        Dim smallIcon As Icon
        Dim shinfo As New SHFILEINFO
        Try
            ' With no attribute flag the shell reads the actual path, so this overload also
            ' serves folders and drives.
            SHGetFileInfo(fullFileName, _
                          0, _
                          shinfo, _
                          Marshal.SizeOf(shinfo), _
                          SHGFI_ICON Or SHGFI_SMALLICON)
            smallIcon = DirectCast(System.Drawing.Icon.FromHandle(shinfo.hIcon).Clone(), Icon)
            DestroyIcon(shinfo.hIcon)
        Catch ex As Exception
            smallIcon = Nothing
        End Try
        Return smallIcon
    End Function
End Class
#End Region
