' Builds the MI report data set from the database for one exact reporting period, optionally
' limited to a set of sites. FillDSfromSQL first reads the matching ReportIDs from ReportHistory
' into a local table, then makes five passes over those IDs. Each pass uses a collection class to
' load one kind of data and writes rows into a named table of m_dsMIDataSet: Demographics,
' CommunityOutcomes, ConsumerOutcomes, CommunityActivities and ConsumerServices. Every row is
' tagged with the SiteID that ReportHistory holds for its report. The last two passes turn
' per-area records into one wide row per report, with column names built from enum names, so the
' tables' columns must match those names.
Imports GARVADOR.Core
Imports fenvibex.DataTools

Partial Public Class cMIDataCompilation
    Inherits cReportBase

    ''' <summary>
    ''' Reports are matched on exact start and end dates, not on overlap with a range. The results
    ''' go into the tables of m_dsMIDataSet, which must already hold the five named tables with the
    ''' columns written below. If siteIDs is Nothing or empty, reports from every site are taken.
    ''' </summary>
    Public Overloads Sub FillDSfromSQL(ByRef _SqlDataClient As CDataClient, ByVal _StartDate As Date, ByVal _EndDate As Date, Optional ByVal siteIDs As List(Of Integer) = Nothing)
        ' The same row variable is reused by every section. Each row is created with NewRow and
        ' added before the variable is pointed at the next row.
        Dim dr As DataRow
        Dim sqlstr As String = ""

        '' clear the data set
        m_dsMIDataSet.Dispose()

        '' collect data based on date range
        Dim oDA As IDbDataAdapter
        ' Both checks are needed. Nothing and an empty list each fall through to the unfiltered
        ' query, and an empty list would otherwise give an invalid "in ()" clause.
        If (Not siteIDs Is Nothing) AndAlso (siteIDs.Count > 0) Then
            Dim siteIDList As String = ""
            ' This joins the IDs with commas for the IN clause. For example, {3, 7, 12} becomes
            ' "3, 7, 12".
            For Each siteID As Integer In siteIDs
                If siteIDList.Length > 0 Then
                    siteIDList += ", "
                End If
                siteIDList += siteID.ToString
            Next
            sqlstr = "Select ReportID from ReportHistory where ReportStartDate = '" & _StartDate & "' and ReportEndDate = '" & _EndDate & "' And SiteID in (" & siteIDList & ")"
        Else
            sqlstr = "Select ReportID from ReportHistory where ReportStartDate = '" & _StartDate & "' and ReportEndDate = '" & _EndDate & "'"
        End If
        ' The adapter fills a throwaway DataSet. Its first table holds one row per matching
        ' ReportID, and every section below loops over those rows.
        oDA = _SqlDataClient.DataAdapter(sqlstr)
        Dim dsData As New DataSet
        oDA.Fill(dsData)
        ' Copy gives a table with its own rows, so the report list stays usable after dsData is
        ' disposed on the next line. If no report matches, this table is empty, no section loop
        ' runs, and no rows are added anywhere.
        Dim dtLocalTable As DataTable = dsData.Tables(0).Copy
        dsData.Dispose()


        ' Demographics
        Dim colDemographics As New cColMIDemographics(_SqlDataClient)
        ' The collection is filled once for each report. The loop below then reads whatever the
        ' collection holds after all the calls, making one Demographics row per item.
        For Each drReport As DataRow In dtLocalTable.Rows
            colDemographics.CollectbyReportID(drReport("ReportID"))
        Next

        ' Load columnized data to DataSet
        For Each clsData As clsMIDemographics In colDemographics
            ' Demographics
            dr = m_dsMIDataSet.Tables("Demographics").NewRow()
            ' The site is looked up again for each item, using that item's ReportID. The database
            ' is therefore queried once per row as well as once per collect call.
            dr("SiteID") = _SqlDataClient.ExecuteScalar("Select SiteID from ReportHistory where ReportID=" & clsData.ReportID)
            dr("PartConsumers_IndividualServices") = clsData.PartConsumers_IndividualServices
            dr("PartConsumers_OtherConsumers") = clsData.PartConsumers_OtherConsumers
            dr("Gender_Female") = clsData.Gender_Female
            dr("Gender_Male") = clsData.Gender_Male
            dr("Gender_Unknown") = clsData.Gender_Unknown
            dr("Age_Under5") = clsData.Age_Under5
            dr("Age_5to19") = clsData.Age_5to19
            dr("Age_20to24") = clsData.Age_20to24
            dr("Age_25to59") = clsData.Age_25to59
            dr("Age_60andUp") = clsData.Age_60andUp
            dr("Age_NotReported") = clsData.Age_NotReported
            dr("Disability_Cognitive") = clsData.Disability_Cognitive
            dr("Disability_Mental") = clsData.Disability_Mental
            dr("Disability_Physical") = clsData.Disability_Physical
            dr("Disability_Hearing") = clsData.Disability_Hearing
            dr("Disability_Vision") = clsData.Disability_Vision
            dr("Disability_Multiple") = clsData.Disability_Multiple
            dr("Disability_Other") = clsData.Disability_Other
            dr("Disability_Unknown") = clsData.Disability_Unknown
            dr("Ethnicity_AfricanAmerican") = clsData.Ethnicity_AfricanAmerican
            dr("Ethnicity_AmerIndian") = clsData.Ethnicity_AmerIndian
            dr("Ethnicity_Asian") = clsData.Ethnicity_Asian
            dr("Ethnicity_Pacific") = clsData.Ethnicity_Pacific
            dr("Ethnicity_White") = clsData.Ethnicity_White
            dr("Ethnicity_Unknown") = clsData.Ethnicity_Unknown
            dr("Ethnicity_Hispanic") = clsData.Ethnicity_Hispanic
            dr("Ethnicity_NonHispanic") = clsData.Ethnicity_NonHispanic
            m_dsMIDataSet.Tables("Demographics").Rows.Add(dr)
        Next


        ' Community Outcomes
        Dim colCommunityOutcomes As New cColMICommunityOutcomes(_SqlDataClient)
        ' This follows the same collect-then-read pattern as Demographics, but writes to the
        ' CommunityOutcomes table and its own set of columns.
        For Each drReport As DataRow In dtLocalTable.Rows
            colCommunityOutcomes.CollectbyReportID(drReport("ReportID"))
        Next

        For Each clsData As GARVADOR.Reports.cMICommunityOutcomes In colCommunityOutcomes
            ' Community Outcomes
            dr = m_dsMIDataSet.Tables("CommunityOutcomes").NewRow()
            dr("SiteID") = _SqlDataClient.ExecuteScalar("Select SiteID from ReportHistory where ReportID=" & clsData.ReportID)
            dr("Accessibility_ModifiedPlan") = clsData.Accessibility_ModifiedPlan
            dr("Accessibility_ModifiedProgram") = clsData.Accessibility_ModifiedProgram
            dr("Accessibility_Other") = clsData.Accessibility_Other
            dr("AT_Total") = clsData.AT_Total
            dr("Education_Total") = clsData.Education_Total
            dr("Employment_EmployersEducated") = clsData.Employment_EmployersEducated
            dr("Employment_EmployersProviding") = clsData.Employment_EmployersProviding
            dr("Employment_Other") = clsData.Employment_Other
            dr("HealthCare_Total") = clsData.HealthCare_Total
            dr("Housing_Increased") = clsData.Housing_Increased
            dr("Housing_Other") = clsData.Housing_Other
            dr("OngoingSupport_Total") = clsData.OngoingSupport_Total
            dr("Transportation_ServiceExpandedGeo") = clsData.Transportation_ServiceExpandedGeo
            dr("Transportation_ServiceHoursExpanded") = clsData.Transportation_ServiceHoursExpanded
            dr("Transportation_ServiceIncreasedAccess") = clsData.Transportation_ServiceIncreasedAccess
            dr("Transportation_Other") = clsData.Transportation_Other
            dr("Other_Total") = clsData.Other_Total
            dr("Relocation_Total") = clsData.Relocation_Total
            dr("Recreation_Total") = clsData.Recreation_Total
            m_dsMIDataSet.Tables("CommunityOutcomes").Rows.Add(dr)
        Next


        ' Consumer Outcomes
        Dim colConsumerOutcomes As New cColMIConsumerOutcomes(_SqlDataClient)
        ' This again follows the collect-then-read pattern, giving one ConsumerOutcomes row per
        ' collected item. The column names must match the table's schema exactly, including their
        ' spelling, because DataRow lookup by name throws on an unknown column.
        For Each drReport As DataRow In dtLocalTable.Rows
            colConsumerOutcomes.CollectbyReportID(drReport("ReportID"))
        Next

        For Each clsData As clsMIConsumerOutcomes In colConsumerOutcomes
            ' Consumer Outcomes
            dr = m_dsMIDataSet.Tables("ConsumerOutcomes").NewRow()
            dr("SiteID") = _SqlDataClient.ExecuteScalar("Select SiteID from ReportHistory where ReportID=" & clsData.ReportID)
            dr("Accessibility_EnhancedGoods") = clsData.Accessibility_EnhancedGoods
            dr("Accessibility_EnhancedHome") = clsData.Accessibility_EnhancedHome
            dr("Accessibility_Other") = clsData.Accessibility_Other
            dr("AT_Aquired") = clsData.AT_Aquired
            dr("AT_Funds") = clsData.AT_Funds
            dr("AT_Info") = clsData.AT_Info
            dr("AT_IncreasedUse") = clsData.AT_IncreasedUse
            dr("AT_Repaired") = clsData.AT_Repaired
            dr("AT_Other") = clsData.AT_Other
            dr("Education_Aquired") = clsData.Education_Aquired
            dr("Education_CompletedTraining") = clsData.Education_CompletedTraining
            dr("Education_EnrolledTraining") = clsData.Education_EnrolledTraining
            dr("Education_IncreasedILSkills") = clsData.Education_IncreasedILSkills
            dr("Education_Other") = clsData.Education_Other
            dr("Employment_ImprovedJobStatus") = clsData.Employment_ImprovedJobStatus
            dr("Employment_IncreasedKnowledge") = clsData.Employment_IncreasedKnowledge
            dr("Employment_IncreasedWorkSearch") = clsData.Employment_IncreasedWorkSearch
            dr("Employment_Maintained") = clsData.Employment_Maintained
            dr("Employment_Obtained") = clsData.Employment_Obtained
            dr("Employment_ObtainedViaMedicaid") = clsData.Employment_ObtainedViaMedicaid
            dr("Employment_ObtainedVolunteer") = clsData.Employment_ObtainedVolunteer
            dr("Employment_Other") = clsData.Employment_Other
            dr("HealthCare_AcquiredIns") = clsData.HealthCare_AcquiredIns
            dr("HealthCare_AcquiredHealthCare") = clsData.HealthCare_AcquiredHealthCare
            dr("HealthCare_IncreaseKnowledgeHealthy") = clsData.HealthCare_IncreaseKnowledgeHealthy
            dr("HealthCare_Other") = clsData.HealthCare_Other
            dr("Housing_AquiredHousing") = clsData.Housing_AquiredHousing
            dr("Housing_Financial") = clsData.Housing_Financial
            dr("Housing_IncreasedKnowledge") = clsData.Housing_IncreasedKnowledge
            dr("Housing_SecuredCompliance") = clsData.Housing_SecuredCompliance
            dr("Housing_Other") = clsData.Housing_Other
            dr("OCS_AquiredFinancial") = clsData.OCS_AquiredFinancial
            dr("OCS_AquiredPA") = clsData.OCS_AquiredPA
            dr("OCS_AquiredOther") = clsData.OCS_AquiredOther
            dr("OCS_IncreasedAwareness") = clsData.OCS_IncreasedAwareness
            dr("OCS_Other") = clsData.OCS_Other
            dr("Rec_KnowledgeAcquired") = clsData.Rec_KnowledgeAcquired
            dr("Rec_AccessAcquired") = clsData.Rec_AccessAcquired
            dr("Rec_Other") = clsData.Rec_Other
            dr("OCS_SubMaintained") = clsData.OCS_SubMaintained
            dr("OCS_UnSubMaintained") = clsData.OCS_UnSubMaintained
            dr("OCS_SubMovedFromNursingHome") = clsData.OCS_SubMovedFromNursingHome
            dr("OCS_UnSubMovedFromNursingHome") = clsData.OCS_UnSubMovedFromNursingHome
            dr("OCS_SubMovedFromRestorative") = clsData.OCS_SubMovedFromRestorative
            dr("OCS_UnSubMovedFromRestorative") = clsData.OCS_UnSubMovedFromRestorative
            dr("OCS_SubMovedFromCorrective") = clsData.OCS_SubMovedFromCorrective
            dr("OCS_UnSubMovedFromCorrective") = clsData.OCS_UnSubMovedFromCorrective
            dr("OCS_Prevented") = clsData.OCS_Prevented
            dr("REL_Other") = clsData.REL_Other
            dr("Transportation_AquiredAccess") = clsData.Transportation_AquiredAccess
            dr("Transportation_AquiredFinances") = clsData.Transportation_AquiredFinances
            dr("Transportation_AquiredKnowledge") = clsData.Transportation_AquiredKnowledge
            dr("Transportation_AquiredSkills") = clsData.Transportation_AquiredSkills
            dr("Transportation_Other") = clsData.Transportation_Other
            dr("Other_Total") = clsData.Other_Total
            m_dsMIDataSet.Tables("ConsumerOutcomes").Rows.Add(dr)
        Next


        ' CommunityActivities
        Dim colCommunityActivityHistory As New cColMICommunityActivityHistory(_SqlDataClient)
        ' Enum.GetNames and Enum.GetValues both return members in order of their underlying
        ' values. Index i in the names array therefore pairs with index i in the values array.
        Dim iPriorityServiceAreas() As String = System.Enum.GetNames(GetType(GARVADOR.Core.Constants.MIPriorityServiceAreas))
        Dim iPriorityServiceAreaIDs() As Integer = System.Enum.GetValues(GetType(GARVADOR.Core.Constants.MIPriorityServiceAreas))
        Dim iCommunityActivities() As String = System.Enum.GetNames(GetType(GARVADOR.Core.Constants.MICommunityActivities))
        Dim iCommunityActivityIDs() As Integer = System.Enum.GetValues(GetType(GARVADOR.Core.Constants.MICommunityActivities))
        ' Unlike the earlier sections, this one builds exactly one row per report. It fills that
        ' row's columns from every priority area's records.
        For Each drReport As DataRow In dtLocalTable.Rows
            Dim i As Integer = 0
            dr = m_dsMIDataSet.Tables("CommunityActivities").NewRow()
            ' Here the SiteID comes straight from the report row, because the row is built per
            ' report and not per collected item.
            dr("SiteID") = _SqlDataClient.ExecuteScalar("Select SiteID from ReportHistory where ReportID=" & drReport("ReportID"))
            For i = 0 To iPriorityServiceAreas.Length - 1
                ' The collection is reloaded for each priority area and read at once. The inner
                ' loop therefore sees only that report's records for that one area.
                colCommunityActivityHistory.CollectbyReportIDAndPriorityServiceAreaID(drReport("ReportID"), iPriorityServiceAreaIDs(i))
                For Each clsData As GARVADOR.Reports.cMICommunityActivityHistory In colCommunityActivityHistory
                    If clsData.CommunityActivityID > 0 Then ' If contains CommunityActivityID, grab Hours
                        ' The column name is built from positions in the enum name arrays, using
                        ' ID minus one. This relies on the enum values running 1, 2, 3 in
                        ' declaration order. For example, PriorityServiceAreaID 2 with
                        ' CommunityActivityID 3 writes Hours to the column named second area name,
                        ' underscore, third activity name.
                        dr(iPriorityServiceAreas(clsData.PriorityServiceAreaID - 1) & "_" & iCommunityActivities(clsData.CommunityActivityID - 1)) = clsData.Hours
                    Else ' If no CommunityActivityID, grab Entities
                        ' A record with no activity (ID 0 or less) holds the area's entity count.
                        ' That count goes to the single "<area>_Entities" column for the area.
                        dr(iPriorityServiceAreas(clsData.PriorityServiceAreaID - 1) & "_Entities") = clsData.Entities
                    End If
                Next
            Next
            m_dsMIDataSet.Tables("CommunityActivities").Rows.Add(dr)
        Next


        ' ConsumerServiceHistory
        Dim colConsumerServiceHistory As New cColMIConsumerServiceHistory(_SqlDataClient)
        Dim iConsumerServiceCodes() As String = System.Enum.GetNames(GetType(GARVADOR.Core.Constants.MIConsumerServiceCodes))
        Dim iConsumerServiceCodeIDs() As Integer = System.Enum.GetValues(GetType(GARVADOR.Core.Constants.MIConsumerServiceCodes))
        For Each drReport As DataRow In dtLocalTable.Rows
            Dim i As Integer = 0
            Dim iSiteID As Integer = 0
            ' If the report has no SiteID, the result is DBNull and iSiteID stays 0. This keeps a
            ' null out of the row's SiteID column.
            Dim iRowSiteIDholder = _SqlDataClient.ExecuteScalar("Select SiteID from ReportHistory where ReportID=" & drReport("ReportID"))
            If Not IsDBNull(iRowSiteIDholder) Then
                iSiteID = Convert.ToInt32(iRowSiteIDholder)
            End If

            dr = m_dsMIDataSet.Tables("ConsumerServices").NewRow()
            dr("SiteID") = iSiteID
            ' Collect "None"
            For i = 0 To iPriorityServiceAreas.Length
                colConsumerServiceHistory.CollectbyReportIdAndPriorityServiceAreaID(drReport("ReportID"), i)
                For Each clsData As GARVADOR.Reports.cMIConsumerServiceHistory In colConsumerServiceHistory
                    ' Records with area ID 0 cannot index the area names. They are written instead
                    ' to "Sum_<service>_Hours" and "Sum_<service>_Ind" columns.
                    If clsData.PriorityServiceAreaID = 0 Then ' Collect "None", will need to be treated differently
                        dr("Sum_" & iConsumerServiceCodes(clsData.StateServiceID - 1) & "_Hours") = clsData.Hours
                        dr("Sum_" & iConsumerServiceCodes(clsData.StateServiceID - 1) & "_Ind") = clsData.Individuals
                    Else ' Collect everything else
                        ' Other records map to "<area>_<service>_Hours" and
                        ' "<area>_<service>_Ind", using ID minus one as the index into each name
                        ' array. For example, area 1 with StateServiceID 4 writes to the first
                        ' area's name, underscore, fourth service name, then "_Hours" or "_Ind".
                        dr(iPriorityServiceAreas(clsData.PriorityServiceAreaID - 1) & "_" & iConsumerServiceCodes(clsData.StateServiceID - 1) & "_Hours") = clsData.Hours
                        dr(iPriorityServiceAreas(clsData.PriorityServiceAreaID - 1) & "_" & iConsumerServiceCodes(clsData.StateServiceID - 1) & "_Ind") = clsData.Individuals
                    End If
                Next
            Next
            ' Exactly one ConsumerServices row is added per report. Any column that no record
            ' touched keeps its default value.
            m_dsMIDataSet.Tables("ConsumerServices").Rows.Add(dr)
        Next


    End Sub

End Class
