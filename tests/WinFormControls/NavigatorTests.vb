Imports System.ComponentModel

Public Class NavigatorTests

    ' A shown form holding a navigator over the list.
    Private Shared Function Navigator(ByVal list As BindingList(Of Record)) As Form
        ' With AutoSave off, leaving a changed stored record asks before saving; the first test
        ' switches it on later to save without a question.
        Dim nav As New RecordNavigator With {.AutoSave = False, .ReloadOnNavigate = True}
        Dim f As New Form
        f.Controls.Add(nav)
        f.Show()
        nav.BindingSource = New BindingSource With {.DataSource = list}
        Return f
    End Function

    <Fact>
    Public Sub Leaving_a_record_saves_it_asking_first_for_a_stored_one()
        Dim ann As New Record("Ann")
        Dim list As New BindingList(Of Record) From {ann}
        Using f As Form = Navigator(list)
            Dim nav As RecordNavigator = Dialogs.Find(Of RecordNavigator)(f)
            Dim fresh As New Record()
            ' nav.Add puts the new record in the list and makes it current. Moving to position 0
            ' then saves it through Add, because it is still new.
            nav.Add(fresh)
            fresh.Name = "Bob"
            nav.BindingSource.Position = 0
            Assert.Equal(1, fresh.Adds)

            ' Declining the question puts the stored values back.
            ann.Name = "Anne"
            Dialogs.AnswerMessageBox("No")
            ' Answering No means ann gets no Update call, and its Name goes back to Ann.
            nav.BindingSource.Position = 1
            Assert.Equal({0, "Ann"}, New Object() {ann.Updates, ann.Name})

            nav.AutoSave = True
            fresh.Name = "Robert"
            ' With AutoSave on, the record already saved by Add is saved again through Update,
            ' with no answer set up.
            nav.BindingSource.Position = 0
            Assert.Equal(1, fresh.Updates)
        End Using
    End Sub

    <Fact>
    Public Sub Adding_a_record_saves_the_new_one_shown_so_a_list_keyed_by_ID_keeps_both()
        Dim list As New RecordsByID
        Dim nav As New RecordNavigator
        Using f As New Form
            f.Controls.Add(nav)
            f.Show()
            nav.BindingSource = New BindingSource With {.DataSource = list}
            Dim fair As New Record()
            ' By the time rally joins, fair has been saved (Adds 1) and has its own ID from
            ' Record.Add, while rally is still at ID 0. The ID-keyed list therefore holds both
            ' records in order.
            nav.Add(fair)
            fair.Name = "Fair"
            Dim rally As New Record()
            nav.Add(rally)
            Assert.Equal(1, fair.Adds)
            Assert.Equal({fair, rally}, {list(0), list(1)})
            Assert.Equal(2, list.Count)
        End Using
    End Sub

    <Fact>
    Public Sub Deleting_the_last_record_leaves_the_blank_one_given()
        Dim ann As New Record("Ann")
        Dim list As New BindingList(Of Record) From {ann}
        Using f As Form = Navigator(list)
            Dim nav As RecordNavigator = Dialogs.Find(Of RecordNavigator)(f)
            Dim blank As New Record()
            Dialogs.AnswerMessageBox("Yes")
            ' Deleting the only record, after a Yes answer, calls Delete once and leaves the given
            ' blank record as the list's single and current item.
            nav.DeleteCurrentItem(blank)
            Assert.Equal(1, ann.Deletes)
            Assert.Equal({blank}, list.ToArray())
            Assert.Same(blank, nav.BindingSource.Current)
        End Using
    End Sub

    <Fact>
    Public Sub Progress_status_shows_its_bar_over_the_chosen_panel()
        Using f As New Form With {.Width = 600}, bar As New ProgressStatus
            f.Controls.Add(bar)
            bar.Panels.Add(New StatusBarPanel With {.Width = 150})
            bar.Panels.Add(New StatusBarPanel With {.Width = 200})
            bar.Panels.Add(New StatusBarPanel With {.Width = 200})
            bar.ShowPanels = True
            f.Show()
            ' Panel index 2 is the third panel. Its left edge sits at 150 + 200 = 350, so the
            ' bar's Left falls between 350 and 360. Setting -1 hides the bar.
            bar.setProgressBar = 2
            Application.DoEvents()
            Assert.True(bar.progressBar.Visible)
            Assert.InRange(bar.progressBar.Left, 350, 360)
            bar.setProgressBar = -1
            Assert.False(bar.progressBar.Visible)
        End Using
    End Sub
End Class
