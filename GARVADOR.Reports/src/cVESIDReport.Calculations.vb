' Builds the aggregate counts for one report run. Each count goes into a single new row of a table
' in m_dsVESIDDataSet: per-group disability counts go to DisabilityData, and per-service-code
' person counts go to IndividualServices, one column per NYServiceCodes member. DoReport drives
' the fixed order of collection, services, disabilities and then WordDump. VRGrants and
' OtherGrants turn [Grant Codes] into comma-separated GrantID lists. VRFunded, OtherFunded and
' OtherFundedMultiple test a person's [Intake History] against the m_sVRGrants and m_sOtherGrants
' lists for the period set by m_dThisStartDate and m_dThisStopDate.
Imports System.Data.SqlClient
Imports GARVADOR.Core
Imports fenvibex.DataTools
Imports System.Linq

Partial Public Class cVESIDReport
	Inherits cReportBase

       ''' <summary>
       ''' Tallies disabilities for each qualifying person in m_AllPeople into one shared
       ''' DisabilityData row, reading each person's state-mapped disability codes and folding the
       ''' 28 codes into four groups, with a separate Multiple_Disabilities count.
       ''' </summary>
       Private Sub CalculateDisabilities()
           Dim oRow As DataRow
           Dim sSQL As String
           Dim oDataReader As IDataReader

           ' A single row holds the totals for every person, so counts build up across the loop.
           ' The row starts from the table's column defaults and is added only after the loop
           ' ends, so an exception mid-loop leaves DisabilityData without it.
           oRow = m_dsVESIDDataSet.Tables("DisabilityData").NewRow

           RaiseEventStatusBarText("Calculating Disabilities")
           ' The bar is sized to all people and stepped once per person, including those the
           ' filter below skips, so it always reaches m_AllPeople.Count.
           RaiseEventStatusBarInitProgress(m_AllPeople.Count)

           For Each oPerson As cPerson In m_AllPeople

               ' A person counts only when ADP is True and either their ContactID is not IandR or
               ' NYReceivedIRService reports an I&R service in the period. Short-circuiting means
               ' that database check runs only for IandR contacts.
               If oPerson.ADP = True AndAlso (oPerson.ContactID <> GARVADOR.Core.Constants.ContactTypes.IandR OrElse ReportingFunctions.NYReceivedIRService(m_oApp.DataClient, oPerson.PersonID, m_dThisStartDate, m_dThisStopDate) = True) Then

                   ' The LEFT JOIN keeps disabilities whose code has no state mapping, and those
                   ' rows come back with a null StateDisabilityID. Rows are ordered by Disorder,
                   ' so within a group the first row in that order decides which column gets the
                   ' group's single count.
                   sSQL = "SELECT [State Disability Codes].StateDisabilityID FROM [Disabilities] INNER JOIN ([Disability Codes] LEFT JOIN [State Disability Codes] ON [Disability Codes].StateCode = [State Disability Codes].StateDisabilityID) ON [Disabilities].DisabilityID = [Disability Codes].DisabilityID WHERE ((([Disabilities].PersonID)= " & oPerson.PersonID & ")) Order by Disorder;"
                   ' A new reader is opened for each qualifying person and closed before the next
                   ' person is read.
                   oDataReader = m_oApp.DataClient.ExecuteReader(sSQL)

                   ' Held as Object because the column can come back as DBNull, which CInt could
                   ' not convert.
                   Dim iState_Code As Object
                   Dim iGroupsAdded As Integer = 0
                   ' Each flag is a group, not a single disability. bCognitiveAdded guards every
                   ' Cognitive_ column. A person adds at most one count to each of the Physical,
                   ' Cognitive, Mental and Sensory groups.
                   Dim bCognitiveAdded As Boolean = False
                   Dim bPhysicalAdded As Boolean = False
                   Dim bMentalAdded As Boolean = False
                   Dim bSensoryAdded As Boolean = False

                   Do While oDataReader.Read = True
                       iState_Code = oDataReader("StateDisabilityID")

                       ' A null state code becomes 0, which the test below skips, so unmapped
                       ' disabilities add to no column and do not count toward iGroupsAdded.
                       If IsDBNull(iState_Code) = True Then
                           iState_Code = 0
                       End If

                       If CInt(iState_Code) > 0 Then

                           ' The group is fixed by the code. Physical covers 1, 3, 5, 9, 10, 12,
                           ' 17, 18, 20, 22, 24, 25 and 26. Cognitive covers 2, 13, 16, 19 and 28.
                           ' Sensory covers 4, 6, 7, 11, 14 and 23. Mental covers 8, 15, 21 and
                           ' 27. Codes above 28 match no Case and are ignored.
                           Select Case CInt(iState_Code)
                               ' Every Case follows the same three steps: bump the column, add one
                               ' to iGroupsAdded, then set the group's flag so later codes in that
                               ' group are passed over.
                               Case 1
                                   If bPhysicalAdded = False Then
                                       oRow("Physical_Amputation") += 1
                                       iGroupsAdded += 1
                                       bPhysicalAdded = True
                                   End If
                               Case 2
                                   If bCognitiveAdded = False Then
                                       oRow("Cognitive_Autism") += 1
                                       iGroupsAdded += 1
                                       bCognitiveAdded = True
                                   End If
                               Case 3
                                   If bPhysicalAdded = False Then
                                       oRow("Physical_BackInjury") += 1
                                       iGroupsAdded += 1
                                       bPhysicalAdded = True
                                   End If
                               Case 4
                                   If bSensoryAdded = False Then
                                       oRow("Sensory_Blindness") += 1
                                       iGroupsAdded += 1
                                       bSensoryAdded = True
                                   End If
                               Case 5
                                   If bPhysicalAdded = False Then
                                       oRow("Physical_CerebralPalsy") += 1
                                       iGroupsAdded += 1
                                       bPhysicalAdded = True
                                   End If
                               Case 6
                                   If bSensoryAdded = False Then
                                       oRow("Sensory_Deafness") += 1
                                       iGroupsAdded += 1
                                       bSensoryAdded = True
                                   End If
                               Case 7
                                   If bSensoryAdded = False Then
                                       oRow("Sensory_DeafBlind") += 1
                                       iGroupsAdded += 1
                                       bSensoryAdded = True
                                   End If
                               Case 8
                                   If bMentalAdded = False Then
                                       oRow("Mental_EmotionalBehavioral") += 1
                                       iGroupsAdded += 1
                                       bMentalAdded = True
                                   End If
                               Case 9
                                   If bPhysicalAdded = False Then
                                       oRow("Physical_Environmental") += 1
                                       iGroupsAdded += 1
                                       bPhysicalAdded = True
                                   End If
                               Case 10
                                   If bPhysicalAdded = False Then
                                       oRow("Physical_Epilepsy") += 1
                                       iGroupsAdded += 1
                                       bPhysicalAdded = True
                                   End If
                               Case 11
                                   If bSensoryAdded = False Then
                                       oRow("Sensory_HardofHearing") += 1
                                       iGroupsAdded += 1
                                       bSensoryAdded = True
                                   End If
                               Case 12
                                   If bPhysicalAdded = False Then
                                       oRow("Physical_HIVAIDS") += 1
                                       iGroupsAdded += 1
                                       bPhysicalAdded = True
                                   End If
                               Case 13
                                   If bCognitiveAdded = False Then
                                       oRow("Cognitive_LearningDisability") += 1
                                       iGroupsAdded += 1
                                       bCognitiveAdded = True
                                   End If
                               Case 14
                                   If bSensoryAdded = False Then
                                       oRow("Sensory_LowVision") += 1
                                       iGroupsAdded += 1
                                       bSensoryAdded = True
                                   End If
                               Case 15
                                   If bMentalAdded = False Then
                                       oRow("Mental_MentalIllness") += 1
                                       iGroupsAdded += 1
                                       bMentalAdded = True
                                   End If
                               Case 16
                                   If bCognitiveAdded = False Then
                                       oRow("Cognitive_MentalRetardation") += 1
                                       iGroupsAdded += 1
                                       bCognitiveAdded = True
                                   End If
                               Case 17
                                   If bPhysicalAdded = False Then
                                       oRow("Physical_SpinalCordInjury") += 1
                                       iGroupsAdded += 1
                                       bPhysicalAdded = True
                                   End If
                               Case 18
                                   If bPhysicalAdded = False Then
                                       oRow("Physical_Neuromuscular") += 1
                                       iGroupsAdded += 1
                                       bPhysicalAdded = True
                                   End If
                               Case 19
                                   If bCognitiveAdded = False Then
                                       oRow("Cognitive_Other") += 1
                                       iGroupsAdded += 1
                                       bCognitiveAdded = True
                                   End If
                               Case 20
                                   If bPhysicalAdded = False Then
                                       oRow("Physical_OtherBirthAnom") += 1
                                       iGroupsAdded += 1
                                       bPhysicalAdded = True
                                   End If
                               Case 21
                                   If bMentalAdded = False Then
                                       oRow("Mental_Other") += 1
                                       iGroupsAdded += 1
                                       bMentalAdded = True
                                   End If
                               Case 22
                                   If bPhysicalAdded = False Then
                                       oRow("Physical_Other") += 1
                                       iGroupsAdded += 1
                                       bPhysicalAdded = True
                                   End If
                               Case 23
                                   If bSensoryAdded = False Then
                                       oRow("Sensory_Other") += 1
                                       iGroupsAdded += 1
                                       bSensoryAdded = True
                                   End If
                               Case 24
                                   If bPhysicalAdded = False Then
                                       oRow("Physical_Orthopedic") += 1
                                       iGroupsAdded += 1
                                       bPhysicalAdded = True
                                   End If
                               Case 25
                                   If bPhysicalAdded = False Then
                                       oRow("Physical_MuscularDystrophy") += 1
                                       iGroupsAdded += 1
                                       bPhysicalAdded = True
                                   End If
                               Case 26
                                   If bPhysicalAdded = False Then
                                       oRow("Physical_SpinaBifida") += 1
                                       iGroupsAdded += 1
                                       bPhysicalAdded = True
                                   End If
                               Case 27
                                   If bMentalAdded = False Then
                                       oRow("Mental_SubstanceAbuse") += 1
                                       iGroupsAdded += 1
                                       bMentalAdded = True
                                   End If
                               Case 28
                                   If bCognitiveAdded = False Then
                                       oRow("Cognitive_TBI") += 1
                                       iGroupsAdded += 1
                                       bCognitiveAdded = True
                                   End If
                           End Select

                       End If
                   Loop

                   ' iGroupsAdded counts groups hit, from 0 to 4, not disabilities listed. For codes
                   ' 1, 3 and 4 in that order, Physical_Amputation and Sensory_Blindness each get
                   ' 1. Code 3 is skipped because Physical is already counted, iGroupsAdded is 2,
                   ' and Multiple_Disabilities gets 1. Two codes in the same group never count as
                   ' multiple.
                   If iGroupsAdded > 1 Then
                       oRow("Multiple_Disabilities") += 1
                   End If

                   ' Closed inside the If because a reader is opened only for people who passed
                   ' the filter.
                   oDataReader.Close()

               End If

               ' Stepped outside the If, so skipped people still advance the bar.
               RaiseEventStatusBarIncreaseProgress()

           Next

           ' Added once after the loop, so the table receives exactly one totals row per call.
           m_dsVESIDDataSet.Tables("DisabilityData").Rows.Add(oRow)

           oDataReader = Nothing

       End Sub

       ''' <summary>
       ''' For each NYServiceCodes member, counts distinct people who received that state service
       ''' code in the period and writes the count to the IndividualServices column named after the
       ''' member. Services logged in [Consumer History] are matched by Date, and those logged as
       ''' referrals are matched by EndDate.
       ''' </summary>
       Private Function CalculateIndividualServices() As Boolean
           Dim bSuccess As Boolean

           Try
               bSuccess = False

               Dim i As Integer
               Dim sSQL As String
               Dim oResult As Object
               Dim oRow As DataRow

               ' Enum.GetNames and Enum.GetValues return members in the same order, so index i
               ' pairs a column name with its code in the loop below.
               Dim aEnumNames() As String = System.Enum.GetNames(GetType(GARVADOR.Core.Constants.NYServiceCodes))
               Dim aEnumValues() As Integer = System.Enum.GetValues(GetType(GARVADOR.Core.Constants.NYServiceCodes))

               ' Used as a prefix inside each WHERE clause, so it is either empty or a condition
               ' ending in " AND ".
               Dim sPersonIDs As String = ""

               ' The inner test repeats this one, so whenever county IDs are set, the
               ' People.CountyID form is replaced by the housing-history PersonID list or by 1=0.
               If Me.m_sCountyIDs.Length > 0 Then
                   sPersonIDs = "People.CountyID in (" & Me.m_sCountyIDs & ") AND "
                   If m_sCountyIDs.Length > 0 Then
                       Dim sHSQL As String = ""
                       ' Yields one row per person with any housing history. CID is the CountyID
                       ' of that person's highest-HID record dated before the stop date, which is
                       ' treated as their county for the period. People without such a record get
                       ' a null CID.
                       sHSQL = "SELECT hh1.PersonID " & _
                                           ",(select TOP 1 hh2.CountyID from [Housing History] as hh2 where hh2.PersonID = hh1.PersonID and hh2.[Date] < " & m_oApp.DataClient.FormatDate(Me.m_dThisStopDate, False) & " ORDER BY hh2.[HID] DESC) as CID " & _
                                           "from [Housing History] hh1 " & _
                                           "Inner Join People on hh1.PersonID = People.PersonID  group by hh1.personid "

                       Dim dsHCounty As New DataSet
                       m_oApp.DataClient.DataAdapter(sHSQL).Fill(dsHCounty)

                       Dim sHPeople As String = ""

                       Dim dr As DataRow
                       ' Filters in memory with a DataTable expression, so m_sCountyIDs must be a
                       ' comma list valid both there and in SQL IN. Null CIDs are dropped first.
                       For Each dr In dsHCounty.Tables(0).Select("CID is not null AND CID in (" & Me.m_sCountyIDs & ")")
                           sHPeople = sHPeople & dr("PersonID") & ","
                       Next

                       If sHPeople.Length > 0 Then
                           ' Drops the trailing comma, so "12,45," becomes "12,45".
                           sHPeople = sHPeople.Remove(sHPeople.Length - 1, 1)
                       End If

                       If sHPeople.Length > 0 Then
                           sPersonIDs = "People.PersonID in (" & sHPeople & ") AND "
                       Else
                           ' When no one lives in the chosen counties, 1=0 makes every service
                           ' query match nothing. Each count then comes back 0 rather than falling
                           ' back to an unfiltered count.
                           sPersonIDs = "1=0 AND "
                       End If

                       dsHCounty = Nothing

                   End If

               End If

               ' set our status
               RaiseEventStatusBarText("Calculating Individual Services")
               ' Sized to the number of service codes, one step per loop pass.
               RaiseEventStatusBarInitProgress(aEnumValues.Length)

               oRow = m_dsVESIDDataSet.Tables("IndividualServices").NewRow

               For i = 0 To aEnumNames.Length - 1

                   ' Dates run from start inclusive to stop exclusive. UNION and DISTINCT together
                   ' count a person once per code, so someone with both a [Consumer History] entry
                   ' and a referral ending in the period adds 1, not 2.
                   If aEnumValues(i) <> GARVADOR.Core.Constants.NYServiceCodes.Other Then
                       ' because some services can be logged with the [Consumer History]
                       ' and could also be logged in the [People-Services-Referrals Junction]
                       ' we can't just check on that junction table in this query
                       sSQL = "SELECT COUNT(PersonID) " & _
                         "FROM (" & _
                         "SELECT DISTINCT PersonID FROM (" & _
                         "SELECT [Consumer History].PersonID " & _
                         "FROM People INNER JOIN ([Consumer History] INNER JOIN Services ON [Consumer History].ServiceID = Services.ServiceID) ON People.PersonID = [Consumer History].PersonID " & _
                         "WHERE " & sPersonIDs & "Services.StateServiceCode=" & aEnumValues(i) & " " & _
                         "AND [Consumer History].Date>=" & m_oApp.DataClient.FormatDate(Me.m_dThisStartDate, False) & " AND [Consumer History].Date<" & m_oApp.DataClient.FormatDate(Me.m_dThisStopDate, False) & " " & _
                         "UNION " & _
                         "SELECT [People-Services-Referrals Junction].PersonID " & _
                         "FROM ([People-Services-Referrals Junction] INNER JOIN Services ON [People-Services-Referrals Junction].ServiceID = Services.ServiceID) INNER JOIN People ON [People-Services-Referrals Junction].PersonID = People.PersonID " & _
                         "WHERE " & sPersonIDs & "[Services].StateServiceCode=" & aEnumValues(i) & " " & _
                         "AND [People-Services-Referrals Junction].EndDate>=" & m_oApp.DataClient.FormatDate(Me.m_dThisStartDate, False) & " AND [People-Services-Referrals Junction].EndDate<" & m_oApp.DataClient.FormatDate(Me.m_dThisStopDate, False) & "))"

                       oResult = m_oApp.DataClient.ExecuteScalar(sSQL)

                       ' A non-numeric result leaves the column at its default value.
                       If IsNumeric(oResult) Then
                           oRow(aEnumNames(i)) = CInt(oResult)
                       End If
                   Else

                       ' For the Other code, the anonymous person is left out of the
                       ' distinct-person count in both sources. Their referrals are then counted
                       ' separately below.
                       sSQL = "SELECT COUNT(PersonID) " & _
                             "FROM (" & _
                             "SELECT DISTINCT PersonID FROM (" & _
                             "SELECT [Consumer History].PersonID " & _
                             "FROM People INNER JOIN ([Consumer History] INNER JOIN Services ON [Consumer History].ServiceID = Services.ServiceID) ON People.PersonID = [Consumer History].PersonID " & _
                             "WHERE [Consumer History].PersonID <> " & Me.m_iAnonymousID & " AND " & sPersonIDs & "Services.StateServiceCode=" & aEnumValues(i) & " " & _
                             "AND [Consumer History].Date>=" & m_oApp.DataClient.FormatDate(Me.m_dThisStartDate, False) & " AND [Consumer History].Date<" & m_oApp.DataClient.FormatDate(Me.m_dThisStopDate, False) & " " & _
                             "UNION " & _
                             "SELECT [People-Services-Referrals Junction].PersonID " & _
                             "FROM ([People-Services-Referrals Junction] INNER JOIN Services ON [People-Services-Referrals Junction].ServiceID = Services.ServiceID) INNER JOIN People ON [People-Services-Referrals Junction].PersonID = People.PersonID " & _
                             "WHERE [People-Services-Referrals Junction].PersonID <> " & Me.m_iAnonymousID & " AND " & sPersonIDs & "[Services].StateServiceCode=" & aEnumValues(i) & " " & _
                             "AND [People-Services-Referrals Junction].EndDate>=" & m_oApp.DataClient.FormatDate(Me.m_dThisStartDate, False) & " AND [People-Services-Referrals Junction].EndDate<" & m_oApp.DataClient.FormatDate(Me.m_dThisStopDate, False) & "))"
                       oResult = m_oApp.DataClient.ExecuteScalar(sSQL)

                       If IsNumeric(oResult) Then
                           ' Set first so the anonymous count below can be added to it.
                           oRow(aEnumNames(i)) = CInt(oResult)
                       End If

                       'now do anon services
                       If m_iAnonymousID <> 0 AndAlso sPersonIDs.Length = 0 Then
                           sSQL = "SELECT COUNT(HID) as CHID " & _
                           "FROM ([People-Services-Referrals Junction] LEFT JOIN Services ON [People-Services-Referrals Junction].ServiceID = Services.ServiceID) INNER JOIN People ON [People-Services-Referrals Junction].PersonID = People.PersonID " & _
                           "WHERE " & sPersonIDs & "[People-Services-Referrals Junction].PersonID=" & Me.m_iAnonymousID & " AND  Services.StateServiceCode=" & aEnumValues(i) & " " & _
                           "AND [People-Services-Referrals Junction].EndDate>=" & m_oApp.DataClient.FormatDate(Me.m_dThisStartDate, False) & " AND [People-Services-Referrals Junction].EndDate<" & m_oApp.DataClient.FormatDate(Me.m_dThisStopDate, False)

                           oResult = m_oApp.DataClient.ExecuteScalar(sSQL)

                           If IsNumeric(oResult) Then
                               ' Adds to the value written just above, relying on late-bound
                               ' addition of the cell and the scalar.
                               oRow(aEnumNames(i)) += oResult
                           End If

                       End If

                   End If

                   RaiseEventStatusBarIncreaseProgress()

               Next i


               ' The row is added only after every code has been processed, so a failure on any
               ' code leaves IndividualServices without it.
               m_dsVESIDDataSet.Tables("IndividualServices").Rows.Add(oRow)

               bSuccess = True
           Catch ex As Exception
               ' Any failure propagates to the caller, so bSuccess is returned only after the row
               ' has been added.
               Throw ex
           End Try

           ' Returns True whenever it returns at all, and DoReport does not read the value.
           Return bSuccess

       End Function

       ''' <summary>
       ''' Runs the four steps in this fixed order, with WordDump last so both calculation rows are
       ''' in m_dsVESIDDataSet when it runs. An exception from any step stops the steps after it.
       ''' </summary>
       Protected Overrides Sub DoReport()
           Me.RaiseEventReportStatusMessage("NYS ACCES-VR Report Part II Started")

           Me.RaiseEventReportStatusMessage("Step 1 of 4:  Collecting Demographic Data")
           Me.CollectStatisticData()

           Me.RaiseEventReportStatusMessage("Step 2 of 4:  Calculating Individual Services")
           Me.CalculateIndividualServices()

           Me.RaiseEventReportStatusMessage("Step 3 of 4:  Calculating Disabilities")
           Me.CalculateDisabilities()

           Me.RaiseEventReportStatusMessage("Step 4 of 4:  Creating Report")
           Me.WordDump()

           Me.RaiseEventReportStatusMessage("NYS ACCES-VR Report Part II Finished")
       End Sub

       ''' <summary>
       ''' Returns a comma list of GrantIDs coded 'ACCES-VR' that have an accounting code, such as
       ''' "3,7" for IDs 3 and 7, or an empty string when none match.
       ''' </summary>
       Private Function VRGrants() As String
           Dim sList As String = ""
           Dim oGrants As DataTable
           Dim sGrantSQL As String = "Select GrantID from [Grant Codes] where GrantCode = 'ACCES-VR' and AccountingCode is not null"

           Dim oDA As IDbDataAdapter = m_oApp.DataClient.DataAdapter(sGrantSQL)
           Dim ds As New DataSet

           oDA.Fill(ds)
           ' The table is copied so it outlives the disposed DataSet.
           oGrants = ds.Tables(0).Copy
           ds.Dispose()

           If oGrants.Rows.Count > 0 Then
               Dim dr As DataRow
               For Each dr In oGrants.Rows
                   sList = sList & dr("GrantID") & ","
               Next
           End If
           If sList.Length > 0 Then
               ' Trims the trailing comma left by the loop.
               sList = sList.Remove(sList.Length - 1)
           End If

           Return sList
       End Function

	''' <summary>
	''' Returns the complement of VRGrants among grants with an accounting code. The explicit "is
	''' Null" is needed because GrantCode &lt;&gt; 'ACCES-VR' is not true for NULL codes in SQL, so
	''' those grants would otherwise be dropped.
	''' </summary>
	Private Function OtherGrants() As String
		Dim sList As String = ""
		Dim oGrants As DataTable
		Dim sGrantSQL As String = "Select GrantID from [Grant Codes] where (GrantCode <> 'ACCES-VR' or GrantCode is Null) and AccountingCode is not null"

		Dim oDA As IDbDataAdapter = m_oApp.DataClient.DataAdapter(sGrantSQL)
		Dim ds As New DataSet

		oDA.Fill(ds)
		oGrants = ds.Tables(0).Copy
		ds.Dispose()

		If oGrants.Rows.Count > 0 Then
			Dim dr As DataRow
			For Each dr In oGrants.Rows
				sList = sList & dr("GrantID") & ","
			Next
		End If
		If sList.Length > 0 Then
			sList = sList.Remove(sList.Length - 1)
		End If

		Return sList
	End Function

       ''' <summary>
       ''' True when the person has at least one [Intake History] row in a grant from m_sVRGrants
       ''' that overlaps the period.
       ''' </summary>
       Private Function VRFunded(ByVal _PersonID As Integer) As Boolean
           Dim bVRF As Boolean = False

           Try

               ' An empty list means no query is run and the result is False, which also avoids
               ' sending "in ()" to the database.
               If Me.m_sVRGrants.Length > 0 Then
                   Dim sSQL As String
                   Dim oResult As Object
                   ' A row matches when it is still open and started before the stop date, or when
                   ' it ended within the start-inclusive, stop-exclusive period. A row ending on
                   ' or after the stop date matches neither branch.
                   sSQL = "SELECT COUNT(GrantID) FROM [Intake History] WHERE PersonID=" & _PersonID & " AND GrantId in (" & Me.m_sVRGrants & ") And ((StartDate < " & m_oApp.DataClient.FormatDate(Me.m_dThisStopDate, False) & " And EndDate is Null) OR (EndDate >= " & m_oApp.DataClient.FormatDate(Me.m_dThisStartDate, False) & " And EndDate < " & m_oApp.DataClient.FormatDate(Me.m_dThisStopDate, False) & " ))"
                   oResult = m_oApp.DataClient.ExecuteScalar(sSQL)

                   If IsNumeric(oResult) = True AndAlso CInt(oResult) > 0 Then
                       bVRF = True
                   End If

               End If

           Catch ex As Exception

               Throw ex

           End Try

           Return bVRF

       End Function

	''' <summary>
	''' Same test as VRFunded, run against m_sOtherGrants.
	''' </summary>
	Private Function OtherFunded(ByVal _PersonID As Integer) As Boolean
		Dim bVRF As Boolean = False

		Try

			If Me.m_sOtherGrants.Length > 0 Then
				Dim sSQL As String
				Dim oResult As Object
				sSQL = "SELECT COUNT(GrantID) FROM [Intake History] WHERE PersonID=" & _PersonID & " AND GrantId in (" & Me.m_sOtherGrants & ") And ((StartDate < " & m_oApp.DataClient.FormatDate(Me.m_dThisStopDate, False) & " And EndDate is Null) OR (EndDate >= " & m_oApp.DataClient.FormatDate(Me.m_dThisStartDate, False) & " And EndDate < " & m_oApp.DataClient.FormatDate(Me.m_dThisStopDate, False) & " ))"
				oResult = m_oApp.DataClient.ExecuteScalar(sSQL)

				If IsNumeric(oResult) = True AndAlso CInt(oResult) > 0 Then
					bVRF = True
				End If

			End If

		Catch ex As Exception

			Throw ex

		End Try

		Return bVRF

	End Function

	''' <summary>
	''' Same query as OtherFunded, but it needs two or more matching rows. COUNT(GrantID) counts
	''' intake rows, so two rows for the same grant also return True.
	''' </summary>
	Private Function OtherFundedMultiple(ByVal _PersonID As Integer) As Boolean
		Dim bVRF As Boolean = False

		Try

			If Me.m_sOtherGrants.Length > 0 Then
				Dim sSQL As String
				Dim oResult As Object
				sSQL = "SELECT COUNT(GrantID) FROM [Intake History] WHERE PersonID=" & _PersonID & " AND GrantId in (" & Me.m_sOtherGrants & ") And ((StartDate < " & m_oApp.DataClient.FormatDate(Me.m_dThisStopDate, False) & " And EndDate is Null) OR (EndDate >= " & m_oApp.DataClient.FormatDate(Me.m_dThisStartDate, False) & " And EndDate < " & m_oApp.DataClient.FormatDate(Me.m_dThisStopDate, False) & " ))"
				oResult = m_oApp.DataClient.ExecuteScalar(sSQL)

				' A count of exactly 1 gives False here while OtherFunded would return True.
				If IsNumeric(oResult) = True AndAlso CInt(oResult) > 1 Then
					bVRF = True
				End If

			End If

		Catch ex As Exception

			Throw ex

		End Try

		Return bVRF

	End Function

End Class
