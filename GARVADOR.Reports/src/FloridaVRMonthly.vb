' Produces a monthly report for one calendar month, with a fiscal year that starts on July 1. The
' constructor turns the requested stop date into a window from the first of that month up to the
' first of the next month. DoReport then runs the steps in a fixed order. First it collects
' consumers into the ConsumersServed row and the People list. Next the two hours calculations fill
' the tables that BuildDataSet adds, splitting each staff member's hours by the percentages in the
' Florida Hours Allocation table. The later steps follow, and WordDump runs last. All steps share
' ReportDataSet, StartDate/StopDate, the grant ID and the county ID list; a grant ID of 0 means no
' grant filter.
Imports GARVADOR.Core
Imports fenvibex.DataTools
Imports GARVADOR.Reports.ReportingFunctions

<CLSCompliant(False)>
Partial Public Class FloridaVRMonthly
    Inherits c704Report
'====================================================================================================
#Region "Constructors & Destructors"
    Public Sub New(ByVal _oApp As IApplication, ByRef _oReportArgs As System.Collections.Specialized.NameValueCollection)
        MyBase.New(_oApp, _oReportArgs)

        ' The stop date passed in only chooses the month; the day within the month is discarded
        ' below.
        Me.m_dThisStopDate = CDate(m_oReportArgs.Get("StopDate"))

        ' Any day of a month becomes the 1st of that month: the 17th of a month gives a start on
        ' the 1st of that month.
        Me.m_dThisStartDate = New Date(Me.m_dThisStopDate.Year, Me.m_dThisStopDate.Month, 1)
        ' The stop becomes the 1st of the following month, an exclusive bound: the queries below
        ' use Date >= start and Date < stop, so the last day of the month is fully included.
        Me.m_dThisStopDate = Me.m_dThisStartDate.AddMonths(1)
    End Sub
#End Region
'====================================================================================================
#Region "Properties and Public Methods"
    '   Methods that override the base class
    '====================================================================================================
    'Prevent the base class from using previous start/stop dates
    Protected Overrides ReadOnly Property PreviousStartDate() As Date
        Get
            ' Both previous-period properties throw, so any inherited code that reads them fails
            ' at run time instead of using a comparison period; this report compares against
            ' FiscalYearStart.
            Throw New Exception("The PreviousStartDate should not be used for the FL VR report; use the fiscal year.")
        End Get
    End Property
    Protected Overrides ReadOnly Property PreviousStopDate() As Date
        Get
            Throw New Exception("The PreviousStopDate should not be used for the FL VR report; use the fiscal year.")
        End Get
    End Property
    'Get the start date of this fiscal year
    Private ReadOnly Property FiscalYearStart() As Date
        Get
            'Fiscal year begins July 1
            Dim julFirst As Date = New Date(Me.StartDate.Year, 7, 1)
            ' July 1 of the start date's year is taken when it is on or before the start date;
            ' otherwise the year before. A March start gives July 1 of the previous year; a July
            ' or later start gives July 1 of the same year.
            If julFirst > Me.StartDate Then
                'STEP BACK ONE YEAR
                Return julFirst.AddYears(-1)
            Else
                Return julFirst
            End If
        End Get
    End Property

#End Region
    '====================================================================================================
#Region "Protected Methods"
    '====================================================================================================

    Protected Overrides Sub DoReport()
        ' Status messages are raised between steps so the caller can show progress; they have no
        ' effect on the data.
        RaiseEventReportStatusMessage("VR Monthly Report Started")
        RaiseEventReportStatusMessage("Step 1 of 6:  Collecting Statistical Data")
        ' Consumer collection runs first, filling the ConsumersServed counts and the People list
        ' before statistics are gathered.
        Me.CollectActiveConsumers()
        'Have to collect statistical data here to employ date restriction
        Me.CollectStatisticData(False)
        RaiseEventReportStatusMessage("Step 2 of 6:  Calculating Hours Allocation")
        ' These two calls fill the IndividualServiceHours and CommunityActivitiesHours tables, so
        ' BuildDataSet must already have added those tables.
        Me.CalculateIndividualServicesHoursByStaff()
        Me.CalculateCommunityActivitiesHoursAllocation()
        RaiseEventReportStatusMessage("Step 3 of 6:  Calculating Individual Services")
        ' Individual services are calculated twice over the same period, once for requested and
        ' once for completed services.
        Me.CalculateIndividualServices(GetPeopleByServiceOptions.ServicesRequested)
        Me.CalculateIndividualServices(GetPeopleByServiceOptions.ServicesCompleted)
        RaiseEventReportStatusMessage("Step 4 of 6:  Calculating Consumer Achievements")
        Me.CalculateConsumerAchievements()
        Me.CalculateImprovedAccess()
        RaiseEventReportStatusMessage("Step 5 of 6:  Calculating Community Activities")
        Me.CalculateCommunityActivities()
        RaiseEventReportStatusMessage("Step 6 of 6:  Creating Report")
        ' WordDump runs only after every table has been filled.
        Me.WordDump()
        RaiseEventReportStatusMessage("VR Monthly Report Finished")
    End Sub

    ''' <summary>
    ''' Splits consumers active this fiscal year into new and carried-over. It increments the
    ''' NewThisPeriod or CarriedOver counter in the single ConsumersServed row and adds a Consumer
    ''' to People, with its two flags set opposite for each branch.
    ''' </summary>
    Public Overrides Function CollectActiveConsumers() As Boolean
        'Collect information on all consumers who were active at the time
        Dim thesePeople As New GARVADOR.Core.cColPerson(m_oApp.DataClient, False)
        Dim reportRow As DataRow
        Dim insertRow As Boolean
        RaiseEventStatusBarText("Loading Consumers...")
        RaiseEventStatusBarInitProgress(1)

        ' With no grant, every person of the three contact types in the selected counties is
        ' loaded; with a grant, only people tied to that grant for the report month.
        If Me.m_iGrantID = 0 Then
            thesePeople.CollectByContactTypes(New GARVADOR.Core.Constants.ContactTypes() {GARVADOR.Core.Constants.ContactTypes.Consumer, GARVADOR.Core.Constants.ContactTypes.Leaver, GARVADOR.Core.Constants.ContactTypes.Referral}, Me.m_sCountyIDs, 0, Nothing)
        Else

            thesePeople.CollectByGrant(Me.m_iGrantID, Me.StartDate, Me.StopDate, Me.m_sCountyIDs, New GARVADOR.Core.Constants.ContactTypes() {GARVADOR.Core.Constants.ContactTypes.Consumer, GARVADOR.Core.Constants.ContactTypes.Leaver, GARVADOR.Core.Constants.ContactTypes.Referral}, 0)

        End If

        ' The one-step progress range used during loading is replaced by one step per person,
        ' matching the increase made for each loop pass.
        RaiseEventStatusBarInitProgress(thesePeople.Count)

        insertRow = False
        ' An existing single ConsumersServed row is reused and its counts are added to. Otherwise,
        ' including when there is more than one row, a new row is built and appended after the
        ' loop.
        If Me.ReportDataSet.Tables("ConsumersServed").Rows.Count = 1 Then
            reportRow = Me.ReportDataSet.Tables("ConsumersServed").Rows(0)
        Else
            insertRow = True
            reportRow = Me.ReportDataSet.Tables("ConsumersServed").NewRow()
        End If

        RaiseEventStatusBarText("Calculating Consumer Statistics...")
        ' Every person loaded advances progress, whether or not they are counted.
        For Each oPerson As GARVADOR.Core.cPerson In thesePeople
            'ADDED NEW CONDITION THAT CONSUMER IS ACTIVE DURING THE ENTIRE PERIOD.  CONSUMERS WHO BECAME CONSUMERS 6/28 FOR GRANT WHOSE PERIOD
            'WAS MONTH END 6/23 WERE SHOWING UP ON JUNE REPORT AND JULY REPORT.  ADDED THIS CONDITION TO MAKE SURE THEY ARE ONLY INCLUDED ON JULY
            If (oPerson.ActiveDuringPeriod(Me.FiscalYearStart, Me.StopDate, False) And oPerson.BecameConsumerDuringPeriod(Me.StopDate, Date.MaxValue) = False) Then
                ' A counted person is new if they became a consumer or became active within the
                ' month, or if they were not active from one year before FiscalYearStart up to
                ' StartDate. Anyone else is carried over.
                If (oPerson.BecameConsumerDuringPeriod(Me.StartDate, Me.StopDate) OrElse _
                    oPerson.BecameActiveDuringPeriod(Me.StartDate, Me.StopDate)) OrElse oPerson.ActiveDuringPeriod(Me.FiscalYearStart.AddYears(-1), Me.StartDate, False) = False Then
                    ' The += relies on the column already holding a number; adding to DBNull on a
                    ' fresh row would fail.
                    reportRow("NewThisPeriod") += 1
                    Me.People.Add(New Consumer(oPerson, False, True))
                Else
                    reportRow("CarriedOver") += 1
                    Me.People.Add(New Consumer(oPerson, True, False))
                End If
            End If
            RaiseEventStatusBarIncreaseProgress()
        Next

        ' The collection is released once its people have been copied into People.
        thesePeople = Nothing

        ' A new row is appended only after all counting is done, so it is added once.
        If insertRow = True Then
            Me.ReportDataSet.Tables("ConsumersServed").Rows.Add(reportRow)
        End If
        ' This point returns False on every path; DoReport ignores the result.
        Return False
    End Function

    ''' <summary>
    ''' The base tables are built first, then two hours tables are added. Their decimal columns
    ''' default to 0, so the calculations can add to a new row without null checks.
    ''' </summary>
    Protected Overrides Sub BuildDataSet()
        MyBase.BuildDataSet()
        'Individual Services Hours
        Dim oDT As New DataTable("IndividualServiceHours")
        oDT.Columns.Add("Service", Type.GetType("System.String"))
        oDT.Columns.Add("SSA", Type.GetType("System.Decimal")).DefaultValue = Convert.ToDecimal(0)
        oDT.Columns.Add("PartB", Type.GetType("System.Decimal")).DefaultValue = Convert.ToDecimal(0)
        oDT.Columns.Add("GenRev", Type.GetType("System.Decimal")).DefaultValue = Convert.ToDecimal(0)
        oDT.Columns.Add("Other", Type.GetType("System.Decimal")).DefaultValue = Convert.ToDecimal(0)
        ' ReportOrder holds a letter that fixes each row's position in the output.
        oDT.Columns.Add("ReportOrder", Type.GetType("System.String"))
        Me.ReportDataSet.Tables.Add(oDT)
        'Community Activities Hours Allocation
        oDT = New DataTable("CommunityActivitiesHours")
        oDT.Columns.Add("ActivityID", Type.GetType("System.Int32"))
        oDT.Columns.Add("TotalHours", Type.GetType("System.Decimal")).DefaultValue = Convert.ToDecimal(0)
        oDT.Columns.Add("SSA", Type.GetType("System.Decimal")).DefaultValue = Convert.ToDecimal(0)
        oDT.Columns.Add("PartB", Type.GetType("System.Decimal")).DefaultValue = Convert.ToDecimal(0)
        oDT.Columns.Add("GenRev", Type.GetType("System.Decimal")).DefaultValue = Convert.ToDecimal(0)
        oDT.Columns.Add("Other", Type.GetType("System.Decimal")).DefaultValue = Convert.ToDecimal(0)
        oDT.Columns.Add("ReportOrder", Type.GetType("System.String"))
        Me.ReportDataSet.Tables.Add(oDT)
    End Sub

    ''' <summary>
    ''' Sums Work Log hours per community activity and user, then spreads each user's hours into
    ''' SSA, PartB, GenRev and Other by that user's percentages. The result is one
    ''' CommunityActivitiesHours row per activity code.
    ''' </summary>
    Private Function CalculateCommunityActivitiesHoursAllocation() As Boolean
        Dim bWho As Boolean = False
        Dim sSQL, sWho, sWhat As String
        Dim oDS As DataSet
        Try
            'create a report on this object
            RaiseEventStatusBarText("Calculating Community Activities Hours...")

            ' The query keeps goals that overlap the month (started before the stop and either
            ' unfinished or finished after the start) and work logged inside the month. The grant
            ' filter is added only for a grant ID above 0. The LEFT JOIN keeps users with no
            ' allocation row, who then have null percentages.
            sWhat = "SELECT [Community Activity Codes].ActivityID, Sum([Work Log].Hours) AS TotalHours, " & _
                    "[Work Log].UserID, [Florida Hours Allocation].SSA, [Florida Hours Allocation].PartB, " & _
                    "[Florida Hours Allocation].GenRev, [Florida Hours Allocation].Other " & _
                    "FROM ([Work Log] LEFT JOIN [Florida Hours Allocation] ON [Work Log].UserID = [Florida Hours Allocation].UserID) " & _
                    "INNER JOIN ([Community Goal History] INNER JOIN [Community Activity Codes] " & _
                    "ON [Community Goal History].ActivityID = [Community Activity Codes].ActivityID) " & _
                    "ON [Work Log].CommunityGoalHID = [Community Goal History].HID " & _
                    "WHERE (([Community Goal History].GoalStartDate<" & Me.m_oApp.DataClient.FormatDate(Me.StopDate, False) & ") AND " & _
                        "([Community Goal History].GoalFinishDate Is Null Or [Community Goal History].GoalFinishDate>" & Me.m_oApp.DataClient.FormatDate(Me.StartDate, False) & ") AND " & _
                        "([Work Log].Date>=" & Me.m_oApp.DataClient.FormatDate(Me.StartDate, False) & ") AND ([Work Log].Date<" & Me.m_oApp.DataClient.FormatDate(Me.StopDate, False) & ")" & IIf(Me.m_iGrantID > 0, " AND ([Work Log].GrantID=" & Me.m_iGrantID.ToString() & ")", "") & ")"

            ' Grouping by user and that user's percentages yields one summed-hours row per user
            ' and activity.
            sWho = "GROUP BY [Community Activity Codes].ActivityID, [Work Log].UserID, [Florida Hours Allocation].SSA, " & _
                            "[Florida Hours Allocation].PartB, [Florida Hours Allocation].GenRev, [Florida Hours Allocation].Other;"
            sSQL = sWhat & sWho

            oDS = New DataSet()

            ' Fill runs the query and places its rows in the first table of oDS.
            Me.m_oApp.DataClient.DataAdapter(sSQL).Fill(oDS)

            'There is no Report criteria here so we blast thru Community Activity Codes.
            For Each oEnumString In [Enum].GetValues(GetType(Constants.CommunityActivityCodes))


                Dim _oRow As DataRow = ReportDataSet.Tables("CommunityActivitiesHours").NewRow()

                Dim iActivityID As Integer = oEnumString

                _oRow("ActivityID") = iActivityID

                'If the Query returned rows
                If oDS.Tables.Count > 0 Then
                    ' Several users can match one activity, and each adds its own hours and shares
                    ' to the same row.
                    For Each _oQRow As DataRow In oDS.Tables(0).Select("ActivityID = " & iActivityID.ToString())
                        ' If TotalHours is null, totalHours stays 0, so the share additions below
                        ' add nothing.
                        Dim totalHours As Decimal = 0
                        If Not _oQRow.IsNull("TotalHours") Then
                            totalHours = Convert.ToDecimal(_oQRow("TotalHours"))
                            _oRow("TotalHours") = Convert.ToDecimal(_oRow("TotalHours")) + totalHours
                        End If
                        If Not _oQRow.IsNull("SSA") Then
                            ' Percentages are stored as whole numbers: 10 hours with SSA 60 and
                            ' PartB 40 adds 6 to SSA and 4 to PartB.
                            _oRow("SSA") = Convert.ToDecimal(_oRow("SSA")) + totalHours * (Convert.ToDecimal(_oQRow("SSA")) / 100)
                        End If
                        If Not _oQRow.IsNull("PartB") Then
                            _oRow("PartB") = Convert.ToDecimal(_oRow("PartB")) + totalHours * (Convert.ToDecimal(_oQRow("PartB")) / 100)
                        End If
                        If Not _oQRow.IsNull("GenRev") Then
                            _oRow("GenRev") = Convert.ToDecimal(_oRow("GenRev")) + totalHours * (Convert.ToDecimal(_oQRow("GenRev")) / 100)
                        End If
                        If Not _oQRow.IsNull("Other") Then
                            _oRow("Other") = Convert.ToDecimal(_oRow("Other")) + totalHours * (Convert.ToDecimal(_oQRow("Other")) / 100)
                        Else
                            'If no Other category is defined, we will default to Goodwill
                            If _oQRow.IsNull("SSA") AndAlso _oQRow.IsNull("PartB") AndAlso _oQRow.IsNull("GenRev") Then
                                _oRow("Other") = Convert.ToDecimal(_oRow("Other")) + totalHours
                            End If
                        End If
                    Next
                End If
                ' Activity codes not listed here keep a null ReportOrder.
                Select Case CType(oEnumString, Constants.CommunityActivityCodes)
                    Case Constants.CommunityActivityCodes.Training
                        _oRow("ReportOrder") = "A"
                    Case Constants.CommunityActivityCodes.AssessmentVisits
                        _oRow("ReportOrder") = "B"
                    Case Constants.CommunityActivityCodes.Employer
                        _oRow("ReportOrder") = "C"
                    Case Constants.CommunityActivityCodes.Placements
                        _oRow("ReportOrder") = "D"
                    Case Constants.CommunityActivityCodes.JobAnalysis
                        _oRow("ReportOrder") = "E"

                End Select
                ReportDataSet.Tables("CommunityActivitiesHours").Rows.Add(_oRow)
            Next

            ' True is returned only after every activity row has been added; any exception is
            ' thrown on to the caller.
            bWho = True

        Catch ex As Exception
            Throw ex
        End Try
        Return bWho
    End Function

    ''' <summary>
    ''' For each ISServiceCodes value, sums staff hours from Consumer History and from service
    ''' referrals in the month, splits them by each user's allocation percentages, and adds one
    ''' IndividualServiceHours row per code. It also adds the computed TotalHours column.
    ''' </summary>
    Private Function CalculateIndividualServicesHoursByStaff() As Boolean
        Dim bWho As Boolean = False
        Dim iIndex As Integer
        Dim sWhat, sConsHist, sReferrals, sGrant, sCounty, sContactT As String
        Try
            'create a report on this object
            Dim sServiceCodes() As String = [Enum].GetNames(GetType(Constants.ISServiceCodes))
            Dim iServiceCodes() As Integer = [Enum].GetValues(GetType(Constants.ISServiceCodes))

            RaiseEventStatusBarText("Calculating Individual Service Hours...")

            RaiseEventStatusBarInitProgress(iServiceCodes.Length)

            For iIndex = 0 To (sServiceCodes.Length - 1)

                '---Consumer History tables
                sConsHist = "FROM People RIGHT JOIN ((([Consumer History] INNER JOIN Services ON [Consumer History].ServiceID = Services.ServiceID) LEFT JOIN [Database Users] ON [Consumer History].UserID = [Database Users].UserID) LEFT JOIN [Florida Hours Allocation] ON [Database Users].UserID = [Florida Hours Allocation].UserID) ON People.PersonID = [Consumer History].PersonID"
                ' The grant filter is reset on each pass; the FROM clause is rebuilt as well, so
                ' no pass inherits the last one's text.
                sGrant = ""
                ' In grant mode the FROM clause also LEFT JOINs Intake History, which the sGrant
                ' condition then filters.
                If (Me.m_iGrantID > 0) Then
                    sConsHist = "FROM (People LEFT JOIN [Intake History] ON People.PersonID = [Intake History].PersonID) " & _
                                    "RIGHT JOIN ((([Consumer History] INNER JOIN Services ON [Consumer History].ServiceID = Services.ServiceID) " & _
                                    "LEFT JOIN [Database Users] ON [Consumer History].UserID = [Database Users].UserID) " & _
                                    "LEFT JOIN [Florida Hours Allocation] ON [Database Users].UserID = [Florida Hours Allocation].UserID) ON People.PersonID = " & _
                                    "[Consumer History].PersonID"
                    ' In grant mode, a person is counted only when they have an intake for this
                    ' grant that was either open (started before stop, no end date) or
                    ' overlapped the month.
                    sGrant = String.Format("([Intake History].GrantId={0:#0} And " & _
                            "(([Intake History].StartDate < {2} And [Intake History].EndDate is Null) OR " & _
                            "([Intake History].EndDate >= {1} And [Intake History].StartDate < {2}))) AND ", _
                            Me.m_iGrantID, Me.m_oApp.DataClient.FormatDate(Me.StartDate, False), Me.m_oApp.DataClient.FormatDate(Me.StopDate, False))
                End If
                sCounty = ""
                ' The county IDs are placed as a list inside IN (...); an empty string drops the
                ' county filter.
                If (Me.m_sCountyIDs.Length > 0) Then
                    sCounty = "People.CountyID in (" & Me.m_sCountyIDs & ") AND "
                End If
                ' The contact type values are put into the SQL as numbers.
                sContactT = "People.ContactID IN (" & Constants.ContactTypes.Consumer & ", " & Constants.ContactTypes.Leaver & ", " & Constants.ContactTypes.Referral & ") AND "

                'The FDVRS Report was not capturing all applicable records.
                'It turns out the customer did not realize there was a Guest record type in the database
                'The contact type condition is left out for this service code
                If iServiceCodes(iIndex) = Constants.ISServiceCodes.ADplacement Then sContactT = ""

                ' Placeholders: {0} is the service code, {1} and {2} the month bounds, {3}{4}{5}
                ' the optional county, grant and contact filters (each ending in AND, so they
                ' chain), {6} the FROM clause, and {7} the hours with nulls read as 0.
                sWhat = String.Format("SELECT Sum({7}) AS SumHours, [Database Users].UserID, [Florida Hours Allocation].SSA, " & _
                        "[Florida Hours Allocation].PartB, [Florida Hours Allocation].GenRev, [Florida Hours Allocation].Other {6} " & _
                        "WHERE ({3}{4}{5}Services.ISServiceCode = {0:#0} AND [Consumer History].Date >= {1} AND [Consumer History].Date < {2}) " & _
                        "GROUP BY [Database Users].UserID, [Florida Hours Allocation].SSA, [Florida Hours Allocation].PartB, " & _
                            "[Florida Hours Allocation].GenRev, [Florida Hours Allocation].Other " & _
                        "HAVING (((Sum([Consumer History].Hours)) Is Not Null))", _
                        iServiceCodes(iIndex), Me.m_oApp.DataClient.FormatDate(Me.StartDate, False), Me.m_oApp.DataClient.FormatDate(Me.StopDate, False), sCounty, sGrant, sContactT, sConsHist, Me.m_oApp.DataClient.IsNullCheck("[Consumer History].Hours", "0"))
                '---Referrals Table
                sReferrals = "FROM People RIGHT JOIN ((([People-Services-Referrals Junction] INNER JOIN Services ON [People-Services-Referrals Junction].ServiceID = Services.ServiceID) LEFT JOIN [Database Users] ON [People-Services-Referrals Junction].UserID = [Database Users].UserID) LEFT JOIN [Florida Hours Allocation] ON [Database Users].UserID = [Florida Hours Allocation].UserID) ON People.PersonID = [People-Services-Referrals Junction].PersonID"
                ' The referral half uses the same join shape as the history half, with the same
                ' Intake History join in grant mode.
                If (Me.m_iGrantID > 0) Then
                    sReferrals = "FROM (People LEFT JOIN [Intake History] ON People.PersonID = [Intake History].PersonID) " & _
                                    "RIGHT JOIN ((([People-Services-Referrals Junction] INNER JOIN Services ON [People-Services-Referrals Junction].ServiceID = Services.ServiceID) " & _
                                    "LEFT JOIN [Database Users] ON [People-Services-Referrals Junction].UserID = [Database Users].UserID) " & _
                                    "LEFT JOIN [Florida Hours Allocation] ON [Database Users].UserID = [Florida Hours Allocation].UserID) ON People.PersonID = " & _
                                    "[People-Services-Referrals Junction].PersonID"
                End If
                ' UNION ALL keeps rows that match exactly across both halves. A staff member
                ' with the same summed hours and the same shares in history and in referrals is
                ' therefore counted in both. Referrals are kept when they overlap the
                ' month (end on or after start, requested before stop); a null EndDate fails the
                ' comparison, so those referrals never match.
                sWhat &= " UNION ALL " & String.Format("SELECT Sum({7}) AS SumHours, [Database Users].UserID, [Florida Hours Allocation].SSA, " & _
                        "[Florida Hours Allocation].PartB, [Florida Hours Allocation].GenRev, [Florida Hours Allocation].Other {6} " & _
                        "WHERE ({3}{4}{5}Services.ISServiceCode = {0:#0} AND [People-Services-Referrals Junction].EndDate >= {1} AND [People-Services-Referrals Junction].RequestDate < {2}) " & _
                        "GROUP BY [Database Users].UserID, [Florida Hours Allocation].SSA, [Florida Hours Allocation].PartB, " & _
                            "[Florida Hours Allocation].GenRev, [Florida Hours Allocation].Other " & _
                        "HAVING (((Sum([People-Services-Referrals Junction].Hours)) Is Not Null))", _
                        iServiceCodes(iIndex), Me.m_oApp.DataClient.FormatDate(Me.StartDate, False), Me.m_oApp.DataClient.FormatDate(Me.StopDate, False), sCounty, sGrant, sContactT, sReferrals, Me.m_oApp.DataClient.IsNullCheck("[People-Services-Referrals Junction].Hours", "0"))

                ' A row is built for every service code. If the query returned no table, the row
                ' is still added with a null Service and zero amounts.
                Dim rRow As DataRow = ReportDataSet.Tables("IndividualServiceHours").NewRow()
                Dim oDS As New DataSet
                Me.m_oApp.DataClient.DataAdapter(sWhat).Fill(oDS)
                If oDS.Tables.Count = 1 Then
                    ' Helper columns on the query result hold each user's hours per share, so
                    ' Compute can total them below.
                    oDS.Tables(0).Columns.Add("SSAHours", GetType(Decimal))
                    oDS.Tables(0).Columns.Add("PartBHours", GetType(Decimal))
                    oDS.Tables(0).Columns.Add("GenRevHours", GetType(Decimal))
                    oDS.Tables(0).Columns.Add("OtherHours", GetType(Decimal))

                    For Each oWTRow As DataRow In oDS.Tables(0).Rows


                        ' For example, SumHours 8 with SSA 50 and Other 50 gives SSAHours 4 and
                        ' OtherHours 4. PartB and GenRev are null, so they get 0.
                        Dim totalHours As Decimal = 0
                        If Not oWTRow.IsNull("SumHours") Then
                            totalHours = Convert.ToDecimal(oWTRow("SumHours"))
                        End If
                        If Not oWTRow.IsNull("SSA") Then
                            oWTRow("SSAHours") = (Convert.ToDecimal(oWTRow("SSA")) / 100) * totalHours
                        Else
                            oWTRow("SSAHours") = 0
                        End If
                        If Not oWTRow.IsNull("PartB") Then
                            oWTRow("PartBHours") = (Convert.ToDecimal(oWTRow("PartB")) / 100) * totalHours
                        Else
                            oWTRow("PartBHours") = 0
                        End If
                        If Not oWTRow.IsNull("GenRev") Then
                            oWTRow("GenRevHours") = (Convert.ToDecimal(oWTRow("GenRev")) / 100) * totalHours
                        Else
                            oWTRow("GenRevHours") = 0
                        End If
                        If Not oWTRow.IsNull("Other") Then
                            oWTRow("OtherHours") = (Convert.ToDecimal(oWTRow("Other")) / 100) * totalHours
                        Else
                            oWTRow("OtherHours") = 0
                        End If

                        ' Only when a user has no percentages at all do the whole hours go to
                        ' Other. A partly filled allocation leaves its null shares at 0.
                        If oWTRow.IsNull("SSA") AndAlso oWTRow.IsNull("PartB") AndAlso oWTRow.IsNull("GenRev") AndAlso oWTRow.IsNull("Other") Then
                            'If no Other category is defined, we will default to Goodwill
                            oWTRow("OtherHours") = totalHours
                        End If

                    Next

                    rRow("Service") = sServiceCodes(iIndex)
                    ' Sum over an empty result gives DBNull, which is replaced by 0 so TotalHours
                    ' stays numeric.
                    rRow("SSA") = oDS.Tables(0).Compute("Sum(SSAHours)", "")
                    If rRow.IsNull("SSA") Then rRow("SSA") = 0
                    rRow("PartB") = oDS.Tables(0).Compute("Sum(PartBHours)", "")
                    If rRow.IsNull("PartB") Then rRow("PartB") = 0
                    rRow("GenRev") = oDS.Tables(0).Compute("Sum(GenRevHours)", "")
                    If rRow.IsNull("GenRev") Then rRow("GenRev") = 0
                    rRow("Other") = oDS.Tables(0).Compute("Sum(OtherHours)", "")
                    If rRow.IsNull("Other") Then rRow("Other") = 0

                    ' Service codes not listed keep a null ReportOrder.
                    Select Case CType(iServiceCodes(iIndex), Constants.ISServiceCodes)
                        Case Constants.ISServiceCodes.ComprehensiveAssessment
                            rRow("ReportOrder") = "A"
                        Case Constants.ISServiceCodes.UniqueVocationalAssessment
                            rRow("ReportOrder") = "B"
                        Case Constants.ISServiceCodes.IndependentLivingAssessment
                            rRow("ReportOrder") = "C"
                        Case Constants.ISServiceCodes.Case_Management_Services
                            rRow("ReportOrder") = "D"
                        Case Constants.ISServiceCodes.BusinessServices
                            rRow("ReportOrder") = "E"
                        Case Constants.ISServiceCodes.ADconstructionOrRehabilitation
                            rRow("ReportOrder") = "F"
                        Case Constants.ISServiceCodes.ADjobDevelopment
                            rRow("ReportOrder") = "G"
                        Case Constants.ISServiceCodes.ADsupportedEmployment
                            rRow("ReportOrder") = "H"
                        Case Constants.ISServiceCodes.ADplacement
                            rRow("ReportOrder") = "I"
                        Case Constants.ISServiceCodes.ADreinstatement
                            rRow("ReportOrder") = "J"
                        Case Constants.ISServiceCodes.HRtraining
                            rRow("ReportOrder") = "K"
                        Case Constants.ISServiceCodes.HRgenericTraining
                            rRow("ReportOrder") = "L"
                        Case Constants.ISServiceCodes.HRjobReadiness
                            rRow("ReportOrder") = "M"
                        Case Constants.ISServiceCodes.HRrehabilitationTechnology
                            rRow("ReportOrder") = "N"
                        Case Constants.ISServiceCodes.HRhealthCounsellingAndGuidance
                            rRow("ReportOrder") = "O"
                        Case Constants.ISServiceCodes.HRadjustmentToDisabilityAndWorkhab
                            rRow("ReportOrder") = "P"
                        Case Constants.ISServiceCodes.HRoccupationalOrVocamentalTraining
                            rRow("ReportOrder") = "Q"
                        Case Constants.ISServiceCodes.HRhomeModifications
                            rRow("ReportOrder") = "R"
                        Case Constants.ISServiceCodes.HRinitialProsthetics
                            rRow("ReportOrder") = "S"
                        Case Constants.ISServiceCodes.Ombudsman_Services
                            rRow("ReportOrder") = "T"
                        Case Constants.ISServiceCodes.Goodwill_Entrepreneururship
                            rRow("ReportOrder") = "U"
                        Case Constants.ISServiceCodes.AttendantCare
                            rRow("ReportOrder") = "V"
                        Case Constants.ISServiceCodes.OVRTuitionAndFees
                            rRow("ReportOrder") = "W"
                    End Select


                End If
                ' The row is added whether or not the query produced a table.
                ReportDataSet.Tables("IndividualServiceHours").Rows.Add(rRow)

                ' One progress step per service code, matching the range set before the loop.
                RaiseEventStatusBarIncreaseProgress()

            Next

            ' TotalHours is an expression column computed from the four shares of each row. Adding
            ' it a second time to the same table would throw a duplicate-name error, so this
            ' method can run only once per data set.
            ReportDataSet.Tables("IndividualServiceHours").Columns.Add("TotalHours", GetType(Decimal), "SSA + PartB + GenRev + Other")
            ' True is returned only after every code has been processed; exceptions go to the
            ' caller.
            bWho = True

        Catch ex As Exception
            Throw ex
        End Try
        Return bWho
    End Function

#End Region

End Class
