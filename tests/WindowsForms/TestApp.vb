Imports System.Threading
Imports GARVADOR.WindowsForms

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Test helper: a cApp made as the programs make it, with the default config.xml embedded in the
''' entry assembly (this one) and the user's copy in a new folder; and windows driven from a timer.
''' </summary>
Public Module TestApp
    Private m_bEntered As Boolean = False

    ''' <summary>
    ''' Does nothing: running it once makes this assembly the entry assembly of the test domain.
    ''' </summary>
    Public Sub Main()
    End Sub

    Public Function NewApp(Optional ByVal server As String = Nothing) As cApp
        If Not m_bEntered Then
            AppDomain.CurrentDomain.ExecuteAssembly(GetType(TestApp).Assembly.Location)
            m_bEntered = True
        End If
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", Path.Combine(Path.GetTempPath(), "wf-tests-" & Guid.NewGuid().ToString("N")))
        If server IsNot Nothing Then WriteUserConfig(server)
        Return New cApp
    End Function

    Public ReadOnly Property UserConfigFile As String
        Get
            Return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), Application.ProductName, "config.xml")
        End Get
    End Property

    ''' <summary>
    ''' The user's copy: the shipped settings with another server, e.g. the stand-in's port.
    ''' </summary>
    Public Function WriteUserConfig(ByVal server As String) As DataSet
        Dim ds As New DataSet
        Using s As Stream = GetType(TestApp).Assembly.GetManifestResourceStream("WindowsForms.Tests.config.xml")
            ds.ReadXml(s, XmlReadMode.ReadSchema)
        End Using
        ds.Tables("Connection").Rows(0)("Server") = server
        Directory.CreateDirectory(Path.GetDirectoryName(UserConfigFile))
        ds.WriteXml(UserConfigFile, XmlWriteMode.WriteSchema)
        Return ds
    End Function

    Public Function StandInApp() As cApp
        Return NewApp("127.0.0.1," & StandIn.Port)
    End Function

    ''' <summary>
    ''' Runs body on its own UI thread. Each new window that opens meanwhile is handed once to
    ''' answer; message boxes are closed. Returns the captions of the windows seen, in order.
    ''' </summary>
    Public Function WithWindows(ByVal body As Action, Optional ByVal answer As Action(Of Form) = Nothing) As List(Of String)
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
                            If f.GetType().FullName.Contains("MessageBox") Then
                                f.BeginInvoke(New Action(AddressOf f.Close))
                            ElseIf answer IsNot Nothing Then
                                f.BeginInvoke(answer, f)
                            End If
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
        If Not t.Join(30000) Then
            ' Closes what stayed open, so that the next test's windows open on a free display.
            For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
                f.BeginInvoke(New Action(AddressOf f.Close))
            Next
            t.Join(10000)
            Throw New TimeoutException("A window stayed open: " & String.Join(", ", captions))
        End If
        If failure IsNot Nothing Then Throw New Exception("Failed on the UI thread", failure)
        Return captions
    End Function

    ''' <summary>
    ''' Runs body while the seeded administrator (UserID 1) carries the given user name.
    ''' </summary>
    Public Sub WithUserName(ByVal userName As String, ByVal body As Action)
        Dim dc As fenvibex.DataTools.CDataClient = StandIn.NewClient()
        Dim old As Object = dc.ExecuteScalar("SELECT UserName FROM [Database Users] WHERE UserID = 1")
        dc.ExecuteNonQuery("UPDATE [Database Users] SET UserName = " & fenvibex.DataTools.CDataClientBase.Quote(userName) & " WHERE UserID = 1")
        Try
            body()
        Finally
            dc.ExecuteNonQuery("UPDATE [Database Users] SET UserName = " & If(IsDBNull(old), "NULL", fenvibex.DataTools.CDataClientBase.Quote(CStr(old))) & " WHERE UserID = 1")
        End Try
    End Sub

    Public Function Find(Of T As Control)(ByVal f As Form, ByVal name As String) As T
        Return CType(f.Controls.Find(name, True).Single(), T)
    End Function
End Module
