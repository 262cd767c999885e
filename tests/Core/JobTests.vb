' One test per job that the screens and reports run through Core, against the SQL Server stand-in.
Public Class JobTests

    Private ReadOnly m_oDc As CDataClientBase = StandIn.NewClient()

    ''' <summary>
    ''' Adds a person named Ada with the given last name and contact type under user 1, failing the
    ''' test at once when Add returns False.
    ''' </summary>
    Private Function NewPerson(lastName As String, Optional contact As Constants.ContactTypes = Constants.ContactTypes.Consumer, Optional isReplica As Boolean = False) As cPerson
        Dim p As New cPerson(m_oDc, isReplica)
        p.FirstName = "Ada"
        p.LastName = lastName
        p.ContactID = contact
        p.UserID = 1
        Assert.True(p.Add())
        Return p
    End Function

    <SqlFact>
    Public Sub PersonIsAddedWithItsInitialHistoryThenLoadedChangedAndDeleted()
        ' A unique last name keeps this row apart from rows left by other runs on the shared
        ' database.
        Dim sLast As String = Database.Unique("Lovelace")
        Dim added As cPerson = NewPerson(sLast)
        Assert.True(added.PersonID > 0)

        ' Add is expected to write exactly one history row, coded InitialEntry; both sides go
        ' through CInt so the code is compared as a number whatever the property's type.
        Dim history As New cColConsumerHistory(m_oDc, False)
        history.CollectByPersonID(added.PersonID)
        Assert.Equal(1, history.Count)
        Assert.Equal(CInt(Constants.HistoryCodes.InitialEntry), CInt(history.Item(0).HistoryCodeID))

        Dim loaded As New cPerson(m_oDc, False)
        Assert.True(loaded.Load(added.PersonID))
        Assert.Equal(sLast, loaded.LastName)
        ' The change is made on a loaded copy, not on the added object, and a third object reads
        ' it back from the database.
        loaded.City = "Springfield"
        Assert.True(loaded.Update())

        Dim again As New cPerson(m_oDc, False)
        again.Load(added.PersonID)
        Assert.Equal("Springfield", again.City)

        Assert.True(again.Delete())
        Assert.False(New cPerson(m_oDc, False).Load(added.PersonID))
    End Sub

    <SqlFact>
    Public Sub ServiceReferralIsStoredWithItsStaffAndOrganizationReferrals()
        Dim person As cPerson = NewPerson(Database.Unique("Caller"))
        Dim org As New cOrganization(m_oDc, False)
        org.OrgName = Database.Unique("Agency ")
        org.Add()

        Dim ir As New cServiceReferral(m_oDc, False, 1)
        ir.PersonID = person.PersonID
        ir.ServiceID = 1
        ir.RequestDate = Date.Now
        ir.Hours = 0.25D
        ir.Notes = "asked about ramps"
        Assert.True(ir.Add())

        ' As the I&R detail screen binds its grids: new rows take the record's HID.
        ir.ReferredToStaff.Columns("HID").DefaultValue = ir.HID
        ' Set after Add, where HID is read, so each row added to the two tables takes the new
        ' record's HID without setting it by hand.
        ir.ReferredToOrgs.Columns("HID").DefaultValue = ir.HID
        Dim staff As DataRow = ir.ReferredToStaff.NewRow()
        staff("PersonID") = 1
        ir.ReferredToStaff.Rows.Add(staff)
        Dim toOrg As DataRow = ir.ReferredToOrgs.NewRow()
        toOrg("OrganizationID") = org.OrganizationID
        ir.ReferredToOrgs.Rows.Add(toOrg)
        ' New rows in the child tables alone count as changes, and Update must store them with the
        ' record.
        Assert.True(ir.HasChanges)
        Assert.True(ir.Update())

        Dim loaded As New cServiceReferral(m_oDc, False)
        Assert.True(loaded.Load(ir.HID))
        Assert.Equal(person.PersonID, loaded.PersonID)
        Assert.Equal(0.25D, loaded.Hours)
        ' Array equality checks both count and order, so exactly one staff row with PersonID 1
        ' must be stored.
        Assert.Equal({1}, loaded.ReferredToStaff.Rows.Cast(Of DataRow).Select(Function(r) CInt(r("PersonID"))).ToArray())
        Assert.Equal({org.OrganizationID}, loaded.ReferredToOrgs.Rows.Cast(Of DataRow).Select(Function(r) CInt(r("OrganizationID"))).ToArray())
    End Sub

    <SqlFact>
    Public Sub OrganizationIsAddedFromTheLog()
        Dim org As New cOrganization(m_oDc, False)
        Dim sName As String = Database.Unique("Center ")
        org.OrgName = sName
        org.Notes = "This organization was added via the IRLog"
        org.POC = "Pat"
        Assert.True(org.Add())

        Dim loaded As New cOrganization(m_oDc, False)
        Assert.True(loaded.Load(org.OrganizationID))
        Assert.Equal(sName, loaded.OrgName)
        Assert.Equal("Pat", loaded.POC)
    End Sub

    <SqlFact>
    Public Sub SiteProfileIsLoadedAndSaved()
        Dim profile As New cSiteProfile(m_oDc)
        ' Load takes no ID here: the profile is read as a whole, then its center name is replaced
        ' by a unique one.
        Assert.True(profile.Load())
        Dim sOld As String = profile.CenterName
        Dim sNew As String = Database.Unique("Center ")
        profile.CenterName = sNew
        Assert.True(profile.Update(False))

        Dim loaded As New cSiteProfile(m_oDc)
        loaded.Load()
        Assert.Equal(sNew, loaded.CenterName)
        ' The old name is written back so the shared database keeps the value that other tests and
        ' runs see.
        loaded.CenterName = sOld
        loaded.Update(False)
    End Sub

    <SqlFact>
    Public Sub DatabaseUserIsFoundByTheLoginName()
        ' As cApp.CheckUser: the platform's login name, then the user stored under it.
        Dim user As New cDatabaseUser(m_oDc)
        Assert.True(user.GetUserName())
        Assert.Equal(Environment.UserName, user.UserName)
        ' When no user row exists under that login yet, one is added so the lookup can succeed on
        ' an empty database.
        If Not user.LoadFromUserName() Then
            Dim stored As New cDatabaseUser(m_oDc)
            stored.UserName = Environment.UserName
            stored.FirstName = "Test"
            stored.LastName = "Runner"
            stored.UserLevel = 10
            stored.Add()
            Assert.True(user.LoadFromUserName())
        End If
        Assert.True(user.UserID > 0)
        ' Case is ignored, since the loaded user's name comes from the stored row.
        Assert.Equal(Environment.UserName, user.UserName, ignoreCase:=True)
    End Sub

    <SqlFact>
    Public Sub GrantCodeIsEditedThroughTheGridInterface()
        ' The configuration grids drive code tables through IDatabaseObject only.
        Dim grant As IDatabaseObject = New cGrantCode(m_oDc)
        ' The grant name is set through the concrete type; Add, HasChanges, Update and Delete go
        ' through the interface alone.
        CType(grant, cGrantCode).GrantName = Database.Unique("Grant ")
        Assert.True(grant.Add())
        Dim id As Integer = grant.UniqueIdentifier
        Assert.True(cGrantCode.GrantIDExists(m_oDc, id))

        CType(grant, cGrantCode).GrantName = "Renamed grant"
        Assert.True(grant.HasChanges)
        Assert.True(grant.Update(True))
        Dim loaded As New cGrantCode(m_oDc)
        loaded.Load(id)
        Assert.Equal("Renamed grant", loaded.GrantName)

        Assert.True(grant.Delete())
        Assert.False(cGrantCode.GrantIDExists(m_oDc, id))
    End Sub

    <SqlFact>
    Public Sub PeopleAreCollectedByContactTypeAndByGrantIntake()
        ' Two people with different contact types; the collection by Consumer must hold the first
        ' and not the second, IndexOfID being negative when the ID is absent.
        Dim consumer As cPerson = NewPerson(Database.Unique("Consumer"), Constants.ContactTypes.Consumer)
        Dim vendor As cPerson = NewPerson(Database.Unique("Vendor"), Constants.ContactTypes.Vendor)

        Dim byType As New cColPerson(m_oDc, False)
        Assert.True(byType.CollectByContactTypes({Constants.ContactTypes.Consumer}))
        Assert.True(byType.IndexOfID(consumer.PersonID) >= 0)
        Assert.True(byType.IndexOfID(vendor.PersonID) < 0)

        Dim grant As New cGrantCode(m_oDc)
        grant.GrantName = Database.Unique("Grant ")
        grant.Add()
        ' Only the vendor gets an intake, starting 1 March 2024, inside the 2024 range collected
        ' below.
        Dim intake As New cIntakeHistory(m_oDc, False)
        intake.PersonID = vendor.PersonID
        intake.GrantID = grant.GrantID
        intake.StartDate = New Date(2024, 3, 1)
        intake.UserID = 1
        intake.Add()

        Dim byGrant As New cColPerson(m_oDc, False)
        ' The grant is new and unique, so its only intake is the vendor's and the count must be
        ' exactly 1; the grant ID is passed as a string.
        Assert.True(byGrant.CollectByGrant(grant.GrantID.ToString(), New Date(2024, 1, 1), New Date(2025, 1, 1)))
        Assert.Equal(1, byGrant.Count)
        Assert.Equal(vendor.PersonID, byGrant.Item(0).PersonID)
    End Sub

    <SqlFact>
    Public Sub WorkLogIsCollectedByDateRangeIncludingTheWholeLastDay()
        Dim sNote As String = Database.Unique("work ")
        ' Entries at 09:00 on 1 May, 23:30 on 3 May and midnight on 4 May.
        Dim days As Date() = {New Date(2023, 5, 1, 9, 0, 0), New Date(2023, 5, 3, 23, 30, 0), New Date(2023, 5, 4, 0, 0, 0)}
        Dim ids As New List(Of Integer)
        For Each d As Date In days
            Dim entry As New cWorkLog(m_oDc, False, 1)
            entry.Date = d
            entry.Hours = 1D
            entry.Notes = sNote
            entry.Add()
            ids.Add(entry.HID)
        Next

        Dim col As New cColWorkLog(m_oDc, False)
        ' From 15:00 on 1 May to 3 May: the 09:00 entry is still expected, so the start counts by
        ' day, and so is the 23:30 entry on 3 May, so the whole last day counts, while midnight on
        ' 4 May falls outside.
        Assert.True(col.CollectByDateRange(New Date(2023, 5, 1, 15, 0, 0), New Date(2023, 5, 3)))
        Assert.True(col.IndexOfID(ids(0)) >= 0)
        Assert.True(col.IndexOfID(ids(1)) >= 0)
        Assert.True(col.IndexOfID(ids(2)) < 0)
    End Sub

End Class
