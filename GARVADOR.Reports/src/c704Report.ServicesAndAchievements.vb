' Fills two single-row summary tables in the report DataSet: per-service counts of distinct
' people, and per-goal-area counts of consumer achievements. CalculateIndividualServices can first
' narrow the people to those whose latest housing record before StopDate lies in the selected
' counties. It then asks ReportingFunctions once per ISServiceCodes value and stores each result
' under the column named after that enum member. CalculateConsumerAchievements walks Me.People,
' loads each person's goal history for the period and grant, and bumps Set/Met/InProg counters at
' most once per person per area. Both methods size the status-bar progress to their item count,
' step it once per item, and add their row only after every count succeeds.
Imports fenvibex.DataTools
Imports GARVADOR.Core

Partial Public Class c704Report
    Inherits cReportBase

#Region " Public Members "

#End Region

#Region " Protected Subs "
    ' =================================================================================
    '   CalculateIndividualServices
    ' ---------------------------------------------------------------------------------
    '	Date		Reason
    '   5/03/06     Added a filter on Contact Type
    '	4/25/11		Added grant and county filters to the query.
    ' =================================================================================
    Public Function CalculateIndividualServices(ByVal opt As ReportingFunctions.GetPeopleByServiceOptions) As Boolean
        ' Stays False until every step finishes; because the Catch rethrows, a caller sees either
        ' True or an exception, never a False return.
        Dim bReturn As Boolean = False
        Try
            Dim drNewServices As DataRow
            ' GetValues yields every defined enum value; each one becomes one column assignment
            ' and one progress step in the loop below.
            Dim ServCodes() As Integer = System.Enum.GetValues(GetType(GARVADOR.Core.Constants.ISServiceCodes))

            ' Any option other than ServicesCompleted is treated as "requested", both for the
            ' status text here and for the target table below.
            If opt = ReportingFunctions.GetPeopleByServiceOptions.ServicesCompleted Then
                RaiseEventStatusBarText("Calculating Services Received...")
            Else
                RaiseEventStatusBarText("Calculating Services Requested...")
            End If

            ' The progress total equals the number of service codes, matching the single
            ' RaiseEventStatusBarIncreaseProgress per loop iteration.
            Me.RaiseEventStatusBarInitProgress(ServCodes.Length)
            If opt = ReportingFunctions.GetPeopleByServiceOptions.ServicesCompleted Then
                ' NewRow builds a detached row with the table's schema; it is added to the table
                ' only after all columns are filled, so an exception mid-loop leaves the table
                ' untouched.
                drNewServices = Me.ReportDataSet.Tables("IndividualServicesRec").NewRow
            Else
                drNewServices = Me.ReportDataSet.Tables("IndividualServicesReq").NewRow
            End If

            ' Remains empty when no counties are selected or no person matches; it is passed to
            ' GetDistinctPeopleByServiceCount in either case.
            Dim strPersonList As String = ""

            'Get the list of people in the filters
            If m_sCountyIDs.Length > 0 Then

                'Set the initial Person Filter to show only funded consumers and guests, and not the anonymous person
                Dim sPersonFilter As String = "People.ContactID IN (" & GARVADOR.Core.Constants.ContactTypes.Consumer & ", " & GARVADOR.Core.Constants.ContactTypes.ATConsumer & ", " & GARVADOR.Core.Constants.ContactTypes.Inactive & ") AND "
                ' Restricts candidates to the Consumer, ATConsumer and Inactive contact types and
                ' drops the person whose ID is m_iAnonymousID.
                sPersonFilter &= "People.PersonID <> " & m_iAnonymousID

                'Get each person with the county of their latest housing record before the stop date
                Dim sSql As String = ""
                ' For each person with any housing row, the correlated subquery takes the CountyID
                ' of the row with the highest HID among rows dated before StopDate, so "latest" is
                ' decided by HID order, not by Date. A person with no row before StopDate gets a
                ' NULL CID. The GROUP BY collapses the outer join to one row per person.
                sSql = "SELECT hh1.PersonID ,(select TOP 1 hh2.CountyID from [Housing History] as hh2 where hh2.PersonID = hh1.PersonID and hh2.[Date] < " & Me.m_oApp.DataClient.FormatDate(Me.StopDate, False) & " ORDER BY hh2.[HID] DESC) as CID from [Housing History] hh1 Inner Join People on hh1.PersonID = People.PersonID " & _
                    "WHERE " & sPersonFilter & " group by hh1.personid "

                Dim ds As New DataSet
                ' The adapter fills a new table at index 0 of ds, which the Select below reads.
                m_oApp.DataClient.DataAdapter(sSql).Fill(ds)
                Dim drs() As DataRow
                ' County filtering runs in memory through DataTable.Select, with m_sCountyIDs
                ' dropped into an IN list as a comma-separated string. For example, with
                ' m_sCountyIDs "3,7", a person with CID 7 is kept, while CID 5 or a NULL CID is
                ' dropped.
                drs = ds.Tables(0).Select("CID is not null AND CID in (" & m_sCountyIDs & ")")

                ' Appends each ID plus a comma, building for example "12,15,40," for three
                ' matches.
                For Each dr As DataRow In drs
                    strPersonList = strPersonList & (dr.Item("PersonID") & ",")
                Next

                ' Guards the trim, because Remove at index -1 on an empty string would throw. With
                ' matches, "12,15,40," becomes "12,15,40".
                If strPersonList.Length > 0 Then
                    strPersonList = strPersonList.Remove(strPersonList.Length - 1, 1)
                End If

                ' Only the reference is dropped; the selected rows have already been turned into
                ' the string.
                ds = Nothing
            End If

            ' The column is looked up by the enum member's name, so each target table needs a
            ' column for every ISServiceCodes member; a member without a matching column makes the
            ' DataRow indexer throw.
            For Each servCode As GARVADOR.Core.Constants.ISServiceCodes In ServCodes
                ' The same dates, grant, counties, anonymous ID and person list are used for every
                ' code. Only servCode changes between calls, and the returned count is stored as
                ' is.
                drNewServices(System.Enum.GetName(GetType(GARVADOR.Core.Constants.ISServiceCodes), servCode)) = _
                    ReportingFunctions.GetDistinctPeopleByServiceCount(Me.m_oApp.DataClient, Me.StartDate, Me.StopDate, servCode, opt, m_iGrantID, m_sCountyIDs, Me.m_oApp.AnonPersonID, True, False, -1, False, -1, strPersonList)
                Me.RaiseEventStatusBarIncreaseProgress()
            Next

            ' Adds the row to the same table chosen when it was created, keeping the requested and
            ' received results apart.
            If opt = ReportingFunctions.GetPeopleByServiceOptions.ServicesCompleted Then
                Me.ReportDataSet.Tables("IndividualServicesRec").Rows.Add(drNewServices)
            Else
                Me.ReportDataSet.Tables("IndividualServicesReq").Rows.Add(drNewServices)
            End If
            bReturn = True
        Catch ex As System.Exception
            Throw ex
        End Try

        Return bReturn
    End Function

    ''' <summary>
    ''' Counts, over every consumer in Me.People, how many had a goal in each area that was set, met
    ''' or in progress during StartDate to StopDate. Results accumulate in one ConsumerAchievements
    ''' row. A person adds at most 1 to each column per area.
    ''' </summary>
    Public Function CalculateConsumerAchievements() As Boolean
        Dim bReturn As Boolean = False
        ' These three window tests are recomputed for each goal record and then applied to
        ' whichever area the record's AchievementID selects.
        Dim MetInReportingTimeframe As Boolean = False
        Dim InProgressDuringReportTimeframediv As Boolean = False
        Dim SetGoalDuringReportingTimeframediv As Boolean = False
        Dim person As cPerson
        Dim Achievements As cColConsumerGoalHistory

        ' Per-person, per-area flags that stop one consumer with several goal records in an area
        ' from adding more than 1 to a column; they are reset for each consumer.
        Dim SelfAdvocacySet As Boolean = False
        Dim SelfAdvocacyMet As Boolean = False
        Dim SelfAdvocacyInProg As Boolean = False
        Dim CommunicationSet As Boolean = False
        Dim CommunicationMet As Boolean = False
        Dim CommunicationInProg As Boolean = False
        Dim MobilitySet As Boolean = False
        Dim MobilityMet As Boolean = False
        Dim MobilityInProg As Boolean = False
        Dim CommunityBasedLivingSet As Boolean = False
        Dim CommunityBasedLivingMet As Boolean = False
        Dim CommunityBasedLivingInProg As Boolean = False
        Dim EducationalSet As Boolean = False
        Dim EducationalMet As Boolean = False
        Dim EducationalInProg As Boolean = False
        Dim VocationalSet As Boolean = False
        Dim VocationalMet As Boolean = False
        Dim VocationalInProg As Boolean = False
        Dim SelfCareSet As Boolean = False
        Dim SelfCareMet As Boolean = False
        Dim SelfCareInProg As Boolean = False
        Dim InformationAccessSet As Boolean = False
        Dim InformationAccessMet As Boolean = False
        Dim InformationAccessInProg As Boolean = False
        Dim PersonalResourceManagementSet As Boolean = False
        Dim PersonalResourceManagementMet As Boolean = False
        Dim PersonalResourceManagementInProg As Boolean = False
        Dim RelocationtoCommunityLivingSet As Boolean = False
        Dim RelocationtoCommunityLivingMet As Boolean = False
        Dim RelocationtoCommunityLivingInProg As Boolean = False
        Dim CommunityParticipationSet As Boolean = False
        Dim CommunityParticipationMet As Boolean = False
        Dim CommunityParticipationInProg As Boolean = False
        Dim OtherSet As Boolean = False
        Dim OtherMet As Boolean = False
        Dim OtherInProg As Boolean = False

        Me.RaiseEventStatusBarText("Calculating Consumer Achievements...")
        ' One progress step per consumer, matching the single increase at the end of each outer
        ' iteration.
        RaiseEventStatusBarInitProgress(Me.People.Count)

        Try
            ' The += updates below read the current cell value, so they rely on each counter
            ' column in the ConsumerAchievements schema starting at a numeric default such as 0.
            Dim drNewData As DataRow = Me.ReportDataSet.Tables("ConsumerAchievements").NewRow

            For Each c As Consumer In Me.People
                person = c.Person

                ' A fresh collection is built for each consumer, so no records carry over from the
                ' previous person.
                Achievements = New GARVADOR.Core.cColConsumerGoalHistory(Me.m_oApp.DataClient, False)
                ' The period bounds and m_iGrantID are passed through, so which goal records come
                ' back is decided by this collection call.
                Achievements.CollectByPersonIDDuringPeriod(person.PersonID, Me.StartDate, Me.StopDate, m_iGrantID)

                ' Resetting here is what limits each consumer to one contribution per column;
                ' without it, a later person whose area was already flagged would add nothing.
                SelfAdvocacySet = False
                SelfAdvocacyMet = False
                SelfAdvocacyInProg = False
                CommunicationSet = False
                CommunicationMet = False
                CommunicationInProg = False
                MobilitySet = False
                MobilityMet = False
                MobilityInProg = False
                CommunityBasedLivingSet = False
                CommunityBasedLivingMet = False
                CommunityBasedLivingInProg = False
                EducationalSet = False
                EducationalMet = False
                EducationalInProg = False
                VocationalSet = False
                VocationalMet = False
                VocationalInProg = False
                SelfCareSet = False
                SelfCareMet = False
                SelfCareInProg = False
                InformationAccessSet = False
                InformationAccessMet = False
                InformationAccessInProg = False
                PersonalResourceManagementSet = False
                PersonalResourceManagementMet = False
                PersonalResourceManagementInProg = False
                RelocationtoCommunityLivingSet = False
                RelocationtoCommunityLivingMet = False
                RelocationtoCommunityLivingInProg = False
                CommunityParticipationSet = False
                CommunityParticipationMet = False
                CommunityParticipationInProg = False
                OtherSet = False
                OtherMet = False
                OtherInProg = False

                For Each achievement As cConsumerGoalHistory In Achievements
                    ' "Set" means the goal started before StopDate and either finishes on or after
                    ' StartDate or has no finish date (Date.MinValue). Example with a period from
                    ' day 10 to day 20: a goal from day 5 to day 12 counts as set.
                    SetGoalDuringReportingTimeframediv = ((achievement.GoalStartDate < Me.StopDate) AndAlso ((achievement.GoalFinishDate >= Me.StartDate) Or (achievement.GoalFinishDate = Date.MinValue)))

                    ' "Met" needs a finish date in the half-open range [StartDate, StopDate) and
                    ' an OutcomeScore other than -1. An unfinished goal (Date.MinValue) is never
                    ' met, because MinValue is earlier than StartDate. The day 5 to 12 goal above
                    ' is met unless its score is -1.
                    MetInReportingTimeframe = (achievement.GoalFinishDate >= Me.StartDate) AndAlso (achievement.GoalFinishDate < Me.StopDate) AndAlso (achievement.OutcomeScore <> -1)

                    ' "In progress" needs a start before StopDate and either a finish strictly
                    ' after StopDate or no finish date. A goal finishing exactly on StopDate is
                    ' therefore neither met nor in progress.
                    InProgressDuringReportTimeframediv = ((achievement.GoalStartDate < Me.StopDate) AndAlso ((achievement.GoalFinishDate > Me.StopDate) Or (achievement.GoalFinishDate = Date.MinValue)))

                    ' Several IDs share one area (3 with 11, 4 with 14, 8 with 13), so both IDs
                    ' feed the same flags and columns. Any ID not listed, such as 12, falls to
                    ' Other.
                    Select Case achievement.AchievementID
                        Case 1  'CAR Self-Advocacy
                            If SetGoalDuringReportingTimeframediv AndAlso Not SelfAdvocacySet Then
                                drNewData("SelfAdvocacySet") += 1
                                SelfAdvocacySet = True
                            End If
                            ' Meeting a goal removes the person from the in-progress count for the
                            ' area. If they were already counted there, that 1 is taken back, and
                            ' the flag is set so a later in-progress record cannot re-add them.
                            ' Records A (in progress) then B (met) give InProg +1, Met +1, InProg
                            ' -1, for a net Met 1 and InProg 0. The order B then A gives the same
                            ' result.
                            If MetInReportingTimeframe AndAlso Not SelfAdvocacyMet Then
                                drNewData("SelfAdvocacyMet") += 1
                                SelfAdvocacyMet = True
                                If SelfAdvocacyInProg Then drNewData("SelfAdvocacyInProg") -= 1
                                SelfAdvocacyInProg = True
                            End If
                            ' Reached only when no earlier record of this person in this area was
                            ' met or already counted in progress.
                            If InProgressDuringReportTimeframediv AndAlso Not SelfAdvocacyInProg Then
                                drNewData("SelfAdvocacyInProg") += 1
                                SelfAdvocacyInProg = True
                            End If
                        Case 2  'CAR Communication
                            If SetGoalDuringReportingTimeframediv AndAlso Not CommunicationSet Then
                                drNewData("CommunicationSet") += 1
                                CommunicationSet = True
                            End If
                            If MetInReportingTimeframe AndAlso Not CommunicationMet Then
                                drNewData("CommunicationMet") += 1
                                CommunicationMet = True
                                If CommunicationInProg Then drNewData("CommunicationInProg") -= 1
                                CommunicationInProg = True
                            End If
                            If InProgressDuringReportTimeframediv AndAlso Not CommunicationInProg Then
                                drNewData("CommunicationInProg") += 1
                                CommunicationInProg = True
                            End If
                        ' Mobility applies the same Set/Met/InProg bookkeeping to both ID 3 and ID
                        ' 11, so a person with one goal of each ID still counts once per column.
                        Case 3, 11  'CAR Mobility
                            If SetGoalDuringReportingTimeframediv AndAlso Not MobilitySet Then
                                drNewData("MobilitySet") += 1
                                MobilitySet = True
                            End If
                            If MetInReportingTimeframe AndAlso Not MobilityMet Then
                                drNewData("MobilityMet") += 1
                                MobilityMet = True
                                If MobilityInProg Then drNewData("MobilityInProg") -= 1
                                MobilityInProg = True
                            End If
                            If InProgressDuringReportTimeframediv AndAlso Not MobilityInProg Then
                                drNewData("MobilityInProg") += 1
                                MobilityInProg = True
                            End If
                        ' IDs 4 and 14 share the Community-Based Living counters and flags in the
                        ' same way.
                        Case 4, 14  'CAR Community-Based Living
                            If SetGoalDuringReportingTimeframediv AndAlso Not CommunityBasedLivingSet Then
                                drNewData("CommunityBasedLivingSet") += 1
                                CommunityBasedLivingSet = True
                            End If
                            If MetInReportingTimeframe AndAlso Not CommunityBasedLivingMet Then
                                drNewData("CommunityBasedLivingMet") += 1
                                CommunityBasedLivingMet = True
                                If CommunityBasedLivingInProg Then drNewData("CommunityBasedLivingInProg") -= 1
                                CommunityBasedLivingInProg = True
                            End If
                            If InProgressDuringReportTimeframediv AndAlso Not CommunityBasedLivingInProg Then
                                drNewData("CommunityBasedLivingInProg") += 1
                                CommunityBasedLivingInProg = True
                            End If
                        Case 5  'CAR Educational
                            If SetGoalDuringReportingTimeframediv AndAlso Not EducationalSet Then
                                drNewData("EducationalSet") += 1
                                EducationalSet = True
                            End If
                            If MetInReportingTimeframe AndAlso Not EducationalMet Then
                                drNewData("EducationalMet") += 1
                                EducationalMet = True
                                If EducationalInProg Then drNewData("EducationalInProg") -= 1
                                EducationalInProg = True
                            End If
                            If InProgressDuringReportTimeframediv AndAlso Not EducationalInProg Then
                                drNewData("EducationalInProg") += 1
                                EducationalInProg = True
                            End If
                        Case 6  'CAR Vocational
                            If SetGoalDuringReportingTimeframediv AndAlso Not VocationalSet Then
                                drNewData("VocationalSet") += 1
                                VocationalSet = True
                            End If
                            If MetInReportingTimeframe AndAlso Not VocationalMet Then
                                drNewData("VocationalMet") += 1
                                VocationalMet = True
                                If VocationalInProg Then drNewData("VocationalInProg") -= 1
                                VocationalInProg = True
                            End If
                            If InProgressDuringReportTimeframediv AndAlso Not VocationalInProg Then
                                drNewData("VocationalInProg") += 1
                                VocationalInProg = True
                            End If
                        Case 7  'CAR Self-Care
                            If SetGoalDuringReportingTimeframediv AndAlso Not SelfCareSet Then
                                drNewData("SelfCareSet") += 1
                                SelfCareSet = True
                            End If
                            If MetInReportingTimeframe AndAlso Not SelfCareMet Then
                                drNewData("SelfCareMet") += 1
                                SelfCareMet = True
                                If SelfCareInProg Then drNewData("SelfCareInProg") -= 1
                                SelfCareInProg = True
                            End If
                            If InProgressDuringReportTimeframediv AndAlso Not SelfCareInProg Then
                                drNewData("SelfCareInProg") += 1
                                SelfCareInProg = True
                            End If
                        ' IDs 8 and 13 share the Information Access counters and flags.
                        Case 8, 13  'CAR Information or Access to Services
                            If SetGoalDuringReportingTimeframediv AndAlso Not InformationAccessSet Then
                                drNewData("InformationAccessSet") += 1
                                InformationAccessSet = True
                            End If
                            If MetInReportingTimeframe AndAlso Not InformationAccessMet Then
                                drNewData("InformationAccessMet") += 1
                                InformationAccessMet = True
                                If InformationAccessInProg Then drNewData("InformationAccessInProg") -= 1
                                InformationAccessInProg = True
                            End If
                            If InProgressDuringReportTimeframediv AndAlso Not InformationAccessInProg Then
                                drNewData("InformationAccessInProg") += 1
                                InformationAccessInProg = True
                            End If
                        Case 9  'CAR Personal Resource Management
                            If SetGoalDuringReportingTimeframediv AndAlso Not PersonalResourceManagementSet Then
                                drNewData("PersonalResourceManagementSet") += 1
                                PersonalResourceManagementSet = True
                            End If
                            If MetInReportingTimeframe AndAlso Not PersonalResourceManagementMet Then
                                drNewData("PersonalResourceManagementMet") += 1
                                PersonalResourceManagementMet = True
                                If PersonalResourceManagementInProg Then drNewData("PersonalResourceManagementInProg") -= 1
                                PersonalResourceManagementInProg = True
                            End If
                            If InProgressDuringReportTimeframediv AndAlso Not PersonalResourceManagementInProg Then
                                drNewData("PersonalResourceManagementInProg") += 1
                                PersonalResourceManagementInProg = True
                            End If
                        Case 10 'CAR Relocation to Community Living
                            If SetGoalDuringReportingTimeframediv AndAlso Not RelocationtoCommunityLivingSet Then
                                drNewData("RelocationtoCommunityLivingSet") += 1
                                RelocationtoCommunityLivingSet = True
                            End If
                            If MetInReportingTimeframe AndAlso Not RelocationtoCommunityLivingMet Then
                                drNewData("RelocationtoCommunityLivingMet") += 1
                                RelocationtoCommunityLivingMet = True
                                If RelocationtoCommunityLivingInProg Then drNewData("RelocationtoCommunityLivingInProg") -= 1
                                RelocationtoCommunityLivingInProg = True
                            End If
                            If InProgressDuringReportTimeframediv AndAlso Not RelocationtoCommunityLivingInProg Then
                                drNewData("RelocationtoCommunityLivingInProg") += 1
                                RelocationtoCommunityLivingInProg = True
                            End If
                        ' ID 15 has its own counters; there is no case for ID 12, so it is counted
                        ' under Other.
                        Case 15 'CAR Community Participation
                            If SetGoalDuringReportingTimeframediv AndAlso Not CommunityParticipationSet Then
                                drNewData("CommunityParticipationSet") += 1
                                CommunityParticipationSet = True
                            End If
                            If MetInReportingTimeframe AndAlso Not CommunityParticipationMet Then
                                drNewData("CommunityParticipationMet") += 1
                                CommunityParticipationMet = True
                                If CommunityParticipationInProg Then drNewData("CommunityParticipationInProg") -= 1
                                CommunityParticipationInProg = True
                            End If
                            If InProgressDuringReportTimeframediv AndAlso Not CommunityParticipationInProg Then
                                drNewData("CommunityParticipationInProg") += 1
                                CommunityParticipationInProg = True
                            End If
                        ' Catches every AchievementID not matched above, so records with unlisted
                        ' IDs are still counted rather than skipped.
                        Case Else
                            If SetGoalDuringReportingTimeframediv AndAlso Not OtherSet Then
                                drNewData("OtherSet") += 1
                                OtherSet = True
                            End If
                            If MetInReportingTimeframe AndAlso Not OtherMet Then
                                drNewData("OtherMet") += 1
                                OtherMet = True
                                If OtherInProg Then drNewData("OtherInProg") -= 1
                                OtherInProg = True
                            End If
                            If InProgressDuringReportTimeframediv AndAlso Not OtherInProg Then
                                drNewData("OtherInProg") += 1
                                OtherInProg = True
                            End If
                    End Select
                Next 'achievement
                ' The collection is rebuilt for the next consumer, so only the reference is
                ' dropped here.
                Achievements = Nothing
                RaiseEventStatusBarIncreaseProgress()
            Next 'c
            ' The row is added once, after all consumers are processed, giving a single row of
            ' totals; with an empty Me.People it holds only the column defaults.
            Me.ReportDataSet.Tables("ConsumerAchievements").Rows.Add(drNewData)
            bReturn = True
        Catch ex As System.Exception
            Throw ex
        End Try

        Return bReturn
    End Function

#End Region
End Class
