Imports System.Globalization
Imports System.Threading

' The rules the record classes rest on when a row is saved again, saved under another culture
' or deleted with its links.
Public Class RecordRuleTests

    Private ReadOnly m_oDc As CDataClientBase = StandIn.NewClient()

    <SqlFact>
    Public Sub SavedRecordsAreSavedAgainWithTheCheckOn()
        ' An income amount, which money columns read back to four places.
        Dim income As New cIncomeHistory(m_oDc, False, 1, 1)
        income.Amount = 1.5D
        Assert.True(income.Add())
        income.Notes = "pension"
        Assert.True(income.Update())

        ' A counselor phone typed with dashes, which Load reads back as digits, saved twice.
        Dim status As New cVRStatusHistory(m_oDc, False, 1, New Date(2024, 5, 2), 1)
        Assert.True(status.Add())
        For Each sNote As String In {"referred", "closed"}
            status.CounselorPhone = "555-123-4567"
            status.Notes = sNote
            Assert.True(status.Update())
        Next

        ' A transport whose provider phone is typed with dashes, which Load reads back as digits.
        Dim transport As New cTransportationHistory(m_oDc, False, 1, New Date(2024, 5, 2), 1)
        transport.TransportProviderPhone = "555-123-4567"
        Assert.True(transport.Add())
        transport.Notes = "bus pass"
        Assert.True(transport.Update())

        ' Load keeps only the digits of a stored phone, so the copy taken after Add or Update must too.
        Dim attendant As New cAttendantHistory(m_oDc, False) With {.PersonID = 1, .ProviderPhone = "(518) 555-0142"}
        Dim job As New cEmploymentHistory(m_oDc, False, 1, 1) With {.CompanyPhone = "(518) 555-0143"}
        attendant.Add()
        job.Add()
        attendant.ProviderPhone = "(518) 555-0144"
        job.CompanyPhone = "(518) 555-0145"
        Assert.True(attendant.Update())
        Assert.True(job.Update())
        attendant.Notes = "weekends"
        job.JobTitle = "Clerk"
        Assert.True(attendant.Update())
        Assert.True(job.Update())
    End Sub

    <SqlFact>
    Public Sub ReferralHoursAreSavedUnderACommaCulture()
        Dim culture As CultureInfo = Thread.CurrentThread.CurrentCulture
        Thread.CurrentThread.CurrentCulture = New CultureInfo("de-DE")
        Try
            Dim ir As New cServiceReferral(m_oDc, False, 1)
            ir.PersonID = 1
            ir.ServiceID = 1
            ir.Hours = 0.25D
            Assert.True(ir.Add())
            ir.Hours = 1.5D
            Assert.True(ir.Update())

            Dim loaded As New cServiceReferral(m_oDc, False)
            loaded.Load(ir.HID)
            Assert.Equal(1.5D, loaded.Hours)

            Dim entry As New cWorkLog(m_oDc, False)
            entry.Hours = 0.25D
            Assert.True(entry.Add())
            entry.Hours = 1.5D
            Assert.True(entry.Update())
            Dim stored As New cWorkLog(m_oDc, False)
            stored.Load(entry.HID)
            Assert.Equal(1.5D, stored.Hours)
        Finally
            Thread.CurrentThread.CurrentCulture = culture
        End Try
    End Sub

    <SqlFact>
    Public Sub DeletedOrganizationLeavesNoMailingListLinks()
        Dim org As New cOrganization(m_oDc, False)
        org.OrgName = Database.Unique("Agency ")
        org.Add()
        Dim sLinks As String = "SELECT COUNT(*) FROM [Organization-Mailing Junction] WHERE OrganizationID = " & org.OrganizationID
        m_oDc.ExecuteNonQuery("INSERT INTO [Organization-Mailing Junction] (OrganizationID, MailingListID) VALUES (" & org.OrganizationID & ", 1)")

        Assert.True(org.Delete())
        Assert.Equal(0, CInt(m_oDc.ExecuteScalar(sLinks)))
    End Sub

    <SqlFact>
    Public Sub ATIROnlyTakesTheATServicesOfBothTables()
        ' An AT I&R service and another AT service, each in the I&R log or the consumer history:
        ' a person is AT I&R only when no AT service in either table is another one.
        Dim iIR As Integer = AddService(8), iOther As Integer = AddService(1)
        Assert.False(IsATIROnly({iIR, iOther}, {iOther}))
        Assert.False(IsATIROnly({iIR}, {iOther}))
        Assert.False(IsATIROnly({iOther}, {iIR}))
        Assert.True(IsATIROnly({iIR}, {iIR}))
    End Sub

    Private Function IsATIROnly(referralServices As Integer(), historyServices As Integer()) As Boolean
        Dim person As New cPerson(m_oDc, False)
        person.LastName = Database.Unique("Consumer")
        person.ContactID = Constants.ContactTypes.Consumer
        person.UserID = 1
        person.Add()
        Dim day As New Date(2024, 5, 2)
        For Each iService As Integer In referralServices
            Dim ir As New cServiceReferral(m_oDc, False, 1)
            ir.PersonID = person.PersonID
            ir.ServiceID = iService
            ir.RequestDate = day
            ir.Add()
        Next
        For Each iService As Integer In historyServices
            Dim history As New cConsumerHistory(m_oDc, False, person.PersonID, 1)
            history.Date = day
            history.ServiceID = iService
            history.Add()
        Next
        Return person.IsATIROnly(New Date(2024, 1, 1), New Date(2025, 1, 1))
    End Function

    Private Function AddService(isCode As Integer) As Integer
        Dim service As New cService(m_oDc)
        service.ServiceID = New Random().Next(1000, Integer.MaxValue)
        service.Service = Database.Unique("AT ")
        service.StateServiceCode = 1
        service.ISServiceCode = isCode
        service.Add()
        Return service.ServiceID
    End Function

End Class
