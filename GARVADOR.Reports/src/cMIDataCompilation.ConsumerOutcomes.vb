' Counts, for one reporting period, the consumer goals finished by the people in m_oPeople and
' stores the totals as a single summary row in the ConsumerOutcomes table of m_dsMIDataSet. For
' each person a goal history collection is loaded for the period, and each goal that passes the
' date and score filter adds one to the column picked by its StandardGoalID. The start and stop
' dates, people collection, data set and data client must already be set on the instance before
' this method is called. Status bar events report progress, one step per person.
Option Strict Off
Option Explicit On

Imports fenvibex.DataTools
Imports GARVADOR.Core

Partial Public Class cMIDataCompilation
    Inherits cReportBase

    'Start date and time for this report
    'Stop date and time for this report
    'Member to store reference to the data set we are working with
    'Collection of People

    Public Function CalculateConsumerOutcomes() As Boolean
        'Purpose: Populates the member Dataset with Consumer Outcomes
        Dim oPerson As cPerson
        ' A single row collects the totals for all people together; it is not one row per person.
        Dim dr As DataRow
        Dim oHistory As cConsumerGoalHistory
        Dim oGoals As cColConsumerGoalHistory

        'Show Status Bar Block
        RaiseEventStatusBarText("Calculating Consumer Outcomes")
        ' The progress range equals the number of people because progress is raised once at the
        ' end of each person's pass.
        RaiseEventStatusBarInitProgress(m_oPeople.Count)

        ' If anything fails, the summary row is never added to the table, because Rows.Add runs
        ' only after the loop ends.
        Try
            'Set up Our Row
            dr = m_dsMIDataSet.Tables("ConsumerOutcomes").NewRow()

            'Each Person
            For Each oPerson In m_oPeople

                ' A fresh collection is built for each person, so goals from one person never
                ' carry into the next.
                oGoals = New cColConsumerGoalHistory(m_oApp.DataClient, False)
                oGoals.CollectByPersonIDDuringPeriod(oPerson.PersonID, m_dThisStartDate, m_dThisStopDate, 0)

                'Each Goal History
                For Each oHistory In oGoals
                    'are we interested in this goal?
                    If oHistory.GoalFinishDate >= m_dThisStartDate AndAlso
                        oHistory.GoalFinishDate < m_dThisStopDate AndAlso
                        oHistory.OutcomeScore <> -1 Then

                        'Add to Our Counter
                        Select Case oHistory.StandardGoalID
                            ' IDs map one-to-one onto the columns; each qualifying goal adds
                            ' exactly 1 to one column.
                            Case 1
                                dr("Accessibility_EnhancedGoods") += 1
                            Case 2
                                dr("Accessibility_EnhancedHome") += 1
                            Case 3
                                dr("Accessibility_Other") += 1
                            Case 4
                                dr("AT_Aquired") += 1
                            Case 5
                                dr("AT_Funds") += 1
                            Case 6
                                dr("AT_Info") += 1
                            Case 7
                                dr("AT_IncreasedUse") += 1
                            Case 8
                                dr("AT_Repaired") += 1
                            Case 9
                                dr("AT_Other") += 1
                            Case 10
                                dr("Education_Aquired") += 1
                            Case 11
                                dr("Education_CompletedTraining") += 1
                            Case 12
                                dr("Education_EnrolledTraining") += 1
                            Case 13
                                dr("Education_IncreasedILSkills") += 1
                            Case 14
                                dr("Education_Other") += 1
                            Case 15
                                dr("Employment_ImprovedJobStatus") += 1
                            Case 16
                                dr("Employment_IncreasedKnowledge") += 1
                            Case 17
                                dr("Employment_IncreasedWorkSearch") += 1
                            Case 18
                                dr("Employment_Maintained") += 1
                            Case 19
                                dr("Employment_Obtained") += 1
                            Case 20
                                dr("Employment_ObtainedViaMedicaid") += 1
                            Case 21
                                dr("Employment_ObtainedVolunteer") += 1
                            Case 22
                                dr("Employment_Other") += 1
                            Case 23
                                dr("HealthCare_AcquiredIns") += 1
                            Case 24
                                dr("HealthCare_AcquiredHealthCare") += 1
                            Case 25
                                dr("HealthCare_IncreaseKnowledgeHealthy") += 1
                            Case 26
                                dr("HealthCare_Other") += 1
                            Case 27
                                dr("Housing_AquiredHousing") += 1
                            Case 28
                                dr("Housing_Financial") += 1
                            Case 29
                                dr("Housing_IncreasedKnowledge") += 1
                            Case 30
                                dr("Housing_SecuredCompliance") += 1
                            Case 31
                                dr("Housing_Other") += 1
                            ' OCS_ columns are fed by two separate ID ranges, 32 to 36 here and 40
                            ' to 48 further down.
                            Case 32
                                dr("OCS_AquiredFinancial") += 1
                            Case 33
                                dr("OCS_AquiredPA") += 1
                            Case 34
                                dr("OCS_AquiredOther") += 1
                            Case 35
                                dr("OCS_IncreasedAwareness") += 1
                            Case 36
                                dr("OCS_Other") += 1
                            Case 37
                                dr("Rec_KnowledgeAcquired") += 1
                            Case 38
                                dr("Rec_AccessAcquired") += 1
                            Case 39
                                dr("Rec_Other") += 1
                            ' IDs 40 through 47 come in Sub/UnSub pairs, with the Sub column on
                            ' each even ID and the UnSub column on the following odd one.
                            Case 40
                                dr("OCS_SubMaintained") += 1
                            Case 41
                                dr("OCS_UnSubMaintained") += 1
                            Case 42
                                dr("OCS_SubMovedFromNursingHome") += 1
                            Case 43
                                dr("OCS_UnSubMovedFromNursingHome") += 1
                            Case 44
                                dr("OCS_SubMovedFromCorrective") += 1
                            Case 45
                                dr("OCS_UnSubMovedFromCorrective") += 1
                            Case 46
                                dr("OCS_SubMovedFromRestorative") += 1
                            Case 47
                                dr("OCS_UnSubMovedFromRestorative") += 1
                            Case 48
                                dr("OCS_Prevented") += 1
                            Case 49
                                dr("REL_Other") += 1
                            Case 50
                                dr("Transportation_AquiredAccess") += 1
                            Case 51
                                dr("Transportation_AquiredFinances") += 1
                            Case 52
                                dr("Transportation_AquiredKnowledge") += 1
                            Case 53
                                dr("Transportation_AquiredSkills") += 1
                            ' 54 is the highest ID counted. Because there is no Case Else, a goal
                            ' whose ID is 0, 55 or higher passes the filter but adds to no column.
                            Case 54
                                dr("Transportation_Other") += 1
                        End Select
                    End If
                Next oHistory
                ' The reference is released before the next person's collection is created.
                oGoals = Nothing

                'Increase progress bar
                RaiseEventStatusBarIncreaseProgress()
            Next

            'Add Row
            m_dsMIDataSet.Tables("ConsumerOutcomes").Rows.Add(dr)

            ' On the shown paths the function either returns True here or raises the caught
            ' exception again, so callers never receive False from it.
            CalculateConsumerOutcomes = True
        Catch ex As Exception
            ' The exception is passed on to the caller unchanged, without any extra handling here.
            Throw ex
        End Try
    End Function

End Class
