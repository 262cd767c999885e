' Builds the yearly people-served, county and demographic statistics for the export in two passes
' over the collected people, writing into m_dsVESIDDataSet. The first pass sorts each person who
' was active in the window between m_dThisStartDate and m_dThisStopDate. It uses ContactID,
' disability, consumer and inactive dates, an IR-service check and funding source to pick counters
' on one PeopleServed row. It also adds or updates CountiesServed rows and records consumers in
' People. SQL scalar queries then add business and community education counts. The second pass
' walks People to tally age, gender, race, employment, education and veteran status on one
' DemographicData row.
Imports GARVADOR.Core
Imports GARVADOR.Core.Constants
Imports GARVADOR.Core.RefTableConstants
Imports fenvibex.DataTools
Partial Public Class cNYACCESExport
    Inherits cReportBase



    ''' <summary>
    ''' Returns True when both passes finish; every exception is rethrown, so a caller sees either
    ''' True or an exception, never False.
    ''' </summary>
    Public Function CollectStatisticData() As Boolean
        Try
            Dim p As cPerson
            Dim cP As cColPerson
            Dim rDemo As DataRow
            Dim rPeopleServed As DataRow
            Dim AgeThisStopDate As Integer


            cP = New cColPerson(m_oApp.DataClient, False)

            Dim CountyName As Object
            Dim CountyState As Object

            RaiseEventStatusBarText("Finding Consumers")
            ' A range of 1 gives the progress bar something to show while the collection loads; it
            ' is re-initialised with the real count once the people are known.
            RaiseEventStatusBarInitProgress(1)

            ' The collection is limited by county and stop date only when m_sCountyIDs is
            ' non-empty; otherwise CollectAll gets an empty ID list and Date.MinValue.
            If m_sCountyIDs.Length > 0 Then


                cP.CollectAll(m_sCountyIDs, m_dThisStopDate)
            Else
                cP.CollectAll("", Date.MinValue)
            End If


            RaiseEventStatusBarInitProgress(cP.Count)

            ' Both rows are created once and stay detached until the end of the method, so every
            ' += below accumulates on them across all people. The += updates depend on each
            ' counter column already holding a numeric value when NewRow is called.
            rDemo = m_dsVESIDDataSet.Tables("DemographicData").NewRow
            rPeopleServed = m_dsVESIDDataSet.Tables("PeopleServed").NewRow

            Dim cnt As Integer = 0
            ' Set to True for each active person and cleared by branches that decide the person
            ' did not count; after classification it alone decides whether the person is added to
            ' the county tallies.
            Dim ServedThisYear As Boolean = 0
            Dim RetCnt As Integer = 0

            For Each p In cP
                ' Reset for every person so the ADP flag reflects only this run's window; the
                ' collection is later kept in m_AllPeople with these flags set.
                p.ADP = False
                'Been conected to an active contact at some point during the year
                If p.ActiveDuringPeriod(m_dThisStartDate, m_dThisStopDate, False) = True Then
                    ' Only people active in the window are classified and counted; everyone else
                    ' just advances the progress bar.
                    p.ADP = True
                    ServedThisYear = True

                    ' ContactID 1 and 7 go through consumer logic, 10 through business logic, 2
                    ' through the family member counters, and any other value through the
                    ' no-disability business counters. At most one of the three with-disability
                    ' tallies (CSR here, IR at 119, IR after the Select) is reached per person.
                    Select Case p.ContactID
                        Case 1, 7 'Consumer OR Segregated Program Consumer
                            ' A ContactID 7 person with no inactive date from the start date
                            ' onward skips the CSR counting and falls to the block at 112.
                            ' ContactID 1, and ContactID 7 that did become inactive, are counted
                            ' here as CSR unless they became a consumer after the stop date.
                            If p.ContactID = 7 AndAlso p.BecameInactiveDuringPeriod(m_dThisStartDate, Date.MaxValue) = False Then

                            ElseIf p.BecameConsumerDuringPeriod(m_dThisStopDate, Date.MaxValue) = False Then
                                ' A CSR person raises both the overall with-disabilities total and
                                ' the CSR total; the funding breakdown below raises one CSR column
                                ' and one Tot column.
                                rPeopleServed("PeopleServed_WDisabilities") += 1


                                rPeopleServed("PeopleServed_WDisabilitiesCSRTot") += 1


                                ' The funding split is the same wherever it appears: VR and other
                                ' both give Mult, VR only gives VR, then OtherFundedMultiple gives
                                ' Mult, other only gives Other, and neither gives VR. Example:
                                ' VRFunded False, OtherFunded True, OtherFundedMultiple True lands
                                ' in Mult, because the multiple test runs before the other-only
                                ' test.
                                Dim ConnectedToVR As Boolean = False
                                Dim ConnectedToOther As Boolean = False


                                If VRFunded(p.PersonID) = True Then
                                    ConnectedToVR = True
                                End If

                                If OtherFunded(p.PersonID) = True Then
                                    ConnectedToOther = True
                                End If


                                ' ConnectedToVR <> False is the same test as ConnectedToVR = True,
                                ' so this branch needs both funding flags set.
                                If ConnectedToOther = True And ConnectedToVR <> False Then
                                    rPeopleServed("PeopleServed_WDisabilitiesCSRMult") += 1
                                    rPeopleServed("PeopleServed_WDisabilitiesTotMult") += 1
                                ElseIf ConnectedToVR = True And ConnectedToOther = False Then
                                    rPeopleServed("PeopleServed_WDisabilitiesCSRVR") += 1
                                    rPeopleServed("PeopleServed_WDisabilitiesTotVR") += 1
                                ElseIf OtherFundedMultiple(p.PersonID) = True Then
                                    rPeopleServed("PeopleServed_WDisabilitiesCSRMult") += 1
                                    rPeopleServed("PeopleServed_WDisabilitiesTotMult") += 1
                                ElseIf ConnectedToOther = True And ConnectedToVR = False Then


                                    rPeopleServed("PeopleServed_WDisabilitiesCSROther") += 1
                                    rPeopleServed("PeopleServed_WDisabilitiesTotOther") += 1

                                Else
                                    rPeopleServed("PeopleServed_WDisabilitiesCSRVR") += 1
                                    rPeopleServed("PeopleServed_WDisabilitiesTotVR") += 1
                                End If

                                ' Counted as started since the window opened when the person was
                                ' entered on or after the start date and did not become a consumer
                                ' after the stop date, or became a consumer inside the window.
                                ' Such people join People with the third argument True; returning
                                ' consumers join with False.
                                If (p.DateEntered >= m_dThisStartDate AndAlso p.BecameConsumerDuringPeriod(m_dThisStopDate, Date.MaxValue) = False) OrElse p.BecameConsumerDuringPeriod(m_dThisStartDate, m_dThisStopDate) = True Then
                                    rPeopleServed("PeopleServed_CSRsStartedSince") += 1
                                    People.Add(New cReportBase.Consumer(p, False, True))
                                Else
                                    If p.BecameConsumerDuringPeriod(m_dThisStopDate, Date.MaxValue) = True Then
                                        ServedThisYear = False
                                    Else

                                        ' Within this method, People gets new entries only here
                                        ' and at 99, so the demographic pass covers only ContactID
                                        ' 1 and 7 people counted as CSR.
                                        rPeopleServed("PeopleServed_CSRReturningServerPriorYear") += 1
                                        People.Add(New cReportBase.Consumer(p, False, False))
                                    End If
                                End If
                                ' Leaving the Select skips the block at 112, so a CSR-counted
                                ' person is not tallied again under the IR columns.
                                Exit Select
                            End If

                            ' Reached by ContactID 7 people not counted as CSR, and by ContactID 1
                            ' people who became a consumer after the stop date. It applies only to
                            ' ContactID 7 or to people who became inactive before the start date.
                            ' Those without a disability (DBNull or Integer.MinValue) add to
                            ' NonDisBusiness, with no funding breakdown here.
                            If p.ContactID = 7 OrElse p.BecameInactiveDuringPeriod(Date.MinValue, m_dThisStartDate) Then
                                If IsDBNull(p.DisabilityID) OrElse p.DisabilityID = Integer.MinValue Then
                                    rPeopleServed("PeopleServed_NonDisBusiness") += 1
                                End If


                                'PEOPLE SERVED : Consumers with a disability
                                If IsDBNull(p.DisabilityID) = False AndAlso p.DisabilityID > Integer.MinValue AndAlso p.BecameConsumerDuringPeriod(m_dThisStopDate, Date.MaxValue) = False Then
                                    ' A person with a disability counts in the IR columns only if
                                    ' NYReceivedIRService reports a service inside the window;
                                    ' otherwise ServedThisYear is cleared and the person is left
                                    ' out of the county tallies.
                                    If ReportingFunctions.NYReceivedIRService(m_oApp.DataClient, p.PersonID, m_dThisStartDate, m_dThisStopDate) = True Then
                                        rPeopleServed("PeopleServed_WDisabilities") += 1
                                        rPeopleServed("PeopleServed_WDisabilitiesIRTot") += 1

                                        Dim ConnectedToVR As Boolean = False
                                        Dim ConnectedToOther As Boolean = False


                                        If VRFunded(p.PersonID) = True Then
                                            ConnectedToVR = True
                                        End If

                                        If OtherFunded(p.PersonID) = True Then
                                            ConnectedToOther = True
                                        End If


                                        If ConnectedToOther = True And ConnectedToVR <> False Then
                                            rPeopleServed("PeopleServed_WDisabilitiesIRMult") += 1
                                            rPeopleServed("PeopleServed_WDisabilitiesTotMult") += 1
                                        ElseIf ConnectedToVR = True And ConnectedToOther = False Then
                                            rPeopleServed("PeopleServed_WDisabilitiesIRVR") += 1
                                            rPeopleServed("PeopleServed_WDisabilitiesTotVR") += 1
                                        ElseIf OtherFundedMultiple(p.PersonID) = True Then
                                            rPeopleServed("PeopleServed_WDisabilitiesIRMult") += 1
                                            rPeopleServed("PeopleServed_WDisabilitiesTotMult") += 1
                                        ElseIf ConnectedToOther = True And ConnectedToVR = False Then
                                            rPeopleServed("PeopleServed_WDisabilitiesIROther") += 1
                                            rPeopleServed("PeopleServed_WDisabilitiesTotOther") += 1
                                        Else
                                            rPeopleServed("PeopleServed_WDisabilitiesIRVR") += 1
                                            rPeopleServed("PeopleServed_WDisabilitiesTotVR") += 1
                                        End If

                                    Else
                                        ServedThisYear = False
                                    End If
                                End If

                            End If
                        ' A ContactID 10 person without a disability adds to NonDisBusiness with a
                        ' funding breakdown and keeps ServedThisYear True. One with a disability
                        ' counts under IR only with an IR service in the window.
                        Case 10 'Business
                            If IsDBNull(p.DisabilityID) OrElse p.DisabilityID = Integer.MinValue Then
                                rPeopleServed("PeopleServed_NonDisBusiness") += 1

                                Dim ConnectedToVR As Boolean = False
                                Dim ConnectedToOther As Boolean = False


                                If VRFunded(p.PersonID) = True Then
                                    ConnectedToVR = True
                                End If

                                If OtherFunded(p.PersonID) = True Then
                                    ConnectedToOther = True
                                End If


                                If ConnectedToOther = True And ConnectedToVR <> False Then
                                    rPeopleServed("PeopleServed_NonDisBusinessMult") += 1
                                ElseIf ConnectedToVR = True And ConnectedToOther = False Then
                                    rPeopleServed("PeopleServed_NonDisBusinessVR") += 1
                                ElseIf OtherFundedMultiple(p.PersonID) = True Then
                                    rPeopleServed("PeopleServed_NonDisBusinessMult") += 1
                                ElseIf ConnectedToOther = True And ConnectedToVR = False Then
                                    rPeopleServed("PeopleServed_NonDisBusinessOther") += 1
                                Else
                                    rPeopleServed("PeopleServed_NonDisBusinessVR") += 1
                                End If
                            End If


                            'PEOPLE SERVED : Consumers with a disability
                            If IsDBNull(p.DisabilityID) = False AndAlso p.DisabilityID > Integer.MinValue Then
                                ' Unlike the consumer block at 119, this IR check ignores consumer
                                ' dates; a business contact with a disability is counted whenever
                                ' an IR service falls in the window.
                                If ReportingFunctions.NYReceivedIRService(m_oApp.DataClient, p.PersonID, m_dThisStartDate, m_dThisStopDate) = True Then
                                    rPeopleServed("PeopleServed_WDisabilities") += 1
                                    rPeopleServed("PeopleServed_WDisabilitiesIRTot") += 1

                                    Dim ConnectedToVR As Boolean = False
                                    Dim ConnectedToOther As Boolean = False


                                    If VRFunded(p.PersonID) = True Then
                                        ConnectedToVR = True
                                    End If

                                    If OtherFunded(p.PersonID) = True Then
                                        ConnectedToOther = True
                                    End If


                                    If ConnectedToOther = True And ConnectedToVR <> False Then
                                        rPeopleServed("PeopleServed_WDisabilitiesIRMult") += 1
                                        rPeopleServed("PeopleServed_WDisabilitiesTotMult") += 1
                                    ElseIf ConnectedToVR = True And ConnectedToOther = False Then
                                        rPeopleServed("PeopleServed_WDisabilitiesIRVR") += 1
                                        rPeopleServed("PeopleServed_WDisabilitiesTotVR") += 1
                                    ElseIf OtherFundedMultiple(p.PersonID) = True Then
                                        rPeopleServed("PeopleServed_WDisabilitiesIRMult") += 1
                                        rPeopleServed("PeopleServed_WDisabilitiesTotMult") += 1
                                    ElseIf ConnectedToOther = True And ConnectedToVR = False Then
                                        rPeopleServed("PeopleServed_WDisabilitiesIROther") += 1
                                        rPeopleServed("PeopleServed_WDisabilitiesTotOther") += 1
                                    Else
                                        rPeopleServed("PeopleServed_WDisabilitiesIRVR") += 1
                                        rPeopleServed("PeopleServed_WDisabilitiesTotVR") += 1
                                    End If
                                Else
                                    ' No IR service in the window: RetCnt goes up and the person
                                    ' is left out of the county tallies.
                                    RetCnt += 1
                                    ServedThisYear = False
                                End If
                            End If


                        ' ContactID 2 is counted under the family member columns with no
                        ' disability or IR-service check, so every active ContactID 2 person adds
                        ' one here and one funding column.
                        Case 2
                            rPeopleServed("PeopleServed_FamilyMembers") += 1

                            Dim ConnectedToVR As Boolean = False
                            Dim ConnectedToOther As Boolean = False


                            If VRFunded(p.PersonID) = True Then
                                ConnectedToVR = True
                            End If

                            If OtherFunded(p.PersonID) = True Then
                                ConnectedToOther = True
                            End If


                            If ConnectedToOther = True And ConnectedToVR <> False Then
                                rPeopleServed("PeopleServed_FamilyMembersMult") += 1
                            ElseIf ConnectedToVR = True And ConnectedToOther = False Then
                                rPeopleServed("PeopleServed_FamilyMembersVR") += 1
                            ElseIf OtherFundedMultiple(p.PersonID) = True Then
                                rPeopleServed("PeopleServed_FamilyMembersMult") += 1
                            ElseIf ConnectedToOther = True And ConnectedToVR = False Then
                                rPeopleServed("PeopleServed_FamilyMembersOther") += 1
                            Else
                                rPeopleServed("PeopleServed_FamilyMembersVR") += 1
                            End If

                        Case Else
                            ' Other ContactID values without a disability are tallied like
                            ' business contacts. Those with a disability add to no counter and are
                            ' removed from the county tallies.
                            If IsDBNull(p.DisabilityID) OrElse p.DisabilityID = Integer.MinValue Then
                                rPeopleServed("PeopleServed_NonDisBusiness") += 1
                                Dim ConnectedToVR As Boolean = False
                                Dim ConnectedToOther As Boolean = False


                                If VRFunded(p.PersonID) = True Then
                                    ConnectedToVR = True
                                End If

                                If OtherFunded(p.PersonID) = True Then
                                    ConnectedToOther = True
                                End If


                                If ConnectedToOther = True And ConnectedToVR <> False Then
                                    rPeopleServed("PeopleServed_NonDisBusinessMult") += 1
                                ElseIf ConnectedToVR = True And ConnectedToOther = False Then
                                    rPeopleServed("PeopleServed_NonDisBusinessVR") += 1
                                ElseIf OtherFundedMultiple(p.PersonID) = True Then
                                    rPeopleServed("PeopleServed_NonDisBusinessMult") += 1
                                ElseIf ConnectedToOther = True And ConnectedToVR = False Then
                                    rPeopleServed("PeopleServed_NonDisBusinessOther") += 1
                                Else
                                    rPeopleServed("PeopleServed_NonDisBusinessVR") += 1
                                End If
                            Else
                                ServedThisYear = False
                            End If
                    End Select

                    ' Catches ContactID 1 and 7 people who became a consumer after the stop date.
                    ' Both the CSR branch and the IR block at 119 require that test to be False,
                    ' so no one reaches two of these with-disability tallies. With a disability
                    ' and an IR service in the window they count under IR; otherwise only
                    ' ServedThisYear is cleared.
                    If p.ContactID = 1 Or p.ContactID = 7 Then
                        If p.BecameConsumerDuringPeriod(m_dThisStopDate, Date.MaxValue) = True Then
                            If IsDBNull(p.DisabilityID) = False AndAlso p.DisabilityID > Integer.MinValue Then


                                If ReportingFunctions.NYReceivedIRService(m_oApp.DataClient, p.PersonID, m_dThisStartDate, m_dThisStopDate) = True Then
                                    rPeopleServed("PeopleServed_WDisabilities") += 1
                                    rPeopleServed("PeopleServed_WDisabilitiesIRTot") += 1

                                    Dim ConnectedToVR As Boolean = False
                                    Dim ConnectedToOther As Boolean = False


                                    If VRFunded(p.PersonID) = True Then
                                        ConnectedToVR = True
                                    End If

                                    If OtherFunded(p.PersonID) = True Then
                                        ConnectedToOther = True
                                    End If


                                    If ConnectedToOther = True And ConnectedToVR <> False Then
                                        rPeopleServed("PeopleServed_WDisabilitiesIRMult") += 1
                                        rPeopleServed("PeopleServed_WDisabilitiesTotMult") += 1
                                    ElseIf ConnectedToVR = True And ConnectedToOther = False Then
                                        rPeopleServed("PeopleServed_WDisabilitiesIRVR") += 1
                                        rPeopleServed("PeopleServed_WDisabilitiesTotVR") += 1
                                    ElseIf OtherFundedMultiple(p.PersonID) = True Then
                                        rPeopleServed("PeopleServed_WDisabilitiesIRMult") += 1
                                        rPeopleServed("PeopleServed_WDisabilitiesTotMult") += 1
                                    ElseIf ConnectedToOther = True And ConnectedToVR = False Then
                                        rPeopleServed("PeopleServed_WDisabilitiesIROther") += 1
                                        rPeopleServed("PeopleServed_WDisabilitiesTotOther") += 1
                                    Else
                                        rPeopleServed("PeopleServed_WDisabilitiesIRVR") += 1
                                        rPeopleServed("PeopleServed_WDisabilitiesTotVR") += 1
                                    End If
                                Else
                                    ServedThisYear = False
                                End If
                            End If
                        End If
                    End If
                    ' A DBNull ContactID keeps the person out of the county tallies even though
                    ' they were classified above.
                    If IsDBNull(p.ContactID) Then
                        ServedThisYear = False
                    End If

                    Dim CountyID As Integer
                    ' The county is taken as of the stop date; an ID of zero or less skips the
                    ' county tallies for this person.
                    CountyID = ReportingFunctions.CountyIDByReportDate(m_oApp.DataClient, p.PersonID, m_dThisStopDate)

                    If CountyID > 0 Then


                        If ServedThisYear = True Then
                            ' A county with no row yet gets a new row with NumServed 1 and exactly
                            ' one funding column set to 1, chosen by the same funding split as the
                            ' counters above. Later people from the same county increment that row
                            ' instead.
                            If dsVesid.Tables("CountiesServed").Select("CountyID = " & CountyID).Length = 0 Then
                                Dim rCounty As DataRow
                                rCounty = m_dsVESIDDataSet.Tables("CountiesServed").NewRow


                                rCounty("CountyID") = CountyID

                                CountyName = ReportingFunctions.CountyName(m_oApp.DataClient, CountyID)
                                CountyState = ReportingFunctions.CountyStateName(m_oApp.DataClient, CountyID)

                                ' An empty county name is shown as "Unknown"; the state name is
                                ' still appended after a comma.
                                If CStr(CountyName).Equals(String.Empty) Then CountyName = "Unknown"

                                rCounty("County") = CStr(CountyName & ", " & CountyState)

                                ' Only the funding column picked below is set on the new row; the
                                ' other two keep whatever value NewRow gave them, and the += at
                                ' 404 to 412 depends on that value being numeric.
                                rCounty("NumServed") = 1


                                Dim ConnectedToVR As Boolean = False
                                Dim ConnectedToOther As Boolean = False

                                If VRFunded(p.PersonID) = True Then
                                    ConnectedToVR = True
                                End If
                                If OtherFunded(p.PersonID) = True Then
                                    ConnectedToOther = True
                                End If
                                If ConnectedToOther = True And ConnectedToVR <> False Then
                                    rCounty("CountyMult") = 1
                                ElseIf ConnectedToVR = True And ConnectedToOther = False Then
                                    rCounty("CountyVR") = 1
                                ElseIf OtherFundedMultiple(p.PersonID) = True Then
                                    rCounty("CountyMult") = 1
                                ElseIf ConnectedToOther = True And ConnectedToVR = False Then
                                    rCounty("CountyOther") = 1
                                Else
                                    rCounty("CountyVR") = 1
                                End If


                                ' Adding the row now lets the next person from this county find it
                                ' by CountyID instead of creating a second row.
                                m_dsVESIDDataSet.Tables("CountiesServed").Rows.Add(rCounty)
                            Else
                                Dim rCounty As DataRow
                                ' Each matching row gets one more served person plus one in the
                                ' funding column picked by the same split; the
                                ' add-only-when-none-found rule above keeps this normally to a
                                ' single row.
                                For Each rCounty In dsVesid.Tables("CountiesServed").Select("CountyID = " & CountyID)
                                    rCounty("NumServed") += 1


                                    Dim ConnectedToVR As Boolean = False
                                    Dim ConnectedToOther As Boolean = False

                                    If VRFunded(p.PersonID) = True Then
                                        ConnectedToVR = True
                                    End If
                                    If OtherFunded(p.PersonID) = True Then
                                        ConnectedToOther = True
                                    End If
                                    If ConnectedToOther = True And ConnectedToVR <> False Then
                                        rCounty("CountyMult") += 1
                                    ElseIf ConnectedToVR = True And ConnectedToOther = False Then
                                        rCounty("CountyVR") += 1
                                    ElseIf OtherFundedMultiple(p.PersonID) = True Then
                                        rCounty("CountyMult") += 1
                                    ElseIf ConnectedToOther = True And ConnectedToVR = False Then
                                        rCounty("CountyOther") += 1
                                    Else
                                        rCounty("CountyVR") += 1
                                    End If
                                Next
                            End If
                        End If
                    End If

                    cnt = cnt + 1
                End If

                RaiseEventStatusBarIncreaseProgress()
            Next p

            m_AllPeople = New cColPerson(m_oApp.DataClient, False)
            ' The field ends up referencing the collection walked above, so the ADP flags set in
            ' the first pass stay reachable through m_AllPeople.
            m_AllPeople = cP
            cP = Nothing

            ' Computed after the loop, because the three parts are only final then. Example: 12
            ' with disabilities, 3 family members and 5 non-disability business contacts give a
            ' total of 20.
            rPeopleServed("PeopleServed_TotalReceiving") = rPeopleServed("PeopleServed_WDisabilities") + rPeopleServed("PeopleServed_FamilyMembers") + rPeopleServed("PeopleServed_NonDisBusiness")

            Dim SQL As String
            Dim oTest As Object
            ' Counts distinct non-null OrganizationID values in Work Log dated within the window,
            ' both bounds inclusive, using #…# date literals.
            SQL = "SELECT Count(OrganizationID) From (Select DISTINCT [Work Log].OrganizationID From [Work Log] WHERE ((([Work Log].Date)>=#" & m_dThisStartDate & "# And ([Work Log].Date)<=#" & m_dThisStopDate & "#) AND (([Work Log].OrganizationID) Is Not Null)));"
            oTest = m_oApp.DataClient.ExecuteScalar(SQL)
            ' A DBNull scalar is treated as zero so CInt does not fail.
            If IsDBNull(oTest) Then oTest = 0
            rPeopleServed("PeopleServed_BusinessesAgencies") = CInt(oTest)


            ' Sums NumberofAttendees for Outreach rows flagged CommEd inside the window; SUM over
            ' no rows gives DBNull, which the next line turns into 0.
            SQL = "SELECT Sum(Outreach.NumberofAttendees) AS TCount From Outreach WHERE (((Outreach.CommEd)=True) AND ((Outreach.OutreachDate)>=#" & m_dThisStartDate & "# And (Outreach.OutreachDate)<=#" & m_dThisStopDate & "#));"
            oTest = m_oApp.DataClient.ExecuteScalar(SQL)
            If IsDBNull(oTest) Then oTest = 0
            rPeopleServed("PeopleServed_ComEdRecip") = CInt(oTest)


            ' Adds Work Log attendees with ATOutreachID 3 in the same window to the same counter.
            ' Example: 40 Outreach attendees plus 15 from Work Log store 55.
            SQL = "SELECT Sum([Work Log].Attendees) AS TCount From [Work Log] WHERE ((([Work Log].ATOutreachID)=3) AND (([Work Log].Date)>=#" & m_dThisStartDate & "# And ([work Log].Date)<=#" & m_dThisStopDate & "#));"
            oTest = m_oApp.DataClient.ExecuteScalar(SQL)
            If IsDBNull(oTest) Then oTest = 0
            rPeopleServed("PeopleServed_ComEdRecip") += CInt(oTest)

            RaiseEventStatusBarText("Calculating Demographics")
            ' The progress bar is re-ranged to the demographic pass, which walks People rather
            ' than the whole collection.
            RaiseEventStatusBarInitProgress(People.Count)

            For Each cPer As cReportBase.Consumer In People
                p = cPer.Person

                ' For ContactID 7 people, an inactive reason of 1 or 3 up to the stop date drops
                ' them from the mailing list. They are still counted in every demographic column
                ' below.
                If p.ContactID = 7 Then
                    Dim SegragatedExitReason As Integer = 0
                    SegragatedExitReason = p.InactiveReason(Date.MinValue, m_dThisStopDate)
                    If SegragatedExitReason = 3 Or SegragatedExitReason = 1 Then
                        cPer.IncludeInMailingList = False

                    End If
                End If

                'AGE
                If p.DOB <> Nothing Then
                    ' Age is measured at the stop date, so the same birth date can fall in
                    ' different bands for different report windows.
                    AgeThisStopDate = ReportingFunctions.PersonsAgebyReportDate(m_oApp.DataClient, p.DOB, m_dThisStopDate)

                    ' Bands use upper bounds tested in order. Example: age 5 gives Under6, 17
                    ' gives 6to17, 22 gives 18to22, 54 gives 23to54 and 55 gives 55andUp. A
                    ' negative age or no DOB goes to Age_Unknown.
                    If AgeThisStopDate < 0 Then
                        rDemo("Age_Unknown") += 1
                    ElseIf AgeThisStopDate < 6 Then
                        rDemo("Age_Under6") += 1
                    ElseIf AgeThisStopDate < 18 Then
                        rDemo("Age_6to17") += 1
                    ElseIf AgeThisStopDate < 23 Then
                        rDemo("Age_18to22") += 1
                    ElseIf AgeThisStopDate < 55 Then
                        rDemo("Age_23to54") += 1
                    ElseIf AgeThisStopDate >= 55 Then
                        rDemo("Age_55andUp") += 1
                    End If
                Else
                    rDemo("Age_Unknown") += 1
                End If

                'GENDER
                Select Case p.Gender
                    ' Any gender other than Female or Male, including an unset one, counts as
                    ' Gender_Unknown.
                    Case cPerson.Genders.Female
                        rDemo("Gender_Female") += 1
                    Case cPerson.Genders.Male
                        rDemo("Gender_Male") += 1
                    Case Else
                        rDemo("Gender_Unknown") += 1
                End Select

                'RACE
                If p.Hispanic = True And p.EthnicID <> EthnicCodes.TwoOrMoreRaces Then
                    ' The Hispanic flag takes precedence over EthnicID unless EthnicID is
                    ' TwoOrMoreRaces. A Hispanic person with TwoOrMoreRaces is counted once, in
                    ' Race_TwoOrMore, by the Select below.
                    rDemo("Race_Hispanic") += 1
                Else
                    Select Case p.EthnicID
                        Case EthnicCodes.Asian
                            rDemo("Race_Asian") += 1
                        Case EthnicCodes.Black
                            rDemo("Race_Black") += 1
                        Case EthnicCodes.White
                            rDemo("Race_White") += 1
                        ' Reached when EthnicID is Hispanic but the Hispanic flag is not set; both
                        ' routes add to the same Race_Hispanic counter.
                        Case EthnicCodes.Hispanic
                            rDemo("Race_Hispanic") += 1
                        Case EthnicCodes.AmerIndian
                            rDemo("Race_AmerIndian") += 1
                        Case EthnicCodes.Pacific
                            rDemo("Race_Pacific") += 1
                        Case EthnicCodes.TwoOrMoreRaces
                            rDemo("Race_TwoOrMore") += 1
                        Case Else
                            rDemo("Race_Other") += 1
                    End Select
                End If


                'EMPLOYMENT STATUS
                SQL = "SELECT TOP 1 [Employment Codes].StateCode " & _
                "FROM [Employment History] LEFT JOIN [Employment Codes] ON [Employment History].EmploymentID = [Employment Codes].EmploymentID " & _
                "WHERE ((([Employment History].PersonID) = " & p.PersonID & ")) ORDER BY [Employment History].FromDate DESC;"
                ' Takes the StateCode of the person's most recent employment record by FromDate. A
                ' DBNull StateCode, such as one from the LEFT JOIN finding no matching code,
                ' becomes 0 and is then matched like any other code.
                oTest = m_oApp.DataClient.ExecuteScalar(SQL)
                If IsDBNull(oTest) Then oTest = 0
                ' A negative state code counts as Employment_Unknown; a non-negative code that
                ' matches no EmpCodes member counts as Employment_Other.
                If CInt(oTest) >= 0 Then
                    Select Case CInt(oTest)
                        Case EmpCodes.Unknown
                            rDemo("Employment_Unknown") += 1
                        Case EmpCodes.FullTime
                            rDemo("Employment_FullTime") += 1
                        Case EmpCodes.PartTime
                            rDemo("Employment_PartTime") += 1
                        Case EmpCodes.LookingForJob
                            rDemo("Employment_LookingForJob") += 1
                        Case EmpCodes.UnemployedNotLooking
                            rDemo("Employment_UnemployedNotLooking") += 1
                        Case EmpCodes.Student
                            rDemo("Employment_Student") += 1
                        Case EmpCodes.Retired
                            rDemo("Employment_Retired") += 1
                        Case EmpCodes.SegregatedProgram
                            rDemo("Employment_SegregatedProgram") += 1
                        Case Else
                            rDemo("Employment_Other") += 1
                    End Select
                Else
                    rDemo("Employment_Unknown") += 1
                End If

                'EDUCATION LEVEL
                SQL = "SELECT TOP 1 [Education Levels].StateCode FROM [Education History] LEFT JOIN [Education Levels] ON [Education History].EducationLevelID = [Education Levels].EducationLevelID WHERE ((([Education History].PersonID) = " & p.PersonID & ")) ORDER BY [Education History].Date DESC;"
                ' Same approach as employment: the newest Education History row by Date supplies
                ' the StateCode, and a DBNull code becomes 0 before matching.
                oTest = m_oApp.DataClient.ExecuteScalar(SQL)
                If IsDBNull(oTest) Then oTest = 0
                ' A negative code goes to Education_UnknownNotEnrolled, while a non-negative code
                ' matching no EduCodes member goes to the separate Education_Unknown column.
                If CInt(oTest) >= 0 Then
                    Select Case CInt(oTest)  'Unknown is last option.  Because the default is unknown not enrolled
                        Case EduCodes.K8
                            rDemo("Education_K8") += 1
                        Case EduCodes.SomeHighSchool
                            rDemo("Education_SomeHighSchool") += 1
                        Case EduCodes.CompletedHighSchool
                            rDemo("Education_CompletedHighSchool") += 1
                        Case EduCodes.SomeCollege
                            rDemo("Education_SomeCollege") += 1
                        Case EduCodes.BusinessTrade
                            rDemo("Education_BusinessTrade") += 1
                        Case EduCodes.Associates
                            rDemo("Education_AssocDegree") += 1
                        Case EduCodes.Bachelors
                            rDemo("Education_BachDegree") += 1
                        Case EduCodes.Masters
                            rDemo("Education_MastersDegree") += 1
                        Case EduCodes.PreK
                            rDemo("Education_PreK") += 1
                        Case EduCodes.NotEnrolled
                            rDemo("Education_NotEnrolled") += 1
                        Case Else
                            rDemo("Education_Unknown") += 1
                    End Select
                Else
                    rDemo("Education_UnknownNotEnrolled") += 1
                End If

                'VETERAN
                oTest = Nothing
                ' Each People entry adds to exactly one of Veterans or NonVeterans.
                If p.Veteran = True Then
                    rDemo("Veterans") += 1
                Else
                    rDemo("NonVeterans") += 1
                End If


                RaiseEventStatusBarIncreaseProgress()

            Next cPer
            ' The rows are added only after both passes, so each table gets one row holding this
            ' run's totals. An exception before this point leaves both rows out of the dataset.
            m_dsVESIDDataSet.Tables("PeopleServed").Rows.Add(rPeopleServed)
            m_dsVESIDDataSet.Tables("DemographicData").Rows.Add(rDemo)

            CollectStatisticData = True
        Catch ex As Exception
            ' Any failure is passed to the caller unchanged; no partial result is returned.
            Throw ex
        End Try
    End Function

 


 
End Class
