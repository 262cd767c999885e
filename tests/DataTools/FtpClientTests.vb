Imports System.Net.Sockets
Imports fenvibex.DataTools.Ftp

' The FTP client that the Manager's Receive Data and Transmit Data screens use, against Debian's
' pyftpdlib server started on 127.0.0.1 for the test; Transmit Data also sends into a folder that
' already exists and holds many folders.
Public Class FtpClientTests
    Implements IDisposable

    Private ReadOnly m_root As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString())).FullName
    Private ReadOnly m_port As Integer
    Private ReadOnly m_server As Process

    Public Sub New()
        Dim l As New TcpListener(Net.IPAddress.Loopback, 0)
        l.Start()
        m_port = CType(l.LocalEndpoint, Net.IPEndPoint).Port
        l.Stop()
        Dim script As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "ftpserver.py"))
        m_server = Process.Start(New ProcessStartInfo("/usr/bin/python3", String.Format("""{0}"" {1} ""{2}""", script, m_port, m_root)) With {.UseShellExecute = False})
        For i As Integer = 1 To 50
            Try
                Using c As New TcpClient("127.0.0.1", m_port)
                    Exit For
                End Using
            Catch ex As SocketException
                Threading.Thread.Sleep(200)
            End Try
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If Not m_server.HasExited Then m_server.Kill()
        Directory.Delete(m_root, True)
    End Sub

    <Fact>
    Public Sub SendsListsFetchesAndDeletesAFile()
        Dim local As New FileInfo(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString() & ".mdb"))
        File.WriteAllText(local.FullName, "database bytes")
        Dim messages As New List(Of String)
        Using ftp As New FtpClient("127.0.0.1:" & m_port, "tester", "secret")
            AddHandler ftp.FtpProgressMessage, Sub(s, e) messages.Add(e.Message)

            ' The path is created level by level (MKD), then the file is stored (STOR).
            Assert.True(ftp.SendFile("//upload/site1", local, True))
            Assert.True(File.Exists(Path.Combine(m_root, "upload", "site1", local.Name)))
            Assert.Contains("FTP completed successfully!", messages)

            ' LIST, filtered by a pattern as Receive Data does.
            Dim listing As SortedList(Of String, FtpItem) = Nothing
            Assert.True(ftp.GetDirectoryListing("/upload/site1", True, listing, "(.+\.mdb$)|(.+\.accdb$)"))
            Assert.Equal(1, listing.Count)
            Assert.Equal(local.Name, listing.Values(0).Name)
            Assert.Equal(14, listing.Values(0).Size)

            ' RETR to another file.
            Dim copy As New FileInfo(local.FullName & ".copy")
            Assert.True(ftp.GetFile("/upload/site1", local.Name, copy))
            Assert.Equal("database bytes", File.ReadAllText(copy.FullName))

            ' DELE.
            Assert.True(ftp.DeleteRemoteFile("/upload/site1", local.Name))
            Assert.False(File.Exists(Path.Combine(m_root, "upload", "site1", local.Name)))
            copy.Delete()
        End Using
        local.Delete()
    End Sub

    <Fact>
    Public Sub SendsIntoAnExistingFolderThatHoldsTenFolders()
        ' Ten subfolders give the site folder a link count of 12 in the Unix listing of its parent.
        For i As Integer = 1 To 10
            Directory.CreateDirectory(Path.Combine(m_root, "upload", "site1", "month" & i))
        Next
        Dim local As New FileInfo(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString() & ".zip"))
        File.WriteAllText(local.FullName, "report")
        Using ftp As New FtpClient("127.0.0.1:" & m_port, "tester", "secret")
            Assert.True(ftp.SendFile("//upload/site1", local, True))
        End Using
        Assert.True(File.Exists(Path.Combine(m_root, "upload", "site1", local.Name)))
        local.Delete()
    End Sub

End Class
