' A user control that lists file system entries in ListView1, one row per AddFile call, and keeps
' each row's CShItem in its Tag for the other members to read back. AddFile builds the row's
' columns, then LoadLV1Images sets icon indexes for every row. Before the handle exists that pass
' runs on the calling thread; after, a short-lived STA thread posts it to the UI thread with
' BeginInvoke. The shared m_IconsLoaded event is reset when such a thread starts and set when a
' pass ends. The selection and double-click handlers read the Tag to raise FileSelected,
' FileDoubleClick and SelectedIndexChanged, and most properties pass straight through to
' ListView1.
Imports WinFormControls.ExpTreeLib

Public Class FileListView

    ''' <summary>
    ''' Set only while exactly one item is selected. It is not cleared when the selection empties or
    ''' grows, so SelectedItem can return an item that is no longer selected.
    ''' </summary>
    Dim LastSelectedCSI As CShItem = Nothing
    Dim m_ToolTipText As String = String.Empty
    ''' <summary>
    ''' Read by AddFile to decide whether a type subitem is added, so rows added while it is False
    ''' have one fewer subitem than rows added while it is True.
    ''' </summary>
    Dim m_bShowFileType As Boolean = True
    ''' <summary>
    ''' Read only when AddFile builds a row's text, so changing it does not relabel rows already in
    ''' the list.
    ''' </summary>
    Dim m_bShowFullPath As Boolean = False
    ''' <summary>
    ''' Shared by every instance, and it starts signaled. Any control's finished icon pass sets it,
    ''' even while another control's pass is still pending.
    ''' </summary>
    Private Shared m_IconsLoaded As New System.Threading.ManualResetEvent(True)

#Region "File Selected Event"
    Public Event FileSelected(ByVal sender As FileListView, ByVal fullPath As String)
    ''' <summary>
    ''' item must not be Nothing, because its Path is read. The selection handler calls this only
    ''' for items that are not folders.
    ''' </summary>
    Protected Sub OnFileSelected(ByVal item As CShItem)
        RaiseEvent FileSelected(Me, item.Path)
    End Sub

#End Region

#Region "Properties: Overriden"

#Region "ShowFullPath"
    <System.ComponentModel.Browsable(True), _
    System.ComponentModel.DefaultValue(False), _
    System.ComponentModel.Category("Appearance"), _
    System.ComponentModel.Description("Specifies whether or not the full path of the file or folder will be shown in the listview.")> _
    Public Property ShowFullPath() As Boolean
        Get
            Return Me.m_bShowFullPath
        End Get
        Set(ByVal value As Boolean)
            Me.m_bShowFullPath = value
        End Set
    End Property
#End Region

#Region "FullRowSelect"

    <System.ComponentModel.Browsable(True), _
     System.ComponentModel.DefaultValue(False), _
     System.ComponentModel.Category("Appearance"), _
     System.ComponentModel.Description("Specifies whether or not the full row will be highlighted when an item is selected.")> _
    Public Property FullRowSelect() As Boolean
        Get
            Return ListView1.FullRowSelect
        End Get
        Set(ByVal value As Boolean)
            Me.ListView1.FullRowSelect = value
        End Set
    End Property
#End Region

#Region "HideSelection"
    <System.ComponentModel.Browsable(True), _
       System.ComponentModel.DefaultValue(False), _
       System.ComponentModel.Category("Appearance"), _
       System.ComponentModel.Description("Specifies whether or not the selected item(s) are shown as being selected when the control loses focus.")> _
    Public Property HideSelection() As Boolean
        Get
            Return Me.ListView1.HideSelection
        End Get
        Set(ByVal value As Boolean)
            Me.ListView1.HideSelection = value
        End Set
    End Property
#End Region

#Region "ToolTip"
    <System.ComponentModel.Browsable(True), _
System.ComponentModel.DefaultValue(""), _
System.ComponentModel.Category("Behavior"), _
System.ComponentModel.Description("Specifies the Tool Tip text to show when hovering over any of the ListViewItems.")> _
Public Property ToolTip() As String
        Get
            Return m_ToolTipText
        End Get
        Set(ByVal value As String)
            ' Only stored here. AddFile copies it into each new row when ShowItemToolTips is True,
            ' so rows added earlier keep the text they had.
            Me.m_ToolTipText = value
        End Set
    End Property
#End Region

#Region "SelectedItems"
    Public ReadOnly Property SelectedItems() As List(Of CShItem)
        Get
            ' A new list is built on each call, in ListView1's selection order, so callers can
            ' change it without touching the selection.
            Dim r As New List(Of CShItem)
            For Each sItem As ListViewItem In ListView1.SelectedItems
                r.Add(sItem.Tag)
            Next

            Return r
        End Get
    End Property
#End Region

#Region "SelectedItem"
    Public ReadOnly Property SelectedItem() As CShItem
        Get
            ' Returns the last single selection kept in LastSelectedCSI, not necessarily what is
            ' selected now.
            Return LastSelectedCSI
        End Get
    End Property
#End Region

#Region "SelectedIndex"
    Public Property SelectedIndex() As Integer
        Get
            If ListView1.SelectedIndices.Count > 0 Then
                Return ListView1.SelectedIndices(0)
            End If
            Return -1
        End Get
        Set(ByVal value As Integer)
            ' The whole selection is cleared first. A value of -1 or less leaves nothing selected,
            ' and a value past the last row throws from the Items indexer.
            ListView1.SelectedItems.Clear()
            If value > -1 Then ListView1.Items(value).Selected = True
        End Set
    End Property
#End Region

#Region "SelectedIndexes"
    Public ReadOnly Property SelectedIndices() As ListView.SelectedIndexCollection
        Get
            Return ListView1.SelectedIndices
        End Get
    End Property
#End Region

#Region "LabelEdit"
    <System.ComponentModel.Browsable(True), _
    System.ComponentModel.DefaultValue(False), _
    System.ComponentModel.Category("Behavior"), _
    System.ComponentModel.Description("Specifies whether or not to allow the user to edit the ListViewItems' labels.")> _
    Public Property LabelEdit() As Boolean
        Get
            Return ListView1.LabelEdit
        End Get
        Set(ByVal value As Boolean)
            ListView1.LabelEdit = value
        End Set
    End Property
#End Region

#Region "MultiSelect"
    <System.ComponentModel.Browsable(True), _
    System.ComponentModel.DefaultValue(False), _
    System.ComponentModel.Category("Behavior"), _
    System.ComponentModel.Description("Specifies whether or not to allow multiple items to be selected in the list at once.")> _
    Public Property MultiSelect() As Boolean
        Get
            Return Me.ListView1.MultiSelect
        End Get
        Set(ByVal value As Boolean)
            Me.ListView1.MultiSelect = value
        End Set
    End Property
#End Region

#Region "ShowFileType"

    <System.ComponentModel.Browsable(True), _
    System.ComponentModel.DefaultValue(True), _
    System.ComponentModel.Category("Appearance"), _
    System.ComponentModel.Description("Specifies whether or not to show File Type information in the list view.")> _
    Public Property ShowFileType() As Boolean
        Get
            Return Me.m_bShowFileType
        End Get
        Set(ByVal value As Boolean)
            Me.m_bShowFileType = value
            If value And Not ListView1.Columns.Contains(Me.ColumnHeaderType) Then
                ' Index 2 places the column after name and size, matching the subitem order
                ' AddFile uses: name, size, type, date.
                Me.ListView1.Columns.Insert(2, Me.ColumnHeaderType)
            ElseIf Not value And ListView1.Columns.Contains(Me.ColumnHeaderType) Then
                Me.ListView1.Columns.Remove(Me.ColumnHeaderType)
            End If
        End Set
    End Property
#End Region

#Region "Items"
    Public ReadOnly Property Items() As ListView.ListViewItemCollection
        Get
            Return Me.ListView1.Items
        End Get
    End Property
#End Region

#Region "Default Property"
    Default Public ReadOnly Property Item(ByVal index As Integer) As CShItem
        Get
            ' Throws for an index outside the list. The Tag is returned through an implicit
            ' conversion to CShItem.
            Return Me.ListView1.Items(index).Tag
        End Get
    End Property
#End Region

#Region "ShowItemToolTips"
    <System.ComponentModel.Browsable(True), _
      System.ComponentModel.DefaultValue(True), _
      System.ComponentModel.Category("Behavior"), _
      System.ComponentModel.Description("Specifies whether or not to show ToolTips for the items.")> _
    Public Property ShowItemToolTips() As Boolean
        Get
            Return Me.ListView1.ShowItemToolTips
        End Get
        Set(ByVal value As Boolean)
            Me.ListView1.ShowItemToolTips = value
        End Set
    End Property
#End Region

#End Region

#Region "Overridden Methods"
    Protected Overrides Sub OnCreateControl()
        MyBase.OnCreateControl()

        Me.ListView1.UseCompatibleStateImageBehavior = False

        ' This runs once the control is created. The icon indexes that DoLoadLv sets, before the
        ' handle exists or after, refer to the image lists attached here.
        SystemImageListManager.SetListViewImageList(Me.ListView1, True, False)
        SystemImageListManager.SetListViewImageList(Me.ListView1, False, False)
    End Sub
#End Region

#Region "Public Methods"
    Public Sub AddFile(ByVal fsi As IO.FileSystemInfo)
        ListView1.BeginUpdate()

        Dim csi As New CShItem(fsi.FullName)
        ' IIf evaluates both arms and returns Object, hence the ToString call.
        Dim itm As ListViewItem = New ListViewItem(IIf(Me.ShowFullPath, fsi.FullName, fsi.Name).ToString)

        With itm

            ' Only plain file system files get a size. Disks and folders get an empty subitem so
            ' the later columns stay aligned.
            If Not csi.IsDisk AndAlso csi.IsFileSystem AndAlso Not csi.IsFolder Then
                ' For example, 1,500 bytes gives 1500 / 1024 = 1.46, shown as "1 KB", and
                ' 1,048,576 bytes gives "1,024 KB". Exactly 1,024 bytes is not greater than 1024,
                ' so it shows "1024 B", and 0 bytes shows "0 B".
                If csi.Length > 1024 Then
                    .SubItems.Add(Format(csi.Length / 1024, "#,### KB"))
                Else
                    .SubItems.Add(Format(csi.Length, "##0 B"))
                End If
            Else
                .SubItems.Add("")
            End If

            If ShowFileType Then .SubItems.Add(csi.TypeName)

            ' Date.MinValue is treated as having no date. An empty subitem is still added so every
            ' row has the same column count.
            If csi.IsDisk OrElse fsi.LastWriteTime = Date.MinValue Then
                .SubItems.Add("")
            Else
                ' The Date is converted to text through an implicit conversion.
                .SubItems.Add(fsi.LastWriteTime)
            End If

            ' Every other member reads this CShItem back from the Tag.
            .Tag = csi
            If Me.ShowItemToolTips Then .ToolTipText = Me.ToolTip
        End With

        Me.ListView1.Items.Add(itm)

        ListView1.EndUpdate()

        ' Each call runs the icon pass over every row in the list, not just the new one.
        LoadLV1Images()

    End Sub
#End Region

#Region "Private methods & Properties"
    Private Delegate Sub DoLoadLv_delegate() 'again for invoke

    Private Sub LoadLV1Images()
        ' Without a handle InvokeRequired is False, so a loader thread would walk the items while
        ' this thread still adds them. The pass runs here instead.
        If Not Me.IsHandleCreated Then
            DoLoadLv()
            Exit Sub
        End If
        Dim tStart As New Threading.ThreadStart(AddressOf DoLoadLv)
        Dim loader As New Threading.Thread(tStart)
        loader.SetApartmentState(Threading.ApartmentState.STA)
        ' Reset before Start so the event stays unsignaled until the posted pass sets it on the UI
        ' thread.
        m_IconsLoaded.Reset()
        loader.Start()
    End Sub

    ''' <summary>
    ''' Runs first on the loader thread, which LoadLV1Images starts only once the control's handle
    ''' exists (before that, LoadLV1Images runs it itself). It posts itself back with BeginInvoke, so
    ''' the loop reads and changes ListView1 only on the UI thread, and the loader thread ends straight away.
    ''' </summary>
    Private Sub DoLoadLv()
        ' On the loader thread the handle already exists, so this branch is taken. BeginInvoke
        ' returns without waiting, which lets that thread end at once.
        If Me.InvokeRequired Then
            Dim d As DoLoadLv_delegate = AddressOf DoLoadLv
            Me.BeginInvoke(d)
        Else
            For Each it As ListViewItem In Me.ListView1.Items
                Dim thisItem = CType(it.Tag, CShItem)
                ' Every row's index is fetched again on each pass, including rows handled by
                ' earlier passes.
                Dim iconIndex = SystemImageListManager.GetIconIndex(thisItem, False, False)
                it.Tag = thisItem
                it.ImageIndex = iconIndex
            Next
            ' Signaled only after the whole loop has finished.
            m_IconsLoaded.Set()
        End If
    End Sub

    Private Sub ListView1_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListView1.DoubleClick
        ' A double click with no selection or with several selected items raises nothing.
        If Me.SelectedIndices.Count <> 1 Then Exit Sub

        Dim csi As CShItem = Me.Items(Me.SelectedIndices(0)).Tag

        If Not csi Is Nothing Then
            ' Unlike FileSelected, this is raised for folders as well as files.
            RaiseEvent FileDoubleClick(Me, csi.Path)
        End If
    End Sub

    Public Event FileDoubleClick(ByVal sender As FileListView, ByVal fullPath As String)

    Private Sub ListView1_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListView1.SelectedIndexChanged

        ' Selection changes that leave zero or several items selected do not touch
        ' LastSelectedCSI.
        If Not Me.ListView1.SelectedItems Is Nothing AndAlso Me.ListView1.SelectedItems.Count = 1 Then
            Dim data As ListViewItem = Me.ListView1.SelectedItems(0)
            If IsNothing(data) Then Exit Sub
            Dim LastclickedCSI As CShItem = data.Tag
            If Not IsNothing(LastclickedCSI) Then
                If Not LastclickedCSI.IsFolder Then Me.OnFileSelected(LastclickedCSI)
                ' Folders are kept as the last selection too, although only files raise
                ' FileSelected.
                Me.LastSelectedCSI = LastclickedCSI
            End If
        End If

        ' Raised for every selection change, passing on ListView1's own sender rather than this
        ' control.
        RaiseEvent SelectedIndexChanged(sender, e)
    End Sub

    Public Event SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)

#End Region
End Class
