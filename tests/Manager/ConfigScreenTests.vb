Imports GARVADOR.Core

' The Config menu's jobs, each through its own screen as the main window opens it.
Public Class ConfigScreenTests

    <SqlFact>
    Public Sub FtpConfigSavesTheSiteIdAndTheFtpLoginOnOk()
        Dim app As GARVADOR.WindowsForms.cApp = NewApp()
        Dim user As String = "ftp" & Guid.NewGuid().ToString("N").Substring(0, 6)
        WithWindows(Sub()
                        Using frm As New RalveFen.frmFTPConfig(app)
                            frm.Show()
                            Application.DoEvents()
                            Find(Of TextBox)(frm, "txtSiteID").Text = "42"
                            Find(Of TextBox)(frm, "txtFTPUsername").Text = user
                            Find(Of TextBox)(frm, "txtPassword").Text = "pw"
                            ' Setting DialogResult before Close acts like pressing OK. The empty
                            ' answer callback leaves any window unanswered.
                            frm.DialogResult = DialogResult.OK
                            frm.Close()
                        End Using
                    End Sub, Sub(f)
                             End Sub)
        ' A fresh client reads the SiteID table directly, checking what was saved rather than what
        ' the app still holds.
        Dim dc As fenvibex.DataTools.CDataClient = StandIn.NewClient()
        Assert.Equal(42, CInt(dc.ExecuteScalar("SELECT SiteID FROM SiteID")))
        Assert.Equal(user, CStr(dc.ExecuteScalar("SELECT FTPUser FROM SiteID")))
        Assert.Equal("pw", CStr(dc.ExecuteScalar("SELECT FTPPass FROM SiteID")))
    End Sub

    <SqlFact>
    Public Sub GrantsScreenSavesANewGrantWhenItCloses()
        Dim app As GARVADOR.WindowsForms.cApp = NewApp()
        Dim name As String = "Grant " & Guid.NewGuid().ToString("N").Substring(0, 8)
        WithWindows(Sub()
                        Using frm As New RalveFen.frmGrants(app)
                            frm.Show()
                            Application.DoEvents()
                            ' The new grant is appended to the grid's collection, so the last item
                            ' is the one to name. Closing the screen must save it.
                            Find(Of Button)(frm, "btnNew").PerformClick()
                            Dim grid As WinFormControls.CollectionDataGridView = Find(Of WinFormControls.CollectionDataGridView)(frm, "dgvData")
                            Dim grant As cGrantCode = CType(grid.DataSource(grid.DataSource.Count - 1), cGrantCode)
                            grant.GrantName = name
                            frm.Close()
                        End Using
                    End Sub, Sub(f)
                             End Sub)
        ' Exactly one grant with this name shows that it was saved once.
        Assert.Equal(1, CInt(app.DataClient.ExecuteScalar("SELECT COUNT(*) FROM [Grant Codes] WHERE GrantName = " & fenvibex.DataTools.CDataClientBase.Quote(name))))
    End Sub

    <SqlFact>
    Public Sub CombinePeopleMovesTheHistoryToThePersonKeptAndDeletesTheOther()
        Dim app As GARVADOR.WindowsForms.cApp = NewApp()
        Dim dc As fenvibex.DataTools.CDataClient = StandIn.NewClient()
        Dim ids As New List(Of Integer)
        ' A random service ID scopes the unique index below to rows this test inserts.
        Dim service As Integer = New Random().Next(1000, Integer.MaxValue)
        For Each name As String In {"Keep", "Remove"}
            Dim p As New cPerson(dc, False)
            p.FirstName = name
            p.LastName = "Combine" & Guid.NewGuid().ToString("N").Substring(0, 6)
            Assert.True(p.Add())
            ids.Add(p.PersonID)
            ' Each person gets one history row with code 2 and one entry for the service. After a
            ' combine, the kept person should hold both history rows.
            dc.ExecuteNonQuery("INSERT INTO [Consumer History] (PersonID, HistoryCodeID, [Date]) VALUES (" & p.PersonID & ", 2, " & dc.FormatDate(Date.Today, False) & ")")
            dc.ExecuteNonQuery("INSERT INTO [People-Services-Referrals Junction] (PersonID, ServiceID) VALUES (" & p.PersonID & ", " & service & ")")
        Next
        ' Combining is held in a lambda so that it can run twice: once while it must fail, and
        ' again once it can succeed.
        Dim combine = Sub() WithWindows(Sub()
                                            Using frm As New RalveFen.frmCombinePeople(app)
                                                frm.Show()
                                                Application.DoEvents()
                                                Find(Of ComboBox)(frm, "acPersonToKeep").SelectedValue = ids(0)
                                                Find(Of ComboBox)(frm, "acPersonToRemove").SelectedValue = ids(1)
                                                Find(Of Button)(frm, "btnCombineData").PerformClick()
                                            End Using
                                        End Sub, AddressOf SayYes)
        ' A statement that fails part-way (a referral that a unique index refuses) leaves both people as they were.
        dc.ExecuteNonQuery("CREATE UNIQUE INDEX [IX" & service & "] ON [People-Services-Referrals Junction] (PersonID) WHERE ServiceID = " & service)
        Try
            ' WithWindows rethrows a failure from the UI thread wrapped in another exception, so
            ' any exception type is accepted.
            Assert.ThrowsAny(Of Exception)(combine)
        Finally
            ' The index is dropped in Finally so that the second combine can succeed even if the
            ' assertion failed.
            dc.ExecuteNonQuery("DROP INDEX [IX" & service & "]")
        End Try
        ' After the failed combine the removed person still exists, and the kept person has only
        ' their own history row.
        Assert.Equal(1, CInt(dc.ExecuteScalar("SELECT COUNT(*) FROM People WHERE PersonID = " & ids(1))))
        Assert.Equal(1, CInt(dc.ExecuteScalar("SELECT COUNT(*) FROM [Consumer History] WHERE HistoryCodeID = 2 AND PersonID = " & ids(0))))

        combine()
        Assert.Equal(0, CInt(dc.ExecuteScalar("SELECT COUNT(*) FROM People WHERE PersonID = " & ids(1))))
        ' The second combine deleted the removed person and moved their history row, so the kept
        ' person now has two.
        Assert.Equal(2, CInt(dc.ExecuteScalar("SELECT COUNT(*) FROM [Consumer History] WHERE HistoryCodeID = 2 AND PersonID = " & ids(0))))
    End Sub

    <SqlFact>
    Public Sub QcReportChecksAndRepairsTheReportConfigurationBeforeItStarts()
        Dim app As GARVADOR.WindowsForms.cApp = NewApp()
        Dim output As String = RunQCReport(app)
        ' The check ends either having corrected the tables ("Finished!") or finding them right.
        Dim checked As Integer = Math.Max(output.IndexOf("Finished!"), output.IndexOf("Finished Checking Data"))
        ' The check must end before the report's own "QC Report" output starts.
        Assert.True(checked >= 0 AndAlso checked < output.IndexOf("QC Report"), output)
        Dim dc As fenvibex.DataTools.CDataClient = StandIn.NewClient()
        ' All five history codes from 101 to 105 exist once the check has run.
        Assert.Equal(5, CInt(dc.ExecuteScalar("SELECT COUNT(*) FROM [History Codes] WHERE HistoryCodeID BETWEEN 101 AND 105")))
    End Sub
End Class
