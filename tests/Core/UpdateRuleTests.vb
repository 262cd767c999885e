' The rules of Add and Update that the record classes rest on: text is stored as typed, Add
' stores what it is given, an Update that finds no row keeps its changes, and the links shown
' follow the record loaded.
Public Class UpdateRuleTests

    ''' <summary>
    ''' Every record and every direct SQL statement in these tests goes through this one client, so
    ''' raw DELETE and INSERT statements act on the same rows that Load later reads.
    ''' </summary>
    Private ReadOnly m_oDc As CDataClientBase = StandIn.NewClient()

    ''' <summary>
    ''' Values are set after Add, saved by Update, then read through a second object loaded by key,
    ''' so the asserts see the stored row; a leading zero in the employee ID or a slash in the title
    ''' would not survive being turned into a number or a date.
    ''' </summary>
    <SqlFact>
    Public Sub TextThatLooksLikeANumberOrADateIsStoredAsTyped()
        Dim user As New cDatabaseUser(m_oDc) With {.FirstName = "Ada", .LastName = Database.Unique("Byron")}
        user.Add()
        user.EmployeeID = "0042"
        user.Title = "3/4"
        ' This returns True because the row made by Add still exists; the test below shows the
        ' same call returning False once the row is gone.
        Assert.True(user.Update())

        Dim stored As New cDatabaseUser(m_oDc)
        stored.Load(user.UserID)
        Assert.Equal("0042", stored.EmployeeID)
        Assert.Equal("3/4", stored.Title)
    End Sub

    <SqlFact>
    Public Sub AddStoresAnInactiveRowAndTheScreenReaderFlag()
        Dim user As New cDatabaseUser(m_oDc) With {.FirstName = "Ada", .LastName = Database.Unique("Byron"), .Active = False, .ScreenReaderUser = True}
        Dim standard As New cConsumerGoalStandards(m_oDc) With {.GoalType = Database.Unique("Housing")}
        Assert.True(user.Add())
        Assert.True(standard.Add())

        ' Fresh objects are loaded by the keys that Add filled in, so nothing held in the
        ' originals can satisfy the asserts; the standard is checked inactive though its Active
        ' was never set.
        Dim storedUser As New cDatabaseUser(m_oDc), storedStandard As New cConsumerGoalStandards(m_oDc)
        storedUser.Load(user.UserID)
        storedStandard.Load(standard.StandardGoalID)
        Assert.False(storedUser.Active)
        Assert.True(storedUser.ScreenReaderUser)
        Assert.False(storedStandard.Active)

        ' A mailing list and a service whose Active box is never ticked.
        Dim list As New cMailingListCodes(m_oDc)
        list.MailingListName = Database.Unique("List ")
        Dim service As New cService(m_oDc)
        service.Service = Database.Unique("Service ")
        Assert.True(list.Add())
        Assert.True(service.Add())

        Dim storedList As New cMailingListCodes(m_oDc)
        storedList.Load(list.MailingListID)
        Dim storedService As New cService(m_oDc)
        storedService.Load(service.ServiceID)
        Assert.False(storedList.Active)
        Assert.False(storedService.Active)
    End Sub

    ''' <summary>
    ''' The row is removed with plain SQL under the record, so Update(False) matches nothing; it
    ''' must report False and leave HasChanges True, keeping the edited value marked as unsaved.
    ''' </summary>
    <SqlFact>
    Public Sub UpdateThatFindsNoRowKeepsItsChanges()
        Dim code As New cDisabilityCode(m_oDc) With {.DisabilityName = Database.Unique("Vision")}
        code.Add()
        m_oDc.ExecuteNonQuery("DELETE FROM [Disability Codes] WHERE DisabilityID = " & code.DisabilityID)
        code.DisabilityName = "Hearing"
        Assert.False(code.Update(False))
        Assert.True(code.HasChanges)

        Dim job As New cEmploymentHistory(m_oDc, False, 1, 1)
        job.Add()
        m_oDc.ExecuteNonQuery("DELETE FROM [Employment History] WHERE HID = " & job.HID)
        job.JobTitle = "Clerk"
        Assert.False(job.Update(False))
        Assert.True(job.HasChanges)
    End Sub

    <SqlFact>
    Public Sub ProjectLinksFollowTheRecordLoaded()
        ' The next free project key is MAX(ProjectID) plus one, or 1 when the table is empty and
        ' MAX gives DBNull; with a maximum of 7, the two inserts use 8 and 9.
        Dim oMax As Object = m_oDc.ExecuteScalar("SELECT MAX(ProjectID) FROM Projects")
        Dim iProject As Integer = If(IsDBNull(oMax), 0, CInt(oMax)) + 1
        m_oDc.ExecuteNonQuery("INSERT INTO Projects (ProjectID, ProjectName) VALUES (" & iProject & ", 'Ramps')")
        m_oDc.ExecuteNonQuery("INSERT INTO Projects (ProjectID, ProjectName) VALUES (" & iProject + 1 & ", 'Buses')")
        Dim linked As New cCommunityGoalHistory(m_oDc, False, 1) With {.GoalName = Database.Unique("Ramps")}
        Dim other As New cCommunityGoalHistory(m_oDc, False, 1) With {.GoalName = Database.Unique("Buses")}
        linked.Add()
        other.Add()
        AddLink(linked.Projects, iProject)
        linked.Update()

        ' One object shows another record's links, then this one's, as the Community Activities
        ' grid does; a link added there after a reload is saved beside the stored one.
        Dim shown As New cCommunityGoalHistory(m_oDc, False)
        shown.Load(other.HID)
        ' The other record has no links, so zero rows here shows that Projects follows the record
        ' just loaded.
        Assert.Equal(0, shown.Projects.Rows.Count)
        shown.Load(linked.HID)
        ' The grid keeps this table reference, taken before ReLoad, and the new link is added
        ' through it rather than through shown.Projects.
        Dim grid As DataTable = shown.Projects
        shown.ReLoad()
        AddLink(grid, iProject + 1)
        shown.Notes = "wide doors"
        Assert.True(shown.Update())
        ' Two rows for linked.HID: the link saved by linked.Update and the one added through grid
        ' after the reload.
        Assert.Equal(2, CInt(m_oDc.ExecuteScalar("SELECT COUNT(GoalID) FROM [Goals-Projects] WHERE GoalID = " & linked.HID)))
    End Sub

    ''' <summary>
    ''' Only ProjectID is filled; Rows.Add leaves the row in the Added state, and the test relies on
    ''' the record's Update that follows to store it.
    ''' </summary>
    Private Sub AddLink(projects As DataTable, projectID As Integer)
        Dim link As DataRow = projects.NewRow()
        link("ProjectID") = projectID
        projects.Rows.Add(link)
    End Sub

End Class
