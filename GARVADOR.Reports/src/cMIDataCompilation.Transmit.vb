' Sends one period's compiled report data for this site to a separate reporting database, and also
' offers a single-site way to fill the data set. TransmitData reads the local site ID and looks in
' the remote ReportHistory for an upload with the same period, report type and site. If one
' exists, it asks the user before replacing it. It then inserts a new ReportHistory row, reads
' back its ReportID and writes demographic, outcome, activity and service records that all carry
' that ID. The delete and all inserts share one transaction on one client, which is committed at
' the end or rolled back on any exception.
Option Strict Off

Imports GARVADOR.Core
Imports fenvibex.DataTools

Partial Public Class cMIDataCompilation
    Inherits cReportBase

    ''' <summary>
    ''' Wraps the single site ID in a one-item list and hands it to the list-taking overload, so
    ''' both entry points fill the data set the same way.
    ''' </summary>
    Public Overloads Sub FillDSfromSQL(ByRef _SqlDataClient As CDataClient, ByVal _StartDate As Date, ByVal _EndDate As Date, ByVal siteID As Integer)
        Dim lstSites As New List(Of Integer)
        lstSites.Add(siteID)
        FillDSfromSQL(_SqlDataClient, _StartDate, _EndDate, lstSites)
    End Sub

    ''' <summary>
    ''' The server of the central Michigan database: the MIDataServer application setting, or this
    ''' site's own SQL Server when the setting is absent.
    ''' </summary>
    Private ReadOnly Property MIDataServer() As String
        Get
            Dim server As String = Configuration.ConfigurationManager.AppSettings("MIDataServer")
            If String.IsNullOrEmpty(server) Then server = m_oApp.SQLServer
            Return server
        End Get
    End Property

    Public Sub TransmitData()
        Dim _strSql As String
        ' This client points at the remote reporting server, not at m_oApp.DataClient. Every
        ' query, delete and insert below goes through this one object, which is why they can share
        ' a single transaction.
        Dim _Client As CDataClientBase = New CDataClient(MIDataServer, "MiZenviNix", "DB_USER", "DB_PASSWORD", Nothing, Nothing)

        '' Timeout
        _Client.CommandTimeout = 300

        Dim _SiteID As Integer
        ' The site ID is read from this program's own database through the application's data
        ' client. It then identifies this site in every row sent to the remote database.
        Dim siteID As Object = m_oApp.DataClient.ExecuteScalar("SELECT Top 1 SiteID FROM SiteID")
        ' A DBNull result ends the transmission before anything is sent, and no transaction has
        ' been opened yet.
        If IsDBNull(siteID) Then
            MsgBox("Please set the SiteID in the SiteID table to continue", , "Error")
            Exit Sub
        End If
        ' The Object from ExecuteScalar is converted to Integer here, so that _SiteID can be
        ' joined into the SQL text below as a plain number.
        _SiteID = CType(siteID, Integer)

        Try
            ' The stored end date is one day before m_dThisStopDate. For example, a stop date on
            ' the first of a month is stored as the last day of the month before. This check and
            ' the delete below use the same four conditions (start, shifted end, type 8 and site),
            ' so they always refer to the same rows.
            _strSql = "Select Top 1 SiteID from ReportHistory where ReportStartDate='" & m_dThisStartDate & _
                                                                                  "' AND ReportEndDate='" & m_dThisStopDate.AddDays(-1) & _
                                                                                   "' And ReportTypeID=" & 8 & _
                                                                                   " AND SiteID=" & _SiteID
            ' The siteID variable is reused to hold this result; only whether it is DBNull matters
            ' from here on.
            siteID = _Client.ExecuteScalar(_strSql)
            ' A non-DBNull value means an upload for this exact period, type and site is already
            ' stored remotely.
            If Not IsDBNull(siteID) Then
                If MsgBox("Data already exists for this date range.  Would you like to overwrite?", MsgBoxStyle.YesNo, "Data Already Exists") = MsgBoxResult.Yes Then
                    ' Destroy Existing History
                    _strSql = "Delete from ReportHistory where ReportStartDate='" & m_dThisStartDate & _
                                 "' AND ReportEndDate='" & m_dThisStopDate.AddDays(-1) & _
                                          "' And ReportTypeID=" & 8 & _
                                          " And SiteID=" & _SiteID
                    ' Only the ReportHistory row matching period, type and site is deleted here. A
                    ' new one is inserted below, in the same transaction.
                    _Client.BeginTransaction()
                    ' The delete runs inside the transaction opened just above. If any later
                    ' insert fails, the rollback in the Catch block brings the old history row
                    ' back.
                    _Client.ExecuteNonQuery(_strSql)
                Else
                    ' Choosing No leaves the sub before any transaction or write, so the remote
                    ' database is untouched.
                    MsgBox("Data Transmission Canceled", MsgBoxStyle.OkOnly, "Data Not Transmitted")
                    Exit Sub
                End If
            End If

            ' The history row and its details are sent in one transaction, undone if any fails.
            If Not _Client.TransactionIsOpen Then _Client.BeginTransaction()
            ' Add to ReportHistory
            _strSql = "Insert into ReportHistory " & _
                            "(SiteID,ReportTypeID,ReportVersionID,UserName,ReportStartDate,ReportEndDate,UploadDate) Values " & _
                                            "(" & _SiteID & "," & 8 & ",1,'" & Replace(m_oApp.User.FirstName & " " & m_oApp.User.LastName, "'", "''") & "','" & m_dThisStartDate & "','" & m_dThisStopDate.AddDays(-1) & "','" & DateTime.Now & "')"
            ' Any apostrophe in the user's first or last name is doubled so that it stays inside
            ' the quoted SQL string. The ReportID is then read back as the first row of this
            ' site's history ordered by UploadDate descending. Because this insert stamps
            ' UploadDate with DateTime.Now, that first row is normally the row just added.
            _Client.ExecuteNonQuery(_strSql)

            ' Run Sql Table Insert Commands (in order) Append the ReportID to each one
            Dim _ReportID As Integer = _Client.ExecuteScalar("Select ReportID from ReportHistory where siteid = " & _SiteID & " Order by UploadDate Desc")
            ' _dr serves only as the loop variable; the values sent are read from m_dsMIDataSet
            ' and not from _dr.
            Dim _dr As DataRow
            Dim _dt As DataTable

            ' The loop runs once for each row in DataSet's Demographics table. Each pass copies
            ' the first row of m_dsMIDataSet's Demographics table into a new record tagged with
            ' _ReportID.
            For Each _dr In DataSet.Tables("Demographics").Rows
                ' Each record object is built with _Client, the same client that holds the open
                ' transaction.
                Dim _md As New clsMIDemographics(_Client)
                _dt = m_dsMIDataSet.Tables("Demographics")

                _md.ReportID = _ReportID
                ' Option Strict Off lets each Object cell be assigned straight to the property,
                ' with the conversion to the property's type done at run time. A cell that cannot
                ' be converted throws, which sends control to the Catch block.
                _md.PartConsumers_IndividualServices = _dt.Rows(0)("PartConsumers_IndividualServices")
                _md.PartConsumers_OtherConsumers = _dt.Rows(0)("PartConsumers_OtherConsumers")

                _md.Gender_Female = _dt.Rows(0)("Gender_Female")
                _md.Gender_Male = _dt.Rows(0)("Gender_Male")
                _md.Gender_Unknown = _dt.Rows(0)("Gender_Unknown")

                _md.Age_Under5 = _dt.Rows(0)("Age_Under5")
                _md.Age_5to19 = _dt.Rows(0)("Age_5to19")
                _md.Age_20to24 = _dt.Rows(0)("Age_20to24")
                _md.Age_25to59 = _dt.Rows(0)("Age_25to59")
                _md.Age_60andUp = _dt.Rows(0)("Age_60andUp")
                _md.Age_NotReported = _dt.Rows(0)("Age_NotReported")

                _md.Disability_Cognitive = _dt.Rows(0)("Disability_Cognitive")
                _md.Disability_Mental = _dt.Rows(0)("Disability_Mental")
                _md.Disability_Physical = _dt.Rows(0)("Disability_Physical")
                _md.Disability_Hearing = _dt.Rows(0)("Disability_Hearing")
                _md.Disability_Vision = _dt.Rows(0)("Disability_Vision")
                _md.Disability_Multiple = _dt.Rows(0)("Disability_Multiple")
                _md.Disability_Other = _dt.Rows(0)("Disability_Other")
                _md.Disability_Unknown = _dt.Rows(0)("Disability_Unknown")

                _md.Ethnicity_AfricanAmerican = _dt.Rows(0)("Ethnicity_AfricanAmerican")
                _md.Ethnicity_AmerIndian = _dt.Rows(0)("Ethnicity_AmerIndian")
                _md.Ethnicity_Asian = _dt.Rows(0)("Ethnicity_Asian")
                _md.Ethnicity_Pacific = _dt.Rows(0)("Ethnicity_Pacific")
                _md.Ethnicity_White = _dt.Rows(0)("Ethnicity_White")
                _md.Ethnicity_Unknown = _dt.Rows(0)("Ethnicity_Unknown")
                _md.Ethnicity_Hispanic = _dt.Rows(0)("Ethnicity_Hispanic")
                _md.Ethnicity_NonHispanic = _dt.Rows(0)("Ethnicity_NonHispanic")

                ' Add writes the record through _Client. Any exception it raises reaches the Catch
                ' block below, which rolls back every write made so far, including the history
                ' row.
                _md.Add()
                _dt = Nothing
            Next

            ' Same pattern as Demographics: one pass per row of DataSet's CommunityOutcomes table,
            ' each one copying the first row of m_dsMIDataSet's table into a record tagged with
            ' _ReportID.
            For Each _dr In DataSet.Tables("CommunityOutcomes").Rows
                Dim _co As New cMICommunityOutcomes(_Client)
                _dt = m_dsMIDataSet.Tables("CommunityOutcomes")

                _co.ReportID = _ReportID
                _co.Accessibility_ModifiedPlan = _dt.Rows(0)("Accessibility_ModifiedPlan")
                _co.Accessibility_ModifiedProgram = _dt.Rows(0)("Accessibility_ModifiedProgram")
                _co.Accessibility_Other = _dt.Rows(0)("Accessibility_Other")
                _co.AT_Total = _dt.Rows(0)("AT_Total")
                _co.Education_Total = _dt.Rows(0)("Education_Total")
                _co.Employment_EmployersEducated = _dt.Rows(0)("Employment_EmployersEducated")
                _co.Employment_EmployersProviding = _dt.Rows(0)("Employment_EmployersProviding")
                _co.Employment_Other = _dt.Rows(0)("Employment_Other")
                _co.HealthCare_Total = _dt.Rows(0)("HealthCare_Total")
                _co.Housing_Increased = _dt.Rows(0)("Housing_Increased")
                _co.Housing_Other = _dt.Rows(0)("Housing_Other")
                _co.OngoingSupport_Total = _dt.Rows(0)("OngoingSupport_Total")
                _co.Transportation_ServiceExpandedGeo = _dt.Rows(0)("Transportation_ServiceExpandedGeo")
                _co.Transportation_ServiceHoursExpanded = _dt.Rows(0)("Transportation_ServiceHoursExpanded")
                _co.Transportation_ServiceIncreasedAccess = _dt.Rows(0)("Transportation_ServiceIncreasedAccess")
                _co.Transportation_Other = _dt.Rows(0)("Transportation_Other")
                _co.Other_Total = _dt.Rows(0)("Other_Total")
                _co.Relocation_Total = _dt.Rows(0)("Relocation_Total")
                _co.Recreation_Total = _dt.Rows(0)("Recreation_Total")

                _co.Add()
                _dt = Nothing
            Next

            ' Same pattern again for ConsumerOutcomes. Every property is taken from a column of
            ' the same name in the first row of m_dsMIDataSet's ConsumerOutcomes table.
            For Each _dr In DataSet.Tables("ConsumerOutcomes").Rows
                Dim _cso As New clsMIConsumerOutcomes(_Client)
                _dt = m_dsMIDataSet.Tables("ConsumerOutcomes")

                _cso.ReportID = _ReportID
                _cso.Accessibility_EnhancedGoods = _dt.Rows(0)("Accessibility_EnhancedGoods")
                _cso.Accessibility_EnhancedHome = _dt.Rows(0)("Accessibility_EnhancedHome")
                _cso.Accessibility_Other = _dt.Rows(0)("Accessibility_Other")
                _cso.AT_Aquired = _dt.Rows(0)("AT_Aquired")
                _cso.AT_Funds = _dt.Rows(0)("AT_Funds")
                _cso.AT_Info = _dt.Rows(0)("AT_Info")
                _cso.AT_IncreasedUse = _dt.Rows(0)("AT_IncreasedUse")
                _cso.AT_Repaired = _dt.Rows(0)("AT_Repaired")
                _cso.AT_Other = _dt.Rows(0)("AT_Other")
                _cso.Education_Aquired = _dt.Rows(0)("Education_Aquired")
                _cso.Education_CompletedTraining = _dt.Rows(0)("Education_CompletedTraining")
                _cso.Education_EnrolledTraining = _dt.Rows(0)("Education_EnrolledTraining")
                _cso.Education_IncreasedILSkills = _dt.Rows(0)("Education_IncreasedILSkills")
                _cso.Education_Other = _dt.Rows(0)("Education_Other")
                _cso.Employment_ImprovedJobStatus = _dt.Rows(0)("Employment_ImprovedJobStatus")
                _cso.Employment_IncreasedKnowledge = _dt.Rows(0)("Employment_IncreasedKnowledge")
                _cso.Employment_IncreasedWorkSearch = _dt.Rows(0)("Employment_IncreasedWorkSearch")
                _cso.Employment_Maintained = _dt.Rows(0)("Employment_Maintained")
                _cso.Employment_Obtained = _dt.Rows(0)("Employment_Obtained")
                _cso.Employment_ObtainedViaMedicaid = _dt.Rows(0)("Employment_ObtainedViaMedicaid")
                _cso.Employment_ObtainedVolunteer = _dt.Rows(0)("Employment_ObtainedVolunteer")
                _cso.Employment_Other = _dt.Rows(0)("Employment_Other")
                _cso.HealthCare_AcquiredIns = _dt.Rows(0)("HealthCare_AcquiredIns")
                _cso.HealthCare_AcquiredHealthCare = _dt.Rows(0)("HealthCare_AcquiredHealthCare")
                _cso.HealthCare_IncreaseKnowledgeHealthy = _dt.Rows(0)("HealthCare_IncreaseKnowledgeHealthy")
                _cso.HealthCare_Other = _dt.Rows(0)("HealthCare_Other")
                _cso.Housing_AquiredHousing = _dt.Rows(0)("Housing_AquiredHousing")
                _cso.Housing_Financial = _dt.Rows(0)("Housing_Financial")
                _cso.Housing_IncreasedKnowledge = _dt.Rows(0)("Housing_IncreasedKnowledge")
                _cso.Housing_SecuredCompliance = _dt.Rows(0)("Housing_SecuredCompliance")
                _cso.Housing_Other = _dt.Rows(0)("Housing_Other")
                _cso.OCS_AquiredFinancial = _dt.Rows(0)("OCS_AquiredFinancial")
                _cso.OCS_AquiredPA = _dt.Rows(0)("OCS_AquiredPA")
                _cso.OCS_AquiredOther = _dt.Rows(0)("OCS_AquiredOther")
                _cso.OCS_IncreasedAwareness = _dt.Rows(0)("OCS_IncreasedAwareness")
                _cso.OCS_Other = _dt.Rows(0)("OCS_Other")
                _cso.Rec_KnowledgeAcquired = _dt.Rows(0)("Rec_KnowledgeAcquired")
                _cso.Rec_AccessAcquired = _dt.Rows(0)("Rec_AccessAcquired")
                _cso.Rec_Other = _dt.Rows(0)("Rec_Other")
                ' Transition outcomes - OCS_ ..OCS List
                _cso.OCS_SubMaintained = _dt.Rows(0)("OCS_SubMaintained")
                _cso.OCS_UnSubMaintained = _dt.Rows(0)("OCS_UnSubMaintained")
                _cso.OCS_SubMovedFromNursingHome = _dt.Rows(0)("OCS_SubMovedFromNursingHome")
                _cso.OCS_UnSubMovedFromNursingHome = _dt.Rows(0)("OCS_UnSubMovedFromNursingHome")
                _cso.OCS_SubMovedFromRestorative = _dt.Rows(0)("OCS_SubMovedFromRestorative")
                _cso.OCS_UnSubMovedFromRestorative = _dt.Rows(0)("OCS_UnSubMovedFromRestorative")
                _cso.OCS_SubMovedFromCorrective = _dt.Rows(0)("OCS_SubMovedFromCorrective")
                _cso.OCS_UnSubMovedFromCorrective = _dt.Rows(0)("OCS_UnSubMovedFromCorrective")
                _cso.OCS_Prevented = _dt.Rows(0)("OCS_Prevented")
                _cso.REL_Other = _dt.Rows(0)("REL_Other")
                _cso.Transportation_AquiredAccess = _dt.Rows(0)("Transportation_AquiredAccess")
                _cso.Transportation_AquiredFinances = _dt.Rows(0)("Transportation_AquiredFinances")
                _cso.Transportation_AquiredKnowledge = _dt.Rows(0)("Transportation_AquiredKnowledge")
                _cso.Transportation_AquiredSkills = _dt.Rows(0)("Transportation_AquiredSkills")
                _cso.Transportation_Other = _dt.Rows(0)("Transportation_Other")
                _cso.Other_Total = _dt.Rows(0)("Other_Total")

                ' One consumer-outcome record is written per pass, including the transition fields
                ' set just above.
                _cso.Add()
                _dt = Nothing
            Next


            ' Community activity data is stored as one flat row of many columns. This block splits
            ' that row into one history record per pair of priority service area and activity,
            ' plus one Entities record per area.
            For Each _dr In DataSet.Tables("CommunityActivities").Rows
                ' Enum.GetNames and Enum.GetValues both return members sorted by their underlying
                ' values. So the same index gives a matching name and ID, and each name can be
                ' used to build a column name while its ID is stored.
                Dim PriorityServiceList As String() = [Enum].GetNames(GetType(Constants.MIPriorityServiceAreas))
                Dim PriorityServiceAreas() As Integer = [Enum].GetValues(GetType(Constants.MIPriorityServiceAreas))
                Dim _major As String() = [Enum].GetNames(GetType(Constants.MICommunityActivities))
                Dim _MinorCategory() As Integer = [Enum].GetValues(GetType(Constants.MICommunityActivities))
                Dim x As Integer = 0
                Dim y As Integer = 0
                ' With p areas and q activities, this nested loop writes p times q hour records
                ' plus p entity records. For example, 3 areas and 4 activities give 12 + 3 = 15
                ' inserts.
                For x = 0 To PriorityServiceList.Length - 1
                    For y = 0 To _major.Length - 1
                        Dim _ca As New cMICommunityActivityHistory(_Client)
                        _ca.ReportID = _ReportID
                        _ca.CommunityActivityID = _MinorCategory(y)
                        _ca.PriorityServiceAreaID = PriorityServiceAreas(x)
                        ' The column name is the area name, an underscore, then the activity name;
                        ' area P and activity Q read column P_Q. A missing column throws and
                        ' causes a rollback.
                        _ca.Hours = m_dsMIDataSet.Tables("CommunityActivities").Rows(0)(PriorityServiceList(x) & "_" & _major(y))
                        _ca.Add()
                    Next

                    ' This record has no CommunityActivityID set and stores the area's entity
                    ' count instead of hours. Its value is read from the column named after the
                    ' area followed by _Entities.
                    Dim _ent As New cMICommunityActivityHistory(_Client)
                    _ent.ReportID = _ReportID
                    _ent.PriorityServiceAreaID = PriorityServiceAreas(x)
                    _ent.Entities = m_dsMIDataSet.Tables("CommunityActivities").Rows(0)(PriorityServiceList(x) & "_Entities")
                    _ent.Add()
                Next
            Next

            ' Consumer services are split the same way, into one record per area and service code
            ' that holds both hours and individuals, followed by one total record per code.
            For Each _dr In DataSet.Tables("ConsumerServices").Rows
                Dim PriorityServiceAreas() As String = [Enum].GetNames(GetType(Constants.MIPriorityServiceAreas))
                Dim PriorityServiceAreaID() As Integer = [Enum].GetValues(GetType(Constants.MIPriorityServiceAreas))
                Dim ConsumerServiceCodes() As String = [Enum].GetNames(GetType(Constants.MIConsumerServiceCodes))
                Dim ConsumerServiceID() As Integer = [Enum].GetValues(GetType(Constants.MIConsumerServiceCodes))
                Dim i As Integer = 0 'PriorityServiceAreas Index
                Dim j As Integer = 0 'ConsumerServiceCodes Index
                For i = 0 To PriorityServiceAreas.Length - 1
                    For j = 0 To ConsumerServiceCodes.Length - 1
                        Dim _cs As New cMIConsumerServiceHistory(_Client)
                        _cs.ReportID = _ReportID
                        _cs.StateServiceID = ConsumerServiceID(j)
                        _cs.PriorityServiceAreaID = PriorityServiceAreaID(i)
                        ' For area P and code C, hours come from column P_C_Hours and individuals
                        ' from column P_C_Ind. For example, 3 areas and 5 codes give 15 records
                        ' here.
                        _cs.Hours = m_dsMIDataSet.Tables("ConsumerServices").Rows(0)(PriorityServiceAreas(i) & "_" & ConsumerServiceCodes(j) & "_Hours")
                        _cs.Individuals = m_dsMIDataSet.Tables("ConsumerServices").Rows(0)(PriorityServiceAreas(i) & "_" & ConsumerServiceCodes(j) & "_Ind")
                        _cs.Add()
                    Next
                Next
                ' The total records leave PriorityServiceAreaID unset and read the Sum_C_Hours and
                ' Sum_C_Ind columns. This adds one record per code, so 5 codes give 5 more
                ' records.
                For j = 0 To ConsumerServiceCodes.Length - 1
                    Dim _cs As New cMIConsumerServiceHistory(_Client)
                    _cs.ReportID = _ReportID
                    _cs.StateServiceID = ConsumerServiceID(j)
                    _cs.Hours = m_dsMIDataSet.Tables("ConsumerServices").Rows(0)("Sum_" & ConsumerServiceCodes(j) & "_Hours")
                    _cs.Individuals = m_dsMIDataSet.Tables("ConsumerServices").Rows(0)("Sum_" & ConsumerServiceCodes(j) & "_Ind")
                    _cs.Add()
                Next
            Next

            ' The commit comes only after every section has been written, so the remote database
            ' gains either the whole report for this period or none of it.
            _Client.CommitTransaction()
            ' The success message is raised only after the commit has returned.
            RaiseEventReportStatusMessage("Data Transmission Successful!....")
        Catch _e As Exception
            ' The transaction is rolled back only if it is open. A failure in the duplicate check
            ' happens before any transaction exists, and in that case there is nothing to undo.
            If _Client.TransactionIsOpen Then _Client.RollBackTransaction()
            RaiseEventReportStatusMessage("Data Transmission Failed....")
            ' The exception text is shown to the user together with the connection advice. The sub
            ' then ends normally instead of rethrowing the exception to the caller.
            MsgBox("There was an error sending the data to the server: " & _e.Message & vbCrLf & _
                   "Please verify that your VPN connection is valid and try again." & vbCrLf & vbCrLf & _
                   "If the problem persists, please contact your Network Administrator.", _
                   MsgBoxStyle.OkOnly Or MsgBoxStyle.Information, _
                   "Data Not Transmitted")
        End Try
    End Sub

End Class
