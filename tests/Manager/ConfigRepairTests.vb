Imports GARVADOR.Core

' The Config screens and the configuration check on rows and choices they must take as they are.
Public Class ConfigRepairTests

    <SqlFact>
    Public Sub CombinePeopleDeletesNoOneWhileThePersonToKeepIsNotChosen()
        Dim app As GARVADOR.WindowsForms.cApp = NewApp()
        Dim p As New cPerson(app.DataClient, False) With {.FirstName = "Only", .LastName = "Combine" & Guid.NewGuid().ToString("N").Substring(0, 6)}
        Assert.True(p.Add())
        ' WithWindows runs the form on its own STA thread, and SayYes answers each confirmation
        ' Yes.
        WithWindows(Sub()
                        Using frm As New RalveFen.frmCombinePeople(app)
                            frm.Show()
                            Application.DoEvents()
                            ' Only the person to remove is chosen. With no person to keep,
                            ' pressing combine must delete nobody.
                            Find(Of ComboBox)(frm, "acPersonToRemove").SelectedValue = p.PersonID
                            Find(Of Button)(frm, "btnCombineData").PerformClick()
                        End Using
                    End Sub, AddressOf SayYes)
        Assert.Equal(1, CInt(app.DataClient.ExecuteScalar("SELECT COUNT(*) FROM People WHERE PersonID = " & p.PersonID)))
    End Sub

    <SqlFact>
    Public Sub QcReportRepairsHistoryAndContactCodesThatHaveNoDescription()
        Dim app As GARVADOR.WindowsForms.cApp = NewApp()
        Dim dc As fenvibex.DataTools.CDataClient = StandIn.NewClient()
        ' Descriptions are blanked through a separate client, and the QC report's configuration
        ' check must write them back.
        dc.ExecuteNonQuery("UPDATE [History Codes] SET Description = NULL WHERE HistoryCodeID = 3")
        dc.ExecuteNonQuery("UPDATE [Contact Codes] SET Description = NULL WHERE ContactID = 1")
        Dim output As String = RunQCReport(app)
        ' The output is passed as the message, so a failure shows what the report printed.
        Assert.True(output.Contains("Finished!"), output)
        Assert.Equal("Consumer Profile Change", CStr(dc.ExecuteScalar("SELECT Description FROM [History Codes] WHERE HistoryCodeID = 3")))
        Assert.Equal("Consumer", CStr(dc.ExecuteScalar("SELECT Description FROM [Contact Codes] WHERE ContactID = 1")))
    End Sub

    ''' <summary>Splits such as 0.1, 66.6 and 33.3 add up to 100, though not in floating point.</summary>
    <SqlFact>
    Public Sub HoursAllocationSavesFractionalSplitsThatAddUpToAHundred()
        Dim app As GARVADOR.WindowsForms.cApp = NewApp()
        Dim staff As New cDatabaseUser(app.DataClient) With {.UserName = "ha" & Guid.NewGuid().ToString("N").Substring(0, 8), .FirstName = "Hal", .LastName = "Split", .Active = True}
        Assert.True(staff.Add())
        WithWindows(Sub()
                        ' The extra TextBox gives focus somewhere to go outside the grid, so
                        ' leaving the grid ends the cell edit.
                        Using frm As New RalveFen.frmHoursAllocation(app), other As New TextBox
                            frm.Show()
                            frm.Controls.Add(other)
                            Application.DoEvents()
                            Dim dgv As DataGridView = Find(Of DataGridView)(frm, "dgv")
                            ' The row is found by UserID, because the grid lists every staff
                            ' member.
                            Dim row As Integer = dgv.Rows.Cast(Of DataGridViewRow)().First(Function(r) CInt(r.Cells("UserID").Value) = staff.UserID).Index
                            dgv.Focus()
                            ' The decimal values add to 100 (0.1 + 66.6 + 33.3), while their
                            ' double sum may not, so the save must not refuse them.
                            For Each cell In {New With {.Name = "SSA", .Text = "0.1"}, New With {.Name = "PartB", .Text = "66.6"}, New With {.Name = "GenRev", .Text = "33.3"}}
                                dgv.CurrentCell = dgv(cell.Name, row)
                                dgv.BeginEdit(True)
                                dgv.EditingControl.Text = cell.Text
                            Next
                            other.Focus()
                            Application.DoEvents()
                        End Using
                    End Sub, AddressOf SayYes)
        ' GenRev holding 33.3, to six decimal places, shows that the split was stored.
        Assert.Equal(33.3, CDbl(app.DataClient.ExecuteScalar("SELECT GenRev FROM [Florida Hours Allocation] WHERE UserID = " & staff.UserID)), 6)
    End Sub
End Class
