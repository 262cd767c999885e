Imports System.Net.Sockets

' Test support: connects to the SQL Server stand-in (stubs/SqlServer) the way cApp does, and skips
' the database tests when nothing listens on its port.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Module Database
    Private m_bUp As Boolean?

    Public ReadOnly Property Port As Integer
        Get
            Dim s As String = Environment.GetEnvironmentVariable("GARVADOR_SQL_PORT")
            Return If(String.IsNullOrEmpty(s), 14330, Integer.Parse(s))
        End Get
    End Property

    Public ReadOnly Property IsUp As Boolean
        Get
            If Not m_bUp.HasValue Then
                Try
                    Using c As New TcpClient()
                        m_bUp = c.ConnectAsync("127.0.0.1", Port).Wait(2000) AndAlso c.Connected
                    End Using
                Catch ex As Exception
                    m_bUp = False
                End Try
            End If
            Return m_bUp.Value
        End Get
    End Property

    Public Function NewClient() As CDataClientBase
        Return New CDataClient("127.0.0.1," & Port, "GARVADOR", "sa", "sa", Nothing)
    End Function

    ''' <summary>A name no earlier run has used, so tests on the shared database do not meet.</summary>
    Public Function Unique(prefix As String) As String
        Return prefix & Guid.NewGuid().ToString("N").Substring(0, 10)
    End Function
End Module

''' <summary>A fact that needs the SQL Server stand-in; skipped while its port is closed.</summary>
Public Class DbFactAttribute
    Inherits FactAttribute

    Public Sub New()
        If Not Database.IsUp Then Skip = "SQL Server stand-in not listening on 127.0.0.1," & Database.Port
    End Sub
End Class
