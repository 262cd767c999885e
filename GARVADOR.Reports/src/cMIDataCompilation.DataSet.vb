Imports System.Data.SqlClient
Imports GARVADOR.Core
Imports fenvibex.DataTools

Partial Public Class cMIDataCompilation
    Inherits cReportBase

#Region " Local Variable Declaration "
#End Region

#Region " Data methods "
    ''' <summary>
    ''' Adds five tables to m_dsMIDataSet, which must already exist or the first Tables.Add throws.
    ''' Tables.Add throws DuplicateNameException when a table of that name is already present, so
    ''' this can run only once per DataSet. A failure partway leaves the earlier tables, and the
    ''' partly built current one, inside the DataSet.
    ''' </summary>
    Private Sub BuildDataSet()
        'DemoGraphics
        With m_dsMIDataSet.Tables.Add("Demographics")
            ' The columns are added in the order written here, so each column's ordinal is its
            ' position in this list. SiteID comes first in every table this method builds, so it
            ' is ordinal 0 in each of them. Demographics ends with 28 columns: SiteID, 2
            ' PartConsumers, 3 Gender, 6 Age, 8 Disability and 8 Ethnicity.
            With .Columns
                ' DefaultValue fills only rows created with NewRow after it is set. A cell set
                ' explicitly to DBNull stays DBNull. With a zero default, a column that no step
                ' writes reads 0 rather than DBNull.
                .Add("SiteID", GetType(Int32)).DefaultValue = 0
                ' The two PartConsumers columns take ordinals 1 and 2, and the three Gender
                ' columns after them take ordinals 3 to 5. Any code that reads this table by index
                ' instead of by name relies on that placement.
                .Add("PartConsumers_IndividualServices", GetType(Int32)).DefaultValue = 0
                .Add("PartConsumers_OtherConsumers", GetType(Int32)).DefaultValue = 0
                ' Every demographic column is an Int32 count, grouped by prefix. The prefixes are
                ' PartConsumers, Gender, Age band, Disability and Ethnicity, each with its own
                ' unknown or not-reported column.
                .Add("Gender_Male", GetType(Int32)).DefaultValue = 0
                .Add("Gender_Female", GetType(Int32)).DefaultValue = 0
                .Add("Gender_Unknown", GetType(Int32)).DefaultValue = 0
                ' The six Age columns, NotReported included, take ordinals 6 to 11. A band added
                ' or moved here shifts the ordinals of every Disability and Ethnicity column after
                ' it.
                .Add("Age_Under5", GetType(Int32)).DefaultValue = 0
                .Add("Age_5to19", GetType(Int32)).DefaultValue = 0
                .Add("Age_20to24", GetType(Int32)).DefaultValue = 0
                .Add("Age_25to59", GetType(Int32)).DefaultValue = 0
                .Add("Age_60andUp", GetType(Int32)).DefaultValue = 0
                .Add("Age_NotReported", GetType(Int32)).DefaultValue = 0
                ' The eight Disability columns take ordinals 12 to 19, with Other and Unknown as
                ' the last two.
                .Add("Disability_Cognitive", GetType(Int32)).DefaultValue = 0
                .Add("Disability_Mental", GetType(Int32)).DefaultValue = 0
                .Add("Disability_Physical", GetType(Int32)).DefaultValue = 0
                .Add("Disability_Hearing", GetType(Int32)).DefaultValue = 0
                .Add("Disability_Vision", GetType(Int32)).DefaultValue = 0
                .Add("Disability_Multiple", GetType(Int32)).DefaultValue = 0
                .Add("Disability_Other", GetType(Int32)).DefaultValue = 0
                .Add("Disability_Unknown", GetType(Int32)).DefaultValue = 0
                ' The eight Ethnicity columns take ordinals 20 to 27. Unknown sits at 25, before
                ' the Hispanic and NonHispanic pair at 26 and 27, so that pair is not the tail of
                ' the list that comes before it.
                .Add("Ethnicity_AfricanAmerican", GetType(Int32)).DefaultValue = 0
                .Add("Ethnicity_AmerIndian", GetType(Int32)).DefaultValue = 0
                .Add("Ethnicity_Asian", GetType(Int32)).DefaultValue = 0
                .Add("Ethnicity_Pacific", GetType(Int32)).DefaultValue = 0
                .Add("Ethnicity_White", GetType(Int32)).DefaultValue = 0
                .Add("Ethnicity_Unknown", GetType(Int32)).DefaultValue = 0
                ' Hispanic and NonHispanic are separate Int32 counts like every other column in
                ' the table. Nothing here ties their sum to the other Ethnicity columns or to the
                ' Gender totals.
                .Add("Ethnicity_Hispanic", GetType(Int32)).DefaultValue = 0
                .Add("Ethnicity_NonHispanic", GetType(Int32)).DefaultValue = 0
            End With
        End With

        'CommunityActivities
        With m_dsMIDataSet.Tables.Add("CommunityActivities")
            ' Area blocks follow a fixed order. Accessibility comes first, then Housing, AT,
            ' Education, Employment, HealthCare, OngoingCommunitySupports, Recreation, Relocation,
            ' Transportation and Other. The same area appears at other positions in
            ' CommunityOutcomes and ConsumerOutcomes, so ordinals in one table tell nothing about
            ' another.
            With .Columns
                ' SiteID is the only Int32 column here; every other column is either String or
                ' Decimal.
                .Add("SiteID", GetType(Int32)).DefaultValue = 0

                ' Each area in this table has one String _Entities column followed by the same six
                ' Decimal activity columns, always in the same order. 11 areas of 7 columns plus
                ' SiteID make 78 columns.
                .Add("Accessibility_Entities", GetType(String)).DefaultValue = ""
                ' For the area at zero-based position k, the _Entities column sits at ordinal 1 +
                ' 7k and its six activity columns follow it. For example, Housing at k = 1 has
                ' Housing_Entities at 8 and Housing_Collaboration at 9. Other at k = 10 starts at
                ' 71 and ends with Other_Other at 77, the last column.
                .Add("Accessibility_Collaboration", GetType(Decimal)).DefaultValue = 0
                .Add("Accessibility_CommunityEducation", GetType(Decimal)).DefaultValue = 0
                .Add("Accessibility_SystemsAdvocacy", GetType(Decimal)).DefaultValue = 0
                .Add("Accessibility_OutreachEfforts", GetType(Decimal)).DefaultValue = 0
                .Add("Accessibility_TechAssistance", GetType(Decimal)).DefaultValue = 0
                .Add("Accessibility_Other", GetType(Decimal)).DefaultValue = 0

                ' The _Entities columns are Strings with a default of "". A new row therefore
                ' reads an empty string there instead of DBNull, so string concatenation or a
                ' length check on the value works without a null test.
                .Add("Housing_Entities", GetType(String)).DefaultValue = ""
                .Add("Housing_Collaboration", GetType(Decimal)).DefaultValue = 0
                .Add("Housing_CommunityEducation", GetType(Decimal)).DefaultValue = 0
                .Add("Housing_SystemsAdvocacy", GetType(Decimal)).DefaultValue = 0
                .Add("Housing_OutreachEfforts", GetType(Decimal)).DefaultValue = 0
                .Add("Housing_TechAssistance", GetType(Decimal)).DefaultValue = 0
                .Add("Housing_Other", GetType(Decimal)).DefaultValue = 0

                .Add("AT_Entities", GetType(String)).DefaultValue = ""
                .Add("AT_Collaboration", GetType(Decimal)).DefaultValue = 0
                .Add("AT_CommunityEducation", GetType(Decimal)).DefaultValue = 0
                .Add("AT_SystemsAdvocacy", GetType(Decimal)).DefaultValue = 0
                .Add("AT_OutreachEfforts", GetType(Decimal)).DefaultValue = 0
                .Add("AT_TechAssistance", GetType(Decimal)).DefaultValue = 0
                .Add("AT_Other", GetType(Decimal)).DefaultValue = 0

                .Add("Education_Entities", GetType(String)).DefaultValue = ""
                .Add("Education_Collaboration", GetType(Decimal)).DefaultValue = 0
                .Add("Education_CommunityEducation", GetType(Decimal)).DefaultValue = 0
                .Add("Education_SystemsAdvocacy", GetType(Decimal)).DefaultValue = 0
                .Add("Education_OutreachEfforts", GetType(Decimal)).DefaultValue = 0
                .Add("Education_TechAssistance", GetType(Decimal)).DefaultValue = 0
                .Add("Education_Other", GetType(Decimal)).DefaultValue = 0

                .Add("Employment_Entities", GetType(String)).DefaultValue = ""
                .Add("Employment_Collaboration", GetType(Decimal)).DefaultValue = 0
                .Add("Employment_CommunityEducation", GetType(Decimal)).DefaultValue = 0
                .Add("Employment_SystemsAdvocacy", GetType(Decimal)).DefaultValue = 0
                .Add("Employment_OutreachEfforts", GetType(Decimal)).DefaultValue = 0
                .Add("Employment_TechAssistance", GetType(Decimal)).DefaultValue = 0
                .Add("Employment_Other", GetType(Decimal)).DefaultValue = 0

                .Add("HealthCare_Entities", GetType(String)).DefaultValue = ""
                .Add("HealthCare_Collaboration", GetType(Decimal)).DefaultValue = 0
                .Add("HealthCare_CommunityEducation", GetType(Decimal)).DefaultValue = 0
                .Add("HealthCare_SystemsAdvocacy", GetType(Decimal)).DefaultValue = 0
                .Add("HealthCare_OutreachEfforts", GetType(Decimal)).DefaultValue = 0
                .Add("HealthCare_TechAssistance", GetType(Decimal)).DefaultValue = 0
                .Add("HealthCare_Other", GetType(Decimal)).DefaultValue = 0

                .Add("OngoingCommunitySupports_Entities", GetType(String)).DefaultValue = ""
                .Add("OngoingCommunitySupports_Collaboration", GetType(Decimal)).DefaultValue = 0
                .Add("OngoingCommunitySupports_CommunityEducation", GetType(Decimal)).DefaultValue = 0
                .Add("OngoingCommunitySupports_SystemsAdvocacy", GetType(Decimal)).DefaultValue = 0
                .Add("OngoingCommunitySupports_OutreachEfforts", GetType(Decimal)).DefaultValue = 0
                .Add("OngoingCommunitySupports_TechAssistance", GetType(Decimal)).DefaultValue = 0
                .Add("OngoingCommunitySupports_Other", GetType(Decimal)).DefaultValue = 0

                .Add("Recreation_Entities", GetType(String)).DefaultValue = ""
                .Add("Recreation_Collaboration", GetType(Decimal)).DefaultValue = 0
                .Add("Recreation_CommunityEducation", GetType(Decimal)).DefaultValue = 0
                .Add("Recreation_SystemsAdvocacy", GetType(Decimal)).DefaultValue = 0
                .Add("Recreation_OutreachEfforts", GetType(Decimal)).DefaultValue = 0
                .Add("Recreation_TechAssistance", GetType(Decimal)).DefaultValue = 0
                .Add("Recreation_Other", GetType(Decimal)).DefaultValue = 0

                .Add("Relocation_Entities", GetType(String)).DefaultValue = ""
                .Add("Relocation_Collaboration", GetType(Decimal)).DefaultValue = 0
                .Add("Relocation_CommunityEducation", GetType(Decimal)).DefaultValue = 0
                .Add("Relocation_SystemsAdvocacy", GetType(Decimal)).DefaultValue = 0
                .Add("Relocation_OutreachEfforts", GetType(Decimal)).DefaultValue = 0
                .Add("Relocation_TechAssistance", GetType(Decimal)).DefaultValue = 0
                .Add("Relocation_Other", GetType(Decimal)).DefaultValue = 0

                .Add("Transportation_Entities", GetType(String)).DefaultValue = ""
                .Add("Transportation_Collaboration", GetType(Decimal)).DefaultValue = 0
                .Add("Transportation_CommunityEducation", GetType(Decimal)).DefaultValue = 0
                .Add("Transportation_SystemsAdvocacy", GetType(Decimal)).DefaultValue = 0
                .Add("Transportation_OutreachEfforts", GetType(Decimal)).DefaultValue = 0
                .Add("Transportation_TechAssistance", GetType(Decimal)).DefaultValue = 0
                .Add("Transportation_Other", GetType(Decimal)).DefaultValue = 0

                ' The area name Other combined with the activity suffix Other gives the column
                ' Other_Other. Any code that builds these names from area and activity parts
                ' produces that name for this pair.
                .Add("Other_Entities", GetType(String)).DefaultValue = ""
                .Add("Other_Collaboration", GetType(Decimal)).DefaultValue = 0
                .Add("Other_CommunityEducation", GetType(Decimal)).DefaultValue = 0
                .Add("Other_SystemsAdvocacy", GetType(Decimal)).DefaultValue = 0
                .Add("Other_OutreachEfforts", GetType(Decimal)).DefaultValue = 0
                .Add("Other_TechAssistance", GetType(Decimal)).DefaultValue = 0
                .Add("Other_Other", GetType(Decimal)).DefaultValue = 0
            End With
        End With

        'CommunityOutcomes
        With m_dsMIDataSet.Tables.Add("CommunityOutcomes")
            ' This table holds 20 columns: SiteID plus 19 Int32 outcome counts. Accessibility
            ' takes ordinals 1 to 3 and Other_Total takes ordinal 19.
            With .Columns
                ' As in the other tables, SiteID defaults to 0. A new row whose SiteID is never
                ' set therefore reads 0 instead of DBNull.
                .Add("SiteID", GetType(Int32)).DefaultValue = 0

                ' Unlike CommunityActivities, the areas here have differing sets of Int32 columns.
                ' Several have only a _Total column, and the area names are not the same as in
                ' that table, for example OngoingSupport_Total against OngoingCommunitySupports_.
                .Add("Accessibility_ModifiedPlan", GetType(Int32)).DefaultValue = 0
                .Add("Accessibility_ModifiedProgram", GetType(Int32)).DefaultValue = 0
                .Add("Accessibility_Other", GetType(Int32)).DefaultValue = 0

                ' Areas reduced to a single _Total column hold one count each. Code that walks
                ' this table by area cannot expect the activity-style sub-columns used in
                ' CommunityActivities.
                .Add("AT_Total", GetType(Int32)).DefaultValue = 0

                .Add("Education_Total", GetType(Int32)).DefaultValue = 0

                .Add("Employment_EmployersEducated", GetType(Int32)).DefaultValue = 0
                .Add("Employment_EmployersProviding", GetType(Int32)).DefaultValue = 0
                .Add("Employment_Other", GetType(Int32)).DefaultValue = 0

                .Add("HealthCare_Total", GetType(Int32)).DefaultValue = 0

                ' Here Housing comes after HealthCare at ordinals 10 and 11, while in
                ' CommunityActivities Housing is the second area. The same area therefore sits at
                ' different positions in each table.
                .Add("Housing_Increased", GetType(Int32)).DefaultValue = 0
                .Add("Housing_Other", GetType(Int32)).DefaultValue = 0

                .Add("OngoingSupport_Total", GetType(Int32)).DefaultValue = 0

                ' Transportation takes ordinals 13 to 16 and comes before Recreation_Total at 17
                ' and Relocation_Total at 18. CommunityActivities puts those two areas before
                ' Transportation.
                .Add("Transportation_ServiceExpandedGeo", GetType(Int32)).DefaultValue = 0
                .Add("Transportation_ServiceHoursExpanded", GetType(Int32)).DefaultValue = 0
                .Add("Transportation_ServiceIncreasedAccess", GetType(Int32)).DefaultValue = 0
                .Add("Transportation_Other", GetType(Int32)).DefaultValue = 0

                .Add("Recreation_Total", GetType(Int32)).DefaultValue = 0

                .Add("Relocation_Total", GetType(Int32)).DefaultValue = 0

                .Add("Other_Total", GetType(Int32)).DefaultValue = 0
            End With
        End With

        'ConsumerServices
        With m_dsMIDataSet.Tables.Add("ConsumerServices")
            ' This is the only table whose column count is not fixed here. Its width depends on
            ' how many members the two enums below hold when the method runs.
            With .Columns
                .Add("SiteID", GetType(Int32)).DefaultValue = 0

                ' The fixed Sum_ columns come in pairs per service, _Hours as Decimal and _Ind as
                ' Int32. 26 pairs plus SiteID make 53 columns before the generated ones are
                ' appended.
                .Add("Sum_Advocacy_Hours", GetType(Decimal)).DefaultValue = 0
                ' In each fixed pair the _Ind column comes after its _Hours column, one ordinal
                ' later. The generated pairs further down put _Ind first, so code that reads pairs
                ' by position must handle the two orders differently.
                .Add("Sum_Advocacy_Ind", GetType(Int32)).DefaultValue = 0

                .Add("Sum_AT_Hours", GetType(Decimal)).DefaultValue = 0
                .Add("Sum_AT_Ind", GetType(Int32)).DefaultValue = 0

                .Add("Sum_Childrens_Hours", GetType(Decimal)).DefaultValue = 0
                .Add("Sum_Childrens_Ind", GetType(Int32)).DefaultValue = 0

                .Add("Sum_Communication_Hours", GetType(Decimal)).DefaultValue = 0
                .Add("Sum_Communication_Ind", GetType(Int32)).DefaultValue = 0

                .Add("Sum_Counseling_Hours", GetType(Decimal)).DefaultValue = 0
                .Add("Sum_Counseling_Ind", GetType(Int32)).DefaultValue = 0

                .Add("Sum_Employment_Hours", GetType(Decimal)).DefaultValue = 0
                .Add("Sum_Employment_Ind", GetType(Int32)).DefaultValue = 0

                .Add("Sum_Family_Hours", GetType(Decimal)).DefaultValue = 0
                .Add("Sum_Family_Ind", GetType(Int32)).DefaultValue = 0

                ' This column is spelled Sum_Healthcare_, with a lowercase c, while the other
                ' tables use the prefix HealthCare_. Code that reads or writes these columns must
                ' use each name exactly as written.
                .Add("Sum_Healthcare_Hours", GetType(Decimal)).DefaultValue = 0
                .Add("Sum_Healthcare_Ind", GetType(Int32)).DefaultValue = 0

                .Add("Sum_Housing_Hours", GetType(Decimal)).DefaultValue = 0
                .Add("Sum_Housing_Ind", GetType(Int32)).DefaultValue = 0

                .Add("Sum_ILSkills_Hours", GetType(Decimal)).DefaultValue = 0
                .Add("Sum_ILSkills_Ind", GetType(Int32)).DefaultValue = 0

                .Add("Sum_IandR_Hours", GetType(Decimal)).DefaultValue = 0
                .Add("Sum_IandR_Ind", GetType(Int32)).DefaultValue = 0

                .Add("Sum_JobDevelopment_Hours", GetType(Decimal)).DefaultValue = 0
                .Add("Sum_JobDevelopment_Ind", GetType(Int32)).DefaultValue = 0

                .Add("Sum_JobPlacement_Hours", GetType(Decimal)).DefaultValue = 0
                .Add("Sum_JobPlacement_Ind", GetType(Int32)).DefaultValue = 0

                .Add("Sum_Mobility_Hours", GetType(Decimal)).DefaultValue = 0
                .Add("Sum_Mobility_Ind", GetType(Int32)).DefaultValue = 0

                .Add("Sum_Other_Hours", GetType(Decimal)).DefaultValue = 0
                .Add("Sum_Other_Ind", GetType(Int32)).DefaultValue = 0

                .Add("Sum_PAS_Hours", GetType(Decimal)).DefaultValue = 0
                .Add("Sum_PAS_Ind", GetType(Int32)).DefaultValue = 0

                .Add("Sum_Peer_Hours", GetType(Decimal)).DefaultValue = 0
                .Add("Sum_Peer_Ind", GetType(Int32)).DefaultValue = 0

                .Add("Sum_PersonalAssistance_Hours", GetType(Decimal)).DefaultValue = 0
                .Add("Sum_PersonalAssistance_Ind", GetType(Int32)).DefaultValue = 0

                .Add("Sum_Preventative_Hours", GetType(Decimal)).DefaultValue = 0
                .Add("Sum_Preventative_Ind", GetType(Int32)).DefaultValue = 0

                .Add("Sum_ProfessionalCounseling_Hours", GetType(Decimal)).DefaultValue = 0
                .Add("Sum_ProfessionalCounseling_Ind", GetType(Int32)).DefaultValue = 0

                .Add("Sum_Prostheses_Hours", GetType(Decimal)).DefaultValue = 0
                .Add("Sum_Prostheses_Ind", GetType(Int32)).DefaultValue = 0

                .Add("Sum_Recreational_Hours", GetType(Decimal)).DefaultValue = 0
                .Add("Sum_Recreational_Ind", GetType(Int32)).DefaultValue = 0

                .Add("Sum_Rehabilitation_Hours", GetType(Decimal)).DefaultValue = 0
                .Add("Sum_Rehabilitation_Ind", GetType(Int32)).DefaultValue = 0

                .Add("Sum_Therapeutic_Hours", GetType(Decimal)).DefaultValue = 0
                .Add("Sum_Therapeutic_Ind", GetType(Int32)).DefaultValue = 0

                .Add("Sum_Transportation_Hours", GetType(Decimal)).DefaultValue = 0
                .Add("Sum_Transportation_Ind", GetType(Int32)).DefaultValue = 0

                .Add("Sum_Youth_Hours", GetType(Decimal)).DefaultValue = 0
                .Add("Sum_Youth_Ind", GetType(Int32)).DefaultValue = 0

                'dim the arrays
                Dim strPriorityServiceArray() As String = System.Enum.GetNames(GetType(GARVADOR.Core.Constants.MIPriorityServiceAreas))
                ' Enum.GetValues returns values sorted by the same order that Enum.GetNames uses.
                ' Index i of the name array and of the value array therefore refer to the same
                ' enum member.
                Dim inPriorityServiceArray() As Integer = DirectCast(System.Enum. _
                                                            GetValues(GetType(GARVADOR.Core.Constants. _
                                                            MIPriorityServiceAreas)), Int32())

                ' The service code names become the middle part of each generated column name.
                ' Each name has to form a column name that does not collide with any column
                ' already in this table.
                Dim strServiceArray() As String = System.Enum.GetNames(GetType(GARVADOR.Core.Constants.MIConsumerServiceCodes))
                Dim inServiceArray() As Integer = DirectCast(System.Enum. _
                                                            GetValues(GetType(GARVADOR.Core.Constants. _
                                                            MIConsumerServiceCodes)), Int32())

                'now loop thru the arrays
                Dim inLoopPriority As Integer
                ' Both loop counters are declared outside the loops, and each For statement resets
                ' its counter to 0. The inner counter therefore restarts for every priority area.
                Dim inLoopService As Integer


                ' The number of generated columns is priority areas times services times two. For
                ' example, 3 priority areas and 5 services add 30 columns after the 53 fixed ones.
                ' Enum.GetNames returns names ordered by their underlying values, so column
                ' ordinals follow enum values, not declaration order. Adding or renaming an enum
                ' member adds or renames columns in this table.
                For inLoopPriority = 0 To strPriorityServiceArray.Length - 1
                    ' The service index changes fastest, so all columns for one priority area are
                    ' contiguous. With areas A and B and services X and Y, the order is A_X_Ind,
                    ' A_X_Hours, A_Y_Ind, A_Y_Hours, and then the same four for B. If either enum
                    ' has no members, its For runs from 0 to -1, zero times, and no columns are
                    ' generated.
                    For inLoopService = 0 To strServiceArray.Length - 1

                        ' Each pair of enum names yields two columns, "<priority>_<service>_Ind"
                        ' as Int32 and "<priority>_<service>_Hours" as Decimal. If a generated
                        ' name matches a column already in this table, such as SiteID or one of
                        ' the fixed Sum_ columns, Columns.Add throws DuplicateNameException and
                        ' the table is left partly built.
                        .Add(strPriorityServiceArray(inLoopPriority) & "_" & _
                             strServiceArray(inLoopService) & "_" & "Ind", GetType(Int32)).DefaultValue = 0

                        ' The Integer 0 default is stored as the column's Decimal type. Fractional
                        ' hours can therefore be added to it without rounding.
                        .Add(strPriorityServiceArray(inLoopPriority) & "_" & _
                             strServiceArray(inLoopService) & "_" & "Hours", GetType(Decimal)).DefaultValue = 0

                    Next
                Next

            End With
        End With

        'ConsumerOutcomes
        With m_dsMIDataSet.Tables.Add("ConsumerOutcomes")
            ' This table ends with 56 Int32 columns. The area blocks run from ordinal 1 to 31, the
            ' OCS pairs take 32 to 39, REL_Other takes 40, the single OCS counts take 41 to 46,
            ' Rec takes 47 to 49, Transportation takes 50 to 54 and Other_Total takes 55.
            With .Columns
                ' Accessibility_Other and Other_Total repeat names used in CommunityOutcomes.
                ' Column names only need to be unique within one table.
                .Add("SiteID", GetType(Int32)).DefaultValue = 0

                .Add("Accessibility_EnhancedGoods", GetType(Int32)).DefaultValue = 0
                .Add("Accessibility_EnhancedHome", GetType(Int32)).DefaultValue = 0
                .Add("Accessibility_Other", GetType(Int32)).DefaultValue = 0

                ' The AT block has six columns at ordinals 4 to 9. The spelling Aquired is part of
                ' these column names and must be matched exactly by any code that reads or writes
                ' them.
                .Add("AT_Aquired", GetType(Int32)).DefaultValue = 0
                .Add("AT_Funds", GetType(Int32)).DefaultValue = 0
                .Add("AT_Info", GetType(Int32)).DefaultValue = 0
                .Add("AT_IncreasedUse", GetType(Int32)).DefaultValue = 0
                .Add("AT_Repaired", GetType(Int32)).DefaultValue = 0
                .Add("AT_Other", GetType(Int32)).DefaultValue = 0

                .Add("Education_Aquired", GetType(Int32)).DefaultValue = 0
                .Add("Education_CompletedTraining", GetType(Int32)).DefaultValue = 0
                .Add("Education_EnrolledTraining", GetType(Int32)).DefaultValue = 0
                .Add("Education_IncreasedILSkills", GetType(Int32)).DefaultValue = 0
                .Add("Education_Other", GetType(Int32)).DefaultValue = 0

                ' Employment has the largest outcome block, eight columns at ordinals 15 to 22.
                ' Adding a column here shifts every ordinal from HealthCare to Other_Total.
                .Add("Employment_ImprovedJobStatus", GetType(Int32)).DefaultValue = 0
                .Add("Employment_IncreasedKnowledge", GetType(Int32)).DefaultValue = 0
                .Add("Employment_IncreasedWorkSearch", GetType(Int32)).DefaultValue = 0
                .Add("Employment_Maintained", GetType(Int32)).DefaultValue = 0
                .Add("Employment_Obtained", GetType(Int32)).DefaultValue = 0
                .Add("Employment_ObtainedViaMedicaid", GetType(Int32)).DefaultValue = 0
                .Add("Employment_ObtainedVolunteer", GetType(Int32)).DefaultValue = 0
                .Add("Employment_Other", GetType(Int32)).DefaultValue = 0

                ' These HealthCare columns use the spelling Acquired, while AT, Education,
                ' Housing, OCS and Transportation use Aquired. Lookups by name must follow each
                ' column as written.
                .Add("HealthCare_AcquiredIns", GetType(Int32)).DefaultValue = 0
                .Add("HealthCare_AcquiredHealthCare", GetType(Int32)).DefaultValue = 0
                .Add("HealthCare_IncreaseKnowledgeHealthy", GetType(Int32)).DefaultValue = 0
                .Add("HealthCare_Other", GetType(Int32)).DefaultValue = 0

                .Add("Housing_AquiredHousing", GetType(Int32)).DefaultValue = 0
                .Add("Housing_Financial", GetType(Int32)).DefaultValue = 0
                .Add("Housing_IncreasedKnowledge", GetType(Int32)).DefaultValue = 0
                .Add("Housing_SecuredCompliance", GetType(Int32)).DefaultValue = 0
                .Add("Housing_Other", GetType(Int32)).DefaultValue = 0

                ' The OCS columns come in Sub and UnSub pairs for each situation. REL_Other sits
                ' between the pairs and the remaining OCS columns, and column ordinals follow this
                ' written order.
                .Add("OCS_SubMaintained", GetType(Int32)).DefaultValue = 0
                .Add("OCS_UnSubMaintained", GetType(Int32)).DefaultValue = 0

                ' Each situation adds its Sub column before its UnSub column. Sub columns
                ' therefore fall on the even ordinals 32, 34, 36 and 38, and each UnSub column
                ' follows one ordinal later.
                .Add("OCS_SubMovedFromNursingHome", GetType(Int32)).DefaultValue = 0
                .Add("OCS_UnSubMovedFromNursingHome", GetType(Int32)).DefaultValue = 0

                .Add("OCS_SubMovedFromRestorative", GetType(Int32)).DefaultValue = 0
                .Add("OCS_UnSubMovedFromRestorative", GetType(Int32)).DefaultValue = 0

                .Add("OCS_SubMovedFromCorrective", GetType(Int32)).DefaultValue = 0
                .Add("OCS_UnSubMovedFromCorrective", GetType(Int32)).DefaultValue = 0

                ' REL_Other uses a prefix found nowhere else in this table. A search by the OCS_
                ' prefix skips it, even though it sits between OCS columns.
                .Add("REL_Other", GetType(Int32)).DefaultValue = 0

                ' These OCS columns are single counts, not Sub and UnSub pairs like the ones
                ' above.
                .Add("OCS_Prevented", GetType(Int32)).DefaultValue = 0
                ' The single OCS counts take ordinals 41 to 46, with OCS_Other last at 46.
                .Add("OCS_AquiredFinancial", GetType(Int32)).DefaultValue = 0
                .Add("OCS_AquiredPA", GetType(Int32)).DefaultValue = 0
                .Add("OCS_AquiredOther", GetType(Int32)).DefaultValue = 0
                .Add("OCS_IncreasedAwareness", GetType(Int32)).DefaultValue = 0
                .Add("OCS_Other", GetType(Int32)).DefaultValue = 0

                ' This table uses the Rec_ prefix for its recreation columns, while the other
                ' tables use Recreation_ or Sum_Recreational_. Code that matches areas across
                ' tables by prefix must map these names.
                .Add("Rec_KnowledgeAcquired", GetType(Int32)).DefaultValue = 0
                .Add("Rec_AccessAcquired", GetType(Int32)).DefaultValue = 0
                .Add("Rec_Other", GetType(Int32)).DefaultValue = 0

                ' The Transportation block takes ordinals 50 to 54 and ends with
                ' Transportation_Other. Other_Total at 55 is the last column in the table.
                .Add("Transportation_AquiredAccess", GetType(Int32)).DefaultValue = 0
                .Add("Transportation_AquiredFinances", GetType(Int32)).DefaultValue = 0
                .Add("Transportation_AquiredKnowledge", GetType(Int32)).DefaultValue = 0
                .Add("Transportation_AquiredSkills", GetType(Int32)).DefaultValue = 0
                .Add("Transportation_Other", GetType(Int32)).DefaultValue = 0
                ' Other_Total is the only column here with a _Total suffix. Every other area in
                ' this table ends with an _Other column.
                .Add("Other_Total", GetType(Int32)).DefaultValue = 0
            End With
        End With

    End Sub
#End Region

End Class
