Imports System.Threading

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Test helper: runs the Manager as it starts (its Sub Main, which also makes it the entry assembly
''' whose config.xml cApp reads), with the user's config.xml pointing at the SQL Server stand-in;
''' and windows driven from a timer.
''' </summary>
Public Module Manager
    Public ReadOnly Property Program As Reflection.Assembly = GetType(RalveFen.frmMain).Assembly

    Private ReadOnly m_oConfig As New Lazy(Of String)(
        Function()
            Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", Path.Combine(Path.GetTempPath(), "manager-tests-" & Guid.NewGuid().ToString("N")))
            Dim ds As New DataSet
            Using s As Stream = Program.GetManifestResourceStream("RalveFen.config.xml")
                ds.ReadXml(s, XmlReadMode.ReadSchema)
            End Using
            ds.Tables("Connection").Rows(0)("Server") = "127.0.0.1," & StandIn.Port
            Dim file As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "ZenviNix Manager", "config.xml")
            Directory.CreateDirectory(Path.GetDirectoryName(file))
            ds.WriteXml(file, XmlWriteMode.WriteSchema)
            Return file
        End Function)

    ''' <summary>Runs the Manager's Sub Main with these switches, signed in as the seeded administrator.</summary>
    Public Sub Start(ParamArray args() As String)
        Dim unused As String = m_oConfig.Value
        WithUserName(Sub() AppDomain.CurrentDomain.ExecuteAssembly(Program.Location, args))
    End Sub

    ''' <summary>A cApp started as the Manager starts it (Init with the Manager's minimum level, 8).</summary>
    Public Function NewApp() As GARVADOR.WindowsForms.cApp
        If Reflection.Assembly.GetEntryAssembly() IsNot Program Then Start("/reports")
        Dim app As New GARVADOR.WindowsForms.cApp
        WithUserName(Sub() Assert.True(app.Init(False, Nothing, 8)))
        Return app
    End Function

    ''' <summary>Runs body while the seeded administrator (UserID 1) carries this machine's user name.</summary>
    Private Sub WithUserName(ByVal body As Action)
        Dim dc As fenvibex.DataTools.CDataClient = StandIn.NewClient()
        Dim old As Object = dc.ExecuteScalar("SELECT UserName FROM [Database Users] WHERE UserID = 1")
        dc.ExecuteNonQuery("UPDATE [Database Users] SET UserName = " & fenvibex.DataTools.CDataClientBase.Quote(Environment.UserName) & " WHERE UserID = 1")
        Try
            body()
        Finally
            dc.ExecuteNonQuery("UPDATE [Database Users] SET UserName = " & If(IsDBNull(old), "NULL", fenvibex.DataTools.CDataClientBase.Quote(CStr(old))) & " WHERE UserID = 1")
        End Try
    End Sub

    ''' <summary>The newest entry of the Application event log.</summary>
    Public Function LastLogEntry() As EventLogEntry
        Dim log As New EventLog("Application")
        Return log.Entries(log.Entries.Count - 1)
    End Function

    ''' <summary>
    ''' Runs body on its own UI thread. Each window that opens meanwhile is handed once to answer
    ''' (on the UI thread). Returns the captions of the windows seen, in order.
    ''' </summary>
    Public Function WithWindows(ByVal body As Action, ByVal answer As Action(Of Form)) As List(Of String)
        Dim captions As New List(Of String)
        Dim failure As Exception = Nothing
        Dim t As New Thread(
            Sub()
                Dim seen As New HashSet(Of Form)
                Dim timer As New System.Windows.Forms.Timer With {.Interval = 200}
                AddHandler timer.Tick,
                    Sub()
                        For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
                            If Not f.Visible OrElse seen.Contains(f) Then Continue For
                            seen.Add(f)
                            captions.Add(f.Text)
                            f.BeginInvoke(answer, f)
                        Next
                    End Sub
                timer.Start()
                Try
                    body()
                Catch ex As Exception
                    failure = ex
                Finally
                    timer.Stop()
                End Try
            End Sub)
        t.SetApartmentState(ApartmentState.STA)
        t.Start()
        If Not t.Join(180000) Then Throw New TimeoutException("A window stayed open: " & String.Join(", ", captions))
        If failure IsNot Nothing Then Throw New Exception("Failed on the UI thread", failure)
        Return captions
    End Function

    ''' <summary>
    ''' Answers a message box with Yes (or OK) and a save dialog with Save, in the temp folder;
    ''' leaves other windows alone.
    ''' </summary>
    Public Sub SayYes(ByVal f As Form)
        Dim buttons As List(Of Button) = f.Controls.OfType(Of Button)().ToList()
        If f.GetType().Name.Contains("MessageBox") Then
            Dim b As Button = If(buttons.FirstOrDefault(Function(x) x.Text.Replace("&", "") = "Yes"), buttons.FirstOrDefault(Function(x) x.Text.Replace("&", "") = "OK"))
            If b IsNot Nothing Then b.PerformClick() Else f.Close()
        ElseIf f.GetType().FullName.Contains("CommonDialog") Then
            Dim name As ComboBox = f.Controls.OfType(Of ComboBox)().First(Function(c) c.Text.EndsWith(".docx"))
            name.Text = Path.Combine(Path.GetTempPath(), name.Text)
            buttons.First(Function(x) x.Text.Replace("&", "") = "Save").PerformClick()
        End If
    End Sub

    Public Function Find(Of T As Control)(ByVal f As Form, ByVal name As String) As T
        Return CType(f.Controls.Find(name, True).Single(), T)
    End Function

    ''' <summary>Pumps messages until done is true or the time is up.</summary>
    Public Function WaitFor(ByVal done As Func(Of Boolean), ByVal seconds As Integer) As Boolean
        Dim until As Date = Date.Now.AddSeconds(seconds)
        While Not done() AndAlso Date.Now < until
            Application.DoEvents()
            Thread.Sleep(50)
        End While
        Return done()
    End Function

    ''' <summary>
    ''' Shows the main window, does there what the test asks with its questions answered Yes, and
    ''' returns the output box's text once a report is done.
    ''' </summary>
    Public Function MainWindowOutput(ByVal app As GARVADOR.WindowsForms.cApp, ByVal act As Action(Of RalveFen.frmMain)) As String
        Dim output As String = ""
        WithWindows(Sub()
                        Using frm As New RalveFen.frmMain(app)
                            frm.Show()
                            Application.DoEvents()
                            act(frm)
                            Dim txt As TextBox = Find(Of TextBox)(frm, "txtOutput")
                            WaitFor(Function() txt.Text.Contains("Report Generated") OrElse txt.Text.Contains("Report Error"), 120)
                            output = txt.Text
                        End Using
                    End Sub, AddressOf SayYes)
        Return output
    End Function

    ''' <summary>Config, Run QC Report on the main window; returns the output box's text once the report is done.</summary>
    Public Function RunQCReport(ByVal app As GARVADOR.WindowsForms.cApp) As String
        Return MainWindowOutput(app, Sub(frm)
                                         Dim config As ToolStripMenuItem = CType(Find(Of MenuStrip)(frm, "MainMenu").Items("ConfigToolStripMenuItem"), ToolStripMenuItem)
                                         config.DropDownItems("QCReportToolStripMenuItem").PerformClick()
                                     End Sub)
    End Function
End Module

''' <summary>A theory that needs the SQL Server stand-in, skipped as SqlFact is skipped.</summary>
Public Class SqlTheoryAttribute
    Inherits Xunit.TheoryAttribute

    Public Sub New()
        Skip = New SqlFactAttribute().Skip
    End Sub
End Class
