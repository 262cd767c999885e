' Compiles MI report figures for the period from m_dThisStartDate up to, but not including,
' m_dThisStopDate. DoReport runs the collection steps in a fixed order, and each step builds one
' new row and adds it to its own table of m_dsMIDataSet. Most figures come from scalar SQL counts
' and sums sent through m_oApp.DataClient, whose FormatDate turns the period bounds into the date
' literals spliced into each query. Many column names are built from the member names of Constants
' enums, so those enums and the table columns must stay in step. ExcelDump then writes every table
' of the data set to one worksheet and saves it, after which the user may choose to transmit the
' results.
Imports GARVADOR.Core
Imports fenvibex.DataTools
Imports System.Data.SqlClient

Partial Public Class cMIDataCompilation
    Inherits cReportBase


    ''' <summary>
    ''' Builds the one ConsumerServices row. For each consumer service code it stores the number of
    ''' distinct people with ContactID 0, 1, 7 or 10 who had Consumer History for that code in the
    ''' period (the _Ind columns) and the sum of their hours (the _Hours columns). It does this
    ''' first across all priority areas under Sum_&lt;service&gt;_..., then per priority area under
    ''' &lt;area&gt;_&lt;service&gt;_.... Any exception is rethrown, so a returned value is always
    ''' True.
    ''' </summary>
    Private Function CalculateIndividualServices() As Boolean
        Dim bSuccess As Boolean = False
        Try

            Dim j, i As Integer
            Dim strSQL As String
            Dim oTemp As Object
            Dim dRow As DataRow

            ' GetNames and GetValues list an enum's members in the same order, so index j in a
            ' names array and its values array refer to the same member; every column name below
            ' depends on that pairing.
            Dim aPrioritySANames() As String = [Enum].GetNames(GetType(Constants.MIPriorityServiceAreas))
            Dim aPrioritySAValues() As Integer = [Enum].GetValues(GetType(Constants.MIPriorityServiceAreas))
            Dim aServicesNames() As String = [Enum].GetNames(GetType(Constants.MIConsumerServiceCodes))
            Dim aServicesValues() As Integer = [Enum].GetValues(GetType(Constants.MIConsumerServiceCodes))

            RaiseEventStatusBarText("Calculating Individual Priority Services")
            ' This first pass advances the progress bar by one step per service code.
            RaiseEventStatusBarInitProgress(aServicesValues.Length)

            ' A single row takes every column of this step and is added to the table only after
            ' both loops finish, so a failure part way through leaves ConsumerServices without a
            ' row.
            dRow = m_dsMIDataSet.Tables("ConsumerServices").NewRow
            For j = 0 To aServicesNames.Length - 1
                strSQL = ""
                ' The Other code also takes Services rows whose StateServiceCode is Null, so
                ' uncoded services are still counted under Sum_Other_Ind and Sum_Other_Hours.
                If aServicesValues(j) = Constants.MIConsumerServiceCodes.Other Then
                    ' The inner SELECT DISTINCT keeps one entry per person, so someone seen five
                    ' times for the same service in the period counts once; dates run from the
                    ' start date inclusive to the stop date exclusive.
                    strSQL = "SELECT COUNT(PersonID) FROM (SELECT Distinct [Consumer History].PersonID From (People INNER JOIN [Consumer History] ON People.PersonID = [Consumer History].PersonID) INNER JOIN Services ON [Consumer History].ServiceID = Services.ServiceID WHERE People.ContactID IN (0,1,7,10) And (Services.StateServiceCode = " & aServicesValues(j) & " Or Services.StateServiceCode is Null) AND [Consumer History].Date>=" & m_oApp.DataClient.FormatDate(m_dThisStartDate) & " AND [Consumer History].Date<" & m_oApp.DataClient.FormatDate(m_dThisStopDate) & ")"

                    oTemp = m_oApp.DataClient.ExecuteScalar(strSQL)
                    If IsNumeric(oTemp) Then dRow("Sum_" & aServicesNames(j) & "_Ind") = CInt(oTemp)

                    ' The hours query uses the same filters as the count but without DISTINCT, so
                    ' the hours of every matching history entry are summed.
                    strSQL = "SELECT Sum([Consumer History].Hours) FROM (People INNER JOIN [Consumer History] ON People.PersonID = [Consumer History].PersonID) INNER JOIN Services ON [Consumer History].ServiceID = Services.ServiceID WHERE People.ContactID IN (0,1,7,10) AND (Services.StateServiceCode =" & aServicesValues(j) & " OR Services.StateServiceCode is Null) AND [Consumer History].Date>=" & m_oApp.DataClient.FormatDate(m_dThisStartDate) & " AND [Consumer History].Date<" & m_oApp.DataClient.FormatDate(m_dThisStopDate)
                Else
                    strSQL = "SELECT COUNT(PersonID) FROM (SELECT Distinct [Consumer History].PersonID From (People INNER JOIN [Consumer History] ON People.PersonID = [Consumer History].PersonID) INNER JOIN Services ON [Consumer History].ServiceID = Services.ServiceID WHERE People.ContactID IN (0,1,7,10) And Services.StateServiceCode = " & aServicesValues(j) & " AND [Consumer History].Date>=" & m_oApp.DataClient.FormatDate(m_dThisStartDate) & " AND [Consumer History].Date<" & m_oApp.DataClient.FormatDate(m_dThisStopDate) & ")"

                    oTemp = m_oApp.DataClient.ExecuteScalar(strSQL)
                    If IsNumeric(oTemp) Then dRow("Sum_" & aServicesNames(j) & "_Ind") = CInt(oTemp)

                    strSQL = "SELECT Sum([Consumer History].Hours) FROM (People INNER JOIN [Consumer History] ON People.PersonID = [Consumer History].PersonID) INNER JOIN Services ON [Consumer History].ServiceID = Services.ServiceID WHERE People.ContactID IN (0,1,7,10) AND Services.StateServiceCode =" & aServicesValues(j) & " AND [Consumer History].Date>=" & m_oApp.DataClient.FormatDate(m_dThisStartDate) & " AND [Consumer History].Date<" & m_oApp.DataClient.FormatDate(m_dThisStopDate)
                End If

                ' SUM over no matching rows yields Null, which fails IsNumeric, so the _Hours
                ' column keeps the value the new row started with.
                oTemp = m_oApp.DataClient.ExecuteScalar(strSQL)
                If IsNumeric(oTemp) Then dRow("Sum_" & aServicesNames(j) & "_Hours") = CDec(oTemp)
                ' ILSkills also takes in requests from People-Services-Referrals Junction,
                ' filtered by RequestDate within the period and with no ContactID filter. The
                ' results are added onto the Consumer History figures already stored: for example,
                ' 12 people from history plus 3 from requests gives Sum_ILSkills_Ind = 15.
                If aServicesValues(j) = Constants.MIConsumerServiceCodes.ILSkills Then 'engaged support
                    strSQL = "SELECT Count(PersonID) From ( Select Distinct [People-Services-Referrals Junction].PersonID FROM [People-Services-Referrals Junction] INNER JOIN Services ON [People-Services-Referrals Junction].ServiceID = Services.ServiceID WHERE ((([People-Services-Referrals Junction].RequestDate)>= " & m_oApp.DataClient.FormatDate(m_dThisStartDate) & " And ([People-Services-Referrals Junction].RequestDate)< " & m_oApp.DataClient.FormatDate(m_dThisStopDate) & ") AND ((Services.StateServiceCode)= " & Constants.MIConsumerServiceCodes.ILSkills & ")))"
                    oTemp = m_oApp.DataClient.ExecuteScalar(strSQL)
                    ' += reads the value stored by the history queries above, so these referral
                    ' queries must stay after them.
                    If IsNumeric(oTemp) Then dRow("Sum_" & aServicesNames(j) & "_Ind") += CInt(oTemp)

                    strSQL = "SELECT Sum([People-Services-Referrals Junction].Hours) AS SumOfHours FROM [People-Services-Referrals Junction] INNER JOIN Services ON [People-Services-Referrals Junction].ServiceID = Services.ServiceID WHERE ((([People-Services-Referrals Junction].RequestDate)>= " & m_oApp.DataClient.FormatDate(m_dThisStartDate) & " And ([People-Services-Referrals Junction].RequestDate)< " & m_oApp.DataClient.FormatDate(m_dThisStopDate) & ") AND ((Services.StateServiceCode)= " & Constants.MIConsumerServiceCodes.ILSkills & "))"
                    oTemp = m_oApp.DataClient.ExecuteScalar(strSQL)
                    If IsNumeric(oTemp) Then dRow("Sum_" & aServicesNames(j) & "_Hours") += CDec(oTemp)
                End If 'engaged support
                RaiseEventStatusBarIncreaseProgress()
            Next

            For i = 0 To aPrioritySANames.Length - 1
                RaiseEventStatusBarText("Calculating Individual Services for " & aPrioritySANames(i))
                ' Progress restarts for each priority area and counts one step per service code
                ' within it.
                RaiseEventStatusBarInitProgress(aServicesValues.Length)

                For j = 0 To aServicesNames.Length - 1
                    ' Priority area Other matches history entries whose ContactTypeID is 11 or
                    ' more, or is null. Every other area matches entries whose ContactTypeID
                    ' equals the area's enum value, so MIPriorityServiceAreas values double as
                    ' ContactTypeID values.
                    If aPrioritySAValues(i) = Constants.MIPriorityServiceAreas.Other Then 'Business as usual
                        If aServicesValues(j) = Constants.MIConsumerServiceCodes.Other Then
                            strSQL = "SELECT COUNT(PersonID) FROM (SELECT Distinct [Consumer History].PersonID From (People INNER JOIN [Consumer History] ON People.PersonID = [Consumer History].PersonID) INNER JOIN Services ON [Consumer History].ServiceID = Services.ServiceID WHERE People.ContactID IN (0,1,7,10) AND ([Consumer History].ContactTypeID >=11 Or [Consumer History].ContactTypeID is null)  And (Services.StateServiceCode = " & aServicesValues(j) & " Or Services.StateServiceCode is null) AND [Consumer History].Date>=" & m_oApp.DataClient.FormatDate(m_dThisStartDate) & " AND [Consumer History].Date<" & m_oApp.DataClient.FormatDate(m_dThisStopDate) & ")"
                        Else
                            strSQL = "SELECT COUNT(PersonID) FROM (SELECT Distinct [Consumer History].PersonID From (People INNER JOIN [Consumer History] ON People.PersonID = [Consumer History].PersonID) INNER JOIN Services ON [Consumer History].ServiceID = Services.ServiceID WHERE People.ContactID IN (0,1,7,10) AND ([Consumer History].ContactTypeID >=11 Or [Consumer History].ContactTypeID is null)  And Services.StateServiceCode = " & aServicesValues(j) & " AND [Consumer History].Date>=" & m_oApp.DataClient.FormatDate(m_dThisStartDate) & " AND [Consumer History].Date<" & m_oApp.DataClient.FormatDate(m_dThisStopDate) & ")"
                        End If
                    Else
                        If aServicesValues(j) = Constants.MIConsumerServiceCodes.Other Then
                            strSQL = "SELECT COUNT(PersonID) FROM (SELECT Distinct [Consumer History].PersonID From (People INNER JOIN [Consumer History] ON People.PersonID = [Consumer History].PersonID) INNER JOIN Services ON [Consumer History].ServiceID = Services.ServiceID WHERE People.ContactID IN (0,1,7,10) AND [Consumer History].ContactTypeID=" & aPrioritySAValues(i) & " And (Services.StateServiceCode = " & aServicesValues(j) & " Or Services.StateServiceCode is Null) AND [Consumer History].Date>=" & m_oApp.DataClient.FormatDate(m_dThisStartDate) & " AND [Consumer History].Date<" & m_oApp.DataClient.FormatDate(m_dThisStopDate) & ")"
                        Else
                            strSQL = "SELECT COUNT(PersonID) FROM (SELECT Distinct [Consumer History].PersonID From (People INNER JOIN [Consumer History] ON People.PersonID = [Consumer History].PersonID) INNER JOIN Services ON [Consumer History].ServiceID = Services.ServiceID WHERE People.ContactID IN (0,1,7,10) AND [Consumer History].ContactTypeID=" & aPrioritySAValues(i) & " And Services.StateServiceCode = " & aServicesValues(j) & " AND [Consumer History].Date>=" & m_oApp.DataClient.FormatDate(m_dThisStartDate) & " AND [Consumer History].Date<" & m_oApp.DataClient.FormatDate(m_dThisStopDate) & ")"
                        End If
                    End If
                    oTemp = m_oApp.DataClient.ExecuteScalar(strSQL)
                    ' Columns here are named <area>_<service>_Ind; for example, area Other with
                    ' service ILSkills writes Other_ILSkills_Ind.
                    If IsNumeric(oTemp) Then dRow(aPrioritySANames(i) & "_" & aServicesNames(j) & "_Ind") = CInt(oTemp)

                    ' The hours query repeats the area and service filters of the count above, so
                    ' each area's _Ind and _Hours describe the same history entries.
                    If aPrioritySAValues(i) = Constants.MIPriorityServiceAreas.Other Then
                        If aServicesValues(j) = Constants.MIConsumerServiceCodes.Other Then
                            strSQL = "SELECT Sum([Consumer History].Hours) FROM (People INNER JOIN [Consumer History] ON People.PersonID = [Consumer History].PersonID) INNER JOIN Services ON [Consumer History].ServiceID = Services.ServiceID WHERE People.ContactID IN (0,1,7,10) AND ([Consumer History].ContactTypeID >=11 or [Consumer History].ContactTypeID is null) AND (Services.StateServiceCode =" & aServicesValues(j) & " OR Services.StateServiceCode is null) AND [Consumer History].Date>=" & m_oApp.DataClient.FormatDate(m_dThisStartDate) & " AND [Consumer History].Date<" & m_oApp.DataClient.FormatDate(m_dThisStopDate)
                        Else
                            strSQL = "SELECT Sum([Consumer History].Hours) FROM (People INNER JOIN [Consumer History] ON People.PersonID = [Consumer History].PersonID) INNER JOIN Services ON [Consumer History].ServiceID = Services.ServiceID WHERE People.ContactID IN (0,1,7,10) AND ([Consumer History].ContactTypeID >=11 or [Consumer History].ContactTypeID is null) AND Services.StateServiceCode =" & aServicesValues(j) & " AND [Consumer History].Date>=" & m_oApp.DataClient.FormatDate(m_dThisStartDate) & " AND [Consumer History].Date<" & m_oApp.DataClient.FormatDate(m_dThisStopDate)
                        End If
                    Else
                        If aServicesValues(j) = Constants.MIConsumerServiceCodes.Other Then
                            strSQL = "SELECT Sum([Consumer History].Hours) FROM (People INNER JOIN [Consumer History] ON People.PersonID = [Consumer History].PersonID) INNER JOIN Services ON [Consumer History].ServiceID = Services.ServiceID WHERE People.ContactID IN (0,1,7,10) AND [Consumer History].ContactTypeID=" & aPrioritySAValues(i) & " AND (Services.StateServiceCode =" & aServicesValues(j) & " OR Services.StateServiceCode is Null) AND [Consumer History].Date>=" & m_oApp.DataClient.FormatDate(m_dThisStartDate) & " AND [Consumer History].Date<" & m_oApp.DataClient.FormatDate(m_dThisStopDate)
                        Else
                            strSQL = "SELECT Sum([Consumer History].Hours) FROM (People INNER JOIN [Consumer History] ON People.PersonID = [Consumer History].PersonID) INNER JOIN Services ON [Consumer History].ServiceID = Services.ServiceID WHERE People.ContactID IN (0,1,7,10) AND [Consumer History].ContactTypeID=" & aPrioritySAValues(i) & " AND Services.StateServiceCode =" & aServicesValues(j) & " AND [Consumer History].Date>=" & m_oApp.DataClient.FormatDate(m_dThisStartDate) & " AND [Consumer History].Date<" & m_oApp.DataClient.FormatDate(m_dThisStopDate)
                        End If
                    End If
                    oTemp = m_oApp.DataClient.ExecuteScalar(strSQL)
                    If IsNumeric(oTemp) Then dRow(aPrioritySANames(i) & "_" & aServicesNames(j) & "_Hours") = CDec(oTemp)
                    ' Referral requests are matched to the area by Services.DOLServiceCode, not by
                    ' ContactTypeID as history entries are. Area Other is matched on its enum
                    ' value alone, without the null or >= 11 widening used above.
                    If aServicesValues(j) = Constants.MIConsumerServiceCodes.ILSkills Then
                        strSQL = "SELECT Count(PersonID) From ( Select Distinct [People-Services-Referrals Junction].PersonID FROM [People-Services-Referrals Junction] INNER JOIN Services ON [People-Services-Referrals Junction].ServiceID = Services.ServiceID WHERE ((([People-Services-Referrals Junction].RequestDate)>= " & m_oApp.DataClient.FormatDate(m_dThisStartDate) & " And ([People-Services-Referrals Junction].RequestDate)< " & m_oApp.DataClient.FormatDate(m_dThisStopDate) & ") AND ((Services.DOLServiceCode)=" & aPrioritySAValues(i) & ") AND ((Services.StateServiceCode)= " & Constants.MIConsumerServiceCodes.ILSkills & ")))"
                        oTemp = m_oApp.DataClient.ExecuteScalar(strSQL)
                        If IsNumeric(oTemp) Then dRow(aPrioritySANames(i) & "_" & aServicesNames(j) & "_Ind") += CInt(oTemp)

                        strSQL = "SELECT Sum([People-Services-Referrals Junction].Hours) AS SumOfHours FROM [People-Services-Referrals Junction] INNER JOIN Services ON [People-Services-Referrals Junction].ServiceID = Services.ServiceID WHERE ((([People-Services-Referrals Junction].RequestDate)>= " & m_oApp.DataClient.FormatDate(m_dThisStartDate) & " And ([People-Services-Referrals Junction].RequestDate)< " & m_oApp.DataClient.FormatDate(m_dThisStopDate) & ") AND ((Services.DOLServiceCode)=" & aPrioritySAValues(i) & ") AND ((Services.StateServiceCode)= " & Constants.MIConsumerServiceCodes.ILSkills & "))"
                        oTemp = m_oApp.DataClient.ExecuteScalar(strSQL)
                        If IsNumeric(oTemp) Then dRow(aPrioritySANames(i) & "_" & aServicesNames(j) & "_Hours") += CDec(oTemp)
                    End If
                    RaiseEventStatusBarIncreaseProgress()
                Next
            Next
            m_dsMIDataSet.Tables("ConsumerServices").Rows.Add(dRow)
            bSuccess = True
        Catch eThrown As Exception
            Throw eThrown
        End Try
        Return bSuccess
    End Function
    ''' <summary>
    ''' Builds the one CommunityActivities row from the Work Log. For each priority area and each
    ''' community activity, it sums the hours logged in the period whose WorkLogID equals the area's
    ''' value and whose ATOutreachID equals the activity's value, storing the result in
    ''' &lt;area&gt;_&lt;activity&gt;. It then counts the distinct organizations logged under that
    ''' area into &lt;area&gt;_Entities. Exceptions are rethrown to the caller, and the row is added
    ''' only when every query has run.
    ''' </summary>
    Private Function CalculateCommunityActivities() As Boolean
        Try
            Dim j, i As Integer
            Dim strSQL As String
            Dim oTemp As Object
            Dim dRow As DataRow
            Dim aPrioritySANames() As String = [Enum].GetNames(GetType(Constants.MIPriorityServiceAreas))
            Dim aPrioritySAValues() As Integer = [Enum].GetValues(GetType(Constants.MIPriorityServiceAreas))

            Dim aActivitiesNames() As String = [Enum].GetNames(GetType(Constants.MICommunityActivities))
            Dim aActivitiesValues() As Integer = [Enum].GetValues(GetType(Constants.MICommunityActivities))

            RaiseEventStatusBarText("Calculating Community Activities")
            ' The bar is first sized by area count, but each area re-initialises it by activity
            ' count, so it tracks the activities within the current area.
            RaiseEventStatusBarInitProgress(aPrioritySAValues.Length)

            dRow = m_dsMIDataSet.Tables("CommunityActivities").NewRow
            For i = 0 To aPrioritySANames.Length - 1
                RaiseEventStatusBarText("Calculating Community Activities for " & aPrioritySANames(i))
                RaiseEventStatusBarInitProgress(aActivitiesValues.Length)
                For j = 0 To aActivitiesNames.Length - 1
                    strSQL = "SELECT Sum([Work Log].Hours)FROM [Work Log] where [Work Log].Date >= " & m_oApp.DataClient.FormatDate(m_dThisStartDate) & " And [Work Log].Date < " & m_oApp.DataClient.FormatDate(m_dThisStopDate) & " AND [Work Log].WorkLogID = " & aPrioritySAValues(i) & " AND [Work Log].ATOutreachID =" & aActivitiesValues(j)
                    oTemp = m_oApp.DataClient.ExecuteScalar(strSQL)
                    ' An area and activity pair with no log entries sums to Null, so its column is
                    ' left as the new row created it.
                    If IsNumeric(oTemp) Then dRow(aPrioritySANames(i) & "_" & aActivitiesNames(j)) = CDec(oTemp)
                    RaiseEventStatusBarIncreaseProgress()
                Next
                ' Counted per area only, after the activity loop: an organization with three
                ' entries under one area gives <area>_Entities = 1, and since COUNT of a column
                ' skips nulls, entries with no OrganizationID are not counted.
                strSQL = "SELECT Count([Work Log].OrganizationID) from (Select Distinct [Work Log].OrganizationID FROM [Work Log] where [Work Log].Date >= " & m_oApp.DataClient.FormatDate(m_dThisStartDate) & " And [Work Log].Date < " & m_oApp.DataClient.FormatDate(m_dThisStopDate) & " AND [Work Log].WorkLogID = " & aPrioritySAValues(i) & ")"
                oTemp = m_oApp.DataClient.ExecuteScalar(strSQL)
                If IsNumeric(oTemp) Then dRow(aPrioritySANames(i) & "_Entities") = CDec(oTemp)
            Next i

            m_dsMIDataSet.Tables("CommunityActivities").Rows.Add(dRow)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Counts the community goals met in the period into the one CommunityOutcomes row. Goal
    ''' history is loaded by CollectByPeriod for the start and stop dates. Each entry with a
    ''' positive GoalID and a finish date other than Date.MinValue adds one to the column chosen by
    ''' its GoalID.
    ''' </summary>
    Public Function CollectCommunityOutcomes() As Boolean
        Dim dRow As DataRow
        Dim colGoalHistory As New cColCommunityGoalHistory(m_oApp.DataClient, False)
        Dim objGoalHistory As cCommunityGoalHistory
        dRow = m_dsMIDataSet.Tables("CommunityOutcomes").NewRow
        RaiseEventStatusBarText("Gathering Community Outcomes")

        ' Progress is set to zero steps while the collection loads, then sized to the number of
        ' entries loaded.
        RaiseEventStatusBarInitProgress(0)
        colGoalHistory.CollectByPeriod(m_dThisStartDate, m_dThisStopDate, 0)
        RaiseEventStatusBarInitProgress(colGoalHistory.Count)
        For Each objGoalHistory In colGoalHistory
            If IsNumeric(objGoalHistory.GoalID) Then
                If objGoalHistory.GoalID > 0 Then
                    ' A finish date of Date.MinValue marks a goal not yet met, so open goals are
                    ' skipped, as are GoalIDs of zero or below.
                    If objGoalHistory.GoalFinishDate <> Date.MinValue Then  'met!
                        ' GoalIDs 1 to 16, 18 and 19 each have their own column, while 17 and any
                        ' ID above 19 go to Other_Total. For example, a met goal with GoalID 6
                        ' adds one to Employment_EmployersEducated.
                        Select Case objGoalHistory.GoalID
                            Case 1
                                ' Each += 1 starts from the value the new row was given for that
                                ' column, so these counters rely on the table's column defaults.
                                dRow("Accessibility_ModifiedPlan") += 1
                            Case 2
                                dRow("Accessibility_ModifiedProgram") += 1
                            Case 3
                                dRow("Accessibility_Other") += 1
                            Case 4
                                dRow("AT_Total") += 1
                            Case 5
                                dRow("Education_Total") += 1
                            Case 6
                                dRow("Employment_EmployersEducated") += 1
                            Case 7
                                dRow("Employment_EmployersProviding") += 1
                            Case 8
                                dRow("Employment_Other") += 1
                            Case 9
                                dRow("HealthCare_Total") += 1
                            Case 10
                                dRow("Housing_Increased") += 1
                            Case 11
                                dRow("Housing_Other") += 1
                            Case 12
                                dRow("OngoingSupport_Total") += 1
                            Case 13
                                dRow("Transportation_ServiceExpandedGeo") += 1
                            Case 14
                                dRow("Transportation_ServiceHoursExpanded") += 1
                            Case 15
                                dRow("Transportation_ServiceIncreasedAccess") += 1
                            Case 16
                                dRow("Transportation_Other") += 1
                            Case 18
                                dRow("Recreation_Total") += 1
                            Case 19
                                dRow("Relocation_Total") += 1
                            Case Else
                                dRow("Other_Total") += 1
                        End Select
                    End If
                End If
            End If
            ' Progress advances for every entry, whether counted or not.
            RaiseEventStatusBarIncreaseProgress()
        Next
        m_dsMIDataSet.Tables("CommunityOutcomes").Rows.Add(dRow)
    End Function

    ''' <summary>
    ''' Fills m_oPeople with the people of contact types 0, 1, 7 and 10 (the ContactIDs every query
    ''' of this report counts) who were active during the period, and counts them into the one
    ''' Demographics row: consumers (types 0, 1 and 7) as PartConsumers_IndividualServices, I&amp;R
    ''' contacts as PartConsumers_OtherConsumers, then gender, age at the stop date, primary DOL
    ''' disability, race and Hispanic origin, as the 704 report counts them.
    ''' </summary>
    Private Sub CollectDemographicData()
        RaiseEventStatusBarText("Collecting Demographic Data")
        Dim oAll As New cColPerson(m_oApp.DataClient, m_oApp.IsReplica)
        ' Every person of the four contact types up to the stop date is loaded; the period filter
        ' is applied per person in the loop through ActiveDuringPeriod.
        oAll.CollectByContactTypes(New Constants.ContactTypes() {Constants.ContactTypes.ATConsumer, Constants.ContactTypes.Consumer, Constants.ContactTypes.Inactive, Constants.ContactTypes.IandR}, "", 0, m_dThisStopDate)
        RaiseEventStatusBarInitProgress(oAll.Count)

        Dim dr As DataRow = m_dsMIDataSet.Tables("Demographics").NewRow()
        ' SiteID comes from the first row of the SiteID table; if that value is missing or not
        ' numeric, the column stays as created.
        Dim siteID As Object = m_oApp.DataClient.ExecuteScalar("SELECT Top 1 SiteID FROM SiteID")
        If IsNumeric(siteID) Then dr("SiteID") = CInt(siteID)

        For Each oPerson As cPerson In oAll
            ' People not active in the period are neither counted nor added to m_oPeople, but they
            ' still advance the progress bar.
            If oPerson.ActiveDuringPeriod(m_dThisStartDate, m_dThisStopDate, False) Then
                m_oPeople.Add(oPerson)
                If oPerson.ContactID = Constants.ContactTypes.IandR Then
                    dr("PartConsumers_OtherConsumers") += 1
                Else
                    dr("PartConsumers_IndividualServices") += 1
                End If

                ' Each active person adds exactly one to each group (gender, age, disability,
                ' race, Hispanic origin), because every branch has an Else. Each group therefore
                ' totals the same as PartConsumers_IndividualServices plus
                ' PartConsumers_OtherConsumers.
                Select Case oPerson.Gender
                    Case Constants.Gender.Female
                        dr("Gender_Female") += 1
                    Case Constants.Gender.Male
                        dr("Gender_Male") += 1
                    Case Else
                        dr("Gender_Unknown") += 1
                End Select

                ' -1 marks an unknown age: it remains when DOB is unset, and any negative result
                ' also lands in Age_NotReported. The bounds work out as 4 to Age_Under5, 19 to
                ' Age_5to19, 24 to Age_20to24, 59 to Age_25to59 and 60 to Age_60andUp.
                Dim iAge As Integer = -1
                If oPerson.DOB <> Nothing Then iAge = ReportingFunctions.PersonsAgebyReportDate(m_oApp.DataClient, oPerson.DOB, m_dThisStopDate)
                If iAge < 0 Then
                    dr("Age_NotReported") += 1
                ElseIf iAge < 5 Then
                    dr("Age_Under5") += 1
                ElseIf iAge < 20 Then
                    dr("Age_5to19") += 1
                ElseIf iAge < 25 Then
                    dr("Age_20to24") += 1
                ElseIf iAge < 60 Then
                    dr("Age_25to59") += 1
                Else
                    dr("Age_60andUp") += 1
                End If

                ' A disability is unknown when DisabilityID is DBNull or Integer.MinValue.
                ' Otherwise the primary disability's DOL code picks the column, and any code other
                ' than the six listed goes to Disability_Other.
                If IsDBNull(oPerson.DisabilityID) OrElse oPerson.DisabilityID = Integer.MinValue Then
                    dr("Disability_Unknown") += 1
                Else
                    Select Case oPerson.PrimaryDisabilityDOLCode()
                        Case Constants.DOLDisabilityCodes.Cognitive
                            dr("Disability_Cognitive") += 1
                        Case Constants.DOLDisabilityCodes.Mental
                            dr("Disability_Mental") += 1
                        Case Constants.DOLDisabilityCodes.Physical
                            dr("Disability_Physical") += 1
                        Case Constants.DOLDisabilityCodes.Hearing
                            dr("Disability_Hearing") += 1
                        Case Constants.DOLDisabilityCodes.Vision
                            dr("Disability_Vision") += 1
                        Case Constants.DOLDisabilityCodes.Multiple
                            dr("Disability_Multiple") += 1
                        Case Else
                            dr("Disability_Other") += 1
                    End Select
                End If

                ' Race and Hispanic origin are counted independently, so a Hispanic person also
                ' adds one to a race column, with Ethnicity_Unknown taking any race code not
                ' listed.
                Select Case oPerson.EthnicID
                    Case Constants.EthnicCodes.Black
                        dr("Ethnicity_AfricanAmerican") += 1
                    Case Constants.EthnicCodes.IndianOrAlaskan
                        dr("Ethnicity_AmerIndian") += 1
                    Case Constants.EthnicCodes.Asian
                        dr("Ethnicity_Asian") += 1
                    Case Constants.EthnicCodes.HawaiiOrPacific
                        dr("Ethnicity_Pacific") += 1
                    Case Constants.EthnicCodes.White
                        dr("Ethnicity_White") += 1
                    Case Else
                        dr("Ethnicity_Unknown") += 1
                End Select
                If oPerson.Hispanic Then
                    dr("Ethnicity_Hispanic") += 1
                Else
                    dr("Ethnicity_NonHispanic") += 1
                End If
            End If
            RaiseEventStatusBarIncreaseProgress()
        Next
        m_dsMIDataSet.Tables("Demographics").Rows.Add(dr)
    End Sub

    ''' <summary>
    ''' Writes each table of the data set to one worksheet, as a list of column names and their
    ''' values under the table's name. xlApp is the Excel to write into, or Nothing for a new one;
    ''' the workbook is saved as outputFileName, or Nothing for "MI Data Compilation.xlsx" in the
    ''' temp folder, and Excel is shown unless hidden is True.
    ''' </summary>
    Private Sub ExcelDump(ByVal outputFileName As String, ByVal hidden As Boolean, ByVal xlApp As Object, ByVal xlBook As Object)
        RaiseEventStatusBarText("Creating Report")
        ' Excel is driven through late binding on Object, so members of xlApp, xlBook and sheet
        ' are resolved only at run time.
        If xlApp Is Nothing Then xlApp = CreateObject("Excel.Application")
        ' The instance is kept in ExcelApp whether it was passed in or created here.
        ExcelApp = xlApp
        If xlBook Is Nothing Then xlBook = xlApp.Workbooks.Add()
        ' Values go to Excel's active sheet; when the workbook is created here, Workbooks.Add
        ' makes it the active one.
        Dim sheet As Object = xlApp.ActiveSheet
        ' The stop date is exclusive, so the title shows the day before it: a stop date on the
        ' first of a month displays the last day of the previous month, in the current culture's
        ' short date format.
        sheet.Cells(1, 1) = "MI Data Compilation " & m_dThisStartDate.ToShortDateString() & " - " & m_dThisStopDate.AddDays(-1).ToShortDateString()
        ' Row 2 stays blank. Each table then takes a bold name row, one row per column and a blank
        ' separator row, so a table of 40 columns uses 42 rows.
        Dim iRow As Integer = 3
        For Each dt As DataTable In m_dsMIDataSet.Tables
            sheet.Cells(iRow, 1) = dt.TableName
            sheet.Rows(iRow).Font.Bold = True
            iRow += 1
            For Each dc As DataColumn In dt.Columns
                sheet.Cells(iRow, 1) = dc.ColumnName
                ' Each data row of a table fills the next worksheet column, starting at column B;
                ' since every step adds a single row, the values land in column B.
                For i As Integer = 0 To dt.Rows.Count - 1
                    sheet.Cells(iRow, i + 2) = dt.Rows(i)(dc)
                Next
                iRow += 1
            Next
            iRow += 1
        Next
        If outputFileName Is Nothing Then outputFileName = IO.Path.Combine(IO.Path.GetTempPath(), "MI Data Compilation.xlsx")
        ' An existing file is removed first so that SaveAs does not stop to ask about overwriting
        ' it.
        If IO.File.Exists(outputFileName) Then IO.File.Delete(outputFileName)
        xlBook.SaveAs(outputFileName)
        ' The saved path is recorded in m_sReportFileName.
        m_sReportFileName = outputFileName
        If Not hidden Then xlApp.Visible = True
    End Sub

    ''' <summary>
    ''' Runs the six steps in order and announces each through RaiseEventReportStatusMessage. The
    ''' steps' return values are not checked, and an exception from any step ends the report before
    ''' the workbook is written. ExcelDump uses a new Excel instance and the default temp path, and
    ''' shows Excel. Only after that is the user asked, through a modal Yes/No box, whether to call
    ''' TransmitData.
    ''' </summary>
    Protected Overrides Sub DoReport()
        RaiseEventReportStatusMessage("MI Data Compilation Report Started")
        RaiseEventReportStatusMessage("Step 1 of 6:  Collecting Demographic Data")
        CollectDemographicData()
        RaiseEventReportStatusMessage("Step 2 of 6:  Collecting Community Activities")
        CalculateCommunityActivities()

        RaiseEventReportStatusMessage("Step 3 of 6:  Collecting Community Outcomes")
        CollectCommunityOutcomes()
        RaiseEventReportStatusMessage("Step 4 of 6:  Collecting Consumer Priority Service Areas")
        CalculateIndividualServices()
        RaiseEventReportStatusMessage("Step 5 of 6:  Collecting Consumer Outcomes")
        CalculateConsumerOutcomes()
        RaiseEventReportStatusMessage("Step 6 of 6:  Generating Report")

        ExcelDump(Nothing, False, Nothing, Nothing)

        RaiseEventReportStatusMessage("MI Data Compilation Report Finished")
        ' Transmission happens only on Yes; on No, the saved workbook is the report's only output.
        If MsgBox("Do you want to transmit these results to DNM?", MsgBoxStyle.YesNo, "Data Transmission") = MsgBoxResult.Yes Then

            RaiseEventReportStatusMessage("Transmitting Data....")
            TransmitData()

        End If
    End Sub

End Class
