''' <summary>Rows the report tests put in the database through Core, as the Manager's screens do.</summary>
Public Module Seed

    Private ReadOnly m_oRandom As New Random()

    Private ReadOnly Property Dc As CDataClientBase
        Get
            Return Harness.App.Value.DataClient
        End Get
    End Property

    Public Function Person(lastName As String, Optional contact As Constants.ContactTypes = Constants.ContactTypes.Consumer, Optional details As Action(Of cPerson) = Nothing) As cPerson
        Dim p As New cPerson(Dc, False)
        p.FirstName = "Ada"
        p.LastName = lastName
        p.ContactID = contact
        p.UserID = 1
        If details IsNot Nothing Then details(p)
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
    Public Function History(person As cPerson, day As Date, Optional serviceID As Integer = 0, Optional hours As Decimal = 1D, Optional code As Constants.HistoryCodes = Constants.HistoryCodes.GeneralCaseNote, Optional grantID As Integer = 0, Optional inactive As Constants.InactiveCodes = 0) As cConsumerHistory
        Dim h As New cConsumerHistory(Dc, False, person.PersonID, 1)
        h.Date = day
        h.HistoryCodeID = code
        h.Hours = hours
        If serviceID > 0 Then h.ServiceID = serviceID
        If grantID > 0 Then h.GrantID = grantID
        If inactive > 0 Then h.InactiveID = inactive
        Assert.True(h.Add())
        Return h
    End Function

    ''' <summary>A Consumer Goal History entry under an achievement code, open unless it has a finish date.</summary>
    Public Function Goal(person As cPerson, achievementID As Integer, start As Date, Optional finish As Date = Nothing) As cConsumerGoalHistory
        Dim g As New cConsumerGoalHistory(Dc, False, person.PersonID, 1)
        g.AchievementID = achievementID
        g.GoalStartDate = start
        g.GoalFinishDate = finish
        Assert.True(g.Add())
        Return g
    End Function

    ''' <summary>The grant coded BFS that the RSA Title VII Chapter 2 and BFS reports count under.</summary>
    Public Function BfsGrant() As Integer
        Dim id As Integer = ReportingFunctions.getBFSGrantID(Dc)
        If id = 0 Then id = Grant("BFS").GrantID
        Return id
    End Function

    ''' <summary>A new grant, named by its code.</summary>
    Public Function Grant(code As String) As cGrantCode
        Dim g As New cGrantCode(Dc)
        g.GrantCode = code
        g.GrantName = code
        Assert.True(g.Add())
        Return g
    End Function

    Private Function Connection() As SqlClient.SqlConnection
        Dim cn As New SqlClient.SqlConnection("Data Source=127.0.0.1," & StandIn.Port & ";Initial Catalog=GARVADOR;User ID=sa;Password=sa")
        cn.Open()
        Return cn
    End Function

    ''' <summary>
    ''' A [People-Services-Referrals Junction] row with the P2P columns (Age, Gender, PersonID2 ...)
    ''' that Core's cServiceReferral does not carry; values go in as parameters.
    ''' </summary>
    Public Sub Referral(person As cPerson, serviceID As Integer, endDate As Date, columns As Dictionary(Of String, Object))
        Dim names As New List(Of String) From {"PersonID", "ServiceID", "RequestDate", "EndDate", "UserID"}
        Dim values As New List(Of Object) From {person.PersonID, serviceID, endDate.AddDays(-1), endDate, 1}
        For Each kv In columns
            names.Add(kv.Key)
            values.Add(kv.Value)
        Next
        Using cn = Connection(), cmd As New SqlClient.SqlCommand("INSERT INTO [People-Services-Referrals Junction] (" & String.Join(", ", names) & ") VALUES (" & String.Join(", ", names.Select(Function(n) "@" & n)) & ")", cn)
            For i As Integer = 0 To names.Count - 1
                cmd.Parameters.AddWithValue("@" & names(i), values(i))
            Next
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>Runs one statement with its values as parameters (for rows Core cannot write, e.g. a null ContactID).</summary>
    Public Sub Execute(sql As String, ParamArray values() As Object)
        Using cn = Connection(), cmd As New SqlClient.SqlCommand(sql, cn)
            For i As Integer = 0 To values.Length - 1
                cmd.Parameters.AddWithValue("@p" & i, values(i))
            Next
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>A [BFS Info] row, as the Manager's BFS screen stores it.</summary>
    Public Sub BfsInfo(person As cPerson, cause As Constants.BFSCauses, impairment As Constants.BFSImpairments)
        Using cn = Connection(), cmd As New SqlClient.SqlCommand("INSERT INTO [BFS Info] (personID, CauseID, ImpairmentID) VALUES (@p, @c, @i)", cn)
            cmd.Parameters.AddWithValue("@p", person.PersonID)
            cmd.Parameters.AddWithValue("@c", CInt(cause))
            cmd.Parameters.AddWithValue("@i", CInt(impairment))
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    Public Function WorkLog(day As Date, hours As Decimal, notes As String) As cWorkLog
        Dim w As New cWorkLog(Dc, False, 1)
        w.Date = day
        w.Hours = hours
        w.Notes = notes
        w.UserID = 1
        Assert.True(w.Add())
        Return w
    End Function
End Module
