' Fills tables of the report dataset m_dsP2PSummary with figures read from the database for the
' period from m_dThisStartDate (inclusive) up to m_dThisStopDate (exclusive). CalculateServices
' builds per-grant service rows and one core-outcome row, CalculateReferrals lists referral counts
' by caregiver and by organization, and GatherActivityData copies work-log entries into one
' section table per outreach ID. Each of these three starts the status-bar progress with its own
' step count and advances it once per step. ClearBadData edits the stored referral junction data
' directly rather than the dataset. Every dataset table named here must already exist, because
' rows are created from it with NewRow.
Imports System.Data.SqlClient
Imports fenvibex.Core
Imports GARVADOR.ApplicationBase
Partial Public Class cP2PSummaryReport
    Inherits cReportBase

    ''' <summary>
    ''' Returns True once all eight grant passes and the core-outcome row are finished; any
    ''' exception is rethrown after the Finally block, so callers see either True or an exception.
    ''' </summary>
    Private Function CalculateServices() As Boolean
        Dim bReturn As Boolean

        Dim oRow As DataRow
        Dim objCount As Object

        Dim sSql As String

        Dim i As Integer

        Dim oReader As IDataReader
        Try
            RaiseEventStatusBarText("Calculating Section A1")
            ' The progress bar gets eight steps to match the eight passes of the grant loop below.
            RaiseEventStatusBarInitProgress(8)
            ' Every grant ID from 1 to 8 is queried, but only 1, 2, 3, 7 and 8 map to a table; for
            ' 4, 5 and 6 the reader is opened and disposed unread, so progress still advances
            ' eight times.
            For i = 1 To 8

                ' Groups this grant's Consumer History rows with positive hours by service,
                ' leaving out the listed service IDs; ContactCount counts rows, not distinct
                ' people, and TotalTime sums their hours over the half-open date range.
                sSql = "Select Distinct [Consumer History].ServiceID, Service, count(PersonID) as ContactCount,sum(Hours) as TotalTime " &
                 "from [Consumer History] inner join services on [Consumer History].ServiceID = Services.ServiceID where " &
                 "Hours > 0 And " &
                 "[Consumer History].ServiceID not in (1,13,14,18,20) And " &
                 "[Consumer History].GrantID = " & CStr(i) & " AND " &
                 "Date >= " & m_oApp.DataClient.FormatDate(m_dThisStartDate, False) & " And " &
                 "Date < " & m_oApp.DataClient.FormatDate(m_dThisStopDate, False) &
                 " group by [Consumer History].ServiceID, Service"

                oReader = m_oApp.DataClient.ExecuteReader(sSql)

                Dim sTableName As String = ""

                Select Case i
                    Case 1
                        sTableName = "SectionA1P2P"
                    Case 2
                        sTableName = "SectionA1MSC"
                    Case 3
                        sTableName = "SectionA1NYS"
                    Case 7
                        sTableName = "SectionA1PTIC"
                    Case 8
                        sTableName = "SectionA1F2F"
                End Select
                ' An empty table name means this grant has no section table, so its results are
                ' skipped.
                If sTableName.Length > 0 Then
                    Do While oReader.Read


                        oRow = m_dsP2PSummary.Tables(sTableName).NewRow


                        oRow.Item("Topic") = oReader.Item("Service")
                        ' DBNull values are stored as 0 so Contacts and Time are never null in the
                        ' report table.
                        If Not IsDBNull(oReader.Item("ContactCount")) Then
                            oRow.Item("Contacts") = oReader.Item("ContactCount")
                        Else
                            oRow.Item("Contacts") = 0
                        End If
                        If Not IsDBNull(oReader.Item("TotalTime")) Then
                            oRow.Item("Time") = oReader.Item("TotalTime")
                        Else
                            oRow.Item("Time") = 0
                        End If

                        'Calculate the unduplicated count of consumers by service by grant.

                        'People
                        sSql = "Select Count(PersonID) From (" &
                            "Select Distinct PersonID from [Consumer History] where Hours > 0 And " &
                            "ServiceID = " & oReader.Item("ServiceID") & " AND " &
                            "GrantID = " & i & " AND " &
                            "Date >= " & m_oApp.DataClient.FormatDate(m_dThisStartDate, False) & " And " &
                            "Date < " & m_oApp.DataClient.FormatDate(m_dThisStopDate, False) & ")"

                        ' The inner Distinct yields one row per person, so the outer Count gives
                        ' different people: a person with three contacts and another with one give
                        ' ContactCount 4 but People 2. This query runs while the outer reader is
                        ' still open.
                        objCount = m_oApp.DataClient.ExecuteScalar(sSql)

                        ' A null scalar is stored as 0.
                        If IsDBNull(objCount) Then
                            objCount = 0
                        End If

                        oRow.Item("People") = objCount

                        ' The row is added only after People is set, so each added row has all
                        ' four columns filled.
                        m_dsP2PSummary.Tables(sTableName).Rows.Add(oRow)
                    Loop
                End If
                ' Disposed before the next pass reassigns oReader, and set to Nothing so the
                ' Finally block does not dispose it again.
                oReader.Dispose()
                oReader = Nothing
                RaiseEventStatusBarIncreaseProgress()
            Next i
            ' A single row holds Core1 to Core6, each counting Consumer History rows in the period
            ' whose matching flag column equals -1.
            oRow = m_dsP2PSummary.Tables("SectionA1CoreOutcomes").NewRow


            ' Count(PersonID) counts matching rows, not distinct people; a null result leaves
            ' iValue at 0.
            sSql = "Select Count(PersonID) from [Consumer History] where P2PScreening = -1 And (Date >= " & m_oApp.DataClient.FormatDate(m_dThisStartDate, False) & " And Date < " & m_oApp.DataClient.FormatDate(m_dThisStopDate, False) & ")"
            Dim iValue As Integer = 0
            objCount = m_oApp.DataClient.ExecuteScalar(sSql)
            If Not IsDBNull(objCount) Then
                iValue = CInt(objCount)
            End If
            oRow.Item("Core1") = iValue

            sSql = "Select Count(PersonID) from [Consumer History] where P2PCommunity = -1 And (Date >= " & m_oApp.DataClient.FormatDate(m_dThisStartDate, False) & " And Date < " & m_oApp.DataClient.FormatDate(m_dThisStopDate, False) & ")"
            iValue = 0
            objCount = m_oApp.DataClient.ExecuteScalar(sSql)
            If Not IsDBNull(objCount) Then
                iValue = CInt(objCount)
            End If
            oRow.Item("Core2") = iValue

            sSql = "Select Count(PersonID) from [Consumer History] where P2PFamilies = -1 And (Date >= " & m_oApp.DataClient.FormatDate(m_dThisStartDate, False) & " And Date < " & m_oApp.DataClient.FormatDate(m_dThisStopDate, False) & ")"
            iValue = 0
            objCount = m_oApp.DataClient.ExecuteScalar(sSql)
            If Not IsDBNull(objCount) Then
                iValue = CInt(objCount)
            End If
            oRow.Item("Core3") = iValue

            sSql = "Select Count(PersonID) from [Consumer History] where P2PHealth = -1 And (Date >= " & m_oApp.DataClient.FormatDate(m_dThisStartDate, False) & " And Date < " & m_oApp.DataClient.FormatDate(m_dThisStopDate, False) & ")"
            iValue = 0
            objCount = m_oApp.DataClient.ExecuteScalar(sSql)
            If Not IsDBNull(objCount) Then
                iValue = CInt(objCount)
            End If
            oRow.Item("Core4") = iValue


            sSql = "Select Count(PersonID) from [Consumer History] where P2PMedical = -1 And (Date >= " & m_oApp.DataClient.FormatDate(m_dThisStartDate, False) & " And Date < " & m_oApp.DataClient.FormatDate(m_dThisStopDate, False) & ")"
            iValue = 0
            objCount = m_oApp.DataClient.ExecuteScalar(sSql)
            If Not IsDBNull(objCount) Then
                iValue = CInt(objCount)
            End If
            oRow.Item("Core5") = iValue


            sSql = "Select Count(PersonID) from [Consumer History] where P2PTransition = -1 And (Date >= " & m_oApp.DataClient.FormatDate(m_dThisStartDate, False) & " And Date < " & m_oApp.DataClient.FormatDate(m_dThisStopDate, False) & ")"
            iValue = 0
            objCount = m_oApp.DataClient.ExecuteScalar(sSql)
            If Not IsDBNull(objCount) Then
                iValue = CInt(objCount)
            End If
            oRow.Item("Core6") = iValue

            ' DataSet table lookup falls back to a case-insensitive match when only one table
            ' fits, so this name reaches the table the row came from.
            m_dsP2PSummary.Tables("SectionA1Coreoutcomes").Rows.Add(oRow)
            bReturn = True
        Catch Exc As Exception
            Throw Exc
        Finally
            ' Only a reader still assigned, meaning one left open when an exception broke a pass,
            ' is disposed here.
            If oReader IsNot Nothing Then oReader.Dispose()
        End Try
        Return bReturn
    End Function

    ''' <summary>
    ''' Two queries on the referral junction, both filtered on EndDate within the period, fill the
    ''' caregiver and organization tables; it returns True or rethrows.
    ''' </summary>
    Private Function CalculateReferrals() As Boolean
        Dim bReturn As Boolean

        Dim oReader As IDataReader
        Dim sSql As String
        Dim oRow As DataRow
        Try
            RaiseEventStatusBarText("Calculating Section A2")
            RaiseEventStatusBarInitProgress(2)

            ' The caregiver label is "Last, First" with a missing part replaced by an empty
            ' string, so a null LastName with FirstName Ann gives ", Ann". Rows are grouped per
            ' PersonID2, so ContactCount is that person's number of junction rows, and the inner
            ' join drops rows whose PersonID2 has no People match.
            sSql = "Select distinct PersonID2, iif(isnull(LastName),'',LastName) + ', ' + iif(isnull(FirstName),'',FirstName) as Caregiver, Count(PersonID2) as ContactCount from [People-Services-Referrals Junction] as PSRJ inner join [People] on PSRJ.PersonID2 = People.PersonID Where " &
                "PSRJ.EndDate >= " & m_oApp.DataClient.FormatDate(m_dThisStartDate, False) & " And " &
                "PSRJ.EndDate < " & m_oApp.DataClient.FormatDate(m_dThisStopDate, False) &
                " Group by PersonID2, iif(isnull(LastName),'',LastName) + ', ' + iif(isnull(FirstName),'',FirstName)" &
                " Order by iif(isnull(LastName),'',LastName) + ', ' + iif(isnull(FirstName),'',FirstName)"

            oReader = m_oApp.DataClient.ExecuteReader(sSql)
            ' Rows arrive already ordered by caregiver label, and the table keeps that order.
            Do While oReader.Read
                oRow = m_dsP2PSummary.Tables("SectionA2Caregivers").NewRow

                oRow.Item("Caregiver") = oReader.Item("Caregiver")
                If Not IsDBNull(oReader.Item("ContactCount")) Then
                    oRow.Item("Referrals") = oReader.Item("ContactCount")
                Else
                    oRow.Item("Referrals") = 0
                End If
                m_dsP2PSummary.Tables("SectionA2Caregivers").Rows.Add(oRow)

            Loop
            RaiseEventStatusBarIncreaseProgress()
            ' The first reader is disposed before oReader is reassigned to the organization query.
            oReader.Dispose()


            ' The same grouping per organization, ordered by OrgName; junction rows without a
            ' matching organization are not counted.
            sSql = "Select distinct PSRJ.OrganizationID, OrgName, Count(PSRJ.OrganizationID) as ContactCount from [People-Services-Referrals Junction] as PSRJ inner join [Organizations] on PSRJ.OrganizationID = Organizations.OrganizationID Where " &
                "PSRJ.EndDate >= " & m_oApp.DataClient.FormatDate(m_dThisStartDate, False) & " And " &
                "PSRJ.EndDate < " & m_oApp.DataClient.FormatDate(m_dThisStopDate, False) &
                " Group by PSRJ.OrganizationID,OrgName Order by OrgName"

            oReader = m_oApp.DataClient.ExecuteReader(sSql)
            Do While oReader.Read
                oRow = m_dsP2PSummary.Tables("SectionA2Organizations").NewRow

                oRow.Item("Organization") = oReader.Item("OrgName")
                If Not IsDBNull(oReader.Item("ContactCount")) Then
                    oRow.Item("Referrals") = oReader.Item("ContactCount")
                Else
                    oRow.Item("Referrals") = 0
                End If
                m_dsP2PSummary.Tables("SectionA2Organizations").Rows.Add(oRow)

            Loop
            RaiseEventStatusBarIncreaseProgress()
            oReader.Dispose()
            oReader = Nothing
            bReturn = True
        Catch Exc As Exception
            Throw Exc
        Finally
            If oReader IsNot Nothing Then oReader.Dispose()
        End Try
        Return bReturn
    End Function

    ''' <summary>
    ''' Removes junction rows that have no PersonID and clears any DisabilityID that has no match in
    ''' the disability codes table; it changes the database at once and raises no status events.
    ''' </summary>
    Private Sub ClearBadData()
        Dim sSql As String = ""


        sSql = "Delete from [People-Services-Referrals Junction] where PersonID is null"
        m_oApp.DataClient.ExecuteNonQuery(sSql)


        sSql = "Update [People-Services-Referrals Junction] set disabilityid = null where disabilityid not in (select disabilityid from [disability codes])"
        m_oApp.DataClient.ExecuteNonQuery(sSql)
    End Sub

    ''' <summary>
    ''' For each outreach ID from 1 to 11, copies that period's work-log entries into one section
    ''' table, one dataset row per entry.
    ''' </summary>
    Private Function GatherActivityData() As Boolean
        Dim oReader As IDataReader
        Dim sSql As String
        Dim oRow As DataRow
        sSql = ""
        Dim sTable As String = ""
        RaiseEventStatusBarText("Calculating ActivityData")
        RaiseEventStatusBarInitProgress(11)
        ' There is no Catch, so an exception ends the loop and propagates after the Finally block.
        Try
        ' i is both the ATOutreachID filter and the table selector, so each Case label ties an
        ' outreach ID to its section: ID 1 goes to SectionF, ID 2 to SectionE, and so on.
        For i As Integer = 1 To 11
            Select Case i
                Case 1
                    sTable = "SectionF"
                Case 2
                    sTable = "SectionE"
                Case 3
                    sTable = "SectionG"
                Case 4
                    sTable = "SectionD"
                Case 5
                    sTable = "SectionH"
                Case 6
                    sTable = "SectionI"
                Case 7
                    sTable = "SectionM"
                Case 8
                    sTable = "SectionJAccomplishments"
                Case 9
                    sTable = "SectionJChallenges"
                Case 10
                    sTable = "SectionL"
                Case 11
                    sTable = "SectionN"
            End Select
            ' Left joins keep entries that have no grant, organization, user, project or event;
            ' those missing names come back as DBNull and are blanked below.
            sSql = "SELECT [Grant Codes].GrantName, [Work Log].Date, [Work Log].Hours, [Work Log].Notes, [Work Log].Attendees, [Work Log].AtOutreachID,[Work Log].[AT], Organizations.OrgName, [Database Users].Initials, Projects.ProjectName, Events.EventName, Events.EventDate " &
                "FROM (((([Work Log] LEFT JOIN [Grant Codes] ON [Work Log].GrantID = [Grant Codes].GrantID) LEFT JOIN Organizations ON [Work Log].OrganizationID = Organizations.OrganizationID) LEFT JOIN [Database Users] ON [Work Log].UserID = [Database Users].UserID) LEFT JOIN Projects ON [Work Log].ProjectID = Projects.ProjectID) LEFT JOIN Events ON [Work Log].EventID = Events.EventID " &
                "Where [Work Log].ATOutreachID = " & CStr(i) & " And " &
                "[Work Log].Date >= " & m_oApp.DataClient.FormatDate(m_dThisStartDate, False) & " And " &
                "[Work Log].Date < " & m_oApp.DataClient.FormatDate(m_dThisStopDate, False)
            ' Only outreach ID 2 (SectionE) is sorted, by project and then date; the other tables
            ' keep the database's row order.
            If i = 2 Then
                'So we can have project name and date printed in the table
                sSql &= " Order By ProjectName, [Work Log].Date"
            End If
            oReader = m_oApp.DataClient.ExecuteReader(sSql)
            Do While oReader.Read
                oRow = m_dsP2PSummary.Tables(sTable).NewRow
                If Not IsDBNull(oReader.Item("GrantName")) Then
                    oRow.Item("Grant") = oReader.Item("GrantName")
                Else
                    oRow.Item("Grant") = ""
                End If

                If Not IsDBNull(oReader.Item("Date")) Then
                    ' The date is stored as text, so its format follows the current culture's
                    ' ToString output.
                    oRow.Item("Date") = oReader.Item("Date").ToString

                Else
                    oRow.Item("Date") = ""
                End If

                If Not IsDBNull(oReader.Item("Hours")) Then
                    oRow.Item("Hours") = oReader.Item("Hours")
                Else
                    oRow.Item("Hours") = 0
                End If

                If Not IsDBNull(oReader.Item("OrgName")) Then
                    oRow.Item("OrgName") = oReader.Item("OrgName")
                Else
                    oRow.Item("OrgName") = ""
                End If

                If Not IsDBNull(oReader.Item("Attendees")) Then
                    oRow.Item("Attendees") = oReader.Item("Attendees")
                Else
                    oRow.Item("Attendees") = 0
                End If
                ' Hours and Attendees have already had DBNull replaced by 0, so the product is
                ' always numeric: 1.5 hours with 10 attendees gives 15, and a missing attendee
                ' count gives 0.
                oRow.Item("Units") = oRow.Item("Hours") * oRow.Item("Attendees")

                If Not IsDBNull(oReader.Item("Initials")) Then
                    oRow.Item("Staff") = oReader.Item("Initials")
                Else
                    oRow.Item("Staff") = ""
                End If
                Dim sUnderserved As String = "UNDERSERVED: "
                If Not IsDBNull(oReader.Item("Notes")) Then
                    ' An AT value equal to TriState.True (-1) marks the entry, and its notes get
                    ' the label and an extra space in front, so "Visit" becomes "UNDERSERVED:
                    ' Visit"; with no notes the label stands alone.
                    If oReader.Item("AT") = TriState.True Then
                        oRow.Item("Notes") = sUnderserved & " " & oReader.Item("Notes")
                    Else
                        oRow.Item("Notes") = oReader.Item("Notes")
                    End If
                Else
                    If oReader.Item("AT") = TriState.True Then
                        oRow.Item("Notes") = sUnderserved
                    Else
                        oRow.Item("Notes") = ""
                    End If
                End If
                If Not IsDBNull(oReader.Item("ProjectName")) Then
                    oRow.Item("ProjectName") = oReader.Item("ProjectName")
                Else
                    oRow.Item("ProjectName") = ""
                End If

                If Not IsDBNull(oReader.Item("EventName")) Then
                    oRow.Item("EventName") = oReader.Item("EventName")
                Else
                    oRow.Item("EventName") = ""
                End If

                ' EventDate receives either the event's date or an empty string, depending on the
                ' entry.
                If Not IsDBNull(oReader.Item("EventDate")) Then
                    oRow.Item("EventDate") = oReader.Item("EventDate")
                Else
                    oRow.Item("EventDate") = ""
                End If
                m_dsP2PSummary.Tables(sTable).Rows.Add(oRow)
            Loop
            ' Each pass disposes its reader before the next ExecuteReader; after the loop oReader
            ' is set to Nothing, so Finally disposes only a reader left open by an exception.
            oReader.Dispose()
            RaiseEventStatusBarIncreaseProgress()
        Next i
        oReader = Nothing
        Finally
            If oReader IsNot Nothing Then oReader.Dispose()
        End Try
    End Function
End Class
