''' <summary>
''' The rules IRLog's jobs rest on: duplicate checks on a new contact, the zip lookup, what a new
''' entry's referral and end date become, and the entries the forms refuse or find nothing for.
''' </summary>
Public Class DuplicateCheckTests

    ''' <summary>
    ''' Opening the form with -1, -1 is how each new-entry test in these classes starts it. A stored
    ''' person with the same first and last name should trigger the duplicate warning once the
    ''' last-name box is left.
    ''' </summary>
    <SqlFact>
    Public Sub KnownNameAnsweredNoLoadsTheExistingPerson()
        Dim last As String = UniqueName("Dup")
        Dim phone As String = UniquePhone()
        AddPerson("Gus", last, phone)

        ' Answers are dequeued in turn, so "No" goes to the duplicate warning. The answers object
        ' is disposed after the form, so it also answers anything raised while the form closes.
        Using answers As New DialogAnswers("No"), frm As New frmIRDetail(App, -1, -1)
            frm.Show()
            Type(frm.txtFirstName, "Gus")
            Type(frm.txtLastName, last)
            ' Moving focus off the last-name box lets it validate, and that is when the duplicate
            ' check runs.
            frm.txtNotes.Focus()
            ' Comparing the whole list shows that only one dialog opened, and that it was the
            ' duplicate warning.
            Assert.Equal({"Warning: Possible Duplicate Entry"}, answers.Captions)
            ' Answering No replaced the new contact with the stored one, so the stored home phone
            ' appears in the form.
            Assert.Equal(phone, frm.txtHomePhone.Text)
        End Using
    End Sub

    ''' <summary>
    ''' Only the phone matches a stored person here, since UniqueName gives a different last name.
    ''' </summary>
    <SqlFact>
    Public Sub KnownPhoneAnsweredYesKeepsTheNewPerson()
        Dim phone As String = UniquePhone()
        AddPerson("Hal", UniqueName("Dup"), phone)

        Using answers As New DialogAnswers("Yes"), frm As New frmIRDetail(App, -1, -1)
            frm.Show()
            ' Set at once rather than key by key, the box would move on while its text still holds
            ' the mask's literals; here the number is typed and then focus moves on.
            frm.txtHomePhone.SendTabAfterValid = False
            Type(frm.txtHomePhone, phone)
            frm.txtWorkPhone.Focus()
            ' The warning comes after focus leaves the box, so the message loop is pumped until
            ' exactly one dialog has been seen; after 5 seconds the test fails.
            Assert.True(PumpUntil(Function() answers.Captions.Count = 1, 5))
            Assert.Equal("Warning: Possible Duplicate Entry", answers.Captions(0))
            ' Answering Yes keeps the new, empty contact, so the stored person's first name is not
            ' loaded.
            Assert.Equal("", frm.txtFirstName.Text)
        End Using
    End Sub

End Class

''' <summary>
''' Each case saves a contact through the detail form and reads its one junction row back, to check
''' the referral, access code and end date that the save wrote.
''' </summary>
Public Class NewEntryTests

    ''' <summary>Saves a new contact with the given access category, no primary referral.</summary>
    Private Function SaveNewEntry(last As String, accessCode As Integer) As DataRow
        ' With no answers queued, any dialog is declined but still recorded, so the empty check
        ' after the save shows that none opened.
        Using answers As New DialogAnswers(), frm As New frmIRDetail(App, -1, -1)
            frm.Show()
            Type(frm.txtFirstName, "Ida")
            Type(frm.txtLastName, last)
            ' The combo gets focus before its value is set, and focus then moves on, as when a
            ' user picks a category.
            frm.acAccessCode.Focus()
            frm.acAccessCode.SelectedValue = accessCode
            frm.txtNotes.Focus()
            frm.tsSave.PerformClick()
            frm.Close()
            Assert.Empty(answers.Captions)
        End Using
        ' Because the last name is unique to the test, the join from entries to People by last
        ' name finds only this save. Single throws if there are zero rows or more than one.
        Dim entries As New DataTable
        Using da As New SqlClient.SqlDataAdapter("SELECT j.* FROM [People-Services-Referrals Junction] j INNER JOIN People p ON j.PersonID = p.PersonID WHERE p.LastName = @p0", "Data Source=127.0.0.1," & StandIn.Port & ";Initial Catalog=GARVADOR;User ID=sa;Password=sa")
            da.SelectCommand.Parameters.AddWithValue("@p0", last)
            da.Fill(entries)
        End Using
        Return entries.Rows.Cast(Of DataRow)().Single()
    End Function

    <SqlFact>
    Public Sub WithoutReferralOrCategoryItEndsAtItsRequest()
        ' Category 0 is none chosen. The entry then has no referral and is closed on the day it
        ' was requested.
        Dim entry As DataRow = SaveNewEntry(UniqueName("Self"), 0)
        Assert.True(IsDBNull(entry("ReferralID")))
        Assert.Equal(entry("RequestDate"), entry("EndDate"))
    End Sub

    <SqlFact>
    Public Sub WithCategoryOnlyItIsReferredToTheUser()
        ' Choosing category 1 refers the entry to the signed-in user, and it stays open with no
        ' end date.
        Dim entry As DataRow = SaveNewEntry(UniqueName("Access"), 1)
        Assert.Equal(App.User.UserID, CInt(entry("ReferralID")))
        Assert.Equal(1, CInt(entry("AccessCode")))
        Assert.True(IsDBNull(entry("EndDate")))
    End Sub

    <SqlFact>
    Public Sub AdditionalStaffWithoutPrimaryIsRefused()
        Dim last As String = UniqueName("Staff")

        ' "OK" answers the refusal message.
        Using answers As New DialogAnswers("OK"), frm As New frmIRDetail(App, -1, -1)
            frm.Show()
            Type(frm.txtFirstName, "Jo")
            Type(frm.txtLastName, last)
            frm.dgStaffRefs.Focus()
            ' A staff row is added straight to the grid's table with only a PersonID, so
            ' additional staff exist but no primary staff member is chosen.
            Dim staff As DataTable = frm.dgStaffRefs.DataSource
            Dim row As DataRow = staff.NewRow()
            row("PersonID") = App.User.UserID
            staff.Rows.Add(row)
            frm.tsSave.PerformClick()
            Assert.Equal({"Primary Referred-To Staff"}, answers.Captions)
        End Using

        ' Nothing reached the staff junction for any entry of this last name, so the refused save
        ' stored no staff links.
        Assert.Equal(0, CInt(Scalar("SELECT COUNT(*) FROM [People-Referrals-Orgs Junction] o INNER JOIN [People-Services-Referrals Junction] j ON o.HID = j.HID INNER JOIN People p ON j.PersonID = p.PersonID WHERE p.LastName = @p0", last)))
    End Sub

End Class

Public Class RefusedEntryTests

    ''' <summary>
    ''' A random phone has no referrals, so the search shows 0. Leaving an empty last-name box must
    ''' not start a search that would replace that label.
    ''' </summary>
    <SqlFact>
    Public Sub UnknownPhoneFindsNothingAndEmptyLastNameSearchesNothing()
        Using answers As New DialogAnswers(), frm As New frmIRLog_i(App)
            frm.Show()
            frm.txtHomePhone.Text = UniquePhone()
            ' The private handler is invoked by reflection with Enter, as if the key were released
            ' in the box.
            Raise(frm, "txtHomePhone_KeyUp", frm.txtHomePhone, New KeyEventArgs(Keys.Enter))
            Assert.Equal("Home Phone: 0 referrals.", frm.lblSearchResults.Text)
            Assert.Equal(0, frm.dgSummary.DataSource.Rows.Count)

            frm.txtLastNameSearch.Text = ""
            Raise(frm, "txtLastNameSearch_Leave", frm.txtLastNameSearch, EventArgs.Empty)
            ' The label still shows the phone search, which shows that no last-name search ran.
            Assert.Equal("Home Phone: 0 referrals.", frm.lblSearchResults.Text)
        End Using
    End Sub

    <SqlFact>
    Public Sub QuickEntryWithNothingChosenStoresNothing()
        ' Entries of the anonymous person are counted before and after, so that pressing store
        ' with nothing chosen is shown to add none.
        Dim before As Integer = CInt(Scalar("SELECT COUNT(*) FROM [People-Services-Referrals Junction] WHERE PersonID = @p0", App.AnonPersonID))
        Using answers As New DialogAnswers(), frm As New frmIRLog_i(App)
            frm.Show()
            frm.btnStoreAnon.PerformClick()
            Assert.Empty(answers.Captions)
        End Using
        Assert.Equal(before, CInt(Scalar("SELECT COUNT(*) FROM [People-Services-Referrals Junction] WHERE PersonID = @p0", App.AnonPersonID)))
    End Sub

    <SqlFact>
    Public Sub OrganizationWithoutNameIsNotAdded()
        ' Unique appends eight hex characters, so the contact matches only this test's attempt.
        Dim contact As String = Unique("Contact ")
        Using answers As New DialogAnswers("OK"), frm As New frmOrgAdd(App)
            frm.Show()
            frm.txtContact.Text = contact
            frm.btnAdd.PerformClick()
            Assert.Equal({"Organization Name Required"}, answers.Captions)
        End Using
        ' ExecuteScalar returns Nothing when the query has no row, so Null means no organization
        ' with this contact was added.
        Assert.Null(Scalar("SELECT OrganizationID FROM Organizations WHERE POC = @p0", contact))
    End Sub

End Class

Public Class ZipLookupTests

    <SqlFact>
    Public Sub KnownZipFillsCityStateAndCounty()
        Dim rnd As New Random()
        ' Next excludes its upper bound, so the zip is a five-digit number from 10000 to 99998.
        Dim zip As String = rnd.Next(10000, 99999).ToString()
        Dim countyID As Integer = rnd.Next(100000, 999999)
        Dim stateID As Integer = CInt(Scalar("SELECT StateID FROM States WHERE StateCode = 'WA'"))
        ' Any earlier row for this zip is deleted first, so the lookup finds only the row inserted
        ' below.
        Scalar("DELETE FROM [Zip Codes] WHERE Zip5 = @p0", zip)
        Scalar("INSERT INTO Counties (CountyID, County, StateID) VALUES (@p0, 'Thurston', @p1)", countyID, stateID)
        Scalar("INSERT INTO [Zip Codes] (Zip5, City, State, CountyID) VALUES (@p0, 'Olympia', 'WA', @p1)", zip, countyID)

        Using answers As New DialogAnswers(), frm As New frmIRDetail(App, -1, -1)
            frm.Show()
            ' Leaving the zip box runs the lookup. City, state and county must then come from the
            ' inserted rows, with no dialog.
            Type(frm.txtZip, zip)
            frm.txtNotes.Focus()
            Assert.Equal("Olympia", frm.txtCity.Text)
            Assert.Equal(stateID, CInt(frm.acState.SelectedValue))
            Assert.Equal(countyID, CInt(frm.acCounty.SelectedValue))
            Assert.Empty(answers.Captions)
        End Using
    End Sub

End Class

Public Class AddressFormatTests

    <SqlFact>
    Public Sub LeavingTheAddressTitleCasesItAndKeepsItsComma()
        Using answers As New DialogAnswers(), frm As New frmIRDetail(App, -1, -1)
            frm.Show()
            ' Title case raises the first letter of each word, so "oak st, apt 4" becomes "Oak St,
            ' Apt 4", and the comma stays after "St".
            Type(frm.txtAddress1, "12 oak st, apt 4")
            frm.txtNotes.Focus()
            Assert.Equal("12 Oak St, Apt 4", frm.txtAddress1.Text)
        End Using
    End Sub

End Class
