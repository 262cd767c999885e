Option Strict Off
Imports fenvibex.DataTools

Partial Public Class cPerson
    Implements IDatabaseObject

#Region "Methods"
    ''' <summary>Adds a new person</summary>
    ''' <returns>True - Successful, False - Failed</returns>
    Public Function Add(ByVal CreateInitialEntry As Boolean) As Boolean

        Dim sSQL As String

        ' The Catch rethrows every failure, so callers get either True or an exception, never
        ' False.
        Add = False

        Try

            ' On a replica, the record is marked as new before the insert is built.
            If m_bIsReplica Then
                rNew = True
            End If

            ' Empty strings compare equal to vbNullString and are stored as Null. DisabilityID
            ' treats Integer.MinValue as unset, so 0 is a real value there. ContactID 0 becomes 10
            ' and CommFormatID 0 becomes 1. Flags are written as 0 instead of Null.
            sSQL = "INSERT INTO [People] " & _
                    "(FirstName ,LastName, " & _
                    "Address, Address2, City, StateID, ZipCode, Zip9, " & _
                    "CountyID, EZFlag, WorkPhone, Extension, TTY, Fax, CellPhone, " & _
                    "HomePhone, Email, SSN, DOB, Gender, " & _
                    "OrganizationID, PositionID, ContactID, DisabilityID, " & _
                    "Severe, EthnicID, Hispanic, CommFormatID, " & _
                    "Veteran, Voter, Notes, FNCODE, EmployedFlag, " & _
                    "UserID, SiteID, ILPCheck, ILPWaiver, EnglishP, " & _
                    "SpecialLanguageID, " & _
                    "TitleID, " & _
                    "NewPID, rNew, rChange, UpdateCounter, EstimatedDOB, cHomeless) " & _
                    "VALUES " & _
                    "(" & IIf(m_sFirstName <> vbNullString, CDataClientBase.Quote(m_sFirstName), "Null") & ", " & _
                    IIf(m_sLastName <> vbNullString, CDataClientBase.Quote(m_sLastName), "Null") & ", " & _
                    IIf(m_sAddress <> vbNullString, CDataClientBase.Quote(m_sAddress), "Null") & ", " & _
                    IIf(m_sAddress2 <> vbNullString, CDataClientBase.Quote(m_sAddress2), "Null") & ", " & _
                    IIf(m_sCity <> vbNullString, CDataClientBase.Quote(m_sCity), "Null") & ", " & _
                    IIf(m_iStateID <> 0, m_iStateID, "Null") & ", " & _
                    IIf(m_sZipCode <> vbNullString, CDataClientBase.Quote(m_sZipCode), "Null") & ", " & _
                    IIf(m_sZip9 <> vbNullString, CDataClientBase.Quote(m_sZip9), "Null") & ", " & _
                    IIf(m_iCountyID <> 0, m_iCountyID, "Null") & ", " & _
                    IIf(m_bEZFlag <> 0, m_bEZFlag, 0) & ", " & _
                    IIf(m_sWorkPhone <> vbNullString, CDataClientBase.Quote(m_sWorkPhone), "Null") & ", " & _
                    IIf(m_sExtension <> vbNullString, CDataClientBase.Quote(m_sExtension), "Null") & ", " & _
                    IIf(m_sTTY <> vbNullString, CDataClientBase.Quote(m_sTTY), "Null") & ", " & _
                    IIf(m_sFax <> vbNullString, CDataClientBase.Quote(m_sFax), "Null") & ", " & _
                    IIf(m_sCellPhone <> vbNullString, CDataClientBase.Quote(m_sCellPhone), "Null") & ", " & _
                    IIf(m_sHomePhone <> vbNullString, CDataClientBase.Quote(m_sHomePhone), "Null") & ", " & _
                    IIf(m_sEmail <> vbNullString, CDataClientBase.Quote(m_sEmail), "Null") & ", " & _
                    IIf(m_sSSN <> vbNullString, CDataClientBase.Quote(m_sSSN), "Null") & ", " & _
                    IIf(m_dDOB <> Date.MinValue, m_oDataClient.FormatDate(m_dDOB, False), "Null") & ", " & _
                    IIf(m_iGender <> 0, m_iGender, "Null") & ", " & _
                    IIf(m_iOrganizationID <> 0, m_iOrganizationID, "Null") & ", " & _
                    IIf(m_iPositionID <> 0, m_iPositionID, "Null") & ", " & _
                    IIf(m_iContactID <> 0, m_iContactID, Constants.ContactTypes.IandR) & ", " & _
                    IIf(m_iDisabilityID <> Integer.MinValue, m_iDisabilityID, "Null") & ", " & _
                    IIf(m_bSevere <> 0, m_bSevere, 0) & ", " & _
                    IIf(m_iEthnicID <> 0, m_iEthnicID, "Null") & ", " & _
                    IIf(m_bHispanic <> 0, m_bHispanic, 0) & ", " & _
                    IIf(m_iCommFormatID <> 0, m_iCommFormatID, 1) & ", " & _
                    IIf(m_bVeteran <> 0, m_bVeteran, 0) & ", " & _
                    IIf(m_bVoter <> 0, m_bVoter, 0) & ", " & _
                    IIf(m_sNotes <> vbNullString, CDataClientBase.Quote(m_sNotes), "Null") & ", " & _
                    IIf(m_sFNCODE <> vbNullString, CDataClientBase.Quote(m_sFNCODE), "Null") & ", " & _
                    IIf(m_bEmployedFlag <> 0, m_bEmployedFlag, 0) & ", " & _
                    IIf(m_iUserID <> 0, m_iUserID, "Null") & ", " & _
                    IIf(m_iSiteID <> 0, m_iSiteID, "Null") & ", " & _
                    IIf(m_bILPCheck <> 0, m_bILPCheck, 0) & ", " & _
                    IIf(m_bILPWaiver <> 0, m_bILPWaiver, 0) & ", " & _
                    IIf(m_bEnglishP <> 0, m_bEnglishP, 0) & ", " & _
                    IIf(m_iSpecialLanguageID <> 0, m_iSpecialLanguageID, "Null") & ", " & _
                    IIf(m_iTitleID <> 0, m_iTitleID, "Null") & ", " & _
                    IIf(m_iNewPID <> 0, m_iNewPID, "Null") & ", " & _
                    IIf(m_brNew <> 0, m_brNew, 0) & ", " & _
                    IIf(m_brChange <> 0, m_brChange, 0) & ", " & _
                    IIf(m_iUpdateCounter <> 0, m_iUpdateCounter, "Null") & ", " & _
                    IIf(m_bEstimatedDOB <> 0, m_bEstimatedDOB, 0) & ", " & _
                    IIf(m_bcHomeless <> 0, m_bcHomeless, 0) & ")"

            ' The new row's key is read back with the insert, so another user's new person is never
            ' taken for it. The event, the initial history entry and the follow-up updates below all
            ' depend on this value, so it must be read before any of them.
            m_iPersonID = CInt(m_oDataClient.ExecuteInsert(sSQL))

            RaiseEvent UniqueIdentifierChanged(Me, New EventArgs)


            If CreateInitialEntry Then
                ' The initial entry sets no ServiceID, which keeps it out of the encounter count
                ' in ActiveDuringPeriod.
                Dim oAutoEntry As New cConsumerHistory(m_oDataClient, m_bIsReplica)

                oAutoEntry.PersonID = PersonID
                oAutoEntry.HistoryCodeID = Constants.HistoryCodes.InitialEntry
                oAutoEntry.Date = Now
                oAutoEntry.Notes = "Do not delete this record"
                oAutoEntry.UserID = UserID

                oAutoEntry.rNew = True

                oAutoEntry.Add()
            End If

            ' Cleared only after the row and any initial entry have been written. An exception
            ' before this point leaves the object still marked new.
            m_bIsNew = False

            CheckHousingHistory()

            ' The object takes the defaults the insert stored, and the phones and SSN in the
            ' digits-only form that Load gives them, so the baseline below matches the row.
            If ContactID = 0 Then ContactID = Constants.ContactTypes.IandR
            If CommFormatID = 0 Then CommFormatID = 1
            TakePhonesAsLoaded()
            m_UpdateHash.Clear()

            ' This is the baseline for spotting later edits. It is taken from the text form after
            ' the update hash is cleared, so a freshly added person starts out unchanged.
            m_OriginalHashCode = ToString.GetHashCode

            UpdateKeywords()
            UpdateMailingLists()

            Add = True
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>Checks if client was active during a time period</summary>
    ''' <param name="_dBegDate">Date we want to look at to see if the client was active or not. Encounters on that date are counted</param>
    ''' <param name="_dEndDate">Date we want to look at to see if the client was active or not. Encounters on that date are <b>not</b> counted.</param>
    ''' <param name="_bIsP2P">Is P2P user</param>
    ''' <returns>True - was active during period, False - was not active during period</returns>
    ''' <remarks>If _dBegDate = _dEndDate, the client is considered inactive</remarks>
    Public Function ActiveDuringPeriod(ByVal _dBegDate As Date, ByVal _dEndDate As Date, Optional ByVal _bIsP2P As Boolean = False) As Boolean

        Dim sSQL As String = ""
        Dim bActivityReturn As Boolean = False
        Dim oScalar As Object

        Try

            ' The period is half-open, from _dBegDate up to but not including _dEndDate. For
            ' example, 1 Mar to 1 Apr counts 31 Mar but not 1 Apr.
            sSQL = "SELECT COUNT(HID) FROM [Consumer History] WHERE ServiceID is not null and ServiceID > 0 And PersonID=" & m_iPersonID & " AND Date >= " & m_oDataClient.FormatDate(_dBegDate, False) & " And Date < " & m_oDataClient.FormatDate(_dEndDate, False)

            oScalar = m_oDataClient.ExecuteScalar(sSQL)
            ' A non-numeric result leaves the function at its default of False.
            If IsNumeric(oScalar) Then

                'We consider the client active if any encounters have been recorded, except 
                'for the auto-entry which is automatically created when the client was entered
                'into the system.
                If CInt(oScalar) > 0 Then
                    ActiveDuringPeriod = True
                Else
                    ActiveDuringPeriod = bActivityReturn
                End If

            End If

            'If the client is inactive, also check the tracking table.  If the user 
            'has a referral active or a funder tracking that service has been renewed
            If Not ActiveDuringPeriod AndAlso Not _bIsP2P Then
                '[ServiceID] is null check removed because not having a service should
                ' not be included. Otherwise a blank referral is considered activity.
                ' Only the referral needs to be checked as by definition all referrals
                ' have resultant client funder tracking records.
                sSQL = "SELECT COUNT(HID) FROM [People-Services-Referrals Junction] WHERE ServiceID is not null AND ServiceID > 0 AND PersonID=" & m_iPersonID & " AND ((RequestDate >= " & m_oDataClient.FormatDate(_dBegDate, False) & " AND RequestDate < " & m_oDataClient.FormatDate(_dEndDate, False) & ") OR (EndDate >= " & m_oDataClient.FormatDate(_dBegDate, False) & " AND EndDate < " & m_oDataClient.FormatDate(_dEndDate, False) & "))"
                ' For P2P callers only encounters count; they never reach this query. A referral
                ' counts when its request date or its end date falls inside the period. A referral
                ' requested 1 Jan and ending 31 Dec does not count for a March-to-April period.
                oScalar = m_oDataClient.ExecuteScalar(sSQL)
                If IsNumeric(oScalar) Then

                    'See if there are any active referrals
                    If CInt(oScalar) > 0 Then
                        ActiveDuringPeriod = True
                    Else
                        ActiveDuringPeriod = bActivityReturn
                    End If

                End If

                If Not ActiveDuringPeriod Then
                    'We also consider funders that were entered during the period 
                    'as client activity.
                    sSQL = "SELECT COUNT(HID) From [Consumer Goal History] WHERE PersonID=" & m_iPersonID & " AND ([Consumer Goal History].[OutcomeScore] <> -1 Or [Consumer Goal History].[OutcomeScore] is null ) AND ((GoalStartDate >= " & m_oDataClient.FormatDate(_dBegDate, False) & " AND GoalStartDate < " & m_oDataClient.FormatDate(_dEndDate, False) & ") OR (GoalFinishDate >= " & m_oDataClient.FormatDate(_dBegDate, False) & " AND GoalFinishDate < " & m_oDataClient.FormatDate(_dEndDate, False) & "))"

                    ' Goals scored -1 are ignored, while unscored (null) goals still count. As
                    ' with referrals, only a start or finish date inside the period counts.
                    oScalar = m_oDataClient.ExecuteScalar(sSQL)
                    If IsNumeric(oScalar) Then

                        If CInt(oScalar) > 0 Then
                            ActiveDuringPeriod = True
                        Else
                            ActiveDuringPeriod = bActivityReturn
                        End If

                    End If
                End If
            End If


        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>Checks if a client became inactive during the specified period</summary>
    ''' <param name="_dBegDate">Date that we want to look from on.  In other words, check
    ''' if user became inactive from this date on</param>
    ''' <param name="_dEndDate">Look up to what date?</param>
    ''' <returns>Did the client become inactive?</returns>
    Public Function BecameInactiveDuringPeriod(ByVal _dBegDate As Date, ByVal _dEndDate As Date) As Boolean

        Dim oScalar As Object
        Dim dHistoryDate As Date
        Dim oBuildSQL As CBuildSQL

        Try

            oBuildSQL = New CBuildSQL

            oBuildSQL.SQL = "SELECT TOP 1 Date FROM [Consumer History]"
            oBuildSQL.AddItem("PersonID=" & m_iPersonID)
            oBuildSQL.AddItem("HistoryCodeID=" & Constants.HistoryCodes.ConsumerBecomesInactive)
            ' Date.MaxValue and Date.MinValue mean no bound on that side, so the clause is left
            ' out.
            If _dEndDate <> Date.MaxValue Then
                oBuildSQL.AddItem("Date < " & m_oDataClient.FormatDate(_dEndDate, False))
            End If
            If _dBegDate <> Date.MinValue Then
                oBuildSQL.AddItem("Date >= " & m_oDataClient.FormatDate(_dBegDate, False))
            End If
            ' The latest inactive entry in the period is the one tested for a later reactivation.
            oBuildSQL.Order = "Date DESC"

            oScalar = m_oDataClient.ExecuteScalar(oBuildSQL.SQL)
            If IsDate(oScalar) Then

                BecameInactiveDuringPeriod = True
                dHistoryDate = CDate(oScalar)

                oBuildSQL = New CBuildSQL

                oBuildSQL.SQL = "SELECT COUNT(HID) FROM [Consumer History]"
                oBuildSQL.AddItem("PersonID=" & m_iPersonID)
                oBuildSQL.AddItem("HistoryCodeID=" & Constants.HistoryCodes.ConsumerReactivates)
                ' Only a reactivation strictly after the inactive date cancels it. If a person is
                ' marked inactive 5 Mar and reactivated 5 Mar, they still became inactive. A
                ' reactivation on 6 Mar makes the result False.
                oBuildSQL.AddItem("Date > " & m_oDataClient.FormatDate(dHistoryDate, False))
                If _dEndDate <> Date.MaxValue Then
                    oBuildSQL.AddItem("Date < " & m_oDataClient.FormatDate(_dEndDate, False))
                End If

                oScalar = m_oDataClient.ExecuteScalar(oBuildSQL.SQL)
                If IsNumeric(oScalar) Then
                    If CInt(oScalar) > 0 Then
                        BecameInactiveDuringPeriod = False
                    End If
                End If

            End If

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>Returns the last ConsumerBecomesInactive reason during the period</summary>
    ''' <param name="_dBegDate">Beginning date</param>
    ''' <param name="_dEndDate">Ending date (not inclusive)</param>
    ''' <returns>Last ConsumerBecomesInactive reason during the period, Other if none</returns>
    Public Function InactiveReason(ByVal _dBegDate As Date, ByVal _dEndDate As Date) As Constants.InactiveCodes
        Dim sSQL As String
        Dim oScalar As Object
        ' Other is returned when the period has no inactive entry or when the code is not numeric.
        Dim iReasonTypeID As Constants.InactiveCodes = Constants.InactiveCodes.Other
        Try

            'Most recent reason from period
            sSQL = "SELECT Top 1 RSACode FROM [Inactive Codes] WHERE InactiveID = (SELECT TOP 1 InactiveID FROM [Consumer History] WHERE" & _
            " PersonID=" & m_iPersonID & " AND Date >= " & m_oDataClient.FormatDate(_dBegDate, False) & " AND Date < " & _
            m_oDataClient.FormatDate(_dEndDate, False) & " AND HistoryCodeID=" & Constants.HistoryCodes.ConsumerBecomesInactive & " ORDER BY Date DESC, InactiveID, HID)"

            ' When several inactive entries share the latest date, the one with the lowest
            ' InactiveID, then the lowest HID, supplies the reason.
            oScalar = m_oDataClient.ExecuteScalar(sSQL)
            If IsNumeric(oScalar) Then
                iReasonTypeID = CType(CInt(oScalar), Constants.InactiveCodes)
            End If

        Catch ex As Exception
            Throw ex
        End Try

        Return iReasonTypeID
    End Function

    ''' <summary>The date the client last was marked inactive</summary>
    ''' <param name="_dEndDate">Last date (not inclusive)</param>
    ''' <returns>Date client was last marked inactive</returns>
    Public Function InactiveDate(ByVal _dEndDate As Date) As Date
        Dim sSQL As String
        Dim oScalar As Object
        ' Stays Date.MinValue when no inactive entry exists before _dEndDate. Entries of any
        ' earlier age count.
        Dim dDate As Date
        Try

            sSQL = "SELECT TOP 1 Date FROM [Consumer History] WHERE PersonID=" & m_iPersonID & " And Date < " & _
            m_oDataClient.FormatDate(_dEndDate, False) & " AND HistoryCodeID=" & Constants.HistoryCodes.ConsumerBecomesInactive & " ORDER BY Date DESC, InactiveID, HID"

            oScalar = m_oDataClient.ExecuteScalar(sSQL)
            If IsDate(oScalar) Then

                dDate = CDate(oScalar)

            End If

        Catch ex As Exception
            Throw ex
        End Try

        Return dDate
    End Function

    ''' <summary>The date the client last was marked reactivated</summary>
    ''' <param name="_dEndDate">Last date (not inclusive)</param>
    ''' <returns>Last date client was reactivated</returns>
    Public Function ReactivationDate(ByVal _dEndDate As Date) As Date
        Dim sSQL As String
        Dim oScalar As Object
        ' Stays Date.MinValue when no activation entry exists before _dEndDate.
        Dim dDate As Date
        Try

            sSQL = "SELECT TOP 1 Date FROM [Consumer History] WHERE PersonID=" & m_iPersonID & " And Date < " & _
            m_oDataClient.FormatDate(_dEndDate, False) & " AND HistoryCodeID=" & Constants.HistoryCodes.ConsumerReactivates & " ORDER BY Date DESC, HID"


            oScalar = m_oDataClient.ExecuteScalar(sSQL)
            If IsDate(oScalar) Then

                dDate = CDate(oScalar)

            End If

        Catch ex As Exception
            Throw ex
        End Try

        Return dDate
    End Function

    ''' <summary>Checks if a consumer became a consumer during the specified period</summary>
    ''' <param name="_dBegDate">Date that we want to look from on.</param>
    ''' <param name="_dEndDate">Look up to what date?</param>
    ''' <returns>Did the client become a consumer?</returns>
    Public Function BecameConsumerDuringPeriod(ByVal _dBegDate As Date, ByVal _dEndDate As Date) As Boolean
        Dim sSQL As String
        Dim oScalar As Object


        Try
            ' Date.MinValue as start with a real end gives an upper bound only. Date.MaxValue as
            ' end with a real start gives a lower bound only.
            If _dBegDate = Date.MinValue AndAlso _dEndDate <> Date.MaxValue Then

                sSQL = "SELECT Date FROM [Consumer History] WHERE PersonID=" & m_iPersonID & " AND HistoryCodeID=" & Constants.HistoryCodes.PersonBecomesConsumer & " AND Date < " & m_oDataClient.FormatDate(_dEndDate, False) & " ORDER BY Date DESC"

            ElseIf _dEndDate = Date.MaxValue AndAlso _dBegDate <> Date.MinValue Then


                sSQL = "SELECT Date FROM [Consumer History] WHERE PersonID=" & m_iPersonID & " AND HistoryCodeID=" & Constants.HistoryCodes.PersonBecomesConsumer & " AND Date >= " & m_oDataClient.FormatDate(_dBegDate, False) & " ORDER BY Date DESC"


            Else
                ' This also covers the case where both bounds are open-ended, formatting MinValue
                ' and MaxValue as literal dates.
                sSQL = "SELECT Date FROM [Consumer History] WHERE PersonID=" & m_iPersonID & " AND HistoryCodeID=" & Constants.HistoryCodes.PersonBecomesConsumer & " AND Date >= " & m_oDataClient.FormatDate(_dBegDate, False) & " And Date < " & m_oDataClient.FormatDate(_dEndDate, False) & " ORDER BY Date DESC"
            End If

            oScalar = m_oDataClient.ExecuteScalar(sSQL)
            ' Only the presence of a PersonBecomesConsumer entry matters. The ORDER BY does not change the
            ' result, and with no entry the function stays False.
            If IsDate(oScalar) Then

                BecameConsumerDuringPeriod = True

            End If

        Catch ex As Exception
            Throw ex
        End Try
    End Function
#End Region
End Class
