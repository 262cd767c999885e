' Answers reporting questions about one person by building a SQL string and passing it to
' m_oDataClient.ExecuteScalar, then turning the single value returned into a Boolean, date, code,
' count, hour total or description. Every query is keyed on the person's id and reads m_iPersonID,
' m_iDisabilityID and m_iContactID without writing them. Date windows go through
' m_oDataClient.FormatDate, and in most queries the begin date is inclusive and the end date
' exclusive; ServiceProvided includes both ends. Several methods check the
' People-Services-Referrals Junction table and Consumer History together, either falling back from
' one to the other or adding their results. Grant filters pass through SafeIdList before being
' placed in an IN list.
Imports fenvibex.DataTools
Imports System.Collections.Generic


Partial Public Class cPerson
    Implements fenvibex.DataTools.IDatabaseObject

    #Region " Member Variables "
    #End Region

    #Region " Public Methods "
    ''' <summary>
    ''' Date.MinValue and Date.MaxValue act as "no bound" markers for the two dates, and the branch
    ''' below picks which bounds go into the WHERE clause.
    ''' </summary>
    Public Function ReactivatedConsumerDuringPeriod(ByVal _dBegDate As Date, ByVal _dEndDate As Date) As Boolean
        'Determines if the status was ever reactivated during a period of time.
        'Note: Date in the system is defined as greater than or equal to the begining date
        'And less than but not equal to the end dates.
        Dim sSQL As String
        Dim bResults As Boolean = False
        Try
            ' When both dates are markers, or neither is, the last branch applies both bounds.
            ' With Date.MinValue and Date.MaxValue together, the window covers every stored date.
            If _dBegDate = Date.MinValue AndAlso Not (_dEndDate = Date.MaxValue) Then
                'Only the ending date is passed so start date to end date
                sSQL = "SELECT Date FROM [Consumer History]" & " " & _
                "WHERE PersonID=" & m_iPersonID & " AND HistoryCodeID=" & Constants.HistoryCodes.ConsumerReactivates & " AND Date < " & m_oDataClient.FormatDate(_dEndDate, False) & " ORDER BY Date DESC"
            ElseIf _dEndDate = Date.MaxValue AndAlso Not (_dBegDate = Date.MinValue) Then
                'Only the begining date is passed so start date to end date
                sSQL = "SELECT Date FROM [Consumer History]" & " " & _
                "WHERE PersonID=" & m_iPersonID & " AND HistoryCodeID=" & Constants.HistoryCodes.ConsumerReactivates & " AND Date >= " & m_oDataClient.FormatDate(_dBegDate, False) & " ORDER BY Date DESC"
            Else
                sSQL = "SELECT Date FROM [Consumer History]" & " " & _
                "WHERE PersonID=" & m_iPersonID & " AND HistoryCodeID=" & Constants.HistoryCodes.ConsumerReactivates & " AND Date >= " & m_oDataClient.FormatDate(_dBegDate, False) & " And Date < " & m_oDataClient.FormatDate(_dEndDate, False) & " ORDER BY Date DESC"
            End If
            ' Only existence matters: any matching row yields a date and sets True. An empty
            ' result is not a date, so the answer stays False.
            If IsDate(m_oDataClient.ExecuteScalar(sSQL)) Then
                bResults = True
            End If
        Catch ex As Exception
            Throw ex
        End Try
        Return bResults
    End Function
    ''' <summary>
    ''' The ServiceID argument is compared with Services.ISServiceCode, not with Services.ServiceID.
    ''' A referral counts when it overlaps the window: it ended on or after the begin date and was
    ''' requested on or before the end date, or it is still open (EndDate null) and was requested by
    ''' the end date.
    ''' </summary>
    Public Function ServiceProvided(ByVal ServiceID As Integer, ByVal _dBegDate As Date, ByVal _dEndDate As Date) As Boolean
        Dim bServiceProvided As Boolean = False
        Try
            Dim sSQL As String = "SELECT count([People-Services-Referrals Junction].PersonID) FROM [People-Services-Referrals Junction] LEFT JOIN Services ON [People-Services-Referrals Junction].ServiceID = Services.ServiceID WHERE ((([People-Services-Referrals Junction].PersonID)=" & m_iPersonID & ") AND (([People-Services-Referrals Junction].EndDate)>=" & m_oDataClient.FormatDate(_dBegDate, False) & " And ([People-Services-Referrals Junction].RequestDate)<=" & m_oDataClient.FormatDate(_dEndDate, False) & ") AND ((Services.ISServiceCode)=" & ServiceID & ")) OR ((([People-Services-Referrals Junction].PersonID)=" & m_iPersonID & ") AND (([People-Services-Referrals Junction].EndDate) Is Null) AND (([People-Services-Referrals Junction].RequestDate)<=" & m_oDataClient.FormatDate(_dEndDate, False) & ") AND ((Services.ISServiceCode)=" & ServiceID & "));"
            Dim oResults As Object = m_oDataClient.ExecuteScalar(sSQL)
            ' A null count is treated as zero so the Integer conversion below cannot fail on
            ' DBNull.
            If IsDBNull(oResults) Then oResults = 0
            If CType(oResults, Integer) > 0 Then
                bServiceProvided = True
            End If
            ' Consumer History is only queried when no referral matched. Its Date must fall
            ' between the two dates, with both ends included.
            If Not bServiceProvided Then
                sSQL = "SELECT count([Consumer History].PersonID) FROM [Consumer History] LEFT JOIN Services ON [Consumer History].ServiceID = Services.ServiceID WHERE ((([Consumer History].PersonID)=" & m_iPersonID & ") AND (([Consumer History].Date)>=" & m_oDataClient.FormatDate(_dBegDate, False) & " And ([Consumer History].Date)<=" & m_oDataClient.FormatDate(_dEndDate, False) & ") AND ((Services.ISServiceCode)=" & ServiceID & "))"
                oResults = m_oDataClient.ExecuteScalar(sSQL)
                If IsDBNull(oResults) Then oResults = 0
                If CType(oResults, Integer) > 0 Then
                    bServiceProvided = True
                End If
            End If
        Catch ex As Exception
            Throw ex
        End Try
        Return bServiceProvided
    End Function
    ''' <summary>
    ''' Takes the earliest InitialEntry history row. When there is none, the default Date value
    ''' (Date.MinValue) is returned, and callers can test for that.
    ''' </summary>
    Public Function InitialEntryDate() As Date
        Dim dEntryDate As Date
        Try
            Dim sSQL As String = "SELECT TOP 1 Date FROM [Consumer History] WHERE PersonID=" & m_iPersonID & " AND HistoryCodeID=" & Constants.HistoryCodes.InitialEntry & " ORDER BY Date ASC"
            Dim oResults As Object = m_oDataClient.ExecuteScalar(sSQL)
            If IsDate(oResults) Then
                dEntryDate = CType(oResults, Date)
            End If
        Catch ex As Exception
            Throw ex
        End Try
        Return dEntryDate
    End Function
    ''' <summary>
    ''' Prefers the newest PersonBecomesConsumer row (sorted descending). Only when none exists does
    ''' it fall back to the earliest InitialEntry row (sorted ascending). If both are missing, the
    ''' default Date is returned.
    ''' </summary>
    Public Function BecameConsumerDate() As Date
        Dim dBecameConsumerDate As Date
        Try
            Dim sSQL As String = "SELECT TOP 1 Date FROM [Consumer History] WHERE PersonID=" & m_iPersonID & " AND HistoryCodeID=" & Constants.HistoryCodes.PersonBecomesConsumer & " ORDER BY Date Desc"
            Dim oResults As Object = m_oDataClient.ExecuteScalar(sSQL)
            If IsDate(oResults) Then
                dBecameConsumerDate = CType(oResults, Date)
            Else
                sSQL = "SELECT TOP 1 Date FROM [Consumer History] WHERE PersonID=" & m_iPersonID & " AND HistoryCodeID=" & Constants.HistoryCodes.InitialEntry & " ORDER BY Date ASC"
                oResults = m_oDataClient.ExecuteScalar(sSQL)
                If IsDate(oResults) Then
                    dBecameConsumerDate = CType(oResults, Date)
                End If
            End If
        Catch ex As Exception
            Throw ex
        End Try
        Return dBecameConsumerDate
    End Function
    Public Function PrimaryDisabilityDOLCode() As Constants.DOLDisabilityCodes
        Dim nDisability As Constants.DOLDisabilityCodes = Constants.DOLDisabilityCodes.Other
        ' Integer.MinValue means no disability is set, so the query is skipped and the result
        ' stays Other.
        If Not m_iDisabilityID = Integer.MinValue Then
            Try
                Dim sSQL As String = "SELECT DOLCode FROM [Disability Codes] WHERE DisabilityID=" & m_iDisabilityID
                Dim oResults As Object = m_oDataClient.ExecuteScalar(sSQL)
                If IsNumeric(oResults) Then
                    ' A numeric DOLCode is converted straight into the enum. An empty or
                    ' non-numeric column keeps the Other default.
                    nDisability = CType(oResults, Integer)
                End If
            Catch ex As Exception
                Throw ex
            End Try
        End If
        Return nDisability
    End Function
    Public Function HeadofHousehold() As Boolean
        Dim bHoH As Boolean = False
        Try
            ' Only the newest Domestic Status History row by Date is read. Its value must compare
            ' equal to TriState.True for the result to be True; any other value leaves it False.
            Dim sSQL As String = "SELECT TOP 1 HeadofHousehold FROM [Domestic Status History] WHERE PersonID=" & m_iPersonID & " ORDER BY Date deSC"
            Dim oResults As Object = m_oDataClient.ExecuteScalar(sSQL)
            If oResults = TriState.True Then
                bHoH = True
            End If
        Catch ex As Exception
            Throw ex
        End Try
        Return bHoH
    End Function
    Public Function FamilySize() As Integer
        Dim nFamileSize As Integer = 0
        Try
            ' Reads Household from the newest Domestic Status History row. A missing or
            ' non-numeric value gives 0.
            Dim sSQL As String = "SELECT TOP 1 Household FROM [Domestic Status History] WHERE PersonID=" & m_iPersonID & " ORDER BY Date deSC"
            Dim oResults As Object = m_oDataClient.ExecuteScalar(sSQL)
            If IsNumeric(oResults) Then
                nFamileSize = CType(oResults, Integer)
            End If
        Catch ex As Exception
            Throw ex
        End Try
        Return nFamileSize
    End Function
    Public Function PrimaryDisabilityStateCode() As Integer
        Dim nDisability As Integer = 0
        Try
            ' Unlike PrimaryDisabilityDOLCode, this runs the query whatever m_iDisabilityID holds.
            ' A missing or non-numeric StateCode returns 0.
            Dim sSQL As String = "SELECT StateCode FROM [Disability Codes] WHERE DisabilityID=" & m_iDisabilityID
            Dim oResults As Object = m_oDataClient.ExecuteScalar(sSQL)
            If IsNumeric(oResults) Then
                nDisability = CType(oResults, Integer)
            End If
        Catch ex As Exception
            Throw ex
        End Try
        Return nDisability
    End Function
    Public Function IsAT(ByVal _dBegDate As Date, ByVal _dEndDate As Date) As Boolean
        Dim sSQL As String
        Dim bResults As Boolean = False
        Dim oResults As Object
        Try
            ' A zero contact id makes the method return True without running either query.
            If m_iContactID = 0 Then bResults = True 'IL or Advocacy
            If bResults = False Then
                'Determine if there were any AT services provided during that time
                sSQL = "SELECT COUNT([People-Services-Referrals Junction].PersonID) FROM [People-Services-Referrals Junction] LEFT JOIN [Services] ON [People-Services-Referrals Junction].ServiceID = [Services].ServiceID WHERE [Services].StateServiceCode=1 AND [People-Services-Referrals Junction].RequestDate>=" & m_oDataClient.FormatDate(_dBegDate, False) & " AND [People-Services-Referrals Junction].RequestDate<" & m_oDataClient.FormatDate(_dEndDate, False) & " AND ([People-Services-Referrals Junction].EndDate IS NULL OR [People-Services-Referrals Junction].EndDate<" & m_oDataClient.FormatDate(_dEndDate, False) & ") AND [People-Services-Referrals Junction].PersonID=" & m_iPersonID
                oResults = m_oDataClient.ExecuteScalar(sSQL)
                If IsNumeric(oResults) AndAlso CType(oResults, Integer) > 0 Then bResults = True
                ' The history table is only checked when no qualifying referral was found. Any
                ' service row with StateServiceCode 1 dated in the window then makes the result
                ' True.
                If bResults = False Then
                    sSQL = "SELECT COUNT([Consumer History].PersonID) FROM [Consumer History] LEFT JOIN [Services] ON [Consumer History].ServiceID = Services.ServiceID WHERE [Consumer History].Date>=" & m_oDataClient.FormatDate(_dBegDate, False) & " AND [Consumer History].Date<" & m_oDataClient.FormatDate(_dEndDate, False) & " AND [Services].StateServiceCode=1 AND [Consumer History].PersonID=" & m_iPersonID
                    oResults = m_oDataClient.ExecuteScalar(sSQL)
                    If IsNumeric(oResults) AndAlso CType(oResults, Integer) > 0 Then bResults = True
                End If
            End If
        Catch ex As Exception
            Throw ex
        End Try
        Return bResults
    End Function
    Public Function IsATIROnly(ByVal _dBegDate As Date, ByVal _dEndDate As Date) As Boolean
        Dim sSQL As String
        Dim bResults As Boolean = False
        Dim oResults As Object
        Dim nATIRIRCount As Integer = 0
        Dim nATCount As Integer = 0
        Dim bHasNonIRATService As Boolean = False
        Try
            ' First count: AT referrals (StateServiceCode 1) that also have ISServiceCode 8. They
            ' use the same request-date and end-date window as IsAT.
            sSQL = "SELECT COUNT([People-Services-Referrals Junction].PersonID) FROM [People-Services-Referrals Junction] LEFT JOIN [Services] ON [People-Services-Referrals Junction].ServiceID = [Services].ServiceID WHERE [Services].StateServiceCode=1 AND [Services].ISServiceCode = 8 AND [People-Services-Referrals Junction].RequestDate>=" & m_oDataClient.FormatDate(_dBegDate, False) & " AND [People-Services-Referrals Junction].RequestDate<" & m_oDataClient.FormatDate(_dEndDate, False) & " AND ([People-Services-Referrals Junction].EndDate IS NULL OR [People-Services-Referrals Junction].EndDate<" & m_oDataClient.FormatDate(_dEndDate, False) & ") AND [People-Services-Referrals Junction].PersonID=" & m_iPersonID
            oResults = m_oDataClient.ExecuteScalar(sSQL)
            If IsNumeric(oResults) AndAlso CType(oResults, Integer) > 0 Then
                nATIRIRCount = CType(oResults, Integer)
            End If
            ' Second count: all AT referrals in the same window, with no filter on ISServiceCode.
            ' The first count is a subset of this one.
            sSQL = "SELECT COUNT([People-Services-Referrals Junction].PersonID) FROM [People-Services-Referrals Junction] LEFT JOIN [Services] ON [People-Services-Referrals Junction].ServiceID = [Services].ServiceID WHERE [Services].StateServiceCode=1 " & _
            " AND [People-Services-Referrals Junction].RequestDate>=" & m_oDataClient.FormatDate(_dBegDate, False) & " AND [People-Services-Referrals Junction].RequestDate<" & m_oDataClient.FormatDate(_dEndDate, False) & " AND ([People-Services-Referrals Junction].EndDate IS NULL OR [People-Services-Referrals Junction].EndDate<" & m_oDataClient.FormatDate(_dEndDate, False) & ") AND [People-Services-Referrals Junction].PersonID=" & m_iPersonID
            oResults = m_oDataClient.ExecuteScalar(sSQL)
            If IsNumeric(oResults) AndAlso CType(oResults, Integer) > 0 Then
                nATCount = CType(oResults, Integer)
            End If
            ' True when every AT referral has ISServiceCode 8, for now: the history counts are
            ' added to both counts below and the answer is taken again over both tables. Zero of
            ' zero does not count; it only sets bHasNonIRATService.
            If nATCount > 0 And nATCount = nATIRIRCount Then
                ' This value is overwritten by the combined test below whatever it holds here.
                bResults = True
            Else
                If nATCount = 0 Then bHasNonIRATService = True
            End If
            ' Adds history rows dated in the window that are AT with ISServiceCode 8 to the first
            ' count.
            sSQL = "SELECT COUNT([Consumer History].PersonID) FROM [Consumer History] LEFT JOIN [Services] ON [Consumer History].ServiceID = Services.ServiceID WHERE [Consumer History].Date>=" & m_oDataClient.FormatDate(_dBegDate, False) & " AND [Consumer History].Date<" & m_oDataClient.FormatDate(_dEndDate, False) & " AND [Services].StateServiceCode=1 AND [Services].ISServiceCode = 8 AND [Consumer History].PersonID=" & m_iPersonID
            oResults = m_oDataClient.ExecuteScalar(sSQL)
            If IsNumeric(oResults) AndAlso CType(oResults, Integer) > 0 Then
                nATIRIRCount += CType(oResults, Integer)
            End If
            ' Adds every AT history row in the window to the second count.
            sSQL = "SELECT COUNT([Consumer History].PersonID) FROM [Consumer History] LEFT JOIN [Services] ON [Consumer History].ServiceID = Services.ServiceID WHERE [Consumer History].Date>=" & m_oDataClient.FormatDate(_dBegDate, False) & " AND [Consumer History].Date<" & m_oDataClient.FormatDate(_dEndDate, False) & " AND [Services].StateServiceCode=1 AND [Consumer History].PersonID=" & m_iPersonID
            oResults = m_oDataClient.ExecuteScalar(sSQL)
            If IsNumeric(oResults) AndAlso CType(oResults, Integer) > 0 Then
                nATCount += CType(oResults, Integer)
            End If
            ' Both counts now hold the referrals and the history together, so any AT service
            ' without code 8 in either table makes this False. Example: 2 of 2 junction rows with
            ' code 8 and 1 of 3 history rows give 3 of 5, so False.
            bResults = nATCount > 0 And nATCount = nATIRIRCount
            ' The flag records that the junction table had no AT rows. If history then supplied
            ' some, the flag is cleared and the combined test decides. If neither table had any AT
            ' rows, the result becomes True. Example: 0 junction and 0 history rows gives 0 of 0,
            ' which the combined test calls False, but the flag turns the result to True.
            If bHasNonIRATService AndAlso nATCount > 0 Then bHasNonIRATService = False
            If bHasNonIRATService Then
                bResults = True
            End If
        Catch ex As Exception
            Throw ex
        End Try
        Return bResults
    End Function
    Public Function BecameActiveDuringPeriod(ByVal _dBegDate As Date, ByVal _dEndDate As Date) As Boolean
        Dim sSQL As String
        Dim bResults As Boolean = False
        Dim oResults As Object
        Try
            ' Any InitialEntry row inside the window counts, not only the earliest one. A person
            ' whose first entry came earlier but who was entered again inside the window still
            ' gives True.
            sSQL = "SELECT COUNT(HID) FROM [Consumer History] WHERE PersonID=" & m_iPersonID & " AND HistoryCodeID=" & Constants.HistoryCodes.InitialEntry & " AND Date>=" & m_oDataClient.FormatDate(_dBegDate, False) & " AND Date<" & m_oDataClient.FormatDate(_dEndDate, False)
            oResults = m_oDataClient.ExecuteScalar(sSQL)
            If IsNumeric(oResults) AndAlso CType(oResults, Integer) > 0 Then bResults = True
        Catch ex As Exception
            Throw ex
        End Try
        Return bResults
    End Function
    ''' <summary>
    ''' Returns the number of service rows in Consumer History plus those in the
    ''' People-Services-Referrals Junction table for the window. sGrantIDs keeps only the listed
    ''' grants, which also drops rows with a null GrantID. sCARESGrantIDs removes the listed grants
    ''' but keeps null GrantID rows. Both filters may apply together. Example: "3,5" with "5" leaves
    ''' only grant 3.
    ''' </summary>
    Public Function ContactCount(startDate As Date, stopDate As Date, Optional sGrantIDs As String = "", Optional sCARESGrantIDs As String = "") As Integer
        Dim cnt As Integer = 0

        'Add any service contacts in the Consumer History table
        Dim sSQL As String = "Select Count(HID) from [Consumer History] where ServiceID is not null and PersonID = " & PersonID.ToString &
            " and [Date] >= " & m_oDataClient.FormatDate(startDate, False) & " and [Date] < " & m_oDataClient.FormatDate(stopDate, False)
        ' An empty list adds no filter at all, rather than an empty IN clause.
        If sGrantIDs.Length > 0 Then
            sSQL = sSQL & " And GrantID in (" & SafeIdList(sGrantIDs) & ")"
        End If
        If sCARESGrantIDs.Length > 0 Then
            sSQL = sSQL & " And (GrantID NOT in (" & SafeIdList(sCARESGrantIDs) & ") OR GrantID is null)"
        End If

        Dim temp As Object

        temp = m_oDataClient.ExecuteScalar(sSQL)
        ' A null or DBNull result leaves the running count unchanged.
        If Not IsDBNull(temp) AndAlso temp <> Nothing Then
            cnt = Convert.ToInt32(temp)
        End If

        'Add any service contacts in the People-Services-Referrals Junction table
        sSQL = "Select Count(HID) from [People-Services-Referrals Junction] where ServiceID is not null and PersonID = " & PersonID.ToString &
            " and RequestDate >= " & m_oDataClient.FormatDate(startDate, False) & " and RequestDate < " &
            m_oDataClient.FormatDate(stopDate, False)
        If sGrantIDs.Length > 0 Then
            sSQL = sSQL & " And GrantID in (" & SafeIdList(sGrantIDs) & ")"
        End If
        If sCARESGrantIDs.Length > 0 Then
            sSQL = sSQL & " And (GrantID NOT in (" & SafeIdList(sCARESGrantIDs) & ") OR GrantID is null)"
        End If

        temp = m_oDataClient.ExecuteScalar(sSQL)
        If Not IsDBNull(temp) AndAlso temp <> Nothing Then
            cnt += Convert.ToInt32(temp)
        End If

        Return cnt
    End Function
    ''' <summary>
    ''' Sums Hours over the same two tables and grant filters as ContactCount, skipping rows whose
    ''' Hours is null. Example: 1.5 from history and 2.25 from referrals gives 3.75.
    ''' </summary>
    Public Function GetServiceHours(startDate As Date, stopDate As Date, Optional sGrantIDs As String = "", Optional sCARESGrantIDs As String = "") As Decimal
        Dim tot As Decimal = 0.0D

        'Add any service contacts in the Consumer History table
        Dim sSQL As String = "Select Sum(Hours) from [Consumer History] where ServiceID is not null and Hours is not Null and PersonID = " & PersonID.ToString &
            " and [Date] >= " & m_oDataClient.FormatDate(startDate, False) & " and [Date] < " & m_oDataClient.FormatDate(stopDate, False)
        If sGrantIDs.Length > 0 Then
            sSQL = sSQL & " And GrantID in (" & SafeIdList(sGrantIDs) & ")"
        End If
        If sCARESGrantIDs.Length > 0 Then
            sSQL = sSQL & " And (GrantID NOT in (" & SafeIdList(sCARESGrantIDs) & ") OR GrantID is null)"
        End If

        Dim temp As Object = m_oDataClient.ExecuteScalar(sSQL)
        ' SUM returns null when no row matches, so that case leaves the total at zero instead of
        ' failing the conversion.
        If Not IsDBNull(temp) Then
            tot = Convert.ToDecimal(temp)
        End If

        'Add any service contacts in the People-Services-Referrals Junction table
        sSQL = "Select Sum(Hours) from [People-Services-Referrals Junction] where ServiceID is not Null and PersonID = " & PersonID.ToString &
            " and RequestDate >= " & m_oDataClient.FormatDate(startDate, False) & " and RequestDate < " &
            m_oDataClient.FormatDate(stopDate, False) & " and Hours is not null"
        If sGrantIDs.Length > 0 Then
            sSQL = sSQL & " And GrantID in (" & SafeIdList(sGrantIDs) & ")"
        End If
        If sCARESGrantIDs.Length > 0 Then
            sSQL = sSQL & " And (GrantID NOT in (" & SafeIdList(sCARESGrantIDs) & ") OR GrantID is null)"
        End If

        temp = m_oDataClient.ExecuteScalar(sSQL)
        If Not IsDBNull(temp) Then
            tot += Convert.ToDecimal(temp)
        End If

        Return tot
    End Function
    Public Function GetEmploymentStatus(state As GARVADOR.Core.Constants.States, endDate As Date) As String
        Dim sSql As String = ""

        ' For New York, the description comes from State Employment Codes, reached through
        ' Employment Codes.StateCode. Other states read Employment Codes directly.
        If state = Constants.States.NewYork Then
            sSql = "SELECT TOP 1 [State Employment Codes].Description" & " " &
                "FROM ([Employment History] LEFT JOIN [Employment Codes] ON [Employment History].EmploymentID = [Employment Codes].EmploymentID) LEFT JOIN [State Employment Codes] ON [Employment Codes].StateCode = [State Employment Codes].EmploymentID" & " " &
                "WHERE ([Employment History].PersonID = " & PersonID.ToString & ") AND ([Employment History].ToDate Is Null Or [Employment History].ToDate>=" & m_oDataClient.FormatDate(endDate, False) & ") AND ([Employment History].EmploymentID Is Not Null)" &
                "ORDER BY [Employment History].ToDate DESC"
        Else
            sSql = "SELECT TOP 1 [Employment Codes].Description" & " " &
                "FROM [Employment History] LEFT JOIN [Employment Codes] ON [Employment History].EmploymentID = [Employment Codes].EmploymentID" & " " &
                "WHERE ([Employment History].PersonID = " & PersonID.ToString & ") AND ([Employment History].ToDate Is Null Or [Employment History].ToDate>=" & m_oDataClient.FormatDate(endDate, False) & ") AND ([Employment History].EmploymentID Is Not Null)" &
                "ORDER BY [Employment History].ToDate DESC"
        End If
        Dim oResults As Object = m_oDataClient.ExecuteScalar(sSql)
        ' A DBNull description, from a LEFT JOIN with no matching code, becomes an empty string.
        ' No row at all also ends as an empty string through Convert.ToString.
        If IsDBNull(oResults) Then
            Return String.Empty
        Else
            Return Convert.ToString(oResults)
        End If
    End Function
    Public Function GetEducationLevel(state As GARVADOR.Core.Constants.States) As String
        Dim educationLevels As String = "[Education Levels]"
        Dim sql As String
        ' The New York query uses inner joins, so education rows without a state mapping are
        ' skipped and TOP 1 returns the newest row that is mapped.
        If state = Constants.States.NewYork Then
            sql = "SELECT TOP 1 [State Education Levels].Description" & " " &
                "FROM [State Education Levels] INNER JOIN ([Education History] INNER JOIN [Education Levels] ON [Education History].EducationLevelID = [Education Levels].EducationLevelID) ON [State Education Levels].EducationLevelID = [Education Levels].StateCode" & " " &
                "WHERE ((([Education History].PersonID)= " & PersonID.ToString & "))" & " " &
                "ORDER BY [Education History].Date DESC"
        Else
            ' Other states use a LEFT JOIN, so the newest history row is always chosen. If its
            ' level is missing, the description is null and the method returns an empty string.
            sql = "SELECT TOP 1 " & educationLevels & ".Description" & " " &
                "FROM [Education History] LEFT JOIN " & educationLevels & " ON [Education History].EducationLevelID = " & educationLevels & ".EducationLevelID" & " " &
                "WHERE [Education History].PersonID = " & PersonID.ToString & " " &
                "ORDER BY [Education History].Date DESC"
        End If

        Dim oResults As Object = m_oDataClient.ExecuteScalar(sql)
        If IsDBNull(oResults) Then
            Return String.Empty
        Else
            Return Convert.ToString(oResults)
        End If
    End Function
    Public Function HasIntake(ByVal _iGrantOrProgramID As Integer, ByVal _dStart As Date, ByVal _dEnd As Date) As Boolean
        Dim sSQL As String
        Dim bResults As Boolean = False
        Dim oResults As Object
        Try
            ' An intake overlaps the window when it is still open (EndDate null) and started
            ' before the end, or when it ended on or after the start and also started before the
            ' end. Example: an intake that ended the day before the start date does not count.
            sSQL = "SELECT COUNT(GrantID) FROM [Intake History] WHERE PersonID=" & m_iPersonID & " AND GrantId=" & _iGrantOrProgramID & " And ((StartDate < " & m_oDataClient.FormatDate(_dEnd, False) & " And EndDate is Null) OR (EndDate >= " & m_oDataClient.FormatDate(_dStart, False) & " And StartDate < " & m_oDataClient.FormatDate(_dEnd, False) & " ))"
            oResults = m_oDataClient.ExecuteScalar(sSQL)
            If IsNumeric(oResults) AndAlso CType(oResults, Integer) > 0 Then bResults = True
        Catch ex As Exception
            Throw ex
        End Try
        Return bResults
    End Function
#End Region

    'Keeps only the characters of a list of numeric ids
    Private Shared Function SafeIdList(ByVal sIDs As String) As String
        ' Keeps only digits, commas, hyphens and spaces, so "3, 5;x" becomes "3, 5". The result is
        ' inserted directly into the IN lists built above.
        Dim sb As New System.Text.StringBuilder()
        For Each ch As Char In sIDs
            If "0123456789,- ".IndexOf(ch) >= 0 Then sb.Append(ch)
        Next
        Return sb.ToString()
    End Function

End Class
