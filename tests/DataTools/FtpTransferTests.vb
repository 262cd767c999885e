Imports System.Net.Sockets
Imports fenvibex.DataTools.Ftp

' The FTP client as Transmit Data uses it, sending into a folder that already exists and holds
' many folders, against Debian's pyftpdlib server started on 127.0.0.1 for the test.
Public Class FtpTransferTests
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
