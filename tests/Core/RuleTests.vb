' The rules the jobs rest on: the "changed by someone else" check, the replica flags, the
' clean-up of the I&R referral lists and the consumer history codes the reports count.
Public Class RuleTests

    ''' <summary>
    ''' A new client for each test, as xUnit builds a new instance per test.
    ''' </summary>
    Private ReadOnly m_oDc As CDataClientBase = StandIn.NewClient()

    ''' <summary>
    ''' Adds a consumer with a unique last name under user 1; isReplica goes to the constructor and
    ''' Add's result is not checked.
    ''' </summary>
    Private Function AddPerson(Optional isReplica As Boolean = False) As cPerson
        Dim p As New cPerson(m_oDc, isReplica)
        p.FirstName = "Grace"
        p.LastName = Database.Unique("Hopper")
        p.ContactID = Constants.ContactTypes.Consumer
        p.UserID = 1
        p.Add()
        Return p
    End Function

    ''' <summary>
    ''' A fresh object each time, so assertions see the stored row rather than edits still held in
    ''' memory.
    ''' </summary>
    Private Function Reload(id As Integer, Optional isReplica As Boolean = False) As cPerson
        Dim p As New cPerson(m_oDc, isReplica)
        p.Load(id)
        Return p
    End Function

    <SqlFact>
    Public Sub StaleCopyIsRefusedUnlessTheCheckIsWaived()
        Dim id As Integer = AddPerson().PersonID
        ' Two copies read from the same row; once the first saves, the second is stale.
        Dim first As cPerson = Reload(id)
        Dim second As cPerson = Reload(id)

        first.City = "Albany"
        Assert.True(first.Update())

        second.City = "Buffalo"
        ' With the check on by default, the stale copy's Update throws
        ' UnderlyingDataHasChangedException and the stored city stays Albany.
        Assert.Throws(Of UnderlyingDataHasChangedException)(Function() second.Update())
        Assert.Equal("Albany", Reload(id).City)

        ' Passing False waives the check, so the stale copy overwrites the row.
        Assert.True(second.Update(False))
        Assert.Equal("Buffalo", Reload(id).City)
    End Sub

    <SqlFact>
    Public Sub NewPersonIsSavedAgainAfterItsAdd()
        ' As the I&R detail screen: a new person with no contact type and no communication
        ' format is added, then edited and saved again on the same object.
        Dim p As New cPerson(m_oDc, False)
        p.FirstName = "Grace"
        p.LastName = Database.Unique("Hopper")
        ' Stored after Add as IandR with communication format 1, as the reload below expects;
        ' Update on the same object must still succeed afterward.
        p.ContactID = 0
        p.UserID = 1
        Assert.True(p.Add())
        p.Email = "grace@example.org"
        Assert.True(p.Update())

        Dim stored As cPerson = Reload(p.PersonID)
        Assert.Equal("grace@example.org", stored.Email)
        Assert.Equal(CInt(Constants.ContactTypes.IandR), stored.ContactID)
        Assert.Equal(1, stored.CommFormatID)
    End Sub

    <SqlFact>
    Public Sub NewCodesAreSavedAgainAfterTheirAdd()
        ' As the Manager's Config grids: a new row is added, its Add storing what the object does not
        ' hold (Active for a row whose Active was never set; a user's names formatted), then
        ' renamed and saved again on the same object, which then matches its row.
        Dim user As New cDatabaseUser(m_oDc) With {.FirstName = "ada", .LastName = "lovelace", .ScreenReaderUser = True}
        Dim disability As New cDisabilityCode(m_oDc), service As New cService(m_oDc)
        Dim list As New cMailingListCodes(m_oDc), standard As New cConsumerGoalStandards(m_oDc)
        ' Held as IDatabaseObject so Add, Update and ReLoad are called as the grids call them.
        Dim rows As IDatabaseObject() = {user, disability, service, list, standard}
        For Each row As IDatabaseObject In rows
            Assert.True(row.Add())
        Next
        user.Initials = "AL"
        disability.DisabilityName = "Vision"
        service.Service = "Peer Support"
        list.MailingListName = "Newsletter"
        standard.GoalType = "Housing"
        For Each row As IDatabaseObject In rows
            Assert.True(row.Update())
            ' ToString before and after ReLoad must match, so what the object held after Update
            ' equals its stored row.
            Dim saved As String = row.ToString()
            row.ReLoad()
            Assert.Equal(saved, row.ToString())
        Next
    End Sub

    <SqlFact>
    Public Sub ReplicaMarksAddedRowsNewAndEditedRowsChanged()
        ' Added through a replica object, the row reads back as new and not changed.
        Dim added As cPerson = AddPerson(isReplica:=True)
        Dim stored As cPerson = Reload(added.PersonID, True)
        Assert.True(stored.rNew)
        Assert.False(stored.rChange)

        ' Added locally, then edited through a replica object: not new, but marked changed after
        ' Update.
        Dim id As Integer = AddPerson().PersonID
        Dim edited As cPerson = Reload(id, True)
        Assert.False(edited.rNew)
        edited.City = "Utica"
        edited.Update()
        Assert.True(Reload(id).rChange)

        ' An edit through a non-replica object leaves the change flag off.
        Dim local As cPerson = Reload(AddPerson().PersonID)
        local.City = "Rome"
        local.Update()
        Assert.False(Reload(local.PersonID).rChange)
    End Sub

    <SqlFact>
    Public Sub StaffReferralsDropRepeatsAndThePrimaryReferral()
        Dim ir As New cServiceReferral(m_oDc, False, 1)
        ir.PersonID = AddPerson().PersonID
        ir.ServiceID = 1
        ir.RequestDate = Date.Now
        ' With ReferralID 2, the rows 3, 2, 3, 4 are expected to be stored as 3 and 4: the
        ' repeated 3 and the 2 matching ReferralID are dropped.
        ir.ReferralID = 2
        ir.Add()
        ir.ReferredToStaff.Columns("HID").DefaultValue = ir.HID
        For Each staffID As Integer In {3, 2, 3, 4}
            Dim row As DataRow = ir.ReferredToStaff.NewRow()
            row("PersonID") = staffID
            ir.ReferredToStaff.Rows.Add(row)
        Next
        ir.Update()

        Dim loaded As New cServiceReferral(m_oDc, False)
        loaded.Load(ir.HID)
        ' Sorted before comparing, since the stored order is not checked.
        Dim stored = loaded.ReferredToStaff.Rows.Cast(Of DataRow).Select(Function(r) CInt(r("PersonID"))).OrderBy(Function(i) i)
        Assert.Equal({3, 4}, stored.ToArray())
    End Sub

    <SqlFact>
    Public Sub HistoryCodesDecideInactiveReactivatedAndBecameConsumer()
        Dim p As cPerson = AddPerson()
        ' A period from 1 January to 1 April 2024; with no history yet, both checks must be False.
        Dim begin As New Date(2024, 1, 1), finish As New Date(2024, 4, 1)
        Assert.False(p.BecameInactiveDuringPeriod(begin, finish))
        Assert.False(p.BecameConsumerDuringPeriod(begin, finish))

        ' Inactive on 1 February and consumer on 15 January, both inside the period.
        AddHistory(p.PersonID, Constants.HistoryCodes.ConsumerBecomesInactive, New Date(2024, 2, 1))
        AddHistory(p.PersonID, Constants.HistoryCodes.PersonBecomesConsumer, New Date(2024, 1, 15))
        Assert.True(p.BecameInactiveDuringPeriod(begin, finish))
        Assert.Equal(New Date(2024, 2, 1), p.InactiveDate(finish).Date)
        Assert.True(p.BecameConsumerDuringPeriod(begin, finish))

        ' Reactivating on 10 February, after going inactive, makes BecameInactiveDuringPeriod
        ' False; .Date compares the days alone.
        AddHistory(p.PersonID, Constants.HistoryCodes.ConsumerReactivates, New Date(2024, 2, 10))
        Assert.False(p.BecameInactiveDuringPeriod(begin, finish))
        Assert.Equal(New Date(2024, 2, 10), p.ReactivationDate(finish).Date)
    End Sub

    ''' <summary>
    ''' Adds one consumer history row with the given code and day under user 1, without checking
    ''' Add.
    ''' </summary>
    Private Sub AddHistory(personID As Integer, code As Constants.HistoryCodes, day As Date)
        Dim h As New cConsumerHistory(m_oDc, False)
        h.PersonID = personID
        h.HistoryCodeID = code
        h.Date = day
        h.UserID = 1
        h.Add()
    End Sub

End Class
