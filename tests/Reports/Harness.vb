Imports System.Threading

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The IApplication the reports are handed: the Manager's cApp needs its connect and login
''' windows, so the tests use this double over the SQL Server stand-in, logged in as user 1.
''' </summary>
Public Class TestApp
    Implements IApplication

    Private ReadOnly m_oDc As CDataClientBase = StandIn.NewClient()
    Private ReadOnly m_oUser As cDatabaseUser

    Public Sub New(Optional state As Integer = 5)
        m_oUser = New cDatabaseUser(m_oDc)
        m_oUser.Load(1)
        m_iState = state
    End Sub

    Private ReadOnly m_iState As Integer
    Public ReadOnly Property DataClient As CDataClientBase Implements IApplication.DataClient
        Get
            Return m_oDc
        End Get
    End Property
    Public ReadOnly Property User As cDatabaseUser Implements IApplication.User
        Get
            Return m_oUser
        End Get
    End Property
    Public ReadOnly Property AnonPersonID As Integer Implements IApplication.AnonPersonID
        Get
            Return 0
        End Get
    End Property
    Public ReadOnly Property IsReplica As Boolean Implements IApplication.IsReplica
        Get
            Return False
        End Get
    End Property
    Public ReadOnly Property State As Integer Implements IApplication.State
        Get
            Return m_iState
        End Get
    End Property
    Public ReadOnly Property DisplayVersion As String Implements IApplication.DisplayVersion
        Get
            Return "test"
        End Get
    End Property
    Public ReadOnly Property CustomGarvadorClient As Boolean Implements IApplication.CustomGarvadorClient
        Get
            Return False
        End Get
    End Property
    Public Property SiteID As Integer Implements IApplication.SiteID
    Public Property FileServerVersion As Decimal Implements IApplication.FileServerVersion
    Public Property UserLevel As Integer Implements IApplication.UserLevel
    Public ReadOnly Property IsP2P As Boolean Implements IApplication.IsP2P
        Get
            Return False
        End Get
    End Property
    Public Property ServerType As DatabaseType = DatabaseType.SQL Implements IApplication.ServerType
    Public Property AccessPath As String = Path.Combine(Path.GetTempPath(), "GARVADOR.mdb") Implements IApplication.AccessPath
    Public Property SQLServer As String Implements IApplication.SQLServer
    Public Property SQLDb As String = "GARVADOR" Implements IApplication.SQLDb
End Class

''' <summary>Runs a report as the Manager does and reads what it wrote.</summary>
Public Module Harness

    Public ReadOnly App As New Lazy(Of TestApp)(Function() New TestApp())

    ''' <summary>The arguments the Manager's ReportArgs sends for a period and no other choice.</summary>
    Public Function Args(start As Date, [stop] As Date) As NameValueCollection
        Dim a As New NameValueCollection
        a.Add("StartDate", CStr(start))
        a.Add("StopDate", CStr([stop]))
        a.Add("CountyIDs", "")
        a.Add("GrantIDs", "")
        a.Add("ExcludeCARESOnly", "")
        Return a
    End Function

    ''' <summary>
    ''' RunReport on its own thread with True, as frmMain starts it; returns the finished event's
    ''' arguments after ReportStarted and one ReportFinished.
    ''' </summary>
    Public Function Run(report As cReportBase) As ReportFinishedEventArgs
        Dim started As Integer = 0
        Dim finished As New List(Of ReportFinishedEventArgs)
        AddHandler report.ReportStarted, Sub() started += 1
        AddHandler report.ReportFinished, Sub(s, e) finished.Add(e)
        Dim t As New Thread(New ParameterizedThreadStart(AddressOf report.RunReport))
        t.Start(True)
        Assert.True(t.Join(TimeSpan.FromMinutes(3)), "report did not finish")
        Assert.Equal(1, started)
        Assert.Single(finished)
        If finished(0).Exception IsNot Nothing AndAlso Not finished(0).Success Then
            Throw New Exception("report failed", finished(0).Exception)
        End If
        Assert.True(finished(0).Success)
        Return finished(0)
    End Function

    Private ReadOnly m_oRandom As New Random()

    ''' <summary>A month of its own in the distant past, so other tests' rows stay outside it.</summary>
    Public Function FreshMonth() As Date
        Return New Date(1900 + m_oRandom.Next(0, 100), m_oRandom.Next(1, 13), 1)
    End Function
End Module
