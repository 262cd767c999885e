' STAND-IN: a small replacement for ExpTreeLib's SystemImageListManager (the shell's system image
' list), written for this suite. It keeps one small and one large image list of its own, with one
' image per kind of item: a file's associated icon, and a blank placeholder for folders and disks.
Namespace ExpTreeLib

    Public NotInheritable Class SystemImageListManager
        Private Shared ReadOnly m_Small As ImageList = NewList(16)
        Private Shared ReadOnly m_Large As ImageList = NewList(32)

        Private Sub New()
        End Sub

        Private Shared Function NewList(ByVal size As Integer) As ImageList
            Dim list As New ImageList
            list.ColorDepth = ColorDepth.Depth32Bit
            list.ImageSize = New Size(size, size)
            Return list
        End Function

        ''' <summary>
        ''' Gives the list view the small (forLargeIcons False) or large image list.
        ''' </summary>
        Public Shared Sub SetListViewImageList(ByVal listView As ListView, ByVal forLargeIcons As Boolean, ByVal forStateImages As Boolean)
            Dim list As ImageList = If(forLargeIcons, m_Large, m_Small)
            If forStateImages Then
                listView.StateImageList = list
            ElseIf forLargeIcons Then
                listView.LargeImageList = list
            Else
                listView.SmallImageList = list
            End If
        End Sub

        Public Shared Sub SetTreeViewImageList(ByVal treeView As TreeView, ByVal forStateImages As Boolean)
            If forStateImages Then
                treeView.StateImageList = m_Small
            Else
                treeView.ImageList = m_Small
            End If
        End Sub

        ''' <summary>
        ''' The index of the item's image, the same in both lists; the image is added on first use.
        ''' </summary>
        Public Shared Function GetIconIndex(ByVal item As CShItem, ByVal getOpenIcon As Boolean, ByVal getSelectedIcon As Boolean) As Integer
            Dim key As String = If(item.IsFolder, "folder", item.TypeName)
            SyncLock m_Small
                If Not m_Small.Images.ContainsKey(key) Then
                    Dim ico As Icon = Nothing
                    If Not item.IsFolder AndAlso item.IsFileSystem Then ico = Icon.ExtractAssociatedIcon(item.Path)
                    For Each list As ImageList In New ImageList() {m_Small, m_Large}
                        If ico Is Nothing Then
                            list.Images.Add(key, New Bitmap(list.ImageSize.Width, list.ImageSize.Height))
                        Else
                            list.Images.Add(key, New Icon(ico, list.ImageSize))
                        End If
                    Next
                End If
                Return m_Small.Images.IndexOfKey(key)
            End SyncLock
        End Function
    End Class

End Namespace
