' Builds and runs report queries over two service sources: [Consumer History], with dated service
' entries, and [People-Services-Referrals Junction], with referrals that carry request and end
' dates. Each method formats dates through the data client's FormatDate, assembles SQL text and
' runs it with ExecuteScalar, FillTable or DataAdapter, reading a DBNull result as zero or empty.
' GetDistinctPeopleByService and GetDistinctPeopleByServiceCount both get their SQL from
' getDistinctPeopleByServiceQuery and differ only in the bCountOnly flag they pass; the count path
' can then add the anonymous person's referrals with a second query. Service selection follows one
' precedence: nServiceID if above -1, else nStateServiceID if above -1, else the ISServiceCode
' value. Smaller helpers look up a grant id, a county, county and state names, and a person's age
' as of a report date.
Imports fenvibex.DataTools
Imports GARVADOR.Core

''' <summary>
''' Every member is Shared and the class keeps no fields, so each call depends only on its arguments
''' and the data client it is given.
''' </summary>
Public Class ReportingFunctions

#Region "Support Structures"

    ''' <summary>
    ''' Decides how a referral qualifies by date. ServicesCompleted needs EndDate in [start, stop).
    ''' ServicesRequested needs RequestDate before stop and EndDate null or on or after start, so
    ''' the referral was open at some point in the period.
    ''' </summary>
    Public Enum GetPeopleByServiceOptions
        ServicesCompleted = 0
        ServicesRequested = 1
    End Enum

#End Region

    ''' <summary>
    ''' This function returns a table with a row for each service performed to a person during the specified time period, optionally
    ''' limited to a specific staff member.
    ''' </summary>
    ''' <param name="_DataClient"></param>
    ''' <param name="_Start"></param>
    ''' <param name="_Stop"></param>
    ''' <param name="StaffUserID"></param>
    ''' <returns>Columns included: ReferralHistoryID, ConsumerHistoryID, PersonID, ConsumerFirst, ConsumerLast, ContactID, City, UserID, UserFirst, UserLast, ServiceID, Service, ServiceDate</returns>
    ''' <remarks></remarks>
    Public Shared Function GetServices(ByRef _DataClient As CDataClientBase, ByVal _Start As Date, ByVal _Stop As Date, Optional StaffUserID As Integer = 0) As DataTable

        ' The two queries below are merged with UNION. History rows carry a Null ReferralHistoryID
        ' and referral rows carry a Null ConsumerHistoryID, so which ID is set tells the row's
        ' source.
        Dim ds As New DataSet
        Dim ConsHistory As New CBuildSQL
        Dim Refs As New CBuildSQL
        Dim SQL As String = ""

        ' Inner joins tie each history entry to its person, staff user and service, so an entry
        ' missing any of those rows is left out.
        ConsHistory.SQL = _
"SELECT Null as ReferralHistoryID, [Consumer History].HID as ConsumerHistoryID, [Consumer History].PersonID, People.FirstName AS ConsumerFirst, People.LastName AS ConsumerLast, People.ContactID, People.City, [Consumer History].UserID, [Database Users].FirstName AS UserFirst, [Database Users].LastName AS UserLast, [Consumer History].ServiceID, " & _
"Services.Service, [Consumer History].Date as ServiceDate " & _
"FROM People INNER JOIN ([Database Users] INNER JOIN ([Consumer History] INNER JOIN Services ON [Consumer History].ServiceID = Services.ServiceID) ON [Database Users].UserID = [Consumer History].UserID) " & _
"ON People.PersonID = [Consumer History].PersonID"

        With ConsHistory

            ' The period is half-open, with start included and stop excluded. With start Jan 1 and
            ' stop Feb 1 it covers all of January and nothing dated Feb 1.
            .AddItem("[Consumer History].Date >= " + _DataClient.FormatDate(_Start, False))
            .AddItem("[Consumer History].Date < " + _DataClient.FormatDate(_Stop, False))

            ' Zero, the default, applies no staff filter. Any other value keeps only entries
            ' recorded by that user.
            If StaffUserID <> 0 Then .AddItem("[Consumer History].UserID = " + StaffUserID.ToString)

        End With

        ' Referral rows report their EndDate as ServiceDate, so a referral counts here only when
        ' it ended inside the period.
        Refs.SQL = _
"SELECT [People-Services-Referrals Junction].HID as ReferralHistoryID, Null as ConsumerHistoryID, [People-Services-Referrals Junction].PersonID, People.FirstName AS ConsumerFirst, People.LastName AS ConsumerLast, People.ContactID, People.City, [People-Services-Referrals Junction].UserID, [Database Users].FirstName AS UserFirst, [Database Users].LastName AS UserLast, " & _
"[People-Services-Referrals Junction].ServiceID, Services.Service, [People-Services-Referrals Junction].EndDate as ServiceDate " & _
"FROM [Database Users] INNER JOIN (Services INNER JOIN (People INNER JOIN [People-Services-Referrals Junction] ON People.PersonID = [People-Services-Referrals Junction].PersonID) ON Services.ServiceID = [People-Services-Referrals Junction].ServiceID) " & _
"ON [Database Users].UserID = [People-Services-Referrals Junction].UserID"

        With Refs

            .AddItem("[People-Services-Referrals Junction].EndDate >= " + _DataClient.FormatDate(_Start, False))
            .AddItem("[People-Services-Referrals Junction].EndDate < " + _DataClient.FormatDate(_Stop, False))
            ' A comparison with a null EndDate is never true in SQL, so the range tests above
            ' already leave out open referrals; this condition states it outright.
            .AddItem("[People-Services-Referrals Junction].EndDate Is Not Null")

            If StaffUserID <> 0 Then .AddItem("[People-Services-Referrals Junction].UserID = " + StaffUserID.ToString)

        End With

        ' Both SELECT lists have the same thirteen columns in the same order, which UNION needs.
        ' Plain UNION also drops rows that are exact duplicates.
        SQL = ConsHistory.SQL.Trim

        ' A trailing semicolon on the first query would end the statement before the UNION, so it
        ' is stripped; the second query keeps whatever ending it has.
        If SQL.EndsWith(";") Then SQL = SQL.Substring(0, SQL.Length - 1)
        SQL += " UNION " + Refs.SQL.Trim

        _DataClient.DataAdapter(SQL).Fill(ds)

        ' The fill yields one table. It is renamed before being returned on its own, apart from
        ' its DataSet.
        ds.Tables(0).TableName = "Services"

        Return ds.Tables(0)


    End Function

    ''' <summary>Returns the distinct people that
    ''' received a ISServiceCode during the specified date range.</summary>
    Public Shared Function GetDistinctPeopleByService(ByRef DataClient As CDataClientBase, ByVal StartDate As Date, ByVal StopDate As Date, ByVal serviceCode As GARVADOR.Core.Constants.ISServiceCodes, ByVal options As GetPeopleByServiceOptions, Optional GrantID As Integer = 0, Optional CountyIDs As String = "", Optional anonymousPersonID As Integer = 0, Optional ignoreContactTypeForIandR As Boolean = True, Optional bGoalMatter As Boolean = True, Optional nServiceID As Integer = -1, Optional bNYAllContacts As Boolean = False, Optional nStateServiceID As Integer = -1, Optional _sCountyPeeps As String = "") As DataTable
        ' Passes False for bCountOnly, so the SQL lists one row per person with name, zip, county,
        ' city and contact type, ordered by last and then first name. bCountOnly sits between
        ' ignoreContactTypeForIandR and the goals flag in the builder's parameter list.
        Dim SQL As String = getDistinctPeopleByServiceQuery(DataClient, StartDate, StopDate, serviceCode, options, GrantID, CountyIDs, anonymousPersonID, ignoreContactTypeForIandR, False, bGoalMatter, nServiceID, bNYAllContacts, nStateServiceID, _sCountyPeeps)
        Return DataClient.FillTable(SQL)
    End Function

    ''' <summary>Returns the number of distinct people that
    ''' received a ISServiceCode during the specified date range.</summary>
    Public Shared Function GetDistinctPeopleByServiceCount(ByRef DataClient As CDataClientBase, ByVal StartDate As Date, ByVal StopDate As Date, ByVal serviceCode As GARVADOR.Core.Constants.ISServiceCodes, ByVal options As GetPeopleByServiceOptions, Optional GrantID As Integer = 0, Optional CountyIDs As String = "", Optional anonymousPersonID As Integer = 0, Optional ignoreContactTypeForIandR As Boolean = True, Optional bGoalmatter As Boolean = True, Optional nServiceID As Integer = -1, Optional bNYAllContacts As Boolean = False, Optional nStateServiceID As Integer = -1, Optional _sCountyPeeps As String = "") As Integer
        ' Passes True for bCountOnly, so the builder wraps the distinct select in Count(*).
        ' bGoalmatter decides whether that counts people or person and goal pairs.
        Dim SQL As String = getDistinctPeopleByServiceQuery(DataClient, StartDate, StopDate, serviceCode, options, GrantID, CountyIDs, anonymousPersonID, ignoreContactTypeForIandR, True, bGoalmatter, nServiceID, bNYAllContacts, nStateServiceID, _sCountyPeeps)
        ' A DBNull scalar is turned into 0 before conversion, so an empty result gives a count of
        ' zero.
        Dim obj As Object = DataClient.ExecuteScalar(SQL)
        If IsDBNull(obj) Then obj = 0
        Dim count As Integer = Convert.ToInt32(obj)
        'the people from this query do not include anonymous who were served only through
        'I&R. This try's to catch that count. 
        If (serviceCode = GARVADOR.Core.Constants.ISServiceCodes.IandR AndAlso anonymousPersonID <> 0 AndAlso CountyIDs.Length = 0 AndAlso GrantID = 0) Then
            ' The builder leaves the anonymous person out of the distinct count for I&R. This step
            ' adds that person's referral rows back, one per referral row rather than one per
            ' person, and only when no county list and no grant filter is given.
            Dim anonCountSQL As String = ""

            ' These date tests match the ServicesRequested form of dateStr. A request dated Dec 20
            ' with a null EndDate counts for a period from Jan 1 to Feb 1.
            If (options = GetPeopleByServiceOptions.ServicesRequested) Then
                anonCountSQL = "SELECT COUNT(HID) FROM [People-Services-Referrals Junction] LEFT JOIN [Services] ON [People-Services-Referrals Junction].ServiceID = [Services].ServiceID WHERE "
                ' Same precedence as the builder: the specific ServiceID first, then the state
                ' service code, then the ISServiceCode.
                If nServiceID > -1 Then
                    anonCountSQL += "PersonID=" + CStr(anonymousPersonID) + " AND [People-Services-Referrals Junction].ServiceID=" + CStr(nServiceID) + " AND "
                ElseIf nStateServiceID > -1 Then
                    anonCountSQL += "PersonID=" + CStr(anonymousPersonID) + " AND StateServiceCode=" + CStr(nStateServiceID) + " AND "
                Else
                    anonCountSQL += "PersonID=" + CStr(anonymousPersonID) + " AND ISServiceCode=" + CStr(Convert.ToInt32(serviceCode)) + " AND "
                End If
                anonCountSQL += "[People-Services-Referrals Junction].RequestDate<" + DataClient.FormatDate(StopDate, False) + " AND ([People-Services-Referrals Junction].EndDate IS NULL OR [People-Services-Referrals Junction].EndDate>=" + DataClient.FormatDate(StartDate, False) + ")"
            Else
                ' The completed form counts only referrals whose EndDate falls in [StartDate,
                ' StopDate). The LEFT JOIN to Services is what makes StateServiceCode and
                ' ISServiceCode usable in the filter.
                anonCountSQL = "SELECT COUNT(HID) FROM [People-Services-Referrals Junction] LEFT JOIN [Services] ON [People-Services-Referrals Junction].ServiceID = [Services].ServiceID "
                If nServiceID > -1 Then
                    anonCountSQL += "WHERE PersonID=" + CStr(anonymousPersonID) + " AND [People-Services-Referrals Junction].ServiceID=" + CStr(nServiceID)
                ElseIf nStateServiceID > -1 Then
                    anonCountSQL += "WHERE PersonID=" + CStr(anonymousPersonID) + " AND StateServiceCode=" + CStr(nStateServiceID)
                Else
                    anonCountSQL += "WHERE PersonID=" + CStr(anonymousPersonID) + " AND ISServiceCode=" + CStr(Convert.ToInt32(serviceCode))
                End If
                anonCountSQL += " AND [People-Services-Referrals Junction].EndDate>=" + DataClient.FormatDate(StartDate, False) + " AND [People-Services-Referrals Junction].EndDate<" + DataClient.FormatDate(StopDate, False)
            End If
            ' A DBNull result leaves the count from the distinct query unchanged.
            obj = DataClient.ExecuteScalar(anonCountSQL)
            If Not IsDBNull(obj) Then
                count = count + Convert.ToInt32(obj)
            End If
        End If
        Return count
    End Function


    '' <summary>Returns the query to be used when calculating the number of distinct people serviced that is called by both GetDistinctPeopleByService and GetDistinctPeopleByServiceCount  </summary>
    Public Shared Function getDistinctPeopleByServiceQuery(ByRef DataClient As CDataClientBase, ByVal StartDate As Date, ByVal StopDate As Date, ByVal serviceCode As GARVADOR.Core.Constants.ISServiceCodes, ByVal options As GetPeopleByServiceOptions, Optional GrantID As Integer = 0, Optional CountyIDs As String = "", Optional anonymousPersonID As Integer = 0, Optional ignoreContactTypeForIandR As Boolean = True, Optional bCountOnly As Boolean = False, Optional bGoalsMatter As Boolean = True, Optional nServiceID As Integer = -1, Optional _bNYshowAllContactTypes As Boolean = False, Optional nStateServiceID As Integer = -1, Optional _CountyPeeps As String = "") As String
        Dim sqlstatement As String = ""
        ' Both dates are formatted once and reused in every fragment, so the literals match the
        ' data client's date syntax everywhere in the statement.
        Dim stopPar As String = DataClient.FormatDate(StopDate, False)
        Dim startPar As String = DataClient.FormatDate(StartDate, False)

        ' Three possible heads. In count mode the DISTINCT select is opened as a subquery, and its
        ' closing parenthesis is added at the very end. With bGoalsMatter the DISTINCT covers
        ' PersonID and GoalHID, so a person with two goals counts twice; without it, each person
        ' counts once.
        Dim countStr As String = ""
        If bCountOnly Then
            If bGoalsMatter Then
                countStr = "SELECT Count(*) AS DistinctServiceCount FROM (SELECT DISTINCT People.PersonID, [Consumer History].GoalHID"
            Else
                countStr = "SELECT Count(*) AS DistinctServiceCount FROM (SELECT DISTINCT People.PersonID"

            End If
        Else
            ' The list form returns identifying columns only. The joins can yield several rows per
            ' person, and DISTINCT folds them to one.
            countStr = "SELECT DISTINCT People.PersonID, People.FirstName, People.LastName, People.ZipCode, People.CountyID, People.City, People.ContactID"
        End If

        Dim grantClause As String = ""
        Dim grantJoin As String = ""
        ' A grant above zero adds a join to intakes. It then needs an intake of that grant that
        ' overlaps the period: one started before stop and either still open or ended on or after
        ' start, or one that ended inside the period.
        If GrantID > 0 Then
            grantJoin = "LEFT JOIN [Intake History] ON People.PersonID = [Intake History].PersonID "
            grantClause = "[Intake History].GrantId=" & CStr(GrantID) & " AND " &
                "(([Intake History].StartDate < " & stopPar & " And ([Intake History].EndDate is Null Or [Intake History].Enddate >= " & startPar & " )) OR " &
                "([Intake History].EndDate >= " & startPar & " And [Intake History].EndDate < " & stopPar & ")) AND "
        End If

        'Most often the Information and Referral category is not limited to intakes/cases
        Dim contactTypeStr As String = "People.ContactID IN (" & CStr(GARVADOR.Core.Constants.ContactTypes.Consumer) & ", " &
            CStr(GARVADOR.Core.Constants.ContactTypes.ATConsumer) & ", " & CStr(GARVADOR.Core.Constants.ContactTypes.Inactive) & ") AND "
        ' By default only the three listed contact types are kept. This flag clears that limit so
        ' every contact type is included.
        If _bNYshowAllContactTypes Then
            contactTypeStr = ""
        End If

        ' For I&R the contact type limit is dropped when ignoreContactTypeForIandR is True, which
        ' is the default. The anonymous exclusion is appended after that clearing, so it holds
        ' whenever an anonymous id is given.
        If serviceCode = GARVADOR.Core.Constants.ISServiceCodes.IandR Then
            If ignoreContactTypeForIandR Then
                contactTypeStr = ""
            End If

            If anonymousPersonID <> 0 Then
                contactTypeStr += "People.PersonID <> " & CStr(anonymousPersonID) & " AND "
            End If
        End If

        Dim countyStr As String = ""
        ' A ready-made comma-separated list of PersonIDs takes precedence. When it is given, the
        ' county lookup below is skipped entirely.
        If _CountyPeeps.Length > 0 Then
            countyStr = "People.PersonID in (" & _CountyPeeps & ") AND "
        End If

        'only those people living in the 'countyIDs' during the report period
        If CountyIDs.Length > 0 AndAlso _CountyPeeps.Length = 0 Then
            Dim countyClause As String = ""
            ' The contact type conditions become the WHERE of the county query by cutting the
            ' trailing "AND " (four characters), so "X AND " turns into "X ". An empty string adds
            ' no WHERE at all.
            If (contactTypeStr.Length > 3) Then
                countyClause = "Where " & contactTypeStr.Remove(contactTypeStr.Length - 4)
            End If

            ' For each person with housing history, the subquery takes the CountyID from the row
            ' with the highest HID dated before StopDate. That is the latest entry by HID, not by
            ' date. CID is null when no entry comes before StopDate.
            Dim SQL3 As String = ""
            'this SQL grabs the county of residence of each person as of the end of the report
            'period, so that we can later check if they were a resident of the list of counties provided to the report
            SQL3 = "SELECT hh1.PersonID ," +
            "(select TOP 1 hh2.CountyID from [Housing History] as hh2 where hh2.PersonID = hh1.PersonID and hh2.[Date] < " & DataClient.FormatDate(StopDate, False) & " ORDER BY hh2.[HID] DESC) as CID " +
            "from [Housing History] hh1 Inner Join People on hh1.PersonID = People.PersonID " & countyClause & " group by hh1.personid "

            ' County matching happens in memory through DataTable.Select. CountyIDs must therefore
            ' be a comma-separated list that is valid inside a DataColumn expression IN clause.
            Dim ds As New DataSet
            DataClient.DataAdapter(SQL3).Fill(ds)

            Dim sList As String = ""

            Dim drList() As DataRow = ds.Tables(0).Select("CID is not null AND CID in (" + CountyIDs + ")")
            ' Builds the PersonID list. Matches for persons 12 and 40 give "12,40" once the
            ' trailing comma is removed.
            For Each dr As DataRow In drList
                sList &= dr("PersonID") & ","
            Next
            ' With no match the list becomes "Null". "PersonID in (Null)" then matches nobody, so
            ' the result is empty rather than a malformed IN clause.
            If (sList.Length > 0) Then sList = sList.Remove(sList.Length - 1, 1) Else sList = "Null"

            countyStr = "People.PersonID in (" & sList & ") AND "

            ds = Nothing
        End If

        Dim dateStr As String = ""

        'get people who completed a service during the time frame
        If options = GetPeopleByServiceOptions.ServicesCompleted Then
            ' Completed mode: the referral's EndDate must fall in [start, stop). The format {0:#0}
            ' writes the id as a plain integer with no separators.
            If nServiceID > -1 Then
                dateStr = String.Format("Services.ServiceID={0:#0} AND [People-Services-Referrals Junction].EndDate>={1} AND [People-Services-Referrals Junction].EndDate<{2}", nServiceID, startPar, stopPar)
            ElseIf nStateServiceID > -1 Then
                dateStr = String.Format("Services.StateServiceCode={0:#0} AND [People-Services-Referrals Junction].EndDate>={1} AND [People-Services-Referrals Junction].EndDate<{2}", nStateServiceID, startPar, stopPar)
            Else
                dateStr = String.Format("Services.ISServiceCode={0:#0} AND [People-Services-Referrals Junction].EndDate>={1} AND [People-Services-Referrals Junction].EndDate<{2}", Convert.ToInt32(serviceCode), startPar, stopPar)
            End If

            'get people who have been referred for the selected service and whom the agency has already sought services for prior to the end
            'of the reporting period. This option was employed for GetPeopleServed for a short perod of time
        ElseIf options = GetPeopleByServiceOptions.ServicesRequested Then
            ' Requested mode: placeholders are filled by index, so {2} (stop) bounds RequestDate
            ' and {1} (start) bounds EndDate, even though start is passed first.
            If nServiceID > -1 Then
                dateStr = String.Format("Services.ServiceID={0:#0} AND [People-Services-Referrals Junction].RequestDate<{2} AND ([People-Services-Referrals Junction].EndDate IS NULL OR [People-Services-Referrals Junction].EndDate>={1})", nServiceID, startPar, stopPar)
            ElseIf nStateServiceID > -1 Then
                dateStr = String.Format("Services.StateServiceCode={0:#0} AND [People-Services-Referrals Junction].RequestDate<{2} AND ([People-Services-Referrals Junction].EndDate IS NULL OR [People-Services-Referrals Junction].EndDate>={1})", nStateServiceID, startPar, stopPar)
            Else
                dateStr = String.Format("Services.ISServiceCode={0:#0} AND [People-Services-Referrals Junction].RequestDate<{2} AND ([People-Services-Referrals Junction].EndDate IS NULL OR [People-Services-Referrals Junction].EndDate>={1})", Convert.ToInt32(serviceCode), startPar, stopPar)
            End If

            'Furthermore, for the case of IandR, it is required that the service be accounted for in the 
            'consumer history portion of the query.
        End If
        ' Placeholder map: {0} grant join, {1} county, {2} contact type, {3} grant clause, {4}
        ' service value, {5} and {6} start and stop, {7} head, {8} dateStr. The grant join sits
        ' after the parenthesized joins, so intakes join on People without changing the history
        ' join.
        If nServiceID > -1 Then
            sqlstatement = String.Format("{7} FROM (((People LEFT JOIN [People-Services-Referrals Junction] ON People.PersonID = [People-Services-Referrals Junction].PersonID) LEFT JOIN Services ON [People-Services-Referrals Junction].ServiceID = Services.ServiceID) LEFT JOIN ([Consumer History] LEFT JOIN Services AS HistoryServices ON [Consumer History].ServiceID = HistoryServices.ServiceID) ON People.PersonID = [Consumer History].PersonID AND HistoryServices.ServiceID={4:#0} AND [Consumer History].Date>={5} AND [Consumer History].Date<{6}) {0}WHERE {1}{2}{3}(((HistoryServices.ServiceID={4:#0} AND [Consumer History].Date>={5} AND [Consumer History].Date<{6}) OR ({8})))", grantJoin, countyStr, contactTypeStr, grantClause, nServiceID, startPar, stopPar, countStr, dateStr)
        ElseIf nStateServiceID > -1 Then
            ' Same statement as the ServiceID branch, except that history rows are matched on
            ' HistoryServices.StateServiceCode.
            sqlstatement = String.Format("{7} FROM (((People LEFT JOIN [People-Services-Referrals Junction] ON People.PersonID = [People-Services-Referrals Junction].PersonID) LEFT JOIN Services ON [People-Services-Referrals Junction].ServiceID = Services.ServiceID) LEFT JOIN ([Consumer History] LEFT JOIN Services AS HistoryServices ON [Consumer History].ServiceID = HistoryServices.ServiceID) ON People.PersonID = [Consumer History].PersonID AND HistoryServices.StateServiceCode={4:#0} AND [Consumer History].Date>={5} AND [Consumer History].Date<{6}) {0}WHERE {1}{2}{3}(((HistoryServices.StateServiceCode={4:#0} AND [Consumer History].Date>={5} AND [Consumer History].Date<{6}) OR ({8})))", grantJoin, countyStr, contactTypeStr, grantClause, nStateServiceID, startPar, stopPar, countStr, dateStr)
        Else
            ' Each branch ends the WHERE with the same shape. A person is kept if a Consumer
            ' History row for the service falls in [StartDate, StopDate), or if the referral
            ' condition built in dateStr holds. Every fragment placed before it ends in "AND
            ' ", so any of them may be empty. Only history rows of the service in the period
            ' join, so a person kept by a referral alone brings in no goals of other services.
            sqlstatement = String.Format("{7} FROM (((People LEFT JOIN [People-Services-Referrals Junction] ON People.PersonID = [People-Services-Referrals Junction].PersonID) LEFT JOIN Services ON [People-Services-Referrals Junction].ServiceID = Services.ServiceID) LEFT JOIN ([Consumer History] LEFT JOIN Services AS HistoryServices ON [Consumer History].ServiceID = HistoryServices.ServiceID) ON People.PersonID = [Consumer History].PersonID AND HistoryServices.ISServiceCode={4:#0} AND [Consumer History].Date>={5} AND [Consumer History].Date<{6}) {0}WHERE {1}{2}{3}(((HistoryServices.ISServiceCode={4:#0} AND [Consumer History].Date>={5} AND [Consumer History].Date<{6}) OR ({8})))", grantJoin, countyStr, contactTypeStr, grantClause, Convert.ToInt32(serviceCode), startPar, stopPar, countStr, dateStr)
        End If

        ' Count mode closes the subquery opened in countStr. Only the list form gets an ORDER BY.
        If bCountOnly Then
            sqlstatement = sqlstatement + ")"
        Else
            sqlstatement = sqlstatement + " ORDER By People.LastName, People.FirstName"
        End If

        Return sqlstatement
    End Function

    ''' <summary>
    ''' Adds two counts for one person: referral rows, and Consumer History entries dated in [start,
    ''' stop). A referral must be requested before stop and then either have ended in the period
    ''' (completed) or be open in it. Two open referrals plus three history entries give 5.
    ''' </summary>
    Public Shared Function GetServiceCountByPerson(ByRef DataClient As CDataClientBase, ByVal StartDate As Date, ByVal StopDate As Date, ByVal serviceCode As GARVADOR.Core.Constants.ISServiceCodes, ByVal options As GetPeopleByServiceOptions, ByVal PersonID As Integer, Optional nServiceID As Integer = -1, Optional nStateServiceID As Integer = -1, Optional nGrantID As Integer = 0) As Integer
        ' Returns the number of times that the individual with the specified PersonID has received the specified service

        Dim dataSearch As New CBuildSQL
        Dim n As Integer = 0

        dataSearch.SQL = "select Count([People-Services-Referrals Junction].HID) from [People-Services-Referrals Junction] inner join Services on ([People-Services-Referrals Junction].ServiceID = Services.ServiceID)"
        If (nServiceID > -1) Then
            dataSearch.AddItem("Services.ServiceID = " + CStr(nServiceID))
        ElseIf (nStateServiceID > -1) Then
            dataSearch.AddItem("Services.StateServiceCode = " + CStr(nStateServiceID))
        Else
            ' CStr on the enum gives its numeric value, the same value Convert.ToInt32 produces in
            ' the other methods.
            dataSearch.AddItem("Services.ISServiceCode = " + CStr(serviceCode))
        End If
        dataSearch.AddItem("[People-Services-Referrals Junction].RequestDate < " & DataClient.FormatDate(StopDate, False))

        If (options = GetPeopleByServiceOptions.ServicesCompleted) Then
            dataSearch.AddItem("[People-Services-Referrals Junction].EndDate < " & DataClient.FormatDate(StopDate, False))
            dataSearch.AddItem("[People-Services-Referrals Junction].EndDate >= " & DataClient.FormatDate(StartDate, False))
        Else
            dataSearch.AddItem("([People-Services-Referrals Junction].EndDate IS NULL OR [People-Services-Referrals Junction].EndDate >= " & DataClient.FormatDate(StartDate, False) & ")")
        End If

        dataSearch.AddItem("[People-Services-Referrals Junction].PersonID = " & CStr(PersonID))
        Dim o As Object = DataClient.ExecuteScalar(dataSearch.SQL)
        ' A DBNull count leaves n at zero.
        If Not IsDBNull(o) Then n = Convert.ToInt32(o)

        'Also count completed services recorded in consumer history
        '(services are only recorded in [People-Services-Referrals Junction] before the service is completed)
        dataSearch.Clear()
        ' IIF with IsNull turns a null count into 0. The options flag does not affect this half:
        ' history entries are always limited to the period by Date.
        dataSearch.SQL = "select IIF(IsNull(Count([Consumer History].HID)), 0, Count([Consumer History].HID)) from [Consumer History] inner join Services on ([Consumer History].ServiceID = Services.ServiceID)"
        If (nServiceID > -1) Then
            dataSearch.AddItem("Services.ServiceID = " + CStr(nServiceID))
        ElseIf (nStateServiceID > -1) Then
            dataSearch.AddItem("Services.StateServiceCode = " + CStr(nStateServiceID))
        Else
            dataSearch.AddItem("Services.ISServiceCode = " + CStr(serviceCode))
        End If
        dataSearch.AddItem("[Consumer History].Date >= " & DataClient.FormatDate(StartDate, False))
        dataSearch.AddItem("[Consumer History].Date < " & DataClient.FormatDate(StopDate, False))

        dataSearch.AddItem("[Consumer History].PersonID = " & CStr(PersonID))
        o = DataClient.ExecuteScalar(dataSearch.SQL)
        If Not IsDBNull(o) Then n = n + Convert.ToInt32(o)

        Return n
    End Function


    ''' <summary>
    ''' Works like GetServiceCountByPerson but sums Hours. Sum over no rows is null, which is
    ''' skipped, so the result is 0 when neither source has rows. Referrals totalling 1.5 hours and
    ''' history totalling 2.25 hours give 3.75.
    ''' </summary>
    Public Shared Function GetServiceHoursByPerson(ByRef DataClient As CDataClientBase, ByVal StartDate As Date, ByVal StopDate As Date, ByVal serviceCode As GARVADOR.Core.Constants.ISServiceCodes, ByVal options As GetPeopleByServiceOptions, ByVal PersonID As Integer, Optional nServiceID As Integer = -1, Optional nStateServiceID As Integer = -1) As Decimal
        ' Returns the number of hours  that the individual with the specified PersonID has received the specified service
        Dim d As Decimal = 0
        Dim dataSearch As New CBuildSQL

        dataSearch.SQL = "select Sum([People-Services-Referrals Junction].Hours) from [People-Services-Referrals Junction] inner join Services on ([People-Services-Referrals Junction].ServiceID = Services.ServiceID)"
        If (nServiceID > -1) Then
            dataSearch.AddItem("Services.ServiceID = " + CStr(nServiceID))
        ElseIf (nStateServiceID > -1) Then
            dataSearch.AddItem("Services.StateServiceCode = " + CStr(nStateServiceID))
        Else
            dataSearch.AddItem("Services.ISServiceCode = " + CStr(serviceCode))
        End If
        dataSearch.AddItem("[People-Services-Referrals Junction].RequestDate < " & DataClient.FormatDate(StopDate, False))

        If (options = GetPeopleByServiceOptions.ServicesCompleted) Then
            dataSearch.AddItem("[People-Services-Referrals Junction].EndDate < " & DataClient.FormatDate(StopDate, False))
            dataSearch.AddItem("[People-Services-Referrals Junction].EndDate >= " & DataClient.FormatDate(StartDate, False))
        Else
            dataSearch.AddItem("([People-Services-Referrals Junction].EndDate IS NULL OR [People-Services-Referrals Junction].EndDate >= " & DataClient.FormatDate(StartDate, False) & ")")
        End If

        dataSearch.AddItem("[People-Services-Referrals Junction].PersonID = " & CStr(PersonID))
        Dim o As Object = DataClient.ExecuteScalar(dataSearch.SQL)
        ' Convert.ToDecimal keeps fractional hours, which an integer conversion would lose.
        If Not IsDBNull(o) Then d = Convert.ToDecimal(o)

        'Also count hours tracked in consumer history
        '(services are only recorded in [People-Services-Referrals Junction] before the service is completed)
        dataSearch.Clear()
        dataSearch.SQL = "select Sum([Consumer History].Hours) from [Consumer History] inner join Services on ([Consumer History].ServiceID = Services.ServiceID)"
        If (nServiceID > -1) Then
            dataSearch.AddItem("Services.ServiceID = " + CStr(nServiceID))
        ElseIf (nStateServiceID > -1) Then
            dataSearch.AddItem("Services.StateServiceCode = " + CStr(nStateServiceID))
        Else
            dataSearch.AddItem("Services.ISServiceCode = " + CStr(serviceCode))
        End If
        dataSearch.AddItem("[Consumer History].Date >= " & DataClient.FormatDate(StartDate, False))
        dataSearch.AddItem("[Consumer History].Date < " & DataClient.FormatDate(StopDate, False))

        dataSearch.AddItem("[Consumer History].PersonID = " & CStr(PersonID))
        o = DataClient.ExecuteScalar(dataSearch.SQL)
        If Not IsDBNull(o) Then d += Convert.ToDecimal(o)

        Return d
    End Function


    ''' <summary>
    ''' A DBNull GrantID gives 0, the same value the distinct-people methods read as no grant
    ''' filter.
    ''' </summary>
    Public Shared Function getBFSGrantID(ByRef DataClient As CDataClientBase) As Integer
        'returns the GrantID for BFS
        Dim BFSID As Integer = 0
        Dim sqlSearch As String = "Select GrantID from [Grant Codes] where GrantCode = 'BFS'"
        Dim obj As Object = DataClient.ExecuteScalar(sqlSearch)
        If Not IsDBNull(obj) Then BFSID = CInt(obj)
        Return BFSID
    End Function

    ''' <summary>
    ''' Checks Consumer History first and queries referrals only when nothing was found. Either
    ''' source with a row in [start, stop) gives True: history rows by Date, referrals by EndDate,
    ''' both on the NY I&amp;R state service code.
    ''' </summary>
    Public Shared Function NYReceivedIRService(ByRef DataClient As CDataClientBase, ByVal _PersonID As Integer, ByVal _StartDate As Date, ByVal _StopDate As Date) As Boolean
        Dim recvIRService As Boolean = False
        Dim sqlstrng As String = "select count(personid) from [consumer history] inner join services on [consumer history].serviceid = services.serviceid where stateservicecode = " & CStr(GARVADOR.Core.Constants.NYServiceCodes.IandR) & " And personid =" & CStr(_PersonID) & " And [Consumer History].Date>=" & DataClient.FormatDate(_StartDate, False) & " AND [Consumer History].Date<" & DataClient.FormatDate(_StopDate, False)
        Dim obj As Object = DataClient.ExecuteScalar(sqlstrng)
        ' IsNumeric turns away DBNull and Nothing before the comparison. The comparison obj > 0
        ' works on an Object through late binding.
        If IsNumeric(obj) Then
            If (obj > 0) Then recvIRService = True
        End If
        If Not (recvIRService) Then
            sqlstrng = "select count(personid) from [People-Services-Referrals Junction] inner join services on [People-Services-Referrals Junction].serviceid = services.serviceid where stateservicecode = " & CStr(GARVADOR.Core.Constants.NYServiceCodes.IandR) & " And personid =" & CStr(_PersonID) & " And [People-Services-Referrals Junction].EndDate>=" & DataClient.FormatDate(_StartDate, False) & " AND [People-Services-Referrals Junction].EndDate <" & DataClient.FormatDate(_StopDate, False)
            obj = DataClient.ExecuteScalar(sqlstrng)
            If IsNumeric(obj) Then
                If (obj > 0) Then recvIRService = True
            End If
        End If


        Return recvIRService
    End Function

#Region ""

    ''' <summary>
    ''' Takes the latest housing entry dated before the report end date, ordered by Date. This
    ''' differs from the county lookup in getDistinctPeopleByServiceQuery, which orders by HID. The
    ''' result is 0 when no entry exists or the CountyID is not positive.
    ''' </summary>
    Public Shared Function CountyIDByReportDate(ByRef _Dataclient As CDataClientBase, _PersonID As Integer, _ReportEndDate As Date) As Integer
        Dim CountyID As Integer = 0
        Dim sqlStatement As String = ""
        sqlStatement = "SELECT top 1 [Housing History].CountyID FROM [Housing History] where personid = " & CStr(_PersonID) & " And [Housing History].Date < " & _Dataclient.FormatDate(_ReportEndDate, False) & " Order by [Housing History].Date Desc"
        Dim obj As Object = _Dataclient.ExecuteScalar(sqlStatement)
        If IsNumeric(obj) Then If obj > 0 Then CountyID = CInt(obj)

        Return CountyID
    End Function

    Public Shared Function CountyName(ByRef _Dataclient As CDataClientBase, _CountyID As Integer) As String
        Dim sCounty As String = String.Empty
        ' {0:#0} writes the id as a plain integer. A DBNull county gives an empty string.
        Dim obj As Object = _Dataclient.ExecuteScalar(String.Format("select County from Counties where CountyID = {0:#0}", _CountyID))
        If Not IsDBNull(obj) Then
            sCounty = Convert.ToString(obj)
        End If
        Return sCounty
    End Function

    Public Shared Function CountyStateName(ByRef _Dataclient As CDataClientBase, _CountyID As Integer) As String
        Dim sState As String = String.Empty
        ' Reaches the state name through the county's StateID. A DBNull result gives an empty
        ' string, as CountyName does.
        Dim obj As Object = _Dataclient.ExecuteScalar(String.Format("select StateName from States inner Join Counties on Counties.StateID = States.StateID where CountyID = {0:#0}", _CountyID))
        If Not IsDBNull(obj) Then
            sState = Convert.ToString(obj)
        End If
        Return sState
    End Function

    Public Shared Function PersonsAgebyReportDate(ByRef _Dataclient As CDataClientBase, _PersonDOB As Date, _ReportEndDate As Date) As Integer
        Dim persAge As Integer = 0
        ' The age is the year difference, less one if the birthday's month and day come
        ' after the report date's. With DOB Jun 15, 1990 and report date Mar 1, 2020, it gives
        ' 30 - 1 = 29.
        persAge = _ReportEndDate.Year - _PersonDOB.Year
        ' A Feb 29 birthday with a report date of Feb 28 in a non-leap year has the same month and
        ' a larger day, so the birthday counts as not yet reached and one is subtracted.
        If (_PersonDOB.Month > _ReportEndDate.Month OrElse (_PersonDOB.Month = _ReportEndDate.Month AndAlso _PersonDOB.Day > _ReportEndDate.Day)) Then persAge -= 1
        Return persAge
    End Function

#End Region

End Class
