Imports GARVADOR.WindowsForms

' The login, connect and error dialogs, opened as cApp and the programs open them.
Public Class DialogTests

    ''' <summary>
    ''' Connected without signing in. CheckUser asks through the login dialog while no user row
    ''' carries this machine's user name (see TestApp.WithUserName).
    ''' </summary>
    Private Shared Function ConnectedApp() As cApp
        ' ConnectedApp loads the settings and requires SetupDataClient to succeed with these
        ' arguments, so each test starts connected but not signed in.
        Dim app As cApp = TestApp.StandInApp()
        app.GetSettings()
        Assert.True(app.SetupDataClient(Nothing, 0, False, True))
        Return app
    End Function

    ''' <summary>
    ''' SignIn fills txtPassword on the login form and clicks btnOK.
    ''' </summary>
    Private Shared Sub SignIn(ByVal f As Form, ByVal password As String)
        TestApp.Find(Of TextBox)(f, "txtPassword").Text = password
        TestApp.Find(Of Button)(f, "btnOK").PerformClick()
    End Sub

    <SqlFact>
    Public Sub LoginAcceptsTheSeededAdministratorWithAnEmptyPassword()
        Dim app As cApp = ConnectedApp()
        Dim result As Boolean = False

        ' The other user name means CheckUser must show the login dialog. WithWindows runs the
        ' first action and passes each window to the second, which signs in with an empty
        ' password.
        TestApp.WithUserName("someone else", Sub() TestApp.WithWindows(Sub() result = app.CheckUser(True), Sub(f) SignIn(f, "")))

        Assert.True(result)
        Assert.Equal(1, app.User.UserID)
        Assert.Equal(app.User.UserLevel, app.UserLevel)
        ' The signed-in user, its level and the saved default UserID all point at user 1.
        Assert.Equal(1, CInt(app.Defaults("UserID")))
    End Sub

    <SqlFact>
    Public Sub LoginRefusesAWrongPassword()
        Dim app As cApp = ConnectedApp()
        Dim result As Boolean = True

        Dim captions As List(Of String) = Nothing
        ' After the wrong password, the handler cancels the login, so CheckUser returns False.
        TestApp.WithUserName("someone else",
            Sub() captions = TestApp.WithWindows(Sub() result = app.CheckUser(True),
                                                 Sub(f)
                                                     SignIn(f, "not the password")
                                                     TestApp.Find(Of Button)(f, "btnCancel").PerformClick()
                                                 End Sub))

        Assert.False(result)
        ' The captions come back in the order the windows appeared: the Login form, then an Error
        ' window.
        Assert.Equal(New String() {"Login", "Error"}, captions.Take(2))
    End Sub

    <SqlFact>
    Public Sub TestConnectionSucceedsAgainstTheStandInAndFailsOnAWrongPort()
        Dim app As cApp = ConnectedApp()
        Dim results As New List(Of Boolean)

        Dim captions = TestApp.WithWindows(
            Sub()
                ' The connect form is created with the app and its minimum file server version,
                ' then shown before its fields are used.
                Using f As New frmConnect(app, app.MinFileServerVersion)
                    f.Show()
                    results.Add(f.ConnectionIsValid(True))
                    ' The server is written as host, then comma, then port; port 1 makes the
                    ' second test fail.
                    TestApp.Find(Of TextBox)(f, "txtSQLServer").Text = "127.0.0.1,1"
                    results.Add(f.ConnectionIsValid(True))
                End Using
            End Sub)

        Assert.Equal(New Boolean() {True, False}, results)
        ' The third caption, Invalid Connection Settings, is the window opened by the failed
        ' connection test.
        Assert.Equal(New String() {"Database Connection", "SQL Database Connection", "Invalid Connection Settings"}, captions)
    End Sub

    <SqlFact>
    Public Sub AnUnknownServerTypeAsksForTheConnectionAndSignsIn()
        Dim app As cApp = TestApp.NewApp()
        Dim ds As DataSet = TestApp.WriteUserConfig("")
        ' An UNKNOWN ServerType written to the user config file makes SetupDataClient, called
        ' without arguments, ask for the connection through frmConnect.
        ds.Tables("Connection").Rows(0)("ServerType") = "UNKNOWN"
        ds.WriteXml(TestApp.UserConfigFile, XmlWriteMode.WriteSchema)
        app.GetSettings()
        Dim result As Boolean = False

        TestApp.WithUserName("someone else", Sub() TestApp.WithWindows(
            Sub() result = app.SetupDataClient(),
            Sub(f)
                ' The same handler answers both windows: it fills in and confirms the connect
                ' form, and signs in on the login form.
                If TypeOf f Is frmConnect Then
                    TestApp.Find(Of RadioButton)(f, "rbServerSQL").Checked = True
                    TestApp.Find(Of TextBox)(f, "txtSQLServer").Text = "127.0.0.1," & StandIn.Port
                    TestApp.Find(Of TextBox)(f, "txtSQLDatabase").Text = "GARVADOR"
                    TestApp.Find(Of TextBox)(f, "txtSQLUser").Text = "sa"
                    TestApp.Find(Of TextBox)(f, "txtSQLPassword").Text = "sa"
                    TestApp.Find(Of Button)(f, "btnOK").PerformClick()
                Else
                    SignIn(f, "")
                End If
            End Sub))

        Assert.True(result)
        ' The server entered in the connect form is kept as app.SQLServer.
        Assert.Equal("127.0.0.1," & StandIn.Port, app.SQLServer)
        Assert.Equal(1, app.User.UserID)
    End Sub

    <Fact>
    Public Sub ErrorDialogShowsTheMessageAndCopiesIt()
        Dim shown As String = Nothing
        Dim copied As String = Nothing

        TestApp.WithWindows(
            Sub()
                ' frmError takes the message first and the additional text second.
                Using f As New frmError("Something failed", "More about it")
                    f.Show()
                    Application.DoEvents()
                    shown = TestApp.Find(Of TextBox)(f, "txtAdditional").Text
                    TestApp.Find(Of Button)(f, "btnClipboard").PerformClick()
                    copied = Clipboard.GetText()
                End Using
            End Sub)

        Assert.Equal("More about it", shown)
        ' The clipboard button copies the main message, not the additional text.
        Assert.Equal("Something failed", copied)
    End Sub

End Class
