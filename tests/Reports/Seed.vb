''' <summary>Rows the report tests put in the database through Core, as the Manager's screens do.</summary>
Public Module Seed

    Private ReadOnly m_oRandom As New Random()

    Private ReadOnly Property Dc As CDataClientBase
        Get
            Return Harness.App.Value.DataClient
        End Get
    End Property

    Public Function Person(lastName As String, Optional contact As Constants.ContactTypes = Constants.ContactTypes.Consumer) As cPerson
        Dim p As New cPerson(Dc, False)
        p.FirstName = "Ada"
        p.LastName = lastName
        p.ContactID = contact
        p.UserID = 1
        Assert.True(p.Add())
        Return p
    End Function

    ''' <summary>A service of its own (ServiceID is not generated), with the codes the reports group by.</summary>
    Public Function Service(name As String, Optional isCode As Constants.ISServiceCodes = Constants.ISServiceCodes.Advocacy, Optional stateCode As Integer = 0) As cService
        Dim s As New cService(Dc)
        s.ServiceID = m_oRandom.Next(1000, Integer.MaxValue)
        s.Service = name
        s.ISServiceCode = isCode
        s.StateServiceCode = stateCode
        s.Active = True
        Assert.True(s.Add())
        Return s
    End Function

    ''' <summary>A Consumer History entry: a service given (serviceID &gt; 0) or a history event.</summary>
    Public Function History(person As cPerson, day As Date, Optional serviceID As Integer = 0, Optional hours As Decimal = 1D, Optional code As Constants.HistoryCodes = Constants.HistoryCodes.GeneralCaseNote) As cConsumerHistory
        Dim h As New cConsumerHistory(Dc, False, person.PersonID, 1)
        h.Date = day
        h.HistoryCodeID = code
        h.Hours = hours
        If serviceID > 0 Then h.ServiceID = serviceID
        Assert.True(h.Add())
        Return h
    End Function
End Module
