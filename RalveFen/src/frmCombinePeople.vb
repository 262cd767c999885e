Public Class frmCombinePeople

    Private Sub FillDropDowns()

        acPersonToKeep.DataSource = Nothing
        acPersonToRemove.DataSource = Nothing

        ' The ID in each label tells apart people who share the same name.
        Dim strSQL As String = "SELECT PersonID, iif(isnull(LastName),' No Last Name',LastName) + ',' + iif(isnull(FirstName),'',FirstName) + ' ID:' + str(PersonID) FROM People ORDER BY LastName"
        acPersonToKeep.Fill(GarvadorApp.DataClient, strSQL, True, 0, "Please Select a Person")
        acPersonToRemove.Fill(GarvadorApp.DataClient, strSQL, True, 0, "Please Select a Person")

    End Sub

    Private Sub btnCombineData_Click(sender As Object, e As EventArgs) Handles btnCombineData.Click

        Dim Sql As String
        Dim TempDate As Object
        Dim EarliestHistoryDate As New DateTime

        If MsgBox("Are you sure you want to merge " & acPersonToRemove.SelectedItem.ToString & " into " & acPersonToKeep.SelectedItem.ToString & "?", MsgBoxStyle.YesNo, "ZenviNix Warning") = MsgBoxResult.Yes Then
            If acPersonToKeep.SelectedValue <> acPersonToRemove.SelectedValue AndAlso acPersonToKeep.SelectedValue <> 0 Then

                Try
                    ' The statements share one transaction, so a failure part-way leaves both people as they were.
                    GarvadorApp.DataClient.BeginTransaction()

                    'find earliest date
                    Sql = "Select top 1 Date from [Consumer History] where historycodeid = 1 and personid in (" & acPersonToKeep.SelectedValue & "," & acPersonToRemove.SelectedValue & ") " & "Order by date asc"
                    TempDate = GarvadorApp.DataClient.ExecuteScalar(Sql)
                    If Not IsDBNull(TempDate) Then
                        If IsDate(TempDate) Then EarliestHistoryDate = CDate(TempDate)
                    End If

                    'Update all goals to the person to keep
                    Sql = "Update [Consumer Goal History] set PersonID = " & acPersonToKeep.SelectedValue & " Where PersonID = " & acPersonToRemove.SelectedValue
                    GarvadorApp.DataClient.ExecuteNonQuery(Sql)

                    'The above statement does NOT include identical goals. Identical goals will
                    'be left in here so we need to delete them
                    Sql = "Delete from [Consumer Goal History] where personid = " & acPersonToRemove.SelectedValue
                    GarvadorApp.DataClient.ExecuteNonQuery(Sql)

                    'Finally, update history but NO intake records
                    Sql = "Update [Consumer History] set PersonID = " & acPersonToKeep.SelectedValue & " Where PersonID = " & acPersonToRemove.SelectedValue & " And HistoryCodeID <> 1"
                    ' Intake rows (HistoryCodeID 1) stay behind, so the kept person ends up with
                    ' only their own intake rows.
                    GarvadorApp.DataClient.ExecuteNonQuery(Sql)

                    'Because there will be extra intake records in the history,
                    'delete them
                    Sql = "Delete from [Consumer History] where personid = " & acPersonToRemove.SelectedValue
                    ' Anything the update above skipped, meaning the intake rows, is deleted here.
                    GarvadorApp.DataClient.ExecuteNonQuery(Sql)

                    'update referrals
                    Sql = "Update [People-Services-Referrals Junction] set PersonID = " & acPersonToKeep.SelectedValue & " Where PersonID = " & acPersonToRemove.SelectedValue
                    GarvadorApp.DataClient.ExecuteNonQuery(Sql)

                    'AFTER we update all data, delete the person to remove
                    'Formerly this was done first. Don't do that unless you want to remove
                    'referrals and goals as well

                    Sql = "Delete from [People-Services-Referrals Junction] where personid = " & acPersonToRemove.SelectedValue
                    GarvadorApp.DataClient.ExecuteNonQuery(Sql)

                    ' The People row goes last, once no goal, history or referral rows still point
                    ' at it.
                    Sql = "Delete from People where PersonID=" & acPersonToRemove.SelectedValue
                    GarvadorApp.DataClient.ExecuteNonQuery(Sql)

                    'Now that the intake record for the kept person has been used as intake,
                    'fix the date to keep it as accurate as possible
                    Sql = "Update [Consumer History] set [date] = " & GarvadorApp.DataClient.FormatDate(EarliestHistoryDate, False) & " where personid = " & acPersonToKeep.SelectedValue & " and HistoryCodeID = 1"
                    GarvadorApp.DataClient.ExecuteNonQuery(Sql)

                    If GarvadorApp.DataClient.TransactionIsOpen Then
                        GarvadorApp.DataClient.CommitTransaction()
                    End If

                    ' Refills both lists so the deleted person can no longer be picked.
                    FillDropDowns()

                    MsgBox("The person has been successfully removed from the system.", MsgBoxStyle.Information, "ZenviNix Message")

                Catch ex As Exception
                    If GarvadorApp.DataClient.TransactionIsOpen Then
                        GarvadorApp.DataClient.RollBackTransaction()
                    End If
                    Throw ex
                End Try
            Else
                MsgBox("You have selected the same person in both dropdowns." & vbCrLf & "Please select two DIFFERENT people and try again", MsgBoxStyle.Critical, "ZenviNix Warning")
            End If
        End If
    End Sub

    Sub New(ByRef _App As GARVADOR.WindowsForms.cApp)
        MyBase.New(_App, My.Resources.ManagerIcon)

        ' This call is required by the designer.
        InitializeComponent()

    End Sub

    Private Sub frmCombinePeople_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        FillDropDowns()
    End Sub

    Private Sub btnExit_Click(sender As Object, e As EventArgs) Handles btnExit.Click
        Me.Close()
    End Sub
End Class
