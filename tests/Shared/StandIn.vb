Imports System.Net.Sockets

''' <summary>
''' Test helper, linked into each VB test project: where the SQL Server stand-in listens
''' (GARVADOR_SQL_PORT, default 14330), and a data client made as cApp makes it.
''' </summary>
Public Module StandIn
    Public ReadOnly Property Port As Integer
        Get
            Dim p As String = Environment.GetEnvironmentVariable("GARVADOR_SQL_PORT")
            Return If(String.IsNullOrEmpty(p), 14330, Integer.Parse(p))
        End Get
    End Property

    Public ReadOnly Property IsRunning As Boolean
        Get
            Try
                Using c As New TcpClient("127.0.0.1", Port)
                    Return True
                End Using
            Catch ex As SocketException
                Return False
            End Try
        End Get
    End Property

    Public Function NewClient() As fenvibex.DataTools.CDataClient
        Return New fenvibex.DataTools.CDataClient("127.0.0.1," & Port, "GARVADOR", "sa", "sa", Nothing)
    End Function
End Module

''' <summary>
''' A test that needs the SQL Server stand-in: skipped when it is not listening, unless the test
''' script says it started it (GARVADOR_SQL_REQUIRED=1), in which case the test runs and fails.
''' </summary>
Public Class SqlFactAttribute
    Inherits Xunit.FactAttribute

    Public Sub New()
        If Environment.GetEnvironmentVariable("GARVADOR_SQL_REQUIRED") <> "1" AndAlso Not StandIn.IsRunning Then
            Skip = "The SQL Server stand-in is not listening on 127.0.0.1," & StandIn.Port
        End If
    End Sub
End Class
