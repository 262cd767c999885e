' Builds the statistics for the VESID report in one pass over the people collected for the report.
' It fills one PeopleServed row, one DemographicData row and one CountiesServed row per county.
' The first loop sorts each person active between m_dThisStartDate and m_dThisStopDate by contact
' type, disability, IR service and funding (VRFunded, OtherFunded, OtherFundedMultiple). It also
' adds the consumers it counts as started or returning to People. Database aggregates then add the
' business and community-education totals, and a second loop over People tallies age, gender,
' race, employment, education and veteran status. m_AllPeople receives the whole collection with
' each person's ADP flag set, and the two summary rows join the dataset only after both loops
' finish.
Imports GARVADOR.Core

Partial Public Class cVESIDReport
    Inherits cReportBase

#Region "Methods"

#Region "Private Methods"

#Region "General"

#Region "Calculations"

#Region "Members Invoved"

    ''' <summary>
    ''' Returns True once both summary rows are added. Any exception is rethrown, so a caller sees
    ''' failure as an exception, not as False. The report dates, m_sCountyIDs and the dataset tables
    ''' must already be set before the call, and People is only appended to here.
    ''' </summary>
    Public Function CollectStatisticData() As Boolean
        Dim bReturnValue As Boolean = False

        ' Declare some basic Variables
        Dim oPerson As cPerson
        Dim lngRecordCount As Integer = Nothing
        Dim drCountiesServed As DataRow = Nothing
        Dim drPeopleServed As DataRow = Nothing
        Dim drDemographicData As DataRow = Nothing
        Dim iCountyID As Integer = Nothing
        Dim i As Integer = Nothing
        ' k counts each person found active in the period. l counts IandR contacts who have a
        ' disability but no IR service in the period.
        Dim k As Integer = Nothing
        Dim l As Integer = Nothing
        Dim oCounty As Object = Nothing, oState As Object = Nothing, oType As Object = Nothing
        ' excludNDrop is set to True for each active person and cleared by any branch that decides
        ' the person should not count. Only people for whom it is still True at the county step
        ' reach the CountiesServed table.
        Dim strSQL As String = Nothing, excludNDrop As Boolean = Nothing

        Try
            ' Find Persons who were consumers during the report date span
            Dim oColAll As New cColPerson(m_oApp.DataClient, False)

            ' -------------------------------------------------------------------------
            lngRecordCount = 0
            RaiseEventStatusBarText("Finding Consumers")
            ' While the collection loads, the bar has a single step. It is then re-initialised to
            ' one step per collected person, matching the increment at the end of each iteration.
            RaiseEventStatusBarInitProgress(1)
            ' A non-empty county list is passed to CollectAll together with the stop date. An
            ' empty list collects without either filter.
            If m_sCountyIDs.Length > 0 Then
                oColAll.CollectAll(m_sCountyIDs, m_dThisStopDate)
            Else
                oColAll.CollectAll()
            End If
            RaiseEventStatusBarInitProgress(oColAll.Count)

            ' Create Data objects
            drDemographicData = m_dsVESIDDataSet.Tables("DemographicData").NewRow
            drPeopleServed = m_dsVESIDDataSet.Tables("PeopleServed").NewRow

            ' Prepare Data Objects from DB Values
            k = 0
            l = 0
            excludNDrop = False
            For Each oPerson In oColAll
                ' ADP is reset for every collected person, not only for active ones, so
                ' m_AllPeople later carries a fresh flag for each.
                oPerson.ADP = False
                ' A person not active between the start and stop dates keeps ADP False and skips
                ' all counting, but still advances the progress bar.
                If oPerson.ActiveDuringPeriod(m_dThisStartDate, m_dThisStopDate) Then
                    oPerson.ADP = True

                    excludNDrop = True

                    ' People Served by Contact Codes
                    ' -------------------------------------------------------------------------
                    Select Case oPerson.ContactID
                            ' -------------------------------------------------------------------------

                        Case Constants.ContactTypes.Consumer, Constants.ContactTypes.Inactive
                            ' Don't consider inactive or deceased Applicants
                            If (((oPerson.ContactID = Constants.ContactTypes.Inactive) AndAlso (oPerson.BecameInactiveDuringPeriod(m_dThisStartDate, Date.MaxValue) = True)) OrElse _
                                (oPerson.ContactID = Constants.ContactTypes.Consumer)) AndAlso _
                                (oPerson.BecameConsumerDuringPeriod(m_dThisStopDate, Date.MaxValue) = False) Then

                                ' A person is counted as a CSR person served if they are still a
                                ' Consumer, or were made Inactive on or after the start date, and
                                ' did not become a consumer only after the stop date. An Inactive
                                ' person made inactive a month after the start passes this test,
                                ' while one made inactive a month before the start falls through
                                ' to the ElseIf below.
                                drPeopleServed("PeopleServed_WDisabilities") += 1
                                drPeopleServed("PeopleServed_WDisabilitiesCSRTot") += 1

                                Dim bVR As Boolean = False
                                Dim bOther As Boolean = False
                                ' This funding split is repeated for every group. VR plus other
                                ' funding counts as Mult, and VR alone counts as VR. Without VR,
                                ' OtherFundedMultiple counts as Mult and other funding alone
                                ' counts as Other. A person with no funding found is counted as
                                ' VR. The chain always ends in Else, so each person lands in
                                ' exactly one of the three columns, and Mult, VR and Other add up
                                ' to the group's total column.
                                If VRFunded(oPerson.PersonID) Then
                                    bVR = True
                                End If
                                If OtherFunded(oPerson.PersonID) Then
                                    bOther = True
                                End If
                                If bOther AndAlso bVR Then
                                    drPeopleServed("PeopleServed_WDisabilitiesCSRMult") += 1
                                    drPeopleServed("PeopleServed_WDisabilitiesTotMult") += 1
                                ElseIf bVR AndAlso Not bOther Then
                                    drPeopleServed("PeopleServed_WDisabilitiesCSRVR") += 1
                                    drPeopleServed("PeopleServed_WDisabilitiesTotVR") += 1
                                ElseIf OtherFundedMultiple(oPerson.PersonID) Then
                                    drPeopleServed("PeopleServed_WDisabilitiesCSRMult") += 1
                                    drPeopleServed("PeopleServed_WDisabilitiesTotMult") += 1
                                ElseIf bOther AndAlso Not bVR Then
                                    drPeopleServed("PeopleServed_WDisabilitiesCSROther") += 1
                                    drPeopleServed("PeopleServed_WDisabilitiesTotOther") += 1
                                Else
                                    drPeopleServed("PeopleServed_WDisabilitiesCSRVR") += 1
                                    drPeopleServed("PeopleServed_WDisabilitiesTotVR") += 1
                                End If

                                ' A person counts as started since if they were entered on or
                                ' after the start date (and were not a consumer only after the
                                ' stop date), or became a consumer inside the period. Anyone else
                                ' who passed the outer test counts as returning from a prior year.
                                ' Both kinds go into People, so only these consumers get
                                ' demographics, and the third Consumer argument records which kind
                                ' each is.
                                If ((oPerson.DateEntered >= m_dThisStartDate) AndAlso (oPerson.BecameConsumerDuringPeriod(m_dThisStopDate, Date.MaxValue) = False)) OrElse _
                                    oPerson.BecameConsumerDuringPeriod(m_dThisStartDate, m_dThisStopDate) Then
                                    drPeopleServed("PeopleServed_CSRsStartedSince") += 1

                                    ' Add Person to People list for reports
                                    ' -------------------------------------------------------------------------
                                    People.Add(New Consumer(oPerson, False, True))
                                    ' -------------------------------------------------------------------------
                                ElseIf oPerson.BecameConsumerDuringPeriod(m_dThisStopDate, Date.MaxValue) Then
                                    excludNDrop = False
                                Else
                                    drPeopleServed("PeopleServed_CSRReturningServerPriorYear") += 1

                                    ' Add Person to People list for reports
                                    ' -------------------------------------------------------------------------
                                    People.Add(New Consumer(oPerson, False, False))
                                    ' -------------------------------------------------------------------------
                                End If

                                ' Record Inactive, and This client was inactive prior to the start of the reporting span.
                            ElseIf (oPerson.ContactID = Constants.ContactTypes.Inactive) OrElse _
                                (oPerson.BecameInactiveDuringPeriod(Date.MinValue, m_dThisStartDate) = True) Then

                                ' Determine if the client started receiving services during the period or have received services during the period.
                                If IsDBNull(oPerson.DisabilityID) OrElse (oPerson.DisabilityID = Integer.MinValue) Then
                                    ' This branch is reached by Inactive contacts made inactive
                                    ' before the start date, and by Consumers failing the test
                                    ' above whose inactivation falls before the start date. A
                                    ' person without a disability counts as a non-disabled or
                                    ' business contact here, but gets no funding split in this
                                    ' branch.
                                    drPeopleServed("PeopleServed_NonDisBusiness") += 1
                                End If

                                If IsDBNull(oPerson.DisabilityID) = False Then
                                    ' The person must not have become a consumer only after the
                                    ' stop date, because that case is left to the walk-in check
                                    ' further down. With the test above and the walk-in test, a
                                    ' Consumer or Inactive contact can add to WDisabilities in
                                    ' only one of the three places.
                                    If (oPerson.DisabilityID > Integer.MinValue) AndAlso (oPerson.BecameConsumerDuringPeriod(m_dThisStopDate, Date.MaxValue) = False) Then

                                        ' Look to see if we are dealing with a person who is requesting to be a CSR client (oPerson.IRClient).
                                        If ReportingFunctions.NYReceivedIRService(m_oApp.DataClient, oPerson.PersonID, m_dThisStartDate, m_dThisStopDate) Then

                                            ' This IR variant counts the person in WDisabilities
                                            ' and IRTot and splits by funding into the IR columns.
                                            ' It also adds to the shared Tot columns that the CSR
                                            ' branch feeds too. A disabled person without IR
                                            ' service in the period counts nowhere and is kept out
                                            ' of the county table.
                                            drPeopleServed("PeopleServed_WDisabilities") += 1
                                            drPeopleServed("PeopleServed_WDisabilitiesIRTot") += 1

                                            Dim bVR As Boolean = False
                                            Dim bOther As Boolean = False
                                            If VRFunded(oPerson.PersonID) Then
                                                bVR = True
                                            End If
                                            If OtherFunded(oPerson.PersonID) Then
                                                bOther = True
                                            End If
                                            If bOther AndAlso bVR Then
                                                drPeopleServed("PeopleServed_WDisabilitiesIRMult") += 1
                                                drPeopleServed("PeopleServed_WDisabilitiesTotMult") += 1
                                            ElseIf bVR AndAlso Not bOther Then
                                                drPeopleServed("PeopleServed_WDisabilitiesIRVR") += 1
                                                drPeopleServed("PeopleServed_WDisabilitiesTotVR") += 1
                                            ElseIf OtherFundedMultiple(oPerson.PersonID) Then
                                                drPeopleServed("PeopleServed_WDisabilitiesIRMult") += 1
                                                drPeopleServed("PeopleServed_WDisabilitiesTotMult") += 1
                                            ElseIf bOther AndAlso Not bVR Then
                                                drPeopleServed("PeopleServed_WDisabilitiesIROther") += 1
                                                drPeopleServed("PeopleServed_WDisabilitiesTotOther") += 1
                                            Else
                                                drPeopleServed("PeopleServed_WDisabilitiesIRVR") += 1
                                                drPeopleServed("PeopleServed_WDisabilitiesTotVR") += 1
                                            End If

                                        Else
                                            excludNDrop = False

                                        End If

                                    End If
                                End If
                            End If

                            ' -------------------------------------------------------------------------
                        Case Constants.ContactTypes.IandR

                            ' Determine if the client started receiving services during the period or have received services during the period.
                            If IsDBNull(oPerson.DisabilityID) OrElse (oPerson.DisabilityID = Integer.MinValue) Then
                                ' An IandR contact with no disability counts as a non-disabled or
                                ' business contact and is split by funding, with no IR-service
                                ' test. Such a person keeps excludNDrop True and so reaches the
                                ' county table.
                                drPeopleServed("PeopleServed_NonDisBusiness") += 1

                                Dim bVR As Boolean = False
                                Dim bOther As Boolean = False
                                If VRFunded(oPerson.PersonID) Then
                                    bVR = True
                                End If
                                If OtherFunded(oPerson.PersonID) Then
                                    bOther = True
                                End If
                                If bOther AndAlso bVR Then
                                    drPeopleServed("PeopleServed_NonDisBusinessMult") += 1
                                ElseIf bVR AndAlso Not bOther Then
                                    drPeopleServed("PeopleServed_NonDisBusinessVR") += 1
                                ElseIf OtherFundedMultiple(oPerson.PersonID) Then
                                    drPeopleServed("PeopleServed_NonDisBusinessMult") += 1
                                ElseIf bOther AndAlso Not bVR Then
                                    drPeopleServed("PeopleServed_NonDisBusinessOther") += 1
                                Else
                                    drPeopleServed("PeopleServed_NonDisBusinessVR") += 1
                                End If
                            End If
                            If IsDBNull(oPerson.DisabilityID) = False Then
                                ' An IandR contact with a disability counts only if
                                ' NYReceivedIRService finds service between the start and stop
                                ' dates. Otherwise l is incremented and the person is left out of
                                ' the county table.
                                If (oPerson.DisabilityID > Integer.MinValue) Then

                                    ' Look to see if we are dealing with a person who is requesting to be a CSR client (oPerson.IRClient).
                                    If ReportingFunctions.NYReceivedIRService(m_oApp.DataClient, oPerson.PersonID, m_dThisStartDate, m_dThisStopDate) Then

                                        drPeopleServed("PeopleServed_WDisabilities") += 1
                                        drPeopleServed("PeopleServed_WDisabilitiesIRTot") += 1

                                        Dim bVR As Boolean = False
                                        Dim bOther As Boolean = False
                                        If VRFunded(oPerson.PersonID) Then
                                            bVR = True
                                        End If
                                        If OtherFunded(oPerson.PersonID) Then
                                            bOther = True
                                        End If
                                        If bOther AndAlso bVR Then
                                            drPeopleServed("PeopleServed_WDisabilitiesIRMult") += 1
                                            drPeopleServed("PeopleServed_WDisabilitiesTotMult") += 1
                                        ElseIf bVR AndAlso Not bOther Then
                                            drPeopleServed("PeopleServed_WDisabilitiesIRVR") += 1
                                            drPeopleServed("PeopleServed_WDisabilitiesTotVR") += 1
                                        ElseIf OtherFundedMultiple(oPerson.PersonID) Then
                                            drPeopleServed("PeopleServed_WDisabilitiesIRMult") += 1
                                            drPeopleServed("PeopleServed_WDisabilitiesTotMult") += 1
                                        ElseIf bOther And Not bVR Then
                                            drPeopleServed("PeopleServed_WDisabilitiesIROther") += 1
                                            drPeopleServed("PeopleServed_WDisabilitiesTotOther") += 1
                                        Else
                                            drPeopleServed("PeopleServed_WDisabilitiesIRVR") += 1
                                            drPeopleServed("PeopleServed_WDisabilitiesTotVR") += 1
                                        End If
                                    Else
                                        l += 1
                                        excludNDrop = False
                                    End If

                                End If
                            End If

                            ' -------------------------------------------------------------------------
                        Case Constants.ContactTypes.FamilyFriend
                            ' Family or friend contacts count with no disability or IR-service
                            ' test and keep excludNDrop True. Every active one therefore reaches
                            ' the county table and adds to TotalReceiving.
                            drPeopleServed("PeopleServed_FamilyMembers") += 1

                            Dim bVR As Boolean = False
                            Dim bOther As Boolean = False
                            If VRFunded(oPerson.PersonID) Then
                                bVR = True
                            End If
                            If OtherFunded(oPerson.PersonID) Then
                                bOther = True
                            End If
                            If bOther AndAlso bVR Then
                                drPeopleServed("PeopleServed_FamilyMembersMult") += 1
                            ElseIf bVR AndAlso Not bOther Then
                                drPeopleServed("PeopleServed_FamilyMembersVR") += 1
                            ElseIf OtherFundedMultiple(oPerson.PersonID) Then
                                drPeopleServed("PeopleServed_FamilyMembersMult") += 1
                            ElseIf bOther AndAlso Not bVR Then
                                drPeopleServed("PeopleServed_FamilyMembersOther") += 1
                            Else
                                drPeopleServed("PeopleServed_FamilyMembersVR") += 1
                            End If

                            ' -------------------------------------------------------------------------
                        Case Else

                            ' Determine if the client started receiving services during the period or have received services during the period.
                            If IsDBNull(oPerson.DisabilityID) OrElse oPerson.DisabilityID = Integer.MinValue Then
                                ' For any other contact type, only those without a disability are
                                ' counted, as non-disabled or business contacts. Anyone with a
                                ' disability adds to no PeopleServed column and is kept out of the
                                ' county table.
                                drPeopleServed("PeopleServed_NonDisBusiness") += 1

                                Dim bVR As Boolean = False
                                Dim bOther As Boolean = False
                                If VRFunded(oPerson.PersonID) Then
                                    bVR = True
                                End If
                                If OtherFunded(oPerson.PersonID) Then
                                    bOther = True
                                End If
                                If bOther AndAlso bVR Then
                                    drPeopleServed("PeopleServed_NonDisBusinessMult") += 1
                                ElseIf bVR AndAlso Not bOther Then
                                    drPeopleServed("PeopleServed_NonDisBusinessVR") += 1
                                ElseIf OtherFundedMultiple(oPerson.PersonID) Then
                                    drPeopleServed("PeopleServed_NonDisBusinessMult") += 1
                                ElseIf bOther AndAlso Not bVR Then
                                    drPeopleServed("PeopleServed_NonDisBusinessOther") += 1
                                Else
                                    drPeopleServed("PeopleServed_NonDisBusinessVR") += 1
                                End If

                            Else
                                excludNDrop = False
                            End If

                            ' -------------------------------------------------------------------------
                    End Select

                    ' Check for Consumer - Walk-ins.
                    If oPerson.ContactID = Constants.ContactTypes.Consumer Or oPerson.ContactID = Constants.ContactTypes.Inactive Then
                        ' Walk-ins are Consumer or Inactive contacts who became consumers only
                        ' after the stop date. Those with a disability and IR service inside the
                        ' period count under the IR columns. They are never added to People, so
                        ' demographics leave them out. Without IR service they are dropped from
                        ' the county table.
                        If (oPerson.BecameConsumerDuringPeriod(m_dThisStopDate, Date.MaxValue) = True) Then
                            If IsDBNull(oPerson.DisabilityID) = False Then
                                If (oPerson.DisabilityID > Integer.MinValue) Then

                                    ' Look to see if we are dealing with a person who is requesting to be a CSR client (oPerson.IRClient).
                                    If ReportingFunctions.NYReceivedIRService(m_oApp.DataClient, oPerson.PersonID, m_dThisStartDate, m_dThisStopDate) Then

                                        drPeopleServed("PeopleServed_WDisabilities") += 1
                                        drPeopleServed("PeopleServed_WDisabilitiesIRTot") += 1

                                        Dim bVR As Boolean = False
                                        Dim bOther As Boolean = False
                                        If VRFunded(oPerson.PersonID) Then
                                            bVR = True
                                        End If
                                        If OtherFunded(oPerson.PersonID) Then
                                            bOther = True
                                        End If
                                        If bOther AndAlso bVR Then
                                            drPeopleServed("PeopleServed_WDisabilitiesIRMult") += 1
                                            drPeopleServed("PeopleServed_WDisabilitiesTotMult") += 1
                                        ElseIf bVR AndAlso Not bOther Then
                                            drPeopleServed("PeopleServed_WDisabilitiesIRVR") += 1
                                            drPeopleServed("PeopleServed_WDisabilitiesTotVR") += 1
                                        ElseIf OtherFundedMultiple(oPerson.PersonID) Then
                                            drPeopleServed("PeopleServed_WDisabilitiesIRMult") += 1
                                            drPeopleServed("PeopleServed_WDisabilitiesTotMult") += 1
                                        ElseIf bOther AndAlso Not bVR Then
                                            drPeopleServed("PeopleServed_WDisabilitiesIROther") += 1
                                            drPeopleServed("PeopleServed_WDisabilitiesTotOther") += 1
                                        Else
                                            drPeopleServed("PeopleServed_WDisabilitiesIRVR") += 1
                                            drPeopleServed("PeopleServed_WDisabilitiesTotVR") += 1
                                        End If
                                    Else
                                        excludNDrop = False
                                    End If

                                End If
                            End If
                        End If
                    End If

                    '------
                    If IsDBNull(oPerson.ContactID) Then
                        ' A null ContactID keeps the person out of the county table, whichever
                        ' branch ran above.
                        excludNDrop = False
                    End If


                    ' Determine if the client was served by a specific county. 
                    ' Client Cases by County of Service
                    ' 5/11/09 - Fix - Need to adjust the Client cases by county of service to use the last address history instead of the client county
                    iCountyID = ReportingFunctions.CountyIDByReportDate(m_oApp.DataClient, oPerson.PersonID, m_dThisStopDate)

                    ' The county is the one the lookup returns for the stop date, not necessarily
                    ' the county stored on the person. A value of 0 or less means none was found,
                    ' and the person is skipped in the county table even when still counted above.
                    If iCountyID > 0 Then
                        If excludNDrop Then
                            ' The table holds one row per county. The first counted person creates
                            ' the row with NumServed and a single funding column set to 1, and
                            ' later people find it through Select and add to it. For example,
                            ' three counted people in one county, two funded by VR only and one by
                            ' both, end with NumServed 3, CountyVR 2 and CountyMult 1.
                            If Not dsVesid.Tables("CountiesServed").Select("CountyID = " & iCountyID).Length > 0 Then
                                drCountiesServed = m_dsVESIDDataSet.Tables("CountiesServed").NewRow
                                drCountiesServed("CountyID") = iCountyID

                                oCounty = ReportingFunctions.CountyName(m_oApp.DataClient, iCountyID)
                                oState = ReportingFunctions.CountyStateName(m_oApp.DataClient, iCountyID)

                                ' An empty county name is shown as Unknown. The state name is
                                ' still appended after a comma to form the label stored in County.
                                If CStr(oCounty).Equals(String.Empty) Then
                                    oCounty = "Unknown"
                                End If
                                drCountiesServed("County") = CStr(oCounty & ", " & oState)

                                ' The funding columns use the same precedence as the PeopleServed
                                ' split, so each person adds to exactly one of CountyMult,
                                ' CountyVR or CountyOther.
                                drCountiesServed("NumServed") = 1

                                Dim bVR As Boolean = False
                                Dim bOther As Boolean = False
                                If VRFunded(oPerson.PersonID) Then
                                    bVR = True
                                End If
                                If OtherFunded(oPerson.PersonID) Then
                                    bOther = True
                                End If
                                If bOther AndAlso bVR Then
                                    drCountiesServed("CountyMult") = 1
                                ElseIf bVR AndAlso Not bOther Then
                                    drCountiesServed("CountyVR") = 1
                                ElseIf OtherFundedMultiple(oPerson.PersonID) Then
                                    drCountiesServed("CountyMult") = 1
                                ElseIf bOther And Not bVR Then
                                    drCountiesServed("CountyOther") = 1
                                Else
                                    drCountiesServed("CountyVR") = 1
                                End If

                                m_dsVESIDDataSet.Tables("CountiesServed").Rows.Add(drCountiesServed)
                            Else
                                ' Select returns every row with this CountyID. The create branch
                                ' adds a row only when none exists, so this loop normally runs
                                ' once.
                                For Each drCountiesServed In dsVesid.Tables("CountiesServed").Select("CountyID = " & CStr(iCountyID))
                                    drCountiesServed("NumServed") += 1

                                    Dim bVR As Boolean = False
                                    Dim bOther As Boolean = False
                                    If VRFunded(oPerson.PersonID) Then
                                        bVR = True
                                    End If
                                    If OtherFunded(oPerson.PersonID) Then
                                        bOther = True
                                    End If
                                    If bOther AndAlso bVR Then
                                        drCountiesServed("CountyMult") += 1
                                    ElseIf bVR And Not bOther Then
                                        drCountiesServed("CountyVR") += 1
                                    ElseIf OtherFundedMultiple(oPerson.PersonID) Then
                                        drCountiesServed("CountyMult") += 1
                                    ElseIf bOther And Not bVR Then
                                        drCountiesServed("CountyOther") += 1
                                    Else
                                        drCountiesServed("CountyVR") += 1
                                    End If
                                Next

                            End If
                        End If
                    End If
                    ' k advances only for people who passed the active-in-period test.
                    k = k + 1
                End If


                ' Progress advances for every collected person, active or not, so the bar reaches
                ' the count set after collection.
                RaiseEventStatusBarIncreaseProgress()
            Next

            ' Set public variables accordingly
            m_AllPeople = New cColPerson(m_oApp.DataClient, False)
            ' m_AllPeople takes the collection object itself, including people not active in the
            ' period, and ADP tells the two apart.
            m_AllPeople = oColAll
            oColAll = Nothing

            ' ---------------------------------------------------------------
            drPeopleServed("PeopleServed_TotalReceiving") = drPeopleServed("PeopleServed_WDisabilities") + drPeopleServed("PeopleServed_FamilyMembers") + drPeopleServed("PeopleServed_NonDisBusiness")

            ' Fix - Changed the count logic to use Date filter 
            ' ---------------------------------------------------------------------------------------------------------------
            strSQL = "SELECT Count(OrganizationID) From (Select DISTINCT [Work Log].OrganizationID From [Work Log] " & _
                        "WHERE ((([Work Log].Date)>=#" & m_dThisStartDate & "# And ([Work Log].Date)<=#" & m_dThisStopDate & "#) AND (([Work Log].OrganizationID) Is Not Null)));"
            ' --------------------------------------------------------------------------------------------------------------

            oType = m_oApp.DataClient.ExecuteScalar(strSQL)
            ' TotalReceiving, set above, is the sum of the disabled, family and non-disabled or
            ' business groups only. The business and community-education figures set below are not
            ' part of it. This query counts distinct organizations with a work-log entry between
            ' the start and stop dates inclusive, and a null result is stored as 0.
            If IsDBNull(oType) Then oType = 0
            drPeopleServed("PeopleServed_BusinessesAgencies") = CInt(oType)

            ' Community-education recipients come from two sources: attendees of outreach events
            ' flagged CommEd within the dates, plus work-log attendees on entries with
            ' ATOutreachID 3. Sum over no matching rows gives null, hence the zero fallback after
            ' each query. For example, 40 outreach attendees and 12 work-log attendees give 52.
            strSQL = "SELECT Sum(Outreach.NumberofAttendees) AS TCount From Outreach WHERE (((Outreach.CommEd)=True) AND ((Outreach.OutreachDate)>=#" & m_dThisStartDate & "# And (Outreach.OutreachDate)<=#" & m_dThisStopDate & "#));"
            oType = m_oApp.DataClient.ExecuteScalar(strSQL)
            If IsDBNull(oType) Then oType = 0
            drPeopleServed("PeopleServed_ComEdRecip") = CInt(oType)

            strSQL = "SELECT Sum([Work Log].Attendees) AS TCount From [Work Log] WHERE ((([Work Log].ATOutreachID)=3) AND (([Work Log].Date)>=#" & m_dThisStartDate & "# And ([work Log].Date)<=#" & m_dThisStopDate & "#));"
            oType = m_oApp.DataClient.ExecuteScalar(strSQL)
            If IsDBNull(oType) Then oType = 0
            ' This adds to the value assigned two statements above, so the order of the two
            ' queries must stay as it is.
            drPeopleServed("PeopleServed_ComEdRecip") += CInt(oType)

            ' Gather Demographic Data
            ' Prepare Work
            ' -------------------------------------------------------------------------
            RaiseEventStatusBarText("Calculating Demographics")
            ' The second pass covers only People, the consumers counted as started since or
            ' returning, not every active person. Demographic totals therefore need not match
            ' TotalReceiving.
            RaiseEventStatusBarInitProgress(People.Count)

            For ioConsumer As Integer = 0 To People.Count - 1
                ' Consumer is a Structure: the copy is put back at the end so that a cleared
                ' mailing-list flag reaches CreateMailingList.
                Dim oConsumer As cReportBase.Consumer = People(ioConsumer)
                oPerson = oConsumer.Person

                ' -------------------------------------------------------------------------
                'The below change works only for the applicants. When filtering only applcants, if they are closed we need to set a IncludeInMailingList flag to false for the respective applicant.

                If (oPerson.ContactID = Constants.ContactTypes.Inactive) Then
                    Dim intInactiveCode As Integer = Nothing
                    ' For an Inactive consumer, the inactive reason up to the stop date decides
                    ' the mailing-list flag. Died or Moved clears it, and any other reason leaves
                    ' the flag as the Consumer already had it.
                    intInactiveCode = oPerson.InactiveReason(Date.MinValue, m_dThisStopDate)
                    Select Case intInactiveCode
                        Case Constants.InactiveCodes.Died, Constants.InactiveCodes.Moved
                            oConsumer.IncludeInMailingList = False
                    End Select
                End If

                ' -------------------------------------------------------------------------
                ' Prepare Age Data
                If oPerson.DOB <> Date.MinValue Then
                    ' A DOB of Date.MinValue means unknown. Age is taken at the stop date and
                    ' bucketed at 6, 18, 23 and 55, so 17 goes to Age_6to17, 22 to Age_18to22 and
                    ' 54 to Age_23to54. A negative age counts as unknown.
                    i = ReportingFunctions.PersonsAgebyReportDate(m_oApp.DataClient, oPerson.DOB, m_dThisStopDate)
                    If i < 0 Then
                        drDemographicData("Age_Unknown") += 1
                    ElseIf i < 6 Then
                        drDemographicData("Age_Under6") += 1
                    ElseIf i < 18 Then
                        drDemographicData("Age_6to17") += 1
                    ElseIf i < 23 Then
                        drDemographicData("Age_18to22") += 1
                    ElseIf i < 55 Then
                        drDemographicData("Age_23to54") += 1
                    ElseIf i >= 55 Then
                        drDemographicData("Age_55andUp") += 1
                    End If
                Else
                    drDemographicData("Age_Unknown") += 1
                End If

                ' Prepare Gender Data
                Select Case oPerson.Gender
                    ' Any gender other than Female or Male, including an unset value, counts as
                    ' unknown, so the three gender columns sum to People.Count.
                    Case Constants.Gender.Female
                        drDemographicData("Gender_Female") += 1
                    Case Constants.Gender.Male
                        drDemographicData("Gender_Male") += 1
                    Case Else
                        drDemographicData("Gender_Unknown") += 1
                End Select

                ' Prepare Race Data
                If oPerson.Hispanic And (oPerson.EthnicID <> Constants.EthnicCodes.TwoOrMore) Then
                    drDemographicData("Race_Hispanic") += 1
                Else
                    Select Case oPerson.EthnicID
                        Case Constants.EthnicCodes.Asian
                            drDemographicData("Race_Asian") += 1
                        Case Constants.EthnicCodes.Black
                            drDemographicData("Race_Black") += 1
                        Case Constants.EthnicCodes.White
                            drDemographicData("Race_White") += 1
                        Case Constants.EthnicCodes.Hispanic
                            drDemographicData("Race_Hispanic") += 1
                        Case Constants.EthnicCodes.IndianOrAlaskan
                            drDemographicData("Race_AmerIndian") += 1
                        Case Constants.EthnicCodes.HawaiiOrPacific
                            drDemographicData("Race_Pacific") += 1
                        Case Constants.EthnicCodes.TwoOrMore
                            drDemographicData("Race_TwoOrMore") += 1
                        Case Else
                            drDemographicData("Race_Other") += 1
                    End Select
                End If

                ' Prepare Employment Data
                strSQL = "SELECT TOP 1 [Employment Codes].StateCode FROM [Employment History] LEFT JOIN [Employment Codes] ON " & _
                    "[Employment History].EmploymentID = [Employment Codes].EmploymentID " & _
                    "WHERE ((([Employment History].PersonID) = " & CStr(oPerson.PersonID) & ")) ORDER BY [Employment History].FromDate DESC;"
                ' Employment comes from the state code of the person's most recent employment
                ' history, ordered by FromDate. No history row, or no matching code through the
                ' LEFT JOIN, gives a null that becomes 0 and counts as Employment_Unknown.
                ' Negative codes also count as unknown, and codes above 7 count as Other.
                oType = m_oApp.DataClient.ExecuteScalar(strSQL)
                If IsDBNull(oType) Then oType = 0
                If CInt(oType) >= 0 Then
                    Select Case CInt(oType)
                        Case 0 : drDemographicData("Employment_Unknown") += 1
                        Case 1 : drDemographicData("Employment_FullTime") += 1
                        Case 2 : drDemographicData("Employment_PartTime") += 1
                        Case 3 : drDemographicData("Employment_LookingForJob") += 1
                        Case 4 : drDemographicData("Employment_UnemployedNotLooking") += 1
                        Case 5 : drDemographicData("Employment_Student") += 1
                        Case 6 : drDemographicData("Employment_Retired") += 1
                        Case 7 : drDemographicData("Employment_SegregatedProgram") += 1
                        Case Else
                            drDemographicData("Employment_Other") += 1
                    End Select
                Else
                    drDemographicData("Employment_Unknown") += 1
                End If

                ' Prepare Education Data
                strSQL = "SELECT TOP 1 [Education Levels].StateCode FROM [Education History] LEFT JOIN [Education Levels] ON " & _
                    "[Education History].EducationLevelID = [Education Levels].EducationLevelID " & _
                    "WHERE ((([Education History].PersonID) = " & CStr(oPerson.PersonID) & ")) ORDER BY [Education History].Date DESC;"
                ' Education comes from the latest education record, ordered by Date, and codes 1
                ' to 10 map to their own columns. A null result becomes 0 and, like codes above
                ' 10, counts as Education_Unknown. Only negative codes reach
                ' Education_UnknownNotEnrolled.
                oType = m_oApp.DataClient.ExecuteScalar(strSQL)
                If IsDBNull(oType) Then oType = 0
                If CInt(oType) >= 0 Then
                    Select Case CInt(oType)
                        Case 1 : drDemographicData("Education_K8") += 1
                        Case 2 : drDemographicData("Education_SomeHighSchool") += 1
                        Case 3 : drDemographicData("Education_CompletedHighSchool") += 1
                        Case 4 : drDemographicData("Education_SomeCollege") += 1
                        Case 5 : drDemographicData("Education_BusinessTrade") += 1
                        Case 6 : drDemographicData("Education_AssocDegree") += 1
                        Case 7 : drDemographicData("Education_BachDegree") += 1
                        Case 8 : drDemographicData("Education_MastersDegree") += 1
                        Case 9 : drDemographicData("Education_PreK") += 1
                        Case 10 : drDemographicData("Education_NotEnrolled") += 1
                        Case Else
                            drDemographicData("Education_Unknown") += 1
                    End Select
                Else
                    drDemographicData("Education_UnknownNotEnrolled") += 1
                End If
                oType = Nothing

                ' Prepare Veteran Data
                If oPerson.Veteran Then
                    ' Every consumer in People adds to exactly one of Veterans or NonVeterans, so
                    ' the two sum to People.Count.
                    drDemographicData("Veterans") += 1
                Else
                    drDemographicData("NonVeterans") += 1
                End If

                RaiseEventStatusBarIncreaseProgress()
                People(ioConsumer) = oConsumer
            Next
            ' -------------------------------------------------------------------------
            m_dsVESIDDataSet.Tables("PeopleServed").Rows.Add(drPeopleServed)
            ' Both rows are added only after both loops finish, so an exception midway leaves
            ' neither summary row in the tables. CountiesServed rows and People entries made
            ' before the exception remain.
            m_dsVESIDDataSet.Tables("DemographicData").Rows.Add(drDemographicData)

            bReturnValue = True
        Catch ex As Exception
            Throw ex
        End Try

        Return bReturnValue
    End Function

#End Region

#End Region

#End Region

#End Region

#End Region

End Class
