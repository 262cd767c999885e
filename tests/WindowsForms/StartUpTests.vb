Imports fenvibex.DataTools
Imports GARVADOR.WindowsForms

' cApp's start-up as the programs run it: settings, connection, user, site values.
Public Class StartUpTests

    <SqlFact>
    Public Sub InitReadsSettingsConnectsFindsTheUserAndReadsSiteValues()
        Dim app As cApp = TestApp.StandInApp()
        ' A second client, separate from app.DataClient, checks the database on its own.
        Dim dc As CDataClient = StandIn.NewClient()

        TestApp.WithUserName(Environment.UserName, Sub() Assert.True(app.Init(True)))

        Assert.Equal("127.0.0.1," & StandIn.Port, app.SQLServer)
        Assert.Equal(GARVADOR.Core.DatabaseType.SQL, app.ServerType)
        Assert.NotNull(app.DataClient)
        Assert.Equal(Environment.UserName, app.User.UserName)
        Assert.Equal(1, app.User.UserID)
        Assert.Equal(10, app.UserLevel)
        Assert.Equal(8, CInt(dc.ExecuteScalar("SELECT ISServiceCode FROM Services WHERE ServiceID = " & app.IandRServiceID)))
        Assert.Equal("Anonymous", dc.ExecuteScalar("SELECT LastName FROM People WHERE FirstName = 'Contact' AND PersonID = " & app.AnonPersonID))
        Assert.Equal(CInt(dc.ExecuteScalar("SELECT Top 1 StateID FROM [Site Profile]")), app.State)
        Assert.Equal(CInt(dc.ExecuteScalar("SELECT Top 1 SiteID FROM SiteID")), app.SiteID)
    End Sub

    <SqlFact>
    Public Sub GetValuesAddsTheAnonymousContactWhenMissing()
        Dim dc As CDataClient = StandIn.NewClient()
        ' Deleting the anonymous contact first means SetupDataClient must add it again for the
        ' read below to find a row.
        dc.ExecuteNonQuery("DELETE FROM People WHERE FirstName = 'Contact' AND LastName = 'Anonymous'")
        Dim app As cApp = TestApp.StandInApp()
        app.GetSettings()

        Assert.True(app.SetupDataClient(Nothing, 0, False, True))

        ' Filtering on app.AnonPersonID as well as the name shows that the id cApp keeps points at
        ' the row just added.
        Using r As IDataReader = dc.ExecuteReader("SELECT ContactID, Gender, EthnicID FROM People WHERE FirstName = 'Contact' AND LastName = 'Anonymous' AND PersonID = " & app.AnonPersonID)
            Assert.True(r.Read())
            Assert.Equal(10, CInt(r(0)))
            Assert.Equal(3, CInt(r(1)))
            ' The empty ethnic code is stored as Null.
            Assert.True(r.IsDBNull(2))
        End Using
    End Sub

    ''' <summary>
    ''' The administrator has level 10, as the first test shows, so asking for 11 must fail.
    ''' WithWindows closes the resulting message box so Init can return.
    ''' </summary>
    <SqlFact>
    Public Sub CheckUserRefusesAUserBelowTheMinimumLevel()
        Dim app As cApp = TestApp.StandInApp()
        Dim result As Boolean = True
        Dim captions As List(Of String) = Nothing

        TestApp.WithUserName(Environment.UserName, Sub() captions = TestApp.WithWindows(Sub() result = app.Init(False, Nothing, 11)))

        Assert.False(result)
        Assert.Contains("Access Denied", captions)
    End Sub

    <Fact>
    Public Sub GetSettingsMergesTheUserCopyAndReplacesACorruptOne()
        ' The user copy starts as the shipped settings with another server, so its UserID default
        ' of 1 is the shipped one.
        Dim app As cApp = TestApp.NewApp("userhost,1")
        Dim ds As DataSet = TestApp.WriteUserConfig("userhost,1")
        ds.Tables("FormSizes").Rows.Add("frmA", 640, 480)
        ds.Tables("Defaults").Rows(0)("ResizeControls") = False
        ds.WriteXml(TestApp.UserConfigFile, XmlWriteMode.WriteSchema)

        Assert.True(app.GetSettings())
        Assert.Equal("userhost,1", app.SQLServer)
        Assert.Equal(New Size(640, 480), app.DefaultFormSizes("frmA"))
        Assert.Equal(False, app.Defaults("ResizeControls"))
        Assert.Equal(1, app.Defaults("UserID"))

        File.WriteAllText(TestApp.UserConfigFile, "<Settings><Connection>")
        Dim captions = TestApp.WithWindows(Sub() app.GetSettings())

        Assert.Contains("Configuration File Error", captions)
        Assert.Equal("127.0.0.1,14330", app.SQLServer)
        Assert.False(app.DefaultFormSizes.ContainsKey("frmA"))
    End Sub

    <Fact>
    Public Sub SaveSettingsWritesWhatGetSettingsReadsBack()
        Dim app As cApp = TestApp.NewApp()
        app.GetSettings()
        app.SQLServer = "savedhost"
        app.SQLWindowsAuth = True
        app.DefaultFormSizes("frmB") = New Size(300, 200)
        app.Defaults("UserID") = 7

        Assert.True(app.SaveSettings())

        ' A fresh cApp still sees the same per-test config folder, so it reads the file app just
        ' saved.
        Dim reread As New cApp
        reread.GetSettings()
        Assert.Equal("savedhost", reread.SQLServer)
        Assert.True(reread.SQLWindowsAuth)
        Assert.Equal(New Size(300, 200), reread.DefaultFormSizes("frmB"))
        Assert.Equal(7, reread.Defaults("UserID"))
    End Sub

End Class
