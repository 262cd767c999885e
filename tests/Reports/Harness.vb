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
    Public Property SQLServer As String = "127.0.0.1," & StandIn.Port Implements IApplication.SQLServer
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

    ''' <summary>
    ''' Answers each message box the report shows from its thread (the QC report asks before it
    ''' repairs) with its first button, Yes or OK, as a user would; until the returned object is
    ''' disposed.
    ''' </summary>
    Public Function AnswerMessageBoxes() As IDisposable
        Dim stopped As Boolean = False
        Dim watcher As New Thread(Sub()
                                      While Not stopped
                                          Dim forms = System.Windows.Forms.Application.OpenForms.Cast(Of System.Windows.Forms.Form)().ToList()
                                          For Each f In forms
                                              Dim first = f.Controls.OfType(Of System.Windows.Forms.Button)().OrderBy(Function(b) b.Left).FirstOrDefault()
                                              If first IsNot Nothing AndAlso f.IsHandleCreated Then
                                                  Try
                                                      f.Invoke(New Action(Sub() first.PerformClick()))
                                                  Catch ex As Exception
                                                  End Try
                                              End If
                                          Next
                                          Thread.Sleep(100)
                                      End While
                                  End Sub)
        watcher.IsBackground = True
        watcher.Start()
        Return New Stopper(Sub() stopped = True)
    End Function

    Private Class Stopper
        Implements IDisposable
        Private ReadOnly m_a As Action
        Public Sub New(a As Action)
            m_a = a
        End Sub
        Public Sub Dispose() Implements IDisposable.Dispose
            m_a()
        End Sub
    End Class

    Private ReadOnly m_oRandom As New Random()

    ''' <summary>A month of its own, years away from today and from other tests' months (and from
    ''' the year before it, which reports compare with), so only the test's own rows fall in it.</summary>
    Public Function FreshMonth() As Date
        Return New Date(1800 + m_oRandom.Next(0, 7000), m_oRandom.Next(2, 12), 1)
    End Function

    ''' <summary>A name no earlier run has used.</summary>
    Public Function Unique(prefix As String) As String
        Return prefix & Guid.NewGuid().ToString("N").Substring(0, 8)
    End Function

    ''' <summary>The workbook a report wrote (the stand-in writes it when Excel is shown).</summary>
    Public Function Workbook(report As cReportBase) As ClosedXML.Excel.XLWorkbook
        Return New ClosedXML.Excel.XLWorkbook(New MemoryStream(File.ReadAllBytes(report.ReportFileName)))
    End Function

    ''' <summary>The first used row of the sheet with a cell holding the text.</summary>
    Public Function RowWith(sheet As ClosedXML.Excel.IXLWorksheet, text As String) As ClosedXML.Excel.IXLRow
        Return sheet.RowsUsed().First(Function(r) r.CellsUsed().Any(Function(c) c.GetString() = text))
    End Function

    ''' <summary>
    ''' What a Word report typed at a bookmark: the text of the bookmark's paragraph after the
    ''' template's "Name: " label.
    ''' </summary>
    Public Function Bookmark(report As cReportBase, name As String) As String
        Using doc = DocumentFormat.OpenXml.Packaging.WordprocessingDocument.Open(New MemoryStream(File.ReadAllBytes(report.ReportFileName)), False)
            Dim start = doc.MainDocumentPart.Document.Descendants(Of DocumentFormat.OpenXml.Wordprocessing.BookmarkStart)().First(Function(b) b.Name.Value = name)
            Dim text As String = start.Parent.InnerText
            If text.StartsWith(name & ": ") Then text = text.Substring(name.Length + 2)
            Return text
        End Using
    End Function
End Module
