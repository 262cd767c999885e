' Fills the B section of the P2P summary dataset for service 1 over the reporting window, where
' start is inclusive and stop is exclusive. Seven scalar queries through the shared data client
' each fill one column of a single SectionB row. Two reader loops then add one row per completed
' or incomplete referral to the match tables. Each list row turns the referral's codes into names
' with a lookup query per row. All of this writes into m_dsP2PSummary and reads the start and stop
' dates the report has already set.
Imports System
Imports GARVADOR.Core
Imports System.Data
Imports fenvibex.DataTools
Imports GARVADOR.Core.cGlobals


Partial Public Class cP2PSummaryReport
    Inherits cReportBase

    Private Function CalculateSectionB() As Boolean

        Try
            Dim sFilter As String
            Dim drNew As DataRow
            ' Holds each raw ExecuteScalar result, which may be Nothing, DBNull or a boxed number,
            ' before it is stored in the row.
            Dim iCount As New Object

            RaiseEventStatusBarText("Calculating Section B")
            RaiseEventStatusBarInitProgress(8)

            'B referrals
            drNew = m_dsP2PSummary.Tables("SectionB").NewRow
            ' The window is half-open. A request stamped exactly at the stop date falls outside it
            ' and belongs to the next period.
            sFilter = "Select Count(personID) from [People-Services-Referrals Junction] Where RequestDate >=" & m_oApp.DataClient.FormatDate(m_dThisStartDate, False) & " And RequestDate < " & m_oApp.DataClient.FormatDate(m_dThisStopDate, False) & " And ServiceID = 1"
            iCount = m_oApp.DataClient.ExecuteScalar(sFilter)
            ' A Nothing or DBNull result becomes 0, so every count column always receives a
            ' number.
            If IsNothing(iCount) OrElse IsDBNull(iCount) Then
                iCount = 0
            End If
            drNew.Item("Referrals") = iCount

            'B completed
            sFilter = "Select Count(personID) from [People-Services-Referrals Junction] Where EndDate >=" & m_oApp.DataClient.FormatDate(m_dThisStartDate, False) & " And EndDate < " & m_oApp.DataClient.FormatDate(m_dThisStopDate, False) & " And ServiceID = 1 and (OutcomeScore <> -1 or OutcomeScore is Null)"
            ' The null test is needed because a null OutcomeScore makes "<> -1" unknown in SQL.
            ' Without it, ended referrals that have no score would vanish from both Completed and
            ' Dropped.
            iCount = m_oApp.DataClient.ExecuteScalar(sFilter)
            If IsNothing(iCount) OrElse IsDBNull(iCount) Then
                iCount = 0
            End If
            drNew.Item("Completed") = iCount

            'B incomplete - incomplete is anyone active but doesn't qualify as dropped
            'All that entered the program before the end of the reporting period but left after the end of the reporting period
            ' or have not left
            sFilter = "Select Count(personID) from [People-Services-Referrals Junction] Where (EndDate is null or EndDate >= " & m_oApp.DataClient.FormatDate(m_dThisStopDate, False) & ") And ServiceID = 1 And RequestDate < " & m_oApp.DataClient.FormatDate(m_dThisStopDate, False)
            ' Has no start bound, so a referral made before the period that is still open at its
            ' end is counted. EndDate must be on or after the stop date.
            iCount = m_oApp.DataClient.ExecuteScalar(sFilter)
            If IsNothing(iCount) OrElse IsDBNull(iCount) Then
                iCount = 0
            End If
            drNew.Item("Incomplete") = iCount

            'B dropped
            sFilter = "Select Count(personID) from [People-Services-Referrals Junction] Where (EndDate >= " & m_oApp.DataClient.FormatDate(m_dThisStartDate, False) & " and EndDate < " & m_oApp.DataClient.FormatDate(m_dThisStopDate, False) & ") And ServiceID = 1 And OutcomeScore = -1"
            iCount = m_oApp.DataClient.ExecuteScalar(sFilter)
            If IsNothing(iCount) OrElse IsDBNull(iCount) Then
                iCount = 0
            End If
            drNew.Item("Dropped") = iCount

            'B contacts
            sFilter = "Select count(PersonID)  from [Consumer History] inner join services on [Consumer History].ServiceID = Services.ServiceID where [Consumer History].ServiceID = 1 And Date >= " & m_oApp.DataClient.FormatDate(m_dThisStartDate, False) & " And Date < " & m_oApp.DataClient.FormatDate(m_dThisStopDate, False) & " group by [Consumer History].ServiceID, Service"
            iCount = m_oApp.DataClient.ExecuteScalar(sFilter)
            If IsNothing(iCount) OrElse IsDBNull(iCount) Then
                iCount = 0
            End If
            drNew.Item("Contacts") = iCount

            'B people
            sFilter = "Select Count(PersonID) From (Select Distinct PersonID from [Consumer History] where [Consumer History].ServiceID = 1 AND  Date >= " & m_oApp.DataClient.FormatDate(m_dThisStartDate, False) & " And Date < " & m_oApp.DataClient.FormatDate(m_dThisStopDate, False) & ")"
            iCount = m_oApp.DataClient.ExecuteScalar(sFilter)
            If IsNothing(iCount) OrElse IsDBNull(iCount) Then
                iCount = 0
            End If
            drNew.Item("People") = iCount

            'B time
            'Filter: Between the start and end dates AND service ID = 1
            sFilter = "Select Sum(Hours) from [Consumer History] Where Date >=" & m_oApp.DataClient.FormatDate(m_dThisStartDate, False) & " And Date < " & m_oApp.DataClient.FormatDate(m_dThisStopDate, False) & " And ServiceID = 1 and Hours is not null"
            iCount = m_oApp.DataClient.ExecuteScalar(sFilter)
            If IsNothing(iCount) OrElse IsDBNull(iCount) Then
                iCount = 0
            End If
            drNew.Item("Time") = iCount

            ' The row is added only after all seven columns are set, so each call adds exactly one
            ' SectionB row.
            m_dsP2PSummary.Tables("SectionB").Rows.Add(drNew)

            iCount = Nothing

            ' B Completed Matches
            Dim drQueryResults As IDataReader

            ' Lists only referrals with a positive personID2. Age, disability and gender come from
            ' the referral row, and county comes from People. As in the Completed count, referrals
            ' scored -1 (dropped) are left out.
            sFilter = "Select psr.DisabilityID, psr.age, people.CountyID, psr.gender from [People-Services-Referrals Junction] psr inner join [People] on psr.personid = people.personid Where personID2 is not null and personID2 > 0 and serviceid = 1 AND psr.enddate >= " & m_oApp.DataClient.FormatDate(m_dThisStartDate, False) & " And psr.enddate < " & m_oApp.DataClient.FormatDate(m_dThisStopDate, False) & " and (psr.OutcomeScore <> -1 or psr.OutcomeScore is Null)"
            drQueryResults = m_oApp.DataClient.ExecuteReader(sFilter)
            ' The Finally disposes the reader even if a row fails, before the outer Catch
            ' rethrows.
            Try

            Do While drQueryResults.Read()
                ' b Completed Match
                drNew = m_dsP2PSummary.Tables("SectionBCompletedMatches").NewRow

                ' A missing or non-numeric age is stored as "0", not left empty.
                If Not IsDBNull(drQueryResults.Item("Age")) AndAlso IsNumeric(drQueryResults.Item("Age")) Then
                    drNew.Item("Age") = drQueryResults.Item("Age")
                Else
                    drNew.Item("Age") = "0"
                End If

                If Not IsDBNull(drQueryResults.Item("DisabilityID")) Then
                    ' This runs one lookup query per result row. If no code matches, ExecuteScalar
                    ' gives Nothing and Convert.ToString turns it into an empty string.
                    drNew.Item("Disability") = Convert.ToString(m_oApp.DataClient.ExecuteScalar("Select DisabilityName from [Disability Codes] where DisabilityID = " & drQueryResults.Item("DisabilityID")))
                Else
                    drNew.Item("Disability") = ""
                End If

                If Not IsDBNull(drQueryResults.Item("CountyID")) AndAlso IsNumeric(drQueryResults.Item("Countyid")) Then
                    drNew.Item("County") = Convert.ToString(m_oApp.DataClient.ExecuteScalar("Select County from Counties where CountyID = " & CType(drQueryResults.Item("CountyID"), Integer)))
                Else
                    drNew.Item("County") = ""
                End If

                If Not IsDBNull(drQueryResults.Item("Gender")) Then
                    ' A gender value that matches none of the three constants hits no case, so the
                    ' Gender column stays unset on the new row.
                    Select Case CType(drQueryResults.Item("Gender"), Integer)
                        Case Constants.Gender.Female
                            drNew.Item("Gender") = "Female"
                        Case Constants.Gender.Male
                            drNew.Item("Gender") = "Male"
                        Case Constants.Gender.Other
                            drNew.Item("Gender") = "Other"
                    End Select
                Else
                    drNew.Item("Gender") = ""
                End If

                m_dsP2PSummary.Tables("SectionBCompletedMatches").Rows.Add(drNew)

            Loop

            Finally
                drQueryResults.Dispose()
            End Try

            'Incomplete Matches
            sFilter = "Select people.personid, psr.DisabilityID, psr.age, people.CountyID, psr.gender from [People-Services-Referrals Junction] psr inner join [People] on psr.personid = people.personid Where serviceID = 1 AND (psr.EndDate is null or psr.EndDate >= " & m_oApp.DataClient.FormatDate(m_dThisStopDate, False) & ") AND psr.RequestDate < " & m_oApp.DataClient.FormatDate(m_dThisStopDate, False)
            drQueryResults = m_oApp.DataClient.ExecuteReader(sFilter)
            Try

            ' Each row goes through the same age, disability, county and gender handling as the
            ' completed list.
            Do While drQueryResults.Read()
                ' b Incomplete Match
                drNew = m_dsP2PSummary.Tables("SectionBIncompleteMatches").NewRow

                If Not IsDBNull(drQueryResults.Item("Age")) AndAlso IsNumeric(drQueryResults.Item("Age")) Then
                    drNew.Item("Age") = drQueryResults.Item("Age")
                Else
                    drNew.Item("Age") = "0"
                End If

                If Not IsDBNull(drQueryResults.Item("DisabilityID")) Then
                    drNew.Item("Disability") = Convert.ToString(m_oApp.DataClient.ExecuteScalar("Select DisabilityName from [Disability Codes] where DisabilityID = " & drQueryResults.Item("DisabilityID")))
                Else
                    drNew.Item("Disability") = ""
                End If

                If Not IsDBNull(drQueryResults.Item("CountyID")) AndAlso IsNumeric(drQueryResults.Item("Countyid")) Then
                    drNew.Item("County") = Convert.ToString(m_oApp.DataClient.ExecuteScalar("Select County from Counties where CountyID = " & CType(drQueryResults.Item("CountyID"), Integer)))
                Else
                    drNew.Item("County") = ""
                End If

                If Not IsDBNull(drQueryResults.Item("Gender")) Then
                    Select Case CType(drQueryResults.Item("Gender"), Integer)
                        Case Constants.Gender.Female
                            drNew.Item("Gender") = "Female"
                        Case Constants.Gender.Male
                            drNew.Item("Gender") = "Male"
                        Case Constants.Gender.Other
                            drNew.Item("Gender") = "Other"
                    End Select
                Else
                    drNew.Item("Gender") = ""
                End If

                m_dsP2PSummary.Tables("SectionBIncompleteMatches").Rows.Add(drNew)

            Loop

            Finally
                drQueryResults.Dispose()
            End Try
            drQueryResults = Nothing

            ' Success is the only way this returns, so callers never see False. Any failure
            ' arrives as an exception.
            Return True

        Catch ex As Exception
            ' Rows already added to the SectionB or match tables before a failure stay in the
            ' dataset when the exception reaches the caller.
            Throw (ex)
        End Try
    End Function

End Class
