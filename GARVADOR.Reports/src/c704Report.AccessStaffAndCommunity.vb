' Fills the "ImprovedAccess", "BoardAndStaff" and "CommunityActivities" tables of ReportDataSet
' and runs the full 704 report sequence. CalculateImprovedAccess builds two base person queries,
' one over goal history and one over the services/referrals junction, then clones them for each
' access code to count people in three tiers. Later tiers exclude people already counted in
' earlier ones. CalculateStaffData copies site-profile answers into one row, and
' CalculateCommunityActivities adds one row per community goal that overlaps the period. All of
' them read the shared m_iGrantID, m_sCountyIDs, StartDate, StopDate and m_oApp.DataClient, and
' DoReport calls them in a fixed order ending with WordDump.
Imports GARVADOR.Core
Imports GARVADOR.Core.Constants
Imports fenvibex.DataTools

Partial Public Class c704Report
    Inherits cReportBase

#Region "Declarations"

#End Region

#Region "Public Functions"

    ''' <summary>
    ''' Adds a single row to "ImprovedAccess" holding three counts for each access code. Any
    ''' exception is rethrown, so a failure reaches the caller as an exception rather than as a
    ''' False return.
    ''' </summary>
    Public Function CalculateImprovedAccess() As Boolean
        ' Declarations
        Dim bRet As Boolean = False         ' Function return value
        ' Each base query selects distinct PersonID only, which lets its SQL be nested later as a
        ' "PersonID not in (...)" subquery and counted with "SELECT COUNT(PersonID) FROM (...)".
        Dim oGoals As CBuildSQL             ' Used to build SQL query on goal table
        Dim oServices As CBuildSQL          ' Used to build SQL query on services table
        ' Keeps people whose intake for the grant overlaps the period: the intake is either open
        ' and started before StopDate, or it ended on or after StartDate and started before
        ' StopDate. An intake that ended the day before StartDate fails both branches, while one
        ' that ended on StartDate passes the second.
        Dim sSqlCriteria As String          ' "Or statement for Grant and/or County ID
        Dim row As DataRow                  ' New DataRow
        Dim iReq As Integer                 ' Number of Achieving the Outcomes
        Dim iPart As Integer                ' Number of Participating with Progress Towards the Outcomes
        Dim iNoProg As Integer              ' Number of Participating without Progress Towards the Outcomes
        Dim aTemp As Object                 ' Used as a temp Object for query
        Dim oTemp, oServTemp As CBuildSQL         ' Used to build SQL query
        Dim oPartGoals, oPartServices As CBuildSQL    ' Copies of the participating queries

        ' Any exception is passed to the caller, and the ImprovedAccess row is not added.
        Try

            ' Initialize Objects
            oGoals = New CBuildSQL
            oServices = New CBuildSQL

            ' If not State-Level Report, filter on the Grant and County in Query
            If m_iGrantID > 0 Then
                ' Set base SQL Query on Goal History Record
                oGoals.SQL = "SELECT DISTINCT People.PersonID FROM ([Consumer Goal History] INNER JOIN People " + _
                    "ON [Consumer Goal History].PersonID = People.PersonID) LEFT JOIN [Intake History] ON " + _
                    "People.PersonID = [Intake History].PersonID"

                ' Set base SQL Query on People table
                oServices.SQL = "SELECT DISTINCT People.PersonID FROM ([People-Services-Referrals Junction] INNER JOIN People " + _
                    "ON [People-Services-Referrals Junction].PersonID = People.PersonID) LEFT JOIN [Intake History] ON " + _
                    "People.PersonID = [Intake History].PersonID"

                ' Set criteria statements for the grant
                sSqlCriteria = "[Intake History].GrantId=" & m_iGrantID & " AND (([Intake History].StartDate < " + _
                    m_oApp.DataClient.FormatDate(StopDate, False) + " And [Intake History].EndDate is Null) OR " + _
                    "([Intake History].EndDate >= " + _
                    m_oApp.DataClient.FormatDate(StartDate, False) + " And [Intake History].StartDate < " + _
                    m_oApp.DataClient.FormatDate(StopDate, False) + "))"

                ' Add criteria to filter query
                oGoals.AddItem(sSqlCriteria)         ' Goals table
                ' The same grant criteria go on both base queries, so goal counts and service
                ' counts cover the same population.
                oServices.AddItem(sSqlCriteria)      ' Services table
            Else
                ' Set base SQL Query on Goal History Record
                oGoals.SQL = "SELECT DISTINCT People.PersonID FROM [Consumer Goal History] " + _
                    "INNER JOIN People ON [Consumer Goal History].PersonID = People.PersonID"

                ' Set base SQL Query on People table
                oServices.SQL = "SELECT DISTINCT People.PersonID FROM [People-Services-Referrals Junction] " + _
                    "INNER JOIN People ON [People-Services-Referrals Junction].PersonID = People.PersonID"
            End If

            ' Filter on the selected Counties
            If m_sCountyIDs.Length > 0 Then
                ' m_sCountyIDs is pasted as-is inside IN (...), so it must already be a
                ' comma-separated list of IDs. An empty string leaves the county filter off.
                oGoals.AddItem("People.CountyID in (" + m_sCountyIDs + ")")
                oServices.AddItem("People.CountyID in (" + m_sCountyIDs + ")")
            End If

            ' Restricts both queries to the four contact types, using their integer enum values.
            oGoals.AddItem("People.ContactID IN (" & CInt(Constants.ContactTypes.Consumer) & ", " & _
                CInt(Constants.ContactTypes.ATConsumer) & ", " & _
                CInt(Constants.ContactTypes.Inactive) & ", " & _
                CInt(Constants.ContactTypes.FamilyFriend) & ")")
            oServices.AddItem("People.ContactID IN (" & CInt(Constants.ContactTypes.Consumer) & ", " & _
                CInt(Constants.ContactTypes.ATConsumer) & ", " & _
                CInt(Constants.ContactTypes.Inactive) & ", " & _
                CInt(Constants.ContactTypes.FamilyFriend) & ")")

            ' Only people with a disability
            oGoals.AddItem("People.DisabilityID is Not Null")
            oServices.AddItem("People.DisabilityID is Not Null")

            ' Create new row for the DataTable
            row = ReportDataSet.Tables("ImprovedAccess").NewRow
            ' Runs every query below once per AccessCodes value. All codes share one row, and a
            ' code with no matching Case is still queried, but its counts are not stored.
            For Each en As AccessCodes In [Enum].GetValues(GetType(AccessCodes))

                ' Set all counts to zero
                iReq = 0            ' Number of Achieving the Outcomes
                iNoProg = 0         ' Number of Not Achieving the Outcomes
                iPart = 0           ' Number of Participating

                '
                ' Achieved Outcomes
                '   Goals - Achieved
                '   Requests - Request Met
                ' # of Consumers with Increased Access Outcome and Achieved
                '
                oTemp = oGoals.Clone
                ' First tier: goals with this code that started before StopDate and either
                ' finished on or after StartDate or are unfinished, meaning the goal was active
                ' during the period.
                oTemp.AddItem("[Consumer Goal History].AccessCode=" & en)           ' Check for Access Codes
                oTemp.AddItem("[Consumer Goal History].GoalStartDate <" + _
                    m_oApp.DataClient.FormatDate(StopDate, False))
                oTemp.AddItem("([Consumer Goal History].GoalFinishDate >=" + _
                    m_oApp.DataClient.FormatDate(StartDate, False) + " OR [Consumer Goal History].GoalFinishDate IS NULL)")
                ' Counts the distinct-person subquery. A DBNull result is treated as 0 before
                ' conversion.
                aTemp = m_oApp.DataClient.ExecuteScalar( _
                    "SELECT COUNT(PersonID) FROM (" & oTemp.SQL & ")")
                If IsDBNull(aTemp) Then aTemp = 0
                iReq = Convert.ToInt32(aTemp)

                ' Adds people with a request for this code made within StartDate to StopDate who
                ' are not already in the goal query. Without the exclusion, a person with both a
                ' goal and a request would count twice in iReq.
                oServTemp = oServices.Clone
                oServTemp.AddItem("[People-Services-Referrals Junction].AccessCode=" & en)     ' Check for Access Codes
                oServTemp.AddItem("[People-Services-Referrals Junction].RequestDate>=" + _
                    m_oApp.DataClient.FormatDate(StartDate, False))
                oServTemp.AddItem("[People-Services-Referrals Junction].RequestDate<" + _
                    m_oApp.DataClient.FormatDate(StopDate, False))
                oServTemp.AddItem("People.PersonID not in (" & oTemp.SQL & ")")
                aTemp = m_oApp.DataClient.ExecuteScalar( _
                    "SELECT COUNT(PersonID) FROM (" & oServTemp.SQL & ")")
                If IsDBNull(aTemp) Then aTemp = 0
                iReq += Convert.ToInt32(aTemp)

                ' Second tier: goals with this code that finished inside the period, excluding
                ' those whose OutcomeScore is -1. A null score is still counted.
                oTemp = oGoals.Clone
                oTemp.AddItem("[Consumer Goal History].AccessCode=" & en)           ' Check for Access Codes
                oTemp.AddItem("[Consumer Goal History].GoalFinishDate >=" + _
                    m_oApp.DataClient.FormatDate(StartDate, False))
                oTemp.AddItem("[Consumer Goal History].GoalFinishDate <" + _
                    m_oApp.DataClient.FormatDate(StopDate, False))
                oTemp.AddItem("([Consumer Goal History].OutcomeScore <> - 1) OR ([Consumer Goal History].OutcomeScore is null)")
                aTemp = m_oApp.DataClient.ExecuteScalar( _
                    "SELECT COUNT(PersonID) FROM (" & oTemp.SQL & ")")
                If IsDBNull(aTemp) Then aTemp = 0
                iPart = Convert.ToInt32(aTemp)

                ' Services for this code that ended inside the period, excluding anyone already
                ' counted by the second-tier goal query just built in oTemp.
                oServTemp = oServices.Clone
                oServTemp.AddItem("[People-Services-Referrals Junction].AccessCode=" & en)     ' Check for Access Codes
                oServTemp.AddItem("[People-Services-Referrals Junction].EndDate >=" + _
                    m_oApp.DataClient.FormatDate(StartDate, False))
                oServTemp.AddItem("[People-Services-Referrals Junction].EndDate <" + _
                    m_oApp.DataClient.FormatDate(StopDate, False))
                oServTemp.AddItem("People.PersonID not in (" & oTemp.SQL & ")")
                aTemp = m_oApp.DataClient.ExecuteScalar( _
                    "SELECT COUNT(PersonID) FROM (" & oServTemp.SQL & ")")
                If IsDBNull(aTemp) Then aTemp = 0
                iPart += Convert.ToInt32(aTemp)

                ' Keep the participating queries for the exclusions below
                oPartGoals = oTemp.Clone
                ' Copies are kept because oTemp and oServTemp are reassigned below, and the third
                ' tier must exclude everyone counted in the second tier.
                oPartServices = oServTemp.Clone

                '
                ' Progress Toward Outcomes
                '   Goals - Didn't Achieved
                '   Requests - Request in progress
                ' # of Consumers with Improved Access Outcome - Partial Progress Toward Outcome
                '
                oTemp = oGoals.Clone
                ' Third tier: goals still open at StopDate, meaning they finished after it or have
                ' no finish date. People in either second-tier query are excluded. The first-tier
                ' queries are not part of this exclusion.
                oTemp.AddItem("[Consumer Goal History].AccessCode=" & en)           ' Check for Access Codes
                oTemp.AddItem("[Consumer Goal History].GoalStartDate <" + _
                    m_oApp.DataClient.FormatDate(StopDate, False))
                oTemp.AddItem("([Consumer Goal History].GoalFinishDate >" + _
                    m_oApp.DataClient.FormatDate(StopDate, False) + ") OR ([Consumer Goal History].GoalFinishDate IS NULL)")
                oTemp.AddItem("((People.PersonID not in (" & oPartGoals.SQL & ")) AND " + _
                    "(People.PersonID not in (" & oPartServices.SQL & ")))")
                aTemp = m_oApp.DataClient.ExecuteScalar( _
                    "SELECT COUNT(PersonID) FROM (" & oTemp.SQL & ")")
                If IsDBNull(aTemp) Then aTemp = 0
                iNoProg = Convert.ToInt32(aTemp)

                ' Services requested before StopDate that are still open at StopDate.
                oServTemp = oServices.Clone
                oServTemp.AddItem("[People-Services-Referrals Junction].AccessCode=" & en)     ' Check for Access Codes
                oServTemp.AddItem("[People-Services-Referrals Junction].RequestDate<" + _
                    m_oApp.DataClient.FormatDate(StopDate, False))
                oServTemp.AddItem("([People-Services-Referrals Junction].EndDate>" + _
                    m_oApp.DataClient.FormatDate(StopDate, False) + ") OR ([People-Services-Referrals Junction].EndDate IS NULL)")
                ' Excludes people in the third-tier goal query and in both second-tier queries, so
                ' each person adds to iNoProg at most once.
                oServTemp.AddItem("((People.PersonID not in (" & oTemp.SQL & ")) AND " + _
                    "(People.PersonID not in (" & oPartGoals.SQL & ")) AND " + _
                    "(People.PersonID not in (" & oPartServices.SQL & ")))")
                aTemp = m_oApp.DataClient.ExecuteScalar( _
                    "SELECT COUNT(PersonID) FROM (" & oServTemp.SQL & ")")
                If IsDBNull(aTemp) Then aTemp = 0
                iNoProg += Convert.ToInt32(aTemp)

                ' Set Data in DataRow
                Select Case en
                    ' iReq goes to the *Req columns, iPart to the *Ach columns and iNoProg to the
                    ' *Prog columns. Renaming a column here must match the "ImprovedAccess" table
                    ' schema.
                    Case AccessCodes.AssistiveTechnology
                        row("AssTechReq") = iReq
                        row("AssTechAch") = iPart
                        row("AssTechProg") = iNoProg
                    Case AccessCodes.HealthCareServices
                        row("HealthCarereq") = iReq
                        row("HealthcareAch") = iPart
                        row("HealthCareProg") = iNoProg
                    Case AccessCodes.Transportation
                        row("TransReq") = iReq
                        row("TransAch") = iPart
                        row("TransProg") = iNoProg
                End Select
            Next

            ' Add Row to DataTable
            ReportDataSet.Tables("ImprovedAccess").Rows.Add(row)

            ' Reached only after Rows.Add, so True means the row is in the table.
            bRet = True     ' Set complete
        Catch ex As Exception
            ' Rethrows with the original stack trace. The row built so far is discarded because
            ' Rows.Add was never reached.
            Throw

        End Try
        Return bRet
    End Function
    ''' <summary>
    ''' Builds the single "BoardAndStaff" row from a freshly loaded cSiteProfile. The progress bar
    ''' is initialised to 8 to match the eight increments below, one per field.
    ''' </summary>
    Public Function CalculateStaffData() As Boolean
        Dim bRet As Boolean = False     ' Return value
        Dim aTemp As Object             ' Used to test for NULL

        Try
            RaiseEventStatusBarText("Gathering Staff Information...")
            RaiseEventStatusBarInitProgress(8)

            Dim row As DataRow = ReportDataSet.Tables("BoardAndStaff").NewRow
            Dim Profile As New cSiteProfile(m_oApp.DataClient)
            Profile.Load()

            ' Total Number of Board Members
            aTemp = Profile.Ques1A1A
            ' In VB, comparing with Nothing is true for the type's default value, such as an empty
            ' string for text or 0 for a number, so an unanswered field is stored as 0. Any other
            ' non-numeric text makes CInt throw, which stops the method before the row is added.
            If Profile.Ques1A1A = Nothing Then aTemp = 0
            row("TotalBoardMembers") = CInt(aTemp)
            RaiseEventStatusBarIncreaseProgress()
            ' Total numbers of Board Members with disabilities
            aTemp = Profile.Ques1A1B
            If Profile.Ques1A1B = Nothing Then aTemp = 0
            row("BoardWithDisabilities") = CInt(aTemp)
            RaiseEventStatusBarIncreaseProgress()
            ' Total Decision Makers
            aTemp = Profile.FreeText1
            If Profile.FreeText1 = Nothing Then aTemp = 0
            ' FreeText1 through FreeText6 feed the decision-maker and other-staff columns in
            ' order. Swapping an index here moves a value into the wrong column.
            row("DecisionMakingTotal") = CInt(aTemp)
            RaiseEventStatusBarIncreaseProgress()
            ' Total Decision Makers with Disabilities
            aTemp = Profile.FreeText2
            If Profile.FreeText2 = Nothing Then aTemp = 0
            row("DecisionMakingWithDisabilities") = CInt(aTemp)
            RaiseEventStatusBarIncreaseProgress()
            ' Total Decision Makers who are minorities
            aTemp = Profile.FreeText3
            If Profile.FreeText3 = Nothing Then aTemp = 0
            row("DecisionMakingMinorities") = CInt(aTemp)
            RaiseEventStatusBarIncreaseProgress()
            ' Total Other Staff Members
            aTemp = Profile.FreeText4
            If Profile.FreeText4 = Nothing Then aTemp = 0
            row("OtherStaffTotal") = CInt(aTemp)
            RaiseEventStatusBarIncreaseProgress()
            ' Total Other Staff Members with Disabilities
            aTemp = Profile.FreeText5
            If Profile.FreeText5 = Nothing Then aTemp = 0
            row("OtherStaffWithDisabilities") = CInt(aTemp)
            RaiseEventStatusBarIncreaseProgress()
            ' Total Other Staff Members who are minorities
            aTemp = Profile.FreeText6
            If Profile.FreeText6 = Nothing Then aTemp = 0
            row("OtherStaffMinorities") = CInt(aTemp)
            RaiseEventStatusBarIncreaseProgress()

            ' The row is added only after all eight fields convert, so a failure leaves the table
            ' without a partial row.
            ReportDataSet.Tables("BoardAndStaff").Rows.Add(row)
            bRet = True
        Catch ex As Exception
            ' Passes the exception to the caller, so DoReport stops before the later steps.
            Throw ex
        End Try

        Return bRet
    End Function

    ''' <summary>
    ''' Adds one "CommunityActivities" row per community goal that started before StopDate and is
    ''' unfinished or finished after StartDate. A goal that finished exactly on StartDate is
    ''' excluded, because the test is strictly greater-than.
    ''' </summary>
    Public Function CalculateCommunityActivities() As Boolean
        Dim bRet As Boolean = False ' Function Return Value

        Try
            ' Hours comes from a correlated subquery that sums work-log hours linked to the goal's
            ' HID and dated within StartDate to StopDate. The grant filter applies only to the
            ' work log, not to which goals are listed. A goal with no matching log entries gets a
            ' NULL Hours.
            Dim sSql As String = "SELECT [Community Issue Codes].Issue, " & _
                "[Community Activity Codes].Activity, " & _
                "(SELECT Sum(Hours) FROM [Work Log] WHERE [Work Log].CommunityGoalHID=[Community Goal History].HID AND " & _
                    IIf(m_iGrantID > 0, "[Work Log].GrantID=" & m_iGrantID.ToString() & " AND ", "") & _
                    "Date>=" & m_oApp.DataClient.FormatDate(StartDate, False) & " AND " & _
                    "DATE <" & m_oApp.DataClient.FormatDate(StopDate, False) & ") AS Hours, " + _
                "[Community Goal History].Objectives, " + _
                "[Community Goal History].Outcomes " & _
                "FROM (" & _
                    "[Community Goal History] INNER JOIN [Community Issue Codes] " + _
                    "ON [Community Goal History].IssueID = [Community Issue Codes].IssueID" & _
                    ") INNER JOIN [Community Activity Codes] " + _
                    "ON [Community Goal History].ActivityID = [Community Activity Codes].ActivityID " & _
                "WHERE (" & _
                    "([Community Goal History].GoalStartDate<" & m_oApp.DataClient.FormatDate(StopDate, False) & ") AND " & _
                    "([Community Goal History].GoalFinishDate Is Null Or " + _
                    "[Community Goal History].GoalFinishDate>" & _
                        m_oApp.DataClient.FormatDate(StartDate, False) & ")" & _
                        ");"
            ' The reader is opened before the status text is raised, so a slow query shows the
            ' previous step's message.
            Dim dr As IDataReader = m_oApp.DataClient.ExecuteReader(sSql)

            RaiseEventStatusBarText("Gathering Community Activities...")


            ' Values are copied straight from the reader, so a NULL Hours is stored as DBNull
            ' rather than 0.
            While dr.Read()
                Dim row As DataRow = ReportDataSet.Tables("CommunityActivities").NewRow
                row("IssueArea") = dr("Issue")
                row("ActivityType") = dr("Activity")
                row("Hours") = dr("Hours")
                row("Objectives") = dr("Objectives")
                row("Outcomes") = dr("Outcomes")
                ReportDataSet.Tables("CommunityActivities").Rows.Add(row)
            End While

            ' The reader is closed only after every row has been read.
            dr.Close()
            dr = Nothing

            bRet = True
        Catch ex As Exception
            Throw ex
        End Try

        Return bRet
    End Function
    ''' <summary>
    ''' Runs the report steps strictly in order, because WordDump reads the tables the earlier steps
    ''' fill. The Boolean results are ignored, and an exception from any step ends the run before
    ''' the remaining steps and the "Finished" message.
    ''' </summary>
    Protected Overrides Sub DoReport()

        RaiseEventReportStatusMessage("704 Report Started")

        RaiseEventReportStatusMessage("Step 1 of 7:  Collecting Statistical Data")
        CollectActiveConsumers()
        CollectStatisticData(True)

        RaiseEventReportStatusMessage("Step 2 of 7:  Calculating Individual Services")
        ' Called twice, once for requested services and once for completed services.
        CalculateIndividualServices(ReportingFunctions.GetPeopleByServiceOptions.ServicesRequested)
        CalculateIndividualServices(ReportingFunctions.GetPeopleByServiceOptions.ServicesCompleted)

        RaiseEventReportStatusMessage("Step 3 of 7:  Calculating Consumer Achievements")
        CalculateConsumerAchievements()

        RaiseEventReportStatusMessage("Step 4 of 7:  Calculating Improved Access")
        CalculateImprovedAccess()

        RaiseEventReportStatusMessage("Step 5 of 7:  Calculating Staff Statistics")
        CalculateStaffData()

        RaiseEventReportStatusMessage("Step 6 of 7:  Calculating Community Activities")
        CalculateCommunityActivities()

        RaiseEventReportStatusMessage("Step 7 of 7:  Creating Report")
        ' Runs last, after all calculation steps have populated ReportDataSet.
        WordDump()

        RaiseEventReportStatusMessage("704 Report Finished")

    End Sub


#End Region

End Class
