' STAND-IN: a small replacement for ExpTreeLib's CShItem (a shell item), written for this suite.
' It covers only the members the suite calls and reads the real file system through System.IO.
Namespace ExpTreeLib

    ''' <summary>
    ''' A file, folder or disk given by its path.
    ''' </summary>
    Public Class CShItem
        Private ReadOnly m_Path As String

        Public Sub New(ByVal path As String)
            m_Path = path
        End Sub

        Public ReadOnly Property Path() As String
            Get
                Return m_Path
            End Get
        End Property

        ''' <summary>
        ''' The name shown for the item: the folder or file name, or the path of a disk.
        ''' </summary>
        Public ReadOnly Property DisplayName() As String
            Get
                If IsDisk Then Return m_Path
                Return IO.Path.GetFileName(m_Path.TrimEnd(IO.Path.DirectorySeparatorChar, IO.Path.AltDirectorySeparatorChar))
            End Get
        End Property

        Public ReadOnly Property IsFileSystem() As Boolean
            Get
                Return File.Exists(m_Path) OrElse Directory.Exists(m_Path)
            End Get
        End Property

        Public ReadOnly Property IsFolder() As Boolean
            Get
                Return Directory.Exists(m_Path)
            End Get
        End Property

        ''' <summary>
        ''' True for the root folder of a drive.
        ''' </summary>
        Public ReadOnly Property IsDisk() As Boolean
            Get
                Return IsFolder AndAlso String.Equals(IO.Path.GetPathRoot(m_Path), m_Path, StringComparison.OrdinalIgnoreCase)
            End Get
        End Property

        ''' <summary>
        ''' The size in bytes of a file; 0 for anything else.
        ''' </summary>
        Public ReadOnly Property Length() As Long
            Get
                If File.Exists(m_Path) Then Return New FileInfo(m_Path).Length
                Return 0
            End Get
        End Property

        ''' <summary>
        ''' The kind of item: "Local Disk", "File folder", or the extension in capitals followed by
        ''' " File" ("File" when there is none).
        ''' </summary>
        Public ReadOnly Property TypeName() As String
            Get
                If IsDisk Then Return "Local Disk"
                If IsFolder Then Return "File folder"
                Dim ext As String = IO.Path.GetExtension(m_Path).TrimStart("."c)
                Return If(ext.Length = 0, "File", ext.ToUpperInvariant & " File")
            End Get
        End Property

        ''' <summary>
        ''' The sub-folders of a folder, sorted by name; none when it cannot be read.
        ''' </summary>
        Public Function GetFolders() As List(Of CShItem)
            Dim folders As New List(Of CShItem)
            Try
                Dim paths As String() = Directory.GetDirectories(m_Path)
                Array.Sort(paths, StringComparer.OrdinalIgnoreCase)
                For Each p As String In paths
                    folders.Add(New CShItem(p))
                Next
            Catch ex As UnauthorizedAccessException
            Catch ex As IOException
            End Try
            Return folders
        End Function
    End Class

End Namespace
