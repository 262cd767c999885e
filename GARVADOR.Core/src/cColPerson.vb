' Builds collections of person IDs by running SQL queries against People and related tables and
' passing each returned PersonID to the inherited AddID. cPerson objects are created separately
' through LoadObject, using the stored data client and replica flag. Each public Collect method
' builds a query string from contact types, grants, intake or consumer history dates, phone
' numbers or keywords, and every one of them hands that string to the private Collect. When county
' IDs are given, each candidate's county is replaced in memory with CountyIDByReportDate's result
' for a report date, the rows are filtered with DataTable.Select, and the remaining IDs become a
' literal IN list. Two further methods return DataTables instead of filling the collection: an I&R
' count per contact type and a list of people whose only intake is under a given set of grants.
Imports fenvibex.DataTools
Public Class cColPerson
       Inherits CollectionOnDemand(Of cPerson)

       ''' <summary>
       ''' The one data client used for every query in this class, including CountyIDByReportDate,
       ''' which receives it as an argument, and handed to each cPerson built in LoadObject.
       ''' </summary>
       Private m_oDataClient As CDataClientBase
       ''' <summary>
       ''' Stored only to be passed to each cPerson; no query in this class reads it.
       ''' </summary>
       Private m_bIsReplica As Boolean

       ''' <summary>
       ''' Overrides the Base method of loading the person object.
       ''' </summary>
       ''' <param name="id"></param>
       ''' <returns></returns>
       ''' <remarks></remarks>
       Protected Overrides Function LoadObject(ByVal id As Integer) As cPerson
           ' The new person shares this collection's data client and replica flag, and Load then
           ' fills it from the given id.
           Dim oPerson As New cPerson(m_oDataClient, m_bIsReplica)
           oPerson.Load(id)
           Return oPerson
       End Function

       ''' <summary>
       ''' Initalizes the object.
       ''' </summary>
       ''' <param name="_oDataClient"></param>
       ''' <param name="_bIsReplica"></param>
       ''' <remarks></remarks>
       Public Sub New(ByRef _oDataClient As CDataClientBase, ByRef _bIsReplica As Boolean)
           ' The field holds the same client object the caller passed; the Boolean's value is
           ' captured here, so later changes to the caller's variable have no effect despite
           ' ByRef.
           m_oDataClient = _oDataClient
           m_bIsReplica = _bIsReplica
       End Sub

#Region "Collections"
       ''' <summary>
       ''' Collects the people by their contact type.
       ''' </summary>
       ''' <param name="_ContactTypes"></param>
       ''' <returns></returns>
       ''' <remarks></remarks>
       Public Function CollectByContactTypes(ByVal _ContactTypes() As Constants.ContactTypes, Optional ByVal _CountyIDs As String = "", Optional ByVal userID As Integer = 0, Optional ByVal _ReportEndDate As Date = Nothing) As Boolean

           'Gets all the people with a contact type of _ContactType
           Dim _SQL As New CBuildSQL
           Dim i As Integer
           Dim _sFinalSQL As String
           ' Each AddItem call adds one condition, and the finished query text is read back from
           ' the SQL property in the Return line.
           _SQL.SQL = "SELECT PersonID FROM People"

           'Start collecting the _ContactTypes array into the sql string.
           _sFinalSQL = "ContactID IN ("
           ' Each enum value is appended as its number followed by ", "; with types {2, 5} this
           ' gives "ContactID IN (2, 5, " before the trim below.
           For i = 0 To _ContactTypes.Length - 1
               _sFinalSQL &= _ContactTypes(i) & ", "
           Next
           ' Strips the trailing ", " so the example becomes "ContactID IN (2, 5", closed by the
           ' next line.
           _sFinalSQL = _sFinalSQL.Remove(_sFinalSQL.Length - 2, 2)
           _sFinalSQL &= ")"
           _SQL.AddItem(_sFinalSQL)

           ' The county filter resolves each person's county from housing history as of the report
           ' end date, not from the stored People.CountyID, so it is done row by row in memory.
           If _CountyIDs.Length > 0 Then
               ' The candidate query repeats the contact type filter so that counties are only
               ' resolved for people who could pass the main query.
               Dim _ReportPeopleSQL As String = "SELECT PersonID,CountyID FROM People "
               Dim _WhereSQL As String = "Where ContactID IN ("
               For i = 0 To _ContactTypes.Length - 1
                   _WhereSQL &= _ContactTypes(i) & ", "
               Next
               _WhereSQL = _WhereSQL.Remove(_WhereSQL.Length - 2, 2)
               _ReportPeopleSQL &= _WhereSQL & ")  ORDER BY LastName, FirstName"

               Dim _DataSet As New DataSet
               ' _ReportEndDate is Date.MinValue when the caller omits it, and that value is what
               ' reaches CountyIDByReportDate.
               m_oDataClient.DataAdapter(_ReportPeopleSQL).Fill(_DataSet)

               Dim _sPeople As String = ""
               Dim _NCountyID As Integer = 0
               For Each _drRow As DataRow In _DataSet.Tables(0).Rows
                   _NCountyID = CountyIDByReportDate(m_oDataClient, _drRow("PersonID"), _ReportEndDate)
                   ' Overwrites the table's CountyID in memory only; a person with no usable
                   ' housing record gets 0 and is then dropped unless 0 is among the requested
                   ' counties.
                   _drRow("CountyID") = _NCountyID
               Next

               ' With _CountyIDs "3,7" the filter reads "CountyID in (3, 7)"; SafeIDList keeps
               ' only the integer entries of the caller's list.
               For Each _drRow As DataRow In _DataSet.Tables(0).Select("CountyID is not null AND CountyID in (" & SafeIDList(_CountyIDs) & ")")
                   _sPeople &= _drRow("PersonID") & ","
               Next

               If _sPeople.Length > 0 Then
                   _sPeople = _sPeople.Remove(_sPeople.Length - 1, 1)
               Else
                   ' An empty match becomes "PersonID in (NULL)", which matches no row, so the
                   ' collection stays empty instead of the query failing.
                   _sPeople = "NULL"
               End If

               _DataSet = Nothing

               _SQL.AddItem("PersonID in (" & _sPeople & ")")
               _DataSet = Nothing
           End If

           ' A userID of zero or below adds no user filter.
           If userID > 0 Then _SQL.AddItem("UserID = " & userID.ToString)

           _SQL.Order = "LastName, FirstName, ContactID"
           Return Collect(_SQL.SQL)
       End Function

       ''' <summary>
       ''' Collects the distinct people whose intake history under any of the given grants overlaps
       ''' the period from grantIntakeStart up to, but not including, grantIntakeEnd, optionally
       ''' narrowed by contact type, county and user.
       ''' </summary>
       Function CollectByGrant(ByVal _grantIDs As String, ByVal grantIntakeStart As Date, ByVal grantIntakeEnd As Date, Optional ByVal countyIDs As String = "", Optional ByVal contactTypes() As Constants.ContactTypes = Nothing, Optional ByVal userID As Integer = 0) As Boolean
           Dim _SQL As New CBuildSQL, i As Integer

           _SQL.SQL = "SELECT DISTINCT People.PersonID FROM People inner join [Intake History] on People.PersonID = [Intake History].PersonID"
           _SQL.AddItem("[Intake History].GrantID in (" & SafeIDList(_grantIDs) & ")")
           ' An intake overlaps when it is still open and started before the end date, or when it
           ' closed on or after the start date and started before the end date.
           _SQL.AddItem("(([Intake History].StartDate < " & m_oDataClient.FormatDate(grantIntakeEnd, False) & " And [Intake History].EndDate is Null) OR ([Intake History].EndDate >= " & m_oDataClient.FormatDate(grantIntakeStart, False) & " And [Intake History].StartDate < " & m_oDataClient.FormatDate(grantIntakeEnd, False) & " ))")

           ' With contactTypes {2, 5} the separator is only placed between items, giving
           ' "People.ContactID IN (2, 5)".
           If Not contactTypes Is Nothing Then
               Dim _sContactTypes As String = ""
               For i = 0 To contactTypes.Length - 1
                   If _sContactTypes.Length > 0 Then
                       _sContactTypes &= ", "
                   End If

                   _sContactTypes &= contactTypes(i)
               Next

               _SQL.AddItem("People.ContactID IN (" & _sContactTypes & ")")
           End If

           'If there are countyIDs, grab the people that will be in the report and filter out the people that arent in this county
           'by their housing history as of the report end date.

           Dim _ReportPeopleSQL As String
           Dim _DataSet As DataSet

           If countyIDs.Length > 0 Then
               ' Unlike CollectByContactTypes, this reads every person, and each county is
               ' resolved as of grantIntakeEnd.
               _ReportPeopleSQL = "SELECT PersonID,CountyID FROM People ORDER BY LastName, FirstName"
               _DataSet = New DataSet
               m_oDataClient.DataAdapter(_ReportPeopleSQL).Fill(_DataSet)

               Dim _sPeople As String = ""
               Dim _NCountyID As Integer = 0

               For Each _drRow As DataRow In _DataSet.Tables(0).Rows
                   _NCountyID = CountyIDByReportDate(m_oDataClient, _drRow("PersonID"), grantIntakeEnd)
                   _drRow("CountyID") = _NCountyID
               Next

               For Each _drRow As DataRow In _DataSet.Tables(0).Select("CountyID is not null AND CountyID in (" & SafeIDList(countyIDs) & ")")
                   _sPeople &= _drRow("PersonID") & ","
               Next

               If _sPeople.Length > 0 Then
                   _sPeople = _sPeople.Remove(_sPeople.Length - 1, 1)
               Else
                   ' "NULL" makes the IN list match nobody when no person lies in the requested
                   ' counties.
                   _sPeople = "NULL"
               End If

               _DataSet = Nothing

               _SQL.AddItem("People.PersonID in (" & _sPeople & ")")
           End If

           If userID > 0 Then _SQL.AddItem("People.UserID = " & userID.ToString)


           ' The DISTINCT join query becomes a subquery, so each person appears once and the outer
           ' query can order the result by name and contact type.
           Return Collect("select PersonID from People where PersonID in (" & _SQL.SQL & ")" & " order by LastName, FirstName, ContactID")
       End Function

       ''' <summary>
       ''' Builds a SQL string and collects all the people with any entries in the consumer history within the date range.
       ''' </summary>
       ''' <param name="StartDate">The start date of the report. The entries will be >= the start date.</param>
       ''' <param name="EndDate">The end date of the report. The entries will be before the end date.</param>
       ''' <param name="GrantID">Optional grant id filter.</param>
       ''' <param name="ExcludeCorrespondence">Optional variable to toggle if correspondence entries should be included in the query.  Defaults to not include them.</param>
       ''' <returns>Returns true if the collection succeeds.</returns>
       ''' <remarks></remarks>
       Public Function CollectByConsumerHistory(ByVal StartDate As Date, ByVal EndDate As Date, Optional ByVal GrantID As Integer = 0, Optional ByVal ExcludeCorrespondence As Boolean = True) As Boolean
           'get all the people with a consumer history record with the given date.
           Dim sSQL As String = "SELECT DISTINCT PersonID FROM [Consumer History] Where "

           ' A GrantID of zero or below applies no grant filter.
           If GrantID > 0 Then
               sSQL &= "[Consumer History].GrantID = " & GrantID & " AND "
           End If
           ' The range includes StartDate and excludes EndDate, matching the other date filters in
           ' this class.
           sSQL &= "([Consumer History].Date >= " & m_oDataClient.FormatDate(StartDate, False) & _
                       " And [Consumer History].Date < " & m_oDataClient.FormatDate(EndDate, False) & ") "

           If ExcludeCorrespondence Then
               ' Entries with this history code are left out when ExcludeCorrespondence is True,
               ' which is the default.
               sSQL &= " And HistoryCodeID <> 4 "
           End If

           Return Collect("select PersonID from People where PersonID in (" & sSQL & ")" & " order by LastName, FirstName, ContactID")
       End Function

       ''' <summary>
       ''' Collects every person, or only those whose county resolved as of _ReportEndDate is in
       ''' _sCountyIDs.
       ''' </summary>
       Public Function CollectAll(Optional ByVal _sCountyIDs As String = "", Optional ByVal _ReportEndDate As Date = Nothing) As Boolean
           Dim sSQL As String = ""

           If _sCountyIDs.Length = 0 Then
               sSQL = "SELECT PersonID FROM People ORDER BY LastName, FirstName"
           Else
               sSQL = "SELECT PersonID,CountyID FROM People ORDER BY LastName, FirstName"
               Dim _DataSet As New DataSet
               m_oDataClient.DataAdapter(sSQL).Fill(_DataSet)

               Dim _sPeople As String = ""
               Dim _NCountyID As Integer = 0
               For Each _drRow As DataRow In _DataSet.Tables(0).Rows
                   ' When _ReportEndDate is omitted it is Date.MinValue, and that value is passed
                   ' on to the housing lookup unchanged.
                   _NCountyID = CountyIDByReportDate(m_oDataClient, _drRow("PersonID"), _ReportEndDate)
                   _drRow("CountyID") = _NCountyID
               Next

               For Each _drRow As DataRow In _DataSet.Tables(0).Select("CountyID is not null AND CountyID in (" & SafeIDList(_sCountyIDs) & ")")
                   _sPeople &= _drRow("PersonID") & ","
               Next

               If _sPeople.Length > 0 Then
                   _sPeople = _sPeople.Remove(_sPeople.Length - 1, 1)
               Else
                   _sPeople = "NULL"
               End If

               _DataSet = Nothing
               ' The ID list is rebuilt into a plain query that keeps the name ordering; "NULL"
               ' leaves the collection empty.
               sSQL = "SELECT PersonID FROM People Where PersonID in (" & _sPeople & ") ORDER BY LastName, FirstName"
           End If


           Return Collect(sSQL)
       End Function
#End Region

#Region "Private Functions"

       ''' <summary>
       ''' Picks the county from the latest housing record dated before the report end date and
       ''' falls back to the earliest record on or after it. Example: records before the end date
       ''' with counties 4 then 9 (the later one) give 9, while a person whose only record comes
       ''' after the end date gets that record's county. It returns 0 when neither lookup gives a
       ''' positive number.
       ''' </summary>
       Private Function CountyIDByReportDate(ByRef _Dataclient As CDataClientBase, ByVal _PersonID As Integer, ByVal _ReportEndDate As Date) As Integer
           Dim _ReturnValue As Integer = 0
           Dim _SQL As String = ""

           _SQL = "SELECT top 1 [Housing History].CountyID FROM [Housing History] where personid = " & _PersonID & " And [Housing History].Date < " & _Dataclient.FormatDate(_ReportEndDate, False) & " Order by [Housing History].Date Desc"
           Dim _oCountyObj As Object = _Dataclient.ExecuteScalar(_SQL)

           ' IsNumeric is False for Nothing or DBNull, so a missing row or a null county falls
           ' through to the second lookup, as does a county of zero or below.
           If IsNumeric(_oCountyObj) AndAlso _oCountyObj > 0 Then
               _ReturnValue = _oCountyObj
           Else
               'Get the earliest housing history on or after the end date.
               _SQL = "SELECT top 1 [Housing History].CountyID FROM [Housing History] where personid = " & _PersonID & " And [Housing History].Date >= " & _Dataclient.FormatDate(_ReportEndDate, False) & " Order by [Housing History].Date Asc"
               _oCountyObj = _Dataclient.ExecuteScalar(_SQL)
               If IsNumeric(_oCountyObj) AndAlso _oCountyObj > 0 Then
                   _ReturnValue = _oCountyObj
               End If
           End If

           Return _ReturnValue
       End Function

       ''' <summary>
       ''' Rebuilds a comma separated list of IDs from its whole number entries only.
       ''' </summary>
       ''' <param name="_IDs"></param>
       ''' <returns></returns>
       ''' <remarks></remarks>
       Private Function SafeIDList(ByVal _IDs As String) As String
           Dim _Result As String = ""
           Dim _ID As Integer
           ' Example: "3, x,7," splits into "3", " x", "7" and "", and only the integers survive,
           ' giving "3, 7".
           For Each _Part As String In _IDs.Split(","c)
               If Integer.TryParse(_Part.Trim, _ID) Then
                   If _Result.Length > 0 Then _Result &= ", "
                   _Result &= _ID.ToString
               End If
           Next
           ' When no entry parses, "-1" keeps the IN list non-empty so the surrounding SQL still
           ' parses.
           If _Result.Length = 0 Then _Result = "-1"
           Return _Result
       End Function

#End Region

#Region "Other Collects"
       Public Function CollectByPhone(ByVal _PhoneNumber As String) As Boolean
           ' The same quoted value is compared for exact equality against all four phone columns,
           ' so a person matches through any one of them.
           Dim _sSQL As String = "SELECT PersonID FROM People WHERE (WorkPhone = " & CDataClientBase.Quote(_PhoneNumber) & " OR CellPhone = " & CDataClientBase.Quote(_PhoneNumber) & " OR HomePhone = " & CDataClientBase.Quote(_PhoneNumber) & " OR Fax = " & CDataClientBase.Quote(_PhoneNumber) & ") ORDER BY LastName, FirstName"
           Return Collect(_sSQL)
       End Function

       Public Function CollectByKeyword(ByVal keywordID As Integer) As Boolean
           ' Returns people linked to the keyword through the junction table, ordered by person
           ' name and then keyword text.
           Return Collect("SELECT People.PersonID FROM Keywords INNER JOIN (People INNER JOIN [People-Keyword Junction] ON People.PersonID = [People-Keyword Junction].PersonID) ON Keywords.KeywordID = [People-Keyword Junction].KeywordID WHERE Keywords.KeywordID = " & keywordID.ToString & " ORDER BY People.LastName, People.FirstName, Keywords.Keyword")
       End Function

#End Region

       ''' <summary>
       ''' Adds the people to the collection based on the _SQL string.
       ''' </summary>
       ''' <param name="_SQL"></param>
       ''' <returns></returns>
       ''' <remarks></remarks>
       Private Function Collect(ByVal _SQL As String) As Boolean
           ' Every Collect method ends here: the query is run into a DataSet, and each row's
           ' PersonID column is passed to AddID, so every query must return a column of that name.
           Dim oDataSet As New DataSet
           Dim oDataReader As DataTableReader = Nothing
           Dim bReturn As Boolean = False

           Try
               m_oDataClient.DataAdapter(_SQL).Fill(oDataSet)
               oDataReader = oDataSet.Tables(0).CreateDataReader

               While oDataReader.Read
                   AddID(oDataReader("PersonID"))
               End While
               oDataReader.Close()

               bReturn = True

           Catch ex As Exception
               ' On failure the reader is closed and the exception is rethrown, so callers either
               ' get True or the exception; the Finally block disposes the DataSet in both cases.
               If Not IsNothing(oDataReader) Then oDataReader.Close()
               Throw ex
           Finally
               oDataSet.Dispose()
           End Try

           Return bReturn
       End Function

       ''' <summary>
       ''' Gets the I&amp;R count by the contact type of the people doing the service.
       ''' This does not count multiple requests for the same service, by the same person within the reporting period.
       ''' </summary>
       ''' <param name="_StartDate">The report start date. This date is inclusive.</param>
       ''' <param name="_EndDate">The report end date. This date is not inclusive</param>
       ''' <returns>Returns a datatable</returns>
       ''' <remarks></remarks>
       Public Function DistinctIRCountByContactType(ByVal _StartDate As Date, ByVal _EndDate As Date, Optional ByVal _AnonymousPID As Integer = 0) As DataTable
           Dim _DataSet As New DataSet
           Dim _SQL As String = ""
           ' Each person is counted once per contact type: the first branch takes people with a
           ' request in range for a service whose StateServiceCode is 1, the second adds people
           ' with a consumer history entry for such a service in range who are not already in the
           ' first branch, and UNION removes any remaining duplicates. A person with two requests
           ' and one history entry in range counts as 1.
           _SQL = "SELECT [People].[ContactID], Count(People.PersonID) AS IRCount " &
                   "FROM (SELECT DISTINCT People.ContactID, People.PersonID " &
                           "FROM ([People-Services-Referrals Junction] INNER JOIN People ON [People-Services-Referrals Junction].PersonID = People.PersonID) " &
                              "LEFT JOIN [Services] ON [People-Services-Referrals Junction].ServiceID = [Services].ServiceID " &
                           "WHERE ([Services].StateServiceCode=1 AND [People-Services-Referrals Junction].RequestDate>=" & m_oDataClient.FormatDate(_StartDate, False) & " AND [People-Services-Referrals Junction].RequestDate<" & m_oDataClient.FormatDate(_EndDate, False) & ") " &
                           "UNION SELECT DISTINCT People.ContactID, People.PersonID " &
                           "FROM ([Consumer History] INNER JOIN People ON [Consumer History].PersonID = People.PersonID) " &
                               "LEFT JOIN [Services] ON [Consumer History].ServiceID = [Services].ServiceID " &
                           "WHERE (([Consumer History].Date>=" & m_oDataClient.FormatDate(_StartDate, False) & " AND [Consumer History].Date<" & m_oDataClient.FormatDate(_EndDate, False) & " AND [Services].StateServiceCode=1 " &
                                               "AND [Consumer History].PersonID NOT IN (" &
                                                   "SELECT DISTINCT People.PersonID " &
                                                           "FROM ([People-Services-Referrals Junction] INNER JOIN People ON [People-Services-Referrals Junction].PersonID = People.PersonID) " &
                                                               "LEFT JOIN [Services] ON [People-Services-Referrals Junction].ServiceID = [Services].ServiceID " &
                                                           "WHERE ([Services].StateServiceCode = 1 AND [People-Services-Referrals Junction].RequestDate>=" & m_oDataClient.FormatDate(_StartDate, False) & " AND [People-Services-Referrals Junction].RequestDate<" & m_oDataClient.FormatDate(_EndDate, False) & ")" &
                                                       ")" &
                                           ")" &
                           ")" &
                   ") " &
                   "GROUP BY [People].[ContactID]"


           m_oDataClient.DataAdapter(_SQL).Fill(_DataSet)

           ' The anonymous person's requests are counted one per request (COUNT of HID), not once
           ' per person, and added to the IandR row.
           If _AnonymousPID <> 0 Then
               'Create a row for anonymous calls 
               'Check for the contact type, if not existant, add a row with this contact type and count
               Dim _bFound As Boolean = False
               _SQL = "SELECT COUNT(HID) FROM [People-Services-Referrals Junction] LEFT JOIN [Services] ON [People-Services-Referrals Junction].ServiceID = [Services].ServiceID WHERE PersonID=" & _AnonymousPID & " AND StateServiceCode=1 and [People-Services-Referrals Junction].RequestDate>=" & m_oDataClient.FormatDate(_StartDate, False) & " AND [People-Services-Referrals Junction].RequestDate<" & m_oDataClient.FormatDate(_EndDate, False)
               Dim _AnonymousIRCount As Object = m_oDataClient.ExecuteScalar(_SQL)

               ' The count is added only when the scalar is numeric; otherwise the table is
               ' returned as grouped.
               If IsNumeric(_AnonymousIRCount) Then
                   Dim _drRow As DataRow
                   For Each _drRow In _DataSet.Tables(0).Rows
                       ' The DBNull check skips grouped rows whose ContactID is null, which would
                       ' otherwise fail the comparison.
                       If Not IsDBNull(_drRow.Item("ContactID")) AndAlso _drRow.Item("ContactID") = Constants.ContactTypes.IandR Then
                           _drRow.Item("IRCount") += _AnonymousIRCount
                           _bFound = True
                       End If
                   Next

                   ' When no IandR row came back from the grouped query, a new row carries the
                   ' anonymous count alone.
                   If Not _bFound Then
                       _drRow = _DataSet.Tables(0).NewRow
                       _drRow.Item("ContactID") = Constants.ContactTypes.IandR
                       _drRow.Item("IRCount") = _AnonymousIRCount
                       _DataSet.Tables(0).Rows.Add(_drRow)
                   End If
               End If
           End If

           Return _DataSet.Tables(0)
       End Function

       ''' <summary>
       ''' Returns the people whose intake overlaps the period under one of the given grants and who
       ''' have no overlapping intake under any other grant. Example: with grants "5", a person with
       ''' overlapping intakes under grants 5 and 8 is excluded.
       ''' </summary>
       Public Function getCaresOnlyPeople(ByVal _StartDate As Date, ByVal _EndDate As Date, ByVal _CaresGrantIDs As String) As DataTable
           Dim _DataSet As New DataSet
           Dim _SQL As String = ""

           _SQL = "SELECT DISTINCT PersonID FROM [Intake History] "
           _SQL &= "Where GrantID in (" & SafeIDList(_CaresGrantIDs) & ") "
           _SQL &= "And (([Intake History].StartDate < " & Me.m_oDataClient.FormatDate(_EndDate, False) & _
                       " And [Intake History].EndDate is Null) OR " & _
                       "([Intake History].EndDate >= " & Me.m_oDataClient.FormatDate(_StartDate, False) & _
                       " And [Intake History].StartDate < " & Me.m_oDataClient.FormatDate(_EndDate, False) & " )) " & _
                       "AND PersonID Not in ( "

           _SQL &= "SELECT DISTINCT PersonID FROM [Intake History] "
           ' The same SafeIDList result is used with NOT IN, so the two halves of the query split
           ' intakes by exactly the same grant set.
           _SQL &= "Where GrantID not in (" & SafeIDList(_CaresGrantIDs) & ") "
           _SQL &= "And (([Intake History].StartDate < " & Me.m_oDataClient.FormatDate(_EndDate, False) & _
                       " And [Intake History].EndDate is Null) OR " & _
                       "([Intake History].EndDate >= " & Me.m_oDataClient.FormatDate(_StartDate, False) & _
                       " And [Intake History].StartDate < " & Me.m_oDataClient.FormatDate(_EndDate, False) & " )) )"

           ' The result is returned as a table of PersonID rows and does not add anything to this
           ' collection.
           Dim _adapter As IDbDataAdapter = m_oDataClient.DataAdapter(_SQL)
           _DataSet = New DataSet
           _adapter.Fill(_DataSet)

           Return _DataSet.Tables(0)
       End Function

   End Class
