' Holds one entry of a remote FTP listing: its name, folder, dates, size and a directory flag. The
' item's folder comes from the constructor, and FullName joins it with the name.
Namespace Ftp
Public Class FtpItem

#Region "Public Properties"

    Public Property Name As String = String.Empty
    Public ReadOnly Property FullName As String
        Get
            ' For folder "/pub" and name "a.txt" this gives "/pub/a.txt". A folder of "/pub/" adds
            ' no second slash.
            Return m_currentFolder & IIf(m_currentFolder.EndsWith("/"), "", "/") & Name
        End Get
    End Property
    Public Property Created As DateTime = DateTime.MinValue
    Public Property Modified As DateTime
        Get
            ' Until Modified is assigned, it reports Created, so an item with only a creation time
            ' still has a modification time.
            If m_modified.HasValue = True Then
                Return m_modified.Value
            Else
                Return Created
            End If
        End Get
        Set(value As DateTime)
            m_modified = value
        End Set
    End Property
    Public Property IsDirectory As Boolean = False
    Public Property Size As Long = 0

#End Region

#Region "Private Properties"

    Dim m_rawFtpResponse As String = String.Empty
    Dim m_currentFolder As String = ""
    Dim m_modified As Nullable(Of DateTime)

#End Region

#Region "Constructors"

    Public Sub New(currentFolder As String, rawFtpResponse As String)
        Me.m_currentFolder = currentFolder
        Me.m_rawFtpResponse = rawFtpResponse
    End Sub

#End Region

End Class
End Namespace
