Imports GARVADOR.WindowsForms

' The user's settings file as cApp writes and reads it back on the next start.
Public Class SettingsTests

    <Fact>
    Public Sub ATrustedConnectionSavedWithoutUserAndPasswordIsReadBack()
        Dim app As cApp = TestApp.NewApp()
        app.GetSettings()
        app.SQLWindowsAuth = True
        app.SQLUser = Nothing
        app.SQLPassword = Nothing
        Assert.True(app.SaveSettings())

        Dim reread As New cApp
        Assert.True(reread.GetSettings())
        Assert.True(reread.SQLWindowsAuth)
        Assert.Equal(app.SQLServer, reread.SQLServer)
    End Sub

End Class
