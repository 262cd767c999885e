''' <summary>
''' One test a job of IRLog, through its forms as Sub Main opens them against the SQL Server
''' stand-in.
''' </summary>
Public Class JobTests

    <SqlFact>
    Public Sub MainWindowListsTodaysEntries()
        Dim p As cPerson = AddPerson("Ann", Unique("Today"))
        Dim today As String = Unique("today ")
        ' One referral is made now and one 40 days back; only the first may show in the main
        ' window.
        AddReferral(p.PersonID, Now, today)
        Dim older As String = Unique("older ")
        AddReferral(p.PersonID, Now.AddDays(-40), older)

        Using frm As New frmIRLog_i(App)
            ' The grid is read without Show, so dgSummary is already filled once the form is
            ' constructed.
            Dim notes = CType(frm.dgSummary.DataSource, DataTable).Rows.Cast(Of DataRow)().Select(Function(r) r("Notes").ToString()).ToList()
            Assert.Contains(today, notes)
            Assert.DoesNotContain(older, notes)
        End Using
    End Sub

    <SqlFact>
    Public Sub SearchFindsByPhoneNameAndDate()
        Dim phone As String = UniquePhone()
        Dim last As String = Unique("Search")
        Dim p As cPerson = AddPerson("Bo", last, phone)
        Dim day As Date = Today.AddDays(-50)
        ' The referral sits at 10:00 on a day 50 days back, so the date search further down must
        ' take in times within the To day.
        AddReferral(p.PersonID, day.AddHours(10), Unique("n"))

        Using answers As New DialogAnswers(), frm As New frmIRLog_i(App)
            frm.Show()
            frm.txtHomePhone.Text = phone
            ' The handler is called with Enter, and the label and grid are read straight after it.
            Raise(frm, "txtHomePhone_KeyUp", frm.txtHomePhone, New KeyEventArgs(Keys.Enter))
            ' There is one referral because the phone number belongs only to this person.
            Assert.Equal("Home Phone: 1 referrals.", frm.lblSearchResults.Text)
            Assert.Equal(p.PersonID, CInt(frm.dgSummary.DataSource.Rows(0)("PersonID")))

            ' A "*" stands for any ending.
            frm.txtLastNameSearch.Text = last.Substring(0, last.Length - 2) & "*"
            Raise(frm, "txtLastNameSearch_KeyUp", frm.txtLastNameSearch, New KeyEventArgs(Keys.Enter))
            Assert.Equal("Last Name: 1 referrals.", frm.lblSearchResults.Text)
            ' ConsumerName is last name, comma, space, first name.
            Assert.Equal("" & last & ", Bo", frm.dgSummary.DataSource.Rows(0)("ConsumerName"))

            frm.dtFrom.Value = day
            frm.dtTo.Value = day
            ' From and To are the same day; Contains is used rather than a single row, since other
            ' referrals may fall on that day.
            frm.btnShow.PerformClick()
            Assert.Contains(p.PersonID, CType(frm.dgSummary.DataSource, DataTable).Rows.Cast(Of DataRow)().Select(Function(r) CInt(r("PersonID"))))
        End Using
    End Sub

    <SqlFact>
    Public Sub QuickAnonymousEntryStoresARow()
        Dim orgID As Integer = AddOrganization(Unique("Quick Org "))
        Dim notes As String = Unique("anonymous ")

        Using answers As New DialogAnswers(), frm As New frmIRLog_i(App)
            frm.Show()
            frm.acRefToOrg.SelectedValue = orgID
            frm.txtNotes.Text = notes
            frm.btnStoreAnon.PerformClick()
            ' No caption was recorded, and the status bar shows the session count of anonymous
            ' entries held by App.
            Assert.Empty(answers.Captions)
            Assert.Equal("Anonymous I&R Added this Session: " & App.AnonIandRAdded, frm.sbpAnonAdded.Text)
        End Using

        ' Scalar's extra arguments fill @p0, @p1 and @p2 in order; the row must sit under the
        ' anonymous person and the I&R service.
        Dim hid As Object = Scalar("SELECT HID FROM [People-Services-Referrals Junction] WHERE PersonID = @p0 AND ServiceID = @p1 AND Notes LIKE @p2", App.AnonPersonID, App.IandRServiceID, notes)
        Assert.NotNull(hid)
        ' The organization link is a separate row keyed by the referral's HID.
        Assert.Equal(orgID, CInt(Scalar("SELECT OrganizationID FROM [People-Referrals-Orgs Junction] WHERE HID = @p0", hid)))
    End Sub

    <SqlFact>
    Public Sub DetailSavesNewPersonWithReferrals()
        Dim last As String = UniqueName("Detail")
        Dim orgName As String = Unique("Detail Org ")
        Dim orgID As Integer = AddOrganization(orgName)

        Using answers As New DialogAnswers(), frm As New frmIRDetail(App, -1, -1)
            frm.Show()
            ' Each value is written to the record when focus moves on, as when typing and tabbing.
            Type(frm.txtFirstName, "Cy")
            Type(frm.txtLastName, last)
            frm.acPrimaryRefTo.Focus()
            ' The primary referral goes to the logged-in user, which the summary row checks below
            ' as ReferredTo.
            frm.acPrimaryRefTo.SelectedValue = App.User.UserID
            ' Entering the organization grid stores the person and the entry, so rows can name it.
            frm.dgOrgRefs.Focus()
            Dim orgs As DataTable = frm.dgOrgRefs.DataSource
            Dim row As DataRow = orgs.NewRow()
            row("OrganizationID") = orgID
            ' The row names only the organization; the save that follows stores it with the entry.
            orgs.Rows.Add(row)
            frm.tsSave.PerformClick()
            frm.Close()
            ' No caption was recorded through the save and close.
            Assert.Empty(answers.Captions)
        End Using

        Dim personID As Object = Scalar("SELECT PersonID FROM People WHERE LastName = @p0 AND FirstName = 'Cy'", last)
        Assert.NotNull(personID)
        Using frm As New frmIRLog_i(App)
            ' Single fails if the new person has no entry, or more than one, in the summary.
            Dim entry As DataRow = CType(frm.dgSummary.DataSource, DataTable).Rows.Cast(Of DataRow)().Single(Function(r) CInt(r("PersonID")) = CInt(personID))
            Assert.Equal(orgName, entry("Org"))
            Assert.Equal(App.User.LastName & ", " & App.User.FirstName, entry("ReferredTo"))
        End Using
    End Sub

    <SqlFact>
    Public Sub OrganizationAddStoresIt()
        Dim name As String = Unique("Added Org ")

        Using answers As New DialogAnswers("OK"), frm As New frmOrgAdd(App)
            frm.Show()
            frm.txtOrgname.Text = name
            frm.txtContact.Text = "Dee"
            frm.btnAdd.PerformClick()
            ' There is exactly one caption, the confirmation, and the contact typed into the form
            ' must land in POC.
            Assert.Equal({"Organization Added"}, answers.Captions)
        End Using

        Assert.Equal("Dee", Scalar("SELECT POC FROM Organizations WHERE OrgName = @p0", name))
    End Sub

    <SqlFact>
    Public Sub ExportToExcelWritesWorkbook()
        Dim notes As String = Unique("excel ")
        AddReferral(AddPerson("Ed", Unique("Excel")).PersonID, Now, notes)
        Dim file As String = Path.Combine(Path.GetTempPath(), Unique("IRLogSummary") & ".xls")

        Using answers As New DialogAnswers("Save", "OK") With {.FileName = file}, frm As New frmIRLog_i(App)
            frm.Show()
            frm.btnExportToExcel.PerformClick()
            ' PumpUntil must return True, meaning two captions were recorded; the second is the
            ' success message, and the notes text is then looked for in the file.
            Assert.True(PumpUntil(Function() answers.Captions.Count = 2))
            Assert.Equal("Export Successful", answers.Captions(1))
        End Using

        Assert.Contains(notes, PackageText(file))
    End Sub

    <SqlFact>
    Public Sub ExportToWordWritesDocument()
        Dim last As String = UniqueName("Word")
        Dim entry As cServiceReferral = AddReferral(AddPerson("Flo", last).PersonID, Now, Unique("word "))
        ' The output path is fixed, so a file from an earlier run is made writable and deleted,
        ' and the check below cannot pass on it.
        Dim doc As String = Path.Combine(Path.GetTempPath(), "IandR.doc")
        If File.Exists(doc) Then
            File.SetAttributes(doc, FileAttributes.Normal)
            File.Delete(doc)
        End If

        Using answers As New DialogAnswers(), frm As New frmIRDetail(App, -1, entry.HID)
            frm.Show()
            frm.btnExportToWord.PerformClick()
            ' The form takes the report's end back (its cursor returns) before it closes.
            Assert.True(PumpUntil(Function() frm.Cursor Is Cursors.Default AndAlso PackageText(doc).Contains("Flo " & last) AndAlso PackageText(doc).Contains(entry.Notes)))
            Assert.Empty(answers.Captions)
        End Using
    End Sub

End Class
