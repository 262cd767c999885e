' Builds the section C figures of the summary report into four tables of the shared dataset
' m_dsP2PSummary for the period from m_dThisStartDate (inclusive) to m_dThisStopDate (exclusive).
' For service IDs 18 and 20 it runs one scalar query per column and adds one SectionC row each. It
' then reads completed referrals for both services into SectionCDisability rows, looking up
' disability and county names one row at a time. Last, it groups Consumer History for services 13
' and 14 into SectionCF2FContacts and SectionCPTICContacts. The dataset tables, the date fields
' and m_oApp.DataClient must all be set up before the call, and every query splices dates into the
' SQL text through FormatDate.
Partial Public Class cP2PSummaryReport
    Inherits cReportBase

    ''' <summary>
    ''' bReturn becomes True only after every step has finished. The Catch rethrows any exception,
    ''' so a caller gets either True or an exception.
    ''' </summary>
    Private Function CalculateSectionC() As Boolean
        Dim bReturn As Boolean = False

        Try
            Dim sSQL As String
            Dim odrData As DataRow
            Dim oData As New Object

            RaiseEventStatusBarText("Calculating Section C")
            ' Sets the progress range to eight before any query runs.
            RaiseEventStatusBarInitProgress(8)

            Dim iServiceID As Integer = 0
            Dim sService As String = ""

            ' The first SectionC row uses service 18. The label written to the row is fixed text
            ' and is not read from the Services table.
            iServiceID = 18
            sService = "Training - Support Parent"
            odrData = m_dsP2PSummary.Tables("SectionC").NewRow

            odrData.Item("Service") = sService

            'Referrals
            sSQL = "Select Count(personID) from [People-Services-Referrals Junction] Where RequestDate >=" & m_oApp.DataClient.FormatDate(m_dThisStartDate, False) & " And RequestDate < " & m_oApp.DataClient.FormatDate(m_dThisStopDate, False) & " And ServiceID = " & iServiceID
            oData = m_oApp.DataClient.ExecuteScalar(sSQL)
            ' ExecuteScalar can return Nothing or DBNull, and both are stored as 0 so the column
            ' always holds a number. The same guard follows every scalar query below.
            If IsNothing(oData) OrElse IsDBNull(oData) Then
                oData = 0
            End If
            odrData.Item("Referrals") = oData

            'completed
            sSQL = "Select Count(personID) from [People-Services-Referrals Junction] Where EndDate >=" & m_oApp.DataClient.FormatDate(m_dThisStartDate, False) & " And EndDate < " & m_oApp.DataClient.FormatDate(m_dThisStopDate, False) & " And ServiceID = " & iServiceID & " And (OutcomeScore <> -1 or OutcomeScore is Null)"
            oData = m_oApp.DataClient.ExecuteScalar(sSQL)
            If IsNothing(oData) OrElse IsDBNull(oData) Then
                oData = 0
            End If
            odrData.Item("Completed") = oData
            'completedCSHCN
            sSQL = "Select Count(people.personID) from People inner join [People-Services-Referrals Junction] psrj on People.PersonId = psrj.PersonID Where psrj.EndDate >=" & m_oApp.DataClient.FormatDate(m_dThisStartDate, False) & " And psrj.EndDate < " & m_oApp.DataClient.FormatDate(m_dThisStopDate, False) & " And psrj.ServiceID = " & iServiceID & " and  psrj.age < 22 And (OutcomeScore <> -1 Or OutcomeScore is Null) And (psrj.personid in (select personid from [people-keyword junction] where keywordid in (81,90,85,82,91)) OR pwsnid in (select personid from disabilities where disabilityid in (60,30,92)))"
            oData = m_oApp.DataClient.ExecuteScalar(sSQL)
            If IsNothing(oData) OrElse IsDBNull(oData) Then
                oData = 0
            End If
            odrData.Item("CompletedCSHCN") = oData
            'Contacts and People
            sSQL = "Select count(PersonID)  from [Consumer History] inner join services on [Consumer History].ServiceID = Services.ServiceID where [Consumer History].ServiceID = " & iServiceID & " And Date >= " & m_oApp.DataClient.FormatDate(m_dThisStartDate, False) & " And Date < " & m_oApp.DataClient.FormatDate(m_dThisStopDate, False) & " group by [Consumer History].ServiceID, Service"
            oData = m_oApp.DataClient.ExecuteScalar(sSQL)
            If IsNothing(oData) OrElse IsDBNull(oData) Then
                oData = 0
            End If
            odrData.Item("Contacts") = oData

            ' Counts distinct people through a derived table. A person with three contacts in the
            ' period adds 3 to Contacts but only 1 here.
            sSQL = "Select Count(PersonID) From (Select Distinct PersonID from [Consumer History] where [Consumer History].ServiceID = " & iServiceID & " AND  Date >= " & m_oApp.DataClient.FormatDate(m_dThisStartDate, False) & " And Date < " & m_oApp.DataClient.FormatDate(m_dThisStopDate, False) & ")"
            oData = m_oApp.DataClient.ExecuteScalar(sSQL)
            If IsNothing(oData) OrElse IsDBNull(oData) Then
                oData = 0
            End If
            odrData.Item("People") = oData

            'Time
            sSQL = "Select Sum(Hours) from [Consumer History] Where Date >=" & m_oApp.DataClient.FormatDate(m_dThisStartDate, False) & " And Date < " & m_oApp.DataClient.FormatDate(m_dThisStopDate, False) & " And ServiceID = " & iServiceID & " and Hours is not null"
            oData = m_oApp.DataClient.ExecuteScalar(sSQL)
            If IsNothing(oData) OrElse IsDBNull(oData) Then
                oData = 0
            End If
            odrData.Item("Time") = oData

            ' The row is added only after all its columns are filled. If a query fails first, the
            ' exception leaves the row unadded.
            m_dsP2PSummary.Tables("SectionC").Rows.Add(odrData)

            ' The second service, ID 20, repeats the same six queries on a fresh NewRow, so the
            ' row already added is not changed. Any change to a query in one block has to be made
            ' in the other block as well.
            iServiceID = 20
            sService = "Online Training-SP"
            odrData = m_dsP2PSummary.Tables("SectionC").NewRow

            odrData.Item("Service") = sService

            'Referrals
            sSQL = "Select Count(personID) from [People-Services-Referrals Junction] Where RequestDate >=" & m_oApp.DataClient.FormatDate(m_dThisStartDate, False) & " And RequestDate < " & m_oApp.DataClient.FormatDate(m_dThisStopDate, False) & " And ServiceID = " & iServiceID
            oData = m_oApp.DataClient.ExecuteScalar(sSQL)
            If IsNothing(oData) OrElse IsDBNull(oData) Then
                oData = 0
            End If
            odrData.Item("Referrals") = oData

            'completed
            sSQL = "Select Count(personID) from [People-Services-Referrals Junction] Where EndDate >=" & m_oApp.DataClient.FormatDate(m_dThisStartDate, False) & " And EndDate < " & m_oApp.DataClient.FormatDate(m_dThisStopDate, False) & " And ServiceID = " & iServiceID & " And (OutcomeScore <> -1 Or OutcomeScore is Null)"
            oData = m_oApp.DataClient.ExecuteScalar(sSQL)
            If IsNothing(oData) OrElse IsDBNull(oData) Then
                oData = 0
            End If
            odrData.Item("Completed") = oData

            'completedCSHCN
            sSQL = "Select Count(people.personID) from People inner join [People-Services-Referrals Junction] psrj on People.PersonId = psrj.PersonID Where psrj.EndDate >=" & m_oApp.DataClient.FormatDate(m_dThisStartDate, False) & " And psrj.EndDate < " & m_oApp.DataClient.FormatDate(m_dThisStopDate, False) & " And psrj.ServiceID = " & iServiceID & " and  psrj.age < 22 And (OutcomeScore <> -1 or OutcomeScore is Null) And (psrj.Personid in (select personid from [people-keyword junction] where keywordid in (81,90,85,82,91)) OR pwsnid in (select personid from disabilities where disabilityid in (60,30,92)))"
            oData = m_oApp.DataClient.ExecuteScalar(sSQL)
            If IsNothing(oData) OrElse IsDBNull(oData) Then
                oData = 0
            End If
            odrData.Item("CompletedCSHCN") = oData

            'Contacts and People
            sSQL = "Select count(PersonID)  from [Consumer History] inner join services on [Consumer History].ServiceID = Services.ServiceID where [Consumer History].ServiceID = " & iServiceID & " And Date >= " & m_oApp.DataClient.FormatDate(m_dThisStartDate, False) & " And Date < " & m_oApp.DataClient.FormatDate(m_dThisStopDate, False) & " group by [Consumer History].ServiceID, Service"
            oData = m_oApp.DataClient.ExecuteScalar(sSQL)
            If IsNothing(oData) OrElse IsDBNull(oData) Then
                oData = 0
            End If
            odrData.Item("Contacts") = oData

            sSQL = "Select Count(PersonID) From (Select Distinct PersonID from [Consumer History] where [Consumer History].ServiceID = " & iServiceID & " AND  Date >= " & m_oApp.DataClient.FormatDate(m_dThisStartDate, False) & " And Date < " & m_oApp.DataClient.FormatDate(m_dThisStopDate, False) & ")"
            oData = m_oApp.DataClient.ExecuteScalar(sSQL)
            If IsNothing(oData) OrElse IsDBNull(oData) Then
                oData = 0
            End If
            odrData.Item("People") = oData

            'Time
            sSQL = "Select Sum(Hours) from [Consumer History] Where Date >=" & m_oApp.DataClient.FormatDate(m_dThisStartDate, False) & " And Date < " & m_oApp.DataClient.FormatDate(m_dThisStopDate, False) & " And ServiceID = " & iServiceID & " and Hours is not null"
            oData = m_oApp.DataClient.ExecuteScalar(sSQL)
            If IsNothing(oData) OrElse IsDBNull(oData) Then
                oData = 0
            End If
            odrData.Item("Time") = oData

            m_dsP2PSummary.Tables("SectionC").Rows.Add(odrData)

            oData = Nothing

            'Disability infor
            Dim oDR As IDataReader
            ' Selects distinct combinations of disability, age, county, gender and person for
            ' completed referrals of services 18 and 20, using the same outcome rule as above.
            ' Because personid is part of the distinct set, a person with two disability codes
            ' gives two rows.
            sSQL = "Select distinct psr.DisabilityID, psr.age, people.CountyID, psr.gender,psr.personid from [People-Services-Referrals Junction] psr inner join [People] on psr.personid = people.personid Where ServiceID in (18,20) AND psr.enddate >= " & m_oApp.DataClient.FormatDate(m_dThisStartDate, False) & " And psr.enddate < " & m_oApp.DataClient.FormatDate(m_dThisStopDate, False) & " And (OutcomeScore <> -1 or OutcomeScore is Null)"
            oDR = m_oApp.DataClient.ExecuteReader(sSQL)
            ' Finally disposes the reader even if a per-row lookup or row add throws partway
            ' through the loop.
            Try
            Do While oDR.Read
                odrData = m_dsP2PSummary.Tables("SectionCDisability").NewRow
                If Not IsDBNull(oDR.Item("Age")) Then
                    odrData.Item("Age") = oDR.Item("Age")
                End If
                If Not IsDBNull(oDR.Item("DisabilityID")) Then
                    ' Looks up the name with a separate query for each row. Convert.ToString turns
                    ' a missing or DBNull result into an empty string.
                    odrData.Item("Disability") = Convert.ToString(m_oApp.DataClient.ExecuteScalar("Select DisabilityName from [Disability Codes] where DisabilityID = " & oDR.Item("DisabilityID")))
                Else
                    odrData.Item("Disability") = ""
                End If
                ' CountyID is converted with CInt only after IsNumeric passes. A null or
                ' non-numeric value gives an empty County.
                If Not IsDBNull(oDR.Item("CountyID")) AndAlso IsNumeric(oDR.Item("Countyid")) Then
                    odrData.Item("County") = Convert.ToString(m_oApp.DataClient.ExecuteScalar("Select County from Counties where CountyID = " & CInt(oDR.Item("CountyID"))))
                Else
                    odrData.Item("County") = ""
                End If
                If Not IsDBNull(oDR.Item("Gender")) Then
                    ' A gender value that matches none of the three constants leaves the Gender
                    ' column at its default. A DBNull gender sets it to an empty string instead.
                    Select Case CInt(oDR.Item("Gender"))
                        Case GARVADOR.Core.Constants.Gender.Female
                            odrData.Item("Gender") = "Female"
                        Case GARVADOR.Core.Constants.Gender.Male
                            odrData.Item("Gender") = "Male"
                        Case GARVADOR.Core.Constants.Gender.Other
                            odrData.Item("Gender") = "Other"
                    End Select
                Else
                    odrData.Item("Gender") = ""
                End If

                m_dsP2PSummary.Tables("SectionCDisability").Rows.Add(odrData)
            Loop
            Finally
                oDR.Dispose()
            End Try

            'Face to Face

            sSQL = "Select Distinct [Consumer History].ServiceID, Service, count(PersonID) as ContactCount,sum(Hours) as TotalTime from [Consumer History] inner join services on [Consumer History].ServiceID = Services.ServiceID where  [Consumer History].ServiceID in (13) AND Date >= " & m_oApp.DataClient.FormatDate(m_dThisStartDate, False) & " And Date < " & m_oApp.DataClient.FormatDate(m_dThisStopDate, False) & " group by [Consumer History].ServiceID, Service"

            ' Groups service 13 contacts to get ContactCount and TotalTime. Since only one service
            ' ID is allowed, the loop runs at most once, and not at all when no contacts fall in
            ' the period.
            oDR = m_oApp.DataClient.ExecuteReader(sSQL)

            Do While oDR.Read
                sService = "Training - HC Resource Parent"
                odrData = m_dsP2PSummary.Tables("SectionCF2FContacts").NewRow
                ' When the joined service name is present the row gets the fixed label rather than
                ' that name. "Not Listed" is used only when the name is null.
                If Not IsDBNull(oDR.Item("Service")) Then
                    odrData.Item("Service") = sService
                Else
                    odrData.Item("Service") = "Not Listed"
                End If
                If Not IsDBNull(oDR.Item("ContactCount")) Then
                    odrData.Item("Contacts") = oDR.Item("ContactCount")
                Else
                    odrData.Item("Contacts") = 0
                End If
                ' Sum(Hours) is NULL when every matched row has null hours, and the row then
                ' stores 0 time.
                If Not IsDBNull(oDR.Item("TotalTime")) Then
                    odrData.Item("Time") = oDR.Item("TotalTime")
                Else
                    odrData.Item("Time") = 0
                End If

                ' The distinct-people query does not depend on the current reader row. It runs
                ' inside the loop, so it runs only when the group exists.
                sSQL = "Select Count(PersonID) From (Select Distinct PersonID from [Consumer History] where ServiceID in (13) AND Date >= " & m_oApp.DataClient.FormatDate(m_dThisStartDate, False) & " And Date < " & m_oApp.DataClient.FormatDate(m_dThisStopDate, False) & ")"
                oData = m_oApp.DataClient.ExecuteScalar(sSQL)
                If IsNothing(oData) OrElse IsDBNull(oData) Then
                    oData = 0
                End If
                odrData.Item("People") = oData

                ' The row is added to SectionCF2FContacts before the reader is disposed below.
                m_dsP2PSummary.Tables("SectionCF2FContacts").Rows.Add(odrData)
            Loop
            oDR.Dispose()

            ' Service 14 goes through the same grouped contact query, and its row goes to
            ' SectionCPTICContacts.
            sSQL = "Select Distinct [Consumer History].ServiceID, Service, count(PersonID) as ContactCount,sum(Hours) as TotalTime from [Consumer History] inner join services on [Consumer History].ServiceID = Services.ServiceID where  [Consumer History].ServiceID in (14) AND Date >= " & m_oApp.DataClient.FormatDate(m_dThisStartDate, False) & " And Date < " & m_oApp.DataClient.FormatDate(m_dThisStopDate, False) & " group by [Consumer History].ServiceID, Service"

            oDR = m_oApp.DataClient.ExecuteReader(sSQL)

            Do While oDR.Read
                ' The row is created before the label is set, which is the reverse of the service
                ' 13 loop. The column values come out the same either way.
                odrData = m_dsP2PSummary.Tables("SectionCPTICContacts").NewRow
                sService = "Training - Lay Advocacy"
                If Not IsDBNull(oDR.Item("Service")) Then
                    odrData.Item("Service") = sService
                Else
                    odrData.Item("Service") = "Not Listed"
                End If
                If Not IsDBNull(oDR.Item("ContactCount")) Then
                    odrData.Item("Contacts") = oDR.Item("ContactCount")
                Else
                    odrData.Item("Contacts") = 0
                End If
                If Not IsDBNull(oDR.Item("TotalTime")) Then
                    odrData.Item("Time") = oDR.Item("TotalTime")
                Else
                    odrData.Item("Time") = 0
                End If
                ' The distinct-people count for service 14 follows the same rule as the one for
                ' service 13.
                sSQL = "Select Count(PersonID) From (Select Distinct PersonID from [Consumer History] where ServiceID in (14) AND Date >= " & m_oApp.DataClient.FormatDate(m_dThisStartDate, False) & " And Date < " & m_oApp.DataClient.FormatDate(m_dThisStopDate, False) & ")"
                oData = m_oApp.DataClient.ExecuteScalar(sSQL)
                If IsNothing(oData) OrElse IsDBNull(oData) Then
                    oData = 0
                End If
                odrData.Item("People") = oData

                m_dsP2PSummary.Tables("SectionCPTICContacts").Rows.Add(odrData)
            Loop
            ' The reader for service 14 is disposed here after its loop finishes.
            oDR.Dispose()

            oDR = Nothing

            ' Reached only when every query and row add has succeeded.
            bReturn = True

        Catch exp As Exception
            Throw exp
        End Try
        Return bReturn
    End Function
End Class
