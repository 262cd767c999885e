' STAND-IN: a small replacement for ExpTreeLib's ExpTree control (an Explorer-style folder tree),
' written for this suite. It is a TreeView of the real folders under one root folder, read as
' each node is expanded, and leaves out the folders listed in ExcludedFolders.
Imports WinFormControls.ExpTreeLib

Public Class ExpTree
    Inherits TreeView

    Private Const Placeholder As String = " : "
    Private ReadOnly m_Excluded As New List(Of String)

    Public Sub New()
        MyBase.New()
        SystemImageListManager.SetTreeViewImageList(Me, False)
    End Sub

    ''' <summary>
    ''' Paths of folders the tree does not show.
    ''' </summary>
    <System.ComponentModel.Browsable(False), _
     System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property ExcludedFolders() As List(Of String)
        Get
            Return m_Excluded
        End Get
    End Property

    ''' <summary>
    ''' The folder of the selected node, or Nothing.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property SelectedItem() As CShItem
        Get
            If Me.SelectedNode Is Nothing Then Return Nothing
            Return TryCast(Me.SelectedNode.Tag, CShItem)
        End Get
    End Property

    ''' <summary>
    ''' Builds the tree anew from root (the user's desktop folder, or the home folder when there is
    ''' none, when root is Nothing) and expands the root.
    ''' </summary>
    Public Sub RefreshTree(ByVal root As CShItem)
        If root Is Nothing Then
            Dim desktop As String = Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory)
            If Not Directory.Exists(desktop) Then desktop = Environment.GetFolderPath(Environment.SpecialFolder.UserProfile)
            root = New CShItem(desktop)
        End If
        Me.BeginUpdate()
        Me.Nodes.Clear()
        Dim rootNode As TreeNode = NewNode(root)
        Me.Nodes.Add(rootNode)
        rootNode.Expand()
        Me.SelectedNode = rootNode
        Me.EndUpdate()
    End Sub

    Private Function NewNode(ByVal item As CShItem) As TreeNode
        Dim node As New TreeNode(item.DisplayName)
        node.Tag = item
        node.ImageIndex = SystemImageListManager.GetIconIndex(item, False, False)
        node.SelectedImageIndex = node.ImageIndex
        ' A placeholder child gives the node its expand button until it is read.
        node.Nodes.Add(Placeholder)
        Return node
    End Function

    Protected Overrides Sub OnBeforeExpand(ByVal e As TreeViewCancelEventArgs)
        Dim item As CShItem = TryCast(e.Node.Tag, CShItem)
        If item IsNot Nothing AndAlso e.Node.Nodes.Count = 1 AndAlso e.Node.Nodes(0).Text = Placeholder AndAlso e.Node.Nodes(0).Tag Is Nothing Then
            e.Node.Nodes.Clear()
            For Each folder As CShItem In item.GetFolders()
                If Not m_Excluded.Exists(Function(p) String.Equals(p.TrimEnd("/"c, "\"c), folder.Path.TrimEnd("/"c, "\"c), StringComparison.OrdinalIgnoreCase)) Then
                    e.Node.Nodes.Add(NewNode(folder))
                End If
            Next
        End If
        MyBase.OnBeforeExpand(e)
    End Sub

    Protected Overrides Sub OnCreateControl()
        MyBase.OnCreateControl()
        If Not Me.DesignMode AndAlso Me.Nodes.Count = 0 Then RefreshTree(Nothing)
    End Sub
End Class
