Imports System.IO

Public Class FileUtilities

    Public Enum PathType
        None
        File
        Directory
    End Enum

    ''' <summary>
    ''' Tells whether a path names an existing file, an existing folder, or nothing.
    ''' </summary>
    Public Shared Function GetPathType(ByVal path As FileSystemInfo) As PathType
        If IO.File.Exists(path.FullName) Then Return PathType.File
        If IO.Directory.Exists(path.FullName) Then Return PathType.Directory
        Return PathType.None
    End Function

End Class
