' Fills a copy of the 704.doc Word template with report figures for the period from StartDate up
' to, but not including, StopDate. WordDump first computes I&R requested and received totals with
' four scalar queries. It then starts Word, opens the template copy and types header text at named
' bookmarks. Next it walks the template's bookmarks in a fixed order, typing values from the first
' row of several ReportDataSet tables, and grows two template tables row by row from the
' CountiesServed and CommunityActivities rows. ReportDataSet, the date range and the county and
' grant filter fields must already be populated, and the finished document is left open and
' visible in Word.
Partial Public Class c704Report
    Inherits cReportBase

    ''' <summary>
    ''' Overridable, so a subclass can replace the whole fill. Nothing is returned, and no Word
    ''' object is closed or released here, so the user is left with the open document.
    ''' </summary>
    Public Overridable Sub WordDump()
        ' n is the row index for every single-row table read below, and it stays 0 throughout. z
        ' is reused: first for the Section A total, and later as the count of community activity
        ' rows written.
        Dim n, z As Integer
        Dim strSQL As String
        Dim WordDOC As String
        Dim vResult As Object
        ' TotalII accumulates I&R requests and TotalP accumulates I&R services provided; both are
        ' typed together into Sub3SecAIRInfo near the end.
        Dim TotalII As Integer
        Dim TotalP As Integer
        n = 0

        ' All typing goes into this copy of 704.doc; the returned path is the one Word opens
        ' further down.
        WordDOC = CreateTemplateCopy("704.doc", Nothing, True)

        strSQL = ""
        TotalII = 0

        'Total I&R requests from consumer history table
        strSQL = "SELECT Count([Consumer History].HID) FROM [Consumer History] INNER JOIN Services ON [Consumer History].ServiceID = Services.ServiceID WHERE (((Services.ISServiceCode)=8) AND (([Consumer History].Date)>=#" & StartDate & "# And ([Consumer History].Date)<#" & StopDate & "#))"

        'Run SQL
        vResult = m_oApp.DataClient.ExecuteScalar(strSQL)
        ' A DBNull scalar becomes 0 so CInt cannot fail on it; the same guard follows each of the
        ' queries below.
        If IsDBNull(vResult) Then
            vResult = 0
        End If
        ' Counts Consumer History entries dated from StartDate (inclusive) to StopDate (exclusive)
        ' whose service has ISServiceCode 8. For example, 5 such entries make TotalII 5 before any
        ' referrals are added.
        TotalII = TotalII + CInt(vResult)

        '*** Start I&R Request Logic ***
        'Total I&R requests from consumer history table
        strSQL = "SELECT Count([Consumer History].HID) FROM [Consumer History] INNER JOIN Services ON [Consumer History].ServiceID = Services.ServiceID WHERE (((Services.ISServiceCode)=8) AND (([Consumer History].Date)>=#" & StartDate & "# And ([Consumer History].Date)<#" & StopDate & "#))"

        'Run SQL
        vResult = m_oApp.DataClient.ExecuteScalar(strSQL)
        If IsDBNull(vResult) Then
            vResult = 0
        End If
        ' The identical history count is read again and seeds TotalP, so each in-period history
        ' entry counts as both requested and provided. With 5 entries, both totals start at 5.
        TotalP = CInt(vResult)

        'Total I&R requests from people-services-ref junct table
        strSQL = "SELECT Count([People-Services-Referrals Junction].HID) FROM Services INNER JOIN [People-Services-Referrals Junction] ON Services.ServiceID = [People-Services-Referrals Junction].ServiceID WHERE "
        ' A referral counts as requested when it was requested before StopDate and is either still
        ' open (null EndDate) or ended on or after StartDate, that is, when it overlaps the
        ' period. A referral requested long before StartDate and still open is therefore included.
        strSQL = strSQL & "[People-Services-Referrals Junction].RequestDate<#" & StopDate & "# AND Services.ISServiceCode=8 AND ([People-Services-Referrals Junction].EndDate IS NULL OR [People-Services-Referrals Junction].EndDate>=#" & StartDate & "#)"
        'Run SQL
        vResult = m_oApp.DataClient.ExecuteScalar(strSQL)
        If IsDBNull(vResult) Then
            vResult = 0
        End If
        ' Example: 5 history entries plus 7 overlapping referrals give TotalII = 12.
        TotalII = TotalII + CInt(vResult)

        'Total I&R Provided from the people services ref junct table
        strSQL = "SELECT Count([People-Services-Referrals Junction].HID) FROM Services INNER JOIN [People-Services-Referrals Junction] ON Services.ServiceID = [People-Services-Referrals Junction].ServiceID WHERE [People-Services-Referrals Junction].EndDate < #" & StopDate & "# AND Services.ISServiceCode=8 AND [People-Services-Referrals Junction].EndDate >=#" & StartDate & "#"

        'Run SQL
        vResult = m_oApp.DataClient.ExecuteScalar(strSQL)
        If IsDBNull(vResult) Then
            vResult = 0
        End If
        ' Adds referrals whose EndDate falls inside the period; open referrals with a null EndDate
        ' fail both comparisons and are left out. With 4 such rows, TotalP = 5 + 4 = 9, so the
        ' report reads 12 requested and 9 received.
        TotalP = TotalP + CInt(vResult)
        '*** End I&R Logic ***

        'Create new word object
        WordApp = CreateObject("Word.Application")
        Dim AccVer As Decimal = 0
        Dim vAccessVersion As Object = Nothing
        Try
            ' Any exception while reading the Access version is swallowed, which leaves
            ' vAccessVersion as Nothing; the next checks turn that into 0.
            vAccessVersion = AccessInterop.GetAccessVersionNumber(AccessInterop.GetAccessClassName())
        Catch ex As Exception
        End Try
        If IsNothing(vAccessVersion) OrElse IsDBNull(vAccessVersion) Then vAccessVersion = 0
        ' A non-numeric version leaves AccVer at 0. Reading mode is therefore turned off only when
        ' a numeric version above 14 is reported; otherwise Word's own setting is kept.
        If IsNumeric(vAccessVersion) Then AccVer = CDec(vAccessVersion)
        If AccVer > 14 Then WordApp.Application.Options.AllowReadingMode = False

        ' Everything typed after this call goes into ActiveDocument, so this template copy must
        ' stay the active document until the method ends.
        WordApp.Documents.Open(WordDOC)

        With WordApp
            ' Any error while writing the header, such as a missing bookmark or a failed lookup,
            ' is swallowed and filling continues with the section bookmarks. The header can
            ' therefore end up partly blank with no message shown.
            Try
                Dim sCN As String = ""
                ' m_sCountyIDs is spliced directly into an IN list, so it has to hold
                ' comma-separated numeric IDs; an empty string means no county filter.
                If m_sCountyIDs.Length > 0 Then
                    strSQL = "SELECT County FROM [Counties] where CountyID in (" & m_sCountyIDs & ")"
                    vResult = m_oApp.DataClient.ExecuteScalar(strSQL)
                    If IsDBNull(vResult) Then vResult = " "
                    ' A DBNull lookup becomes a space, so the bookmark text trims to "This Report
                    ' Shows County Only". sCN keeps its untrimmed form for the header line.
                    sCN = vResult.ToString & " County Only"
                    .ActiveDocument.Bookmarks("CountiesServed").Select()
                    .selection.TypeText("This Report Shows " & sCN.Trim)
                Else
                    sCN = " All Counties"
                    .ActiveDocument.Bookmarks("CountiesServed").Select()
                    ' With no county filter, the bookmark gets a blank underline instead, while
                    ' sCN carries " All Counties" into the header line.
                    .selection.TypeText("________________________________")
                End If
                .ActiveDocument.Bookmarks("HeaderUserInfo").Select()
                ' The header is "Printed: " followed by the time as month/day/two-digit year and
                ' hour:minutes with a one-letter AM/PM marker, then the user's initials. Trim
                ' applies only to that part; sCN is appended after a space.
                .Selection.TypeText("Printed: " & (String.Format("{0:M/d/yy h:mmt}", DateTime.Now) & " User: " & m_oApp.User.Initials).Trim & " " & sCN)

                .ActiveDocument.Bookmarks("NameofCenter").Select()
                ' Top 1 takes the first Site Profile row. A DBNull result becomes a single space,
                ' so Typetext still receives text.
                strSQL = "SELECT Top 1 [Site Profile].CenterName FROM [Site Profile]"
                vResult = m_oApp.DataClient.ExecuteScalar(strSQL)
                If IsDBNull(vResult) Then vResult = " "
                .selection.Typetext(vResult)

                .ActiveDocument.Bookmarks("State").Select()
                ' The state name is found by joining through Site Profile's StateID; a DBNull
                ' result is typed as a space.
                strSQL = "SELECT States.StateName FROM [Site Profile] INNER JOIN States ON [Site Profile].StateID = States.StateID"
                vResult = m_oApp.DataClient.ExecuteScalar(strSQL)
                If IsDBNull(vResult) Then vResult = " "
                .selection.Typetext(vResult)

                .ActiveDocument.Bookmarks("ReportDateRange").Select()
                ' A positive grant ID prefixes the date range with the grant name and "Grant
                ' Only!!!". Zero or a negative ID prints only the range.
                If m_iGrantID > 0 Then
                    strSQL = "Select GrantName from [Grant Codes] where GrantID = " & m_iGrantID
                    vResult = m_oApp.DataClient.ExecuteScalar(strSQL)
                    If IsDBNull(vResult) Then vResult = " "
                    ' StopDate is exclusive in every query, so the printed range ends on the day
                    ' before StopDate, which is the last day actually counted.
                    .selection.Typetext(vResult & " Grant Only!!! " & StartDate & "-" & StopDate.AddDays(-1))
                Else
                    .selection.Typetext(StartDate & "-" & StopDate.AddDays(-1))
                End If

                'Start Inserting Records
            Catch
            End Try
            'Section A
            'Carried Over
            .Selection.GoTo(-1, , , "SecA1")
            ' Each GoTo call with a name moves the selection to that template bookmark, and the
            ' next TypeText writes there, so the names must match the template exactly. From here
            ' on, nothing is inside a Try. Every table is read at row 0, so an empty table or a
            ' missing column raises an exception that ends WordDump with Word open but not yet
            ' visible.
            .Selection.TypeText(CStr(ReportDataSet.Tables("ConsumersServed").Rows(n).Item("CarriedOver")))

            'New
            .Selection.GoTo(-1, , , "SecA2")
            .Selection.TypeText(CStr(ReportDataSet.Tables("ConsumersServed").Rows(n).Item("NewThisPeriod")))

            'Total
            .Selection.GoTo(-1, , , "SecA3")
            z = 0
            ' z = CarriedOver + NewThisPeriod; the CStr result is converted back into the Integer
            ' z. For example, 40 + 12 stores 52, which later anchors the Section C figure.
            z = CStr(CInt(ReportDataSet.Tables("ConsumersServed").Rows(n).Item("CarriedOver")) + CInt(ReportDataSet.Tables("ConsumersServed").Rows(n).Item("NewThisPeriod")))
            .Selection.TypeText(CStr(z))

            'Section B
            'Moved
            .Selection.GoTo(-1, , , "SecB1")
            .Selection.TypeText(CStr(ReportDataSet.Tables("ConsumersServed").Rows(n).Item("Inactive_Moved")))
            .Selection.GoTo(-1, , , "SecB2")
            .Selection.TypeText(CStr(ReportDataSet.Tables("ConsumersServed").Rows(n).Item("Inactive_Withdrew")))
            .Selection.GoTo(-1, , , "SecB3")
            .Selection.TypeText(CStr(ReportDataSet.Tables("ConsumersServed").Rows(n).Item("Inactive_Died")))
            .Selection.GoTo(-1, , , "SecB4")
            .Selection.TypeText(CStr(ReportDataSet.Tables("ConsumersServed").Rows(n).Item("Inactive_MetGoals")))
            .Selection.GoTo(-1, , , "SecB5")
            .Selection.TypeText(CStr(ReportDataSet.Tables("ConsumersServed").Rows(n).Item("Inactive_Other")))
            .Selection.GoTo(-1, , , "SecB6")
            ' Total inactive is the late-bound sum of the five Inactive columns, for example 3 + 2
            ' + 1 + 4 + 0 = 10. The same sum is rebuilt inline for Section C rather than kept in a
            ' variable.
            .Selection.TypeText(CStr(ReportDataSet.Tables("ConsumersServed").Rows(n).Item("Inactive_Moved") + ReportDataSet.Tables("ConsumersServed").Rows(n).Item("Inactive_Withdrew") + ReportDataSet.Tables("ConsumersServed").Rows(n).Item("Inactive_Died") + ReportDataSet.Tables("ConsumersServed").Rows(n).Item("Inactive_MetGoals") + ReportDataSet.Tables("ConsumersServed").Rows(n).Item("Inactive_Other")))

            'SECTION C
            'Active at end of year
            .Selection.GoTo(-1, , , "SecC1")
            ' Active at period end is the served total z minus the inactive sum; with the figures
            ' above, 52 - 10 = 42. If the inactive counts exceed z, the negative result is typed
            ' as is.
            .Selection.TypeText(CStr((z) - (ReportDataSet.Tables("ConsumersServed").Rows(n).Item("Inactive_Moved") + ReportDataSet.Tables("ConsumersServed").Rows(n).Item("Inactive_Withdrew") + ReportDataSet.Tables("ConsumersServed").Rows(n).Item("Inactive_Died") + ReportDataSet.Tables("ConsumersServed").Rows(n).Item("Inactive_MetGoals") + ReportDataSet.Tables("ConsumersServed").Rows(n).Item("Inactive_Other"))))

            'Section D
            'ILP Waived
            .Selection.GoTo(-1, , , "SecD1")
            .Selection.TypeText(CStr(ReportDataSet.Tables("ConsumersServed").Rows(n).Item("ILP_Waived")))
            .Selection.GoTo(-1, , , "SecD2")
            .Selection.TypeText(CStr(ReportDataSet.Tables("ConsumersServed").Rows(n).Item("ILP_Developed")))
            .Selection.GoTo(-1, , , "SecD3")
            ' The Section D total adds ILP_Developed and ILP_Waived and converts the result with
            ' CInt, for example 30 + 5 = 35.
            .Selection.TypeText(CStr(CInt(ReportDataSet.Tables("ConsumersServed").Rows(n).Item("ILP_Developed") + ReportDataSet.Tables("ConsumersServed").Rows(n).Item("ILP_Waived"))))

            'SECTION E
            'Individuals by Age
            .Selection.GoTo(-1, , , "SecE1")
            .Selection.TypeText(CStr(ReportDataSet.Tables("Demographics").Rows(n).Item("Age_Under5")))
            .Selection.GoTo(-1, , , "SecE2")
            .Selection.TypeText(CStr(ReportDataSet.Tables("Demographics").Rows(n).Item("Age_5To19")))
            .Selection.GoTo(-1, , , "SecE3")
            .Selection.TypeText(CStr(ReportDataSet.Tables("Demographics").Rows(n).Item("Age_20To24")))
            .Selection.GoTo(-1, , , "SecE4")
            .Selection.TypeText(CStr(ReportDataSet.Tables("Demographics").Rows(n).Item("Age_25To59")))
            .Selection.GoTo(-1, , , "SecE5")
            .Selection.TypeText(CStr(ReportDataSet.Tables("Demographics").Rows(n).Item("Age_60AndUP")))
            .Selection.GoTo(-1, , , "SecE6")
            .Selection.TypeText(CStr(ReportDataSet.Tables("Demographics").Rows(n).Item("Age_NotReported")))

            'SECTION F
            'Individuals by Gender
            .Selection.GoTo(-1, , , "SecF1")
            .Selection.TypeText(CStr(ReportDataSet.Tables("Demographics").Rows(n).Item("Gender_Female")))
            .Selection.GoTo(-1, , , "SecF2")
            .Selection.TypeText(CStr(ReportDataSet.Tables("Demographics").Rows(n).Item("Gender_Male")))

            'SECTION H
            'Individuals by Race
            .Selection.GoTo(-1, , , "SecH1")
            .Selection.TypeText(CStr(ReportDataSet.Tables("Demographics").Rows(n).Item("Race_Indian")))
            .Selection.GoTo(-1, , , "SecH2")
            .Selection.TypeText(CStr(ReportDataSet.Tables("Demographics").Rows(n).Item("Race_Asian")))
            .Selection.GoTo(-1, , , "SecH3")
            .Selection.TypeText(CStr(ReportDataSet.Tables("Demographics").Rows(n).Item("Race_Black")))
            .Selection.GoTo(-1, , , "SecH4")
            .Selection.TypeText(CStr(ReportDataSet.Tables("Demographics").Rows(n).Item("Race_Pacific")))
            .Selection.GoTo(-1, , , "SecH5")
            .Selection.TypeText(CStr(ReportDataSet.Tables("Demographics").Rows(n).Item("Race_White")))
            .Selection.GoTo(-1, , , "SecH6")
            .Selection.TypeText(CStr(ReportDataSet.Tables("Demographics").Rows(n).Item("Race_Hispanic")))
            .Selection.GoTo(-1, , , "SecH7")
            .Selection.TypeText(CStr(ReportDataSet.Tables("Demographics").Rows(n).Item("Race_TwoOrMore")))
            .Selection.GoTo(-1, , , "SecH8")
            .Selection.TypeText(CStr(ReportDataSet.Tables("Demographics").Rows(n).Item("Race_Other")))

            'SECTION I
            'Individuals by Disability
            .Selection.GoTo(-1, , , "SecI1")
            .Selection.TypeText(CStr(ReportDataSet.Tables("Demographics").Rows(n).Item("Disability_Cognitive")))
            .Selection.GoTo(-1, , , "SecI2")
            .Selection.TypeText(CStr(ReportDataSet.Tables("Demographics").Rows(n).Item("Disability_Mental")))
            .Selection.GoTo(-1, , , "SecI3")
            .Selection.TypeText(CStr(ReportDataSet.Tables("Demographics").Rows(n).Item("Disability_Physical")))
            .Selection.GoTo(-1, , , "SecI4")
            .Selection.TypeText(CStr(ReportDataSet.Tables("Demographics").Rows(n).Item("Disability_Hearing")))
            .Selection.GoTo(-1, , , "SecI5")
            .Selection.TypeText(CStr(ReportDataSet.Tables("Demographics").Rows(n).Item("Disability_Vision")))
            .Selection.GoTo(-1, , , "SecI6")
            .Selection.TypeText(CStr(ReportDataSet.Tables("Demographics").Rows(n).Item("Disability_Multiple")))
            .Selection.GoTo(-1, , , "SecI7")
            .Selection.TypeText(CStr(ReportDataSet.Tables("Demographics").Rows(n).Item("Disability_Other")))

            'SECTION J
            .Selection.GoTo(-1, , , "SecJ1")
            ' Each county inserts a table row below the current selection and types County and
            ' NumServed into it. The selection stays in the newest row, so the next insert lands
            ' below it and rows keep the order of the CountiesServed table.
            For Each row As DataRow In ReportDataSet.Tables("CountiesServed").Rows
                .Selection.InsertRowsBelow(1)
                .Selection.TypeText(row.Item("County"))
                .Selection.MoveRight(Unit:=1, Count:=1)
                .Selection.TypeText(row.Item("NumServed").ToString)
            Next
            'Delete the last row there is an extra row
            If ReportDataSet.Tables("CountiesServed").Rows.Count > 0 Then
                ' Once any row has been added, the bookmarked row is the unused one above them and
                ' is deleted. With no counties it stays, so the table keeps a single empty row.
                .Selection.GoTo(-1, , , "SecJ1")
                .Selection.Rows.Delete()
            End If

            'Individualized Service Records
            .Selection.GoTo(-1, , , "Sub3SecARecA")
            ' Bookmark letters A through W map to IndividualServicesRec columns in a fixed order.
            ' The requested block below repeats that order, so adding a service category needs a
            ' new bookmark and a new line in both blocks.
            .Selection.TypeText(CStr(ReportDataSet.Tables("IndividualServicesRec").Rows(n).Item("Advocacy")))
            .Selection.GoTo(-1, , , "Sub3SecARecB")
            .Selection.TypeText(CStr(ReportDataSet.Tables("IndividualServicesRec").Rows(n).Item("AssistiveDevices")))
            .Selection.GoTo(-1, , , "Sub3SecARecC")
            .Selection.TypeText(CStr(ReportDataSet.Tables("IndividualServicesRec").Rows(n).Item("Children")))
            .Selection.GoTo(-1, , , "Sub3SecARecD")
            .Selection.TypeText(CStr(ReportDataSet.Tables("IndividualServicesRec").Rows(n).Item("Communication")))
            .Selection.GoTo(-1, , , "Sub3SecARecE")
            .Selection.TypeText(CStr(ReportDataSet.Tables("IndividualServicesRec").Rows(n).Item("Counseling")))
            .Selection.GoTo(-1, , , "Sub3SecARecF")
            .Selection.TypeText(CStr(ReportDataSet.Tables("IndividualServicesRec").Rows(n).Item("Family")))
            .Selection.GoTo(-1, , , "Sub3SecARecG")
            .Selection.TypeText(CStr(ReportDataSet.Tables("IndividualServicesRec").Rows(n).Item("Housing")))
            .Selection.GoTo(-1, , , "Sub3SecARecH")
            .Selection.TypeText(CStr(ReportDataSet.Tables("IndividualServicesRec").Rows(n).Item("SkillsTraining")))
            .Selection.GoTo(-1, , , "Sub3SecARecI")
            .Selection.TypeText(CStr(ReportDataSet.Tables("IndividualServicesRec").Rows(n).Item("IandR")))
            .Selection.GoTo(-1, , , "Sub3SecARecJ")
            .Selection.TypeText(CStr(ReportDataSet.Tables("IndividualServicesRec").Rows(n).Item("MentalRestoration")))
            .Selection.GoTo(-1, , , "Sub3SecARecK")
            .Selection.TypeText(CStr(ReportDataSet.Tables("IndividualServicesRec").Rows(n).Item("MobilityTraining")))
            .Selection.GoTo(-1, , , "Sub3SecARecL")
            .Selection.TypeText(CStr(ReportDataSet.Tables("IndividualServicesRec").Rows(n).Item("PeerCounseling")))
            .Selection.GoTo(-1, , , "Sub3SecARecM")
            .Selection.TypeText(CStr(ReportDataSet.Tables("IndividualServicesRec").Rows(n).Item("PersonalAssistance")))
            .Selection.GoTo(-1, , , "Sub3SecARecN")
            .Selection.TypeText(CStr(ReportDataSet.Tables("IndividualServicesRec").Rows(n).Item("PhysicalRehabilitation")))
            .Selection.GoTo(-1, , , "Sub3SecARecO")
            .Selection.TypeText(CStr(ReportDataSet.Tables("IndividualServicesRec").Rows(n).Item("Preventative")))
            .Selection.GoTo(-1, , , "Sub3SecARecP")
            .Selection.TypeText(CStr(ReportDataSet.Tables("IndividualServicesRec").Rows(n).Item("Prostheses")))
            .Selection.GoTo(-1, , , "Sub3SecARecQ")
            .Selection.TypeText(CStr(ReportDataSet.Tables("IndividualServicesRec").Rows(n).Item("Recreational")))
            .Selection.GoTo(-1, , , "Sub3SecARecR")
            .Selection.TypeText(CStr(ReportDataSet.Tables("IndividualServicesRec").Rows(n).Item("RehabilitationTechnology")))
            .Selection.GoTo(-1, , , "Sub3SecARecS")
            .Selection.TypeText(CStr(ReportDataSet.Tables("IndividualServicesRec").Rows(n).Item("TherapeuticTreatment")))
            .Selection.GoTo(-1, , , "Sub3SecARecT")
            .Selection.TypeText(CStr(ReportDataSet.Tables("IndividualServicesRec").Rows(n).Item("Transportation")))
            .Selection.GoTo(-1, , , "Sub3SecARecU")
            .Selection.TypeText(CStr(ReportDataSet.Tables("IndividualServicesRec").Rows(n).Item("Youth")))
            .Selection.GoTo(-1, , , "Sub3SecARecV")
            .Selection.TypeText(CStr(ReportDataSet.Tables("IndividualServicesRec").Rows(n).Item("Vocational")))
            .Selection.GoTo(-1, , , "Sub3SecARecW")
            .Selection.TypeText(CStr(ReportDataSet.Tables("IndividualServicesRec").Rows(n).Item("Other")))

            'Requested
            .Selection.GoTo(-1, , , "Sub3SecAReqA")
            ' Same letter-to-column order as the received block above, but read from
            ' IndividualServicesReq.
            .Selection.TypeText(CStr(ReportDataSet.Tables("IndividualServicesReq").Rows(n).Item("Advocacy")))
            .Selection.GoTo(-1, , , "Sub3SecAReqB")
            .Selection.TypeText(CStr(ReportDataSet.Tables("IndividualServicesReq").Rows(n).Item("AssistiveDevices")))
            .Selection.GoTo(-1, , , "Sub3SecAReqC")
            .Selection.TypeText(CStr(ReportDataSet.Tables("IndividualServicesReq").Rows(n).Item("Children")))
            .Selection.GoTo(-1, , , "Sub3SecAReqD")
            .Selection.TypeText(CStr(ReportDataSet.Tables("IndividualServicesReq").Rows(n).Item("Communication")))
            .Selection.GoTo(-1, , , "Sub3SecAReqE")
            .Selection.TypeText(CStr(ReportDataSet.Tables("IndividualServicesReq").Rows(n).Item("Counseling")))
            .Selection.GoTo(-1, , , "Sub3SecAReqF")
            .Selection.TypeText(CStr(ReportDataSet.Tables("IndividualServicesReq").Rows(n).Item("Family")))
            .Selection.GoTo(-1, , , "Sub3SecAReqG")
            .Selection.TypeText(CStr(ReportDataSet.Tables("IndividualServicesReq").Rows(n).Item("Housing")))
            .Selection.GoTo(-1, , , "Sub3SecAReqH")
            .Selection.TypeText(CStr(ReportDataSet.Tables("IndividualServicesReq").Rows(n).Item("SkillsTraining")))
            .Selection.GoTo(-1, , , "Sub3SecAReqI")
            .Selection.TypeText(CStr(ReportDataSet.Tables("IndividualServicesReq").Rows(n).Item("IandR")))
            .Selection.GoTo(-1, , , "Sub3SecAReqJ")
            .Selection.TypeText(CStr(ReportDataSet.Tables("IndividualServicesReq").Rows(n).Item("MentalRestoration")))
            .Selection.GoTo(-1, , , "Sub3SecAReqK")
            .Selection.TypeText(CStr(ReportDataSet.Tables("IndividualServicesReq").Rows(n).Item("MobilityTraining")))
            .Selection.GoTo(-1, , , "Sub3SecAReqL")
            .Selection.TypeText(CStr(ReportDataSet.Tables("IndividualServicesReq").Rows(n).Item("PeerCounseling")))
            .Selection.GoTo(-1, , , "Sub3SecAReqM")
            .Selection.TypeText(CStr(ReportDataSet.Tables("IndividualServicesReq").Rows(n).Item("PersonalAssistance")))
            .Selection.GoTo(-1, , , "Sub3SecAReqN")
            .Selection.TypeText(CStr(ReportDataSet.Tables("IndividualServicesReq").Rows(n).Item("PhysicalRehabilitation")))
            .Selection.GoTo(-1, , , "Sub3SecAReqO")
            .Selection.TypeText(CStr(ReportDataSet.Tables("IndividualServicesReq").Rows(n).Item("Preventative")))
            .Selection.GoTo(-1, , , "Sub3SecAReqP")
            .Selection.TypeText(CStr(ReportDataSet.Tables("IndividualServicesReq").Rows(n).Item("Prostheses")))
            .Selection.GoTo(-1, , , "Sub3SecAReqQ")
            .Selection.TypeText(CStr(ReportDataSet.Tables("IndividualServicesReq").Rows(n).Item("Recreational")))
            .Selection.GoTo(-1, , , "Sub3SecAReqR")
            .Selection.TypeText(CStr(ReportDataSet.Tables("IndividualServicesReq").Rows(n).Item("RehabilitationTechnology")))
            .Selection.GoTo(-1, , , "Sub3SecAReqS")
            .Selection.TypeText(CStr(ReportDataSet.Tables("IndividualServicesReq").Rows(n).Item("TherapeuticTreatment")))
            .Selection.GoTo(-1, , , "Sub3SecAReqT")
            .Selection.TypeText(CStr(ReportDataSet.Tables("IndividualServicesReq").Rows(n).Item("Transportation")))
            .Selection.GoTo(-1, , , "Sub3SecAReqU")
            .Selection.TypeText(CStr(ReportDataSet.Tables("IndividualServicesReq").Rows(n).Item("Youth")))
            .Selection.GoTo(-1, , , "Sub3SecAReqV")
            .Selection.TypeText(CStr(ReportDataSet.Tables("IndividualServicesReq").Rows(n).Item("Vocational")))
            .Selection.GoTo(-1, , , "Sub3SecAReqW")
            .Selection.TypeText(CStr(ReportDataSet.Tables("IndividualServicesReq").Rows(n).Item("Other")))

            '*** I&R Information ***
            .Selection.GoTo(-1, , , "Sub3SecAIRInfo")
            ' Types the totals computed at the start, e.g. "* Total I&R services requested:  12
            ' Total I&R services received: 9".
            .Selection.TypeText("* Total I&R services requested:  " & CStr(TotalII) & _
                                " Total I&R services received: " & CStr(TotalP))

            '**********************
            ' Achievements
            '**********************
            .Selection.GoTo(-1, , , "Sub3SecBGSA")
            ' For each letter A through L, the GS, GA and IP bookmarks receive the Set, Met and
            ' InProg columns of one goal area from ConsumerAchievements. That triple order must be
            ' kept when adding an area.
            .Selection.TypeText(CStr(ReportDataSet.Tables("ConsumerAchievements").Rows(n).Item("SelfAdvocacySet")))
            .Selection.GoTo(-1, , , "Sub3SecBGAA")
            .Selection.TypeText(CStr(ReportDataSet.Tables("ConsumerAchievements").Rows(n).Item("SelfAdvocacyMet")))
            .Selection.GoTo(-1, , , "Sub3SecBIPA")
            .Selection.TypeText(CStr(ReportDataSet.Tables("ConsumerAchievements").Rows(n).Item("SelfAdvocacyInProg")))

            .Selection.GoTo(-1, , , "Sub3SecBGSB")
            .Selection.TypeText(CStr(ReportDataSet.Tables("ConsumerAchievements").Rows(n).Item("CommunicationSet")))
            .Selection.GoTo(-1, , , "Sub3SecBGAB")
            .Selection.TypeText(CStr(ReportDataSet.Tables("ConsumerAchievements").Rows(n).Item("CommunicationMet")))
            .Selection.GoTo(-1, , , "Sub3SecBIPB")
            .Selection.TypeText(CStr(ReportDataSet.Tables("ConsumerAchievements").Rows(n).Item("CommunicationInProg")))

            .Selection.GoTo(-1, , , "Sub3SecBGSC")
            .Selection.TypeText(CStr(ReportDataSet.Tables("ConsumerAchievements").Rows(n).Item("MobilitySet")))
            .Selection.GoTo(-1, , , "Sub3SecBGAC")
            .Selection.TypeText(CStr(ReportDataSet.Tables("ConsumerAchievements").Rows(n).Item("MobilityMet")))
            .Selection.GoTo(-1, , , "Sub3SecBIPC")
            .Selection.TypeText(CStr(ReportDataSet.Tables("ConsumerAchievements").Rows(n).Item("MobilityInProg")))

            .Selection.GoTo(-1, , , "Sub3SecBGSD")
            .Selection.TypeText(CStr(ReportDataSet.Tables("ConsumerAchievements").Rows(n).Item("CommunityBasedLivingSet")))
            .Selection.GoTo(-1, , , "Sub3SecBGAD")
            .Selection.TypeText(CStr(ReportDataSet.Tables("ConsumerAchievements").Rows(n).Item("CommunityBasedLivingMet")))
            .Selection.GoTo(-1, , , "Sub3SecBIPD")
            .Selection.TypeText(CStr(ReportDataSet.Tables("ConsumerAchievements").Rows(n).Item("CommunityBasedLivingInProg")))

            .Selection.GoTo(-1, , , "Sub3SecBGSE")
            .Selection.TypeText(CStr(ReportDataSet.Tables("ConsumerAchievements").Rows(n).Item("EducationalSet")))
            .Selection.GoTo(-1, , , "Sub3SecBGAE")
            .Selection.TypeText(CStr(ReportDataSet.Tables("ConsumerAchievements").Rows(n).Item("EducationalMet")))
            .Selection.GoTo(-1, , , "Sub3SecBIPE")
            .Selection.TypeText(CStr(ReportDataSet.Tables("ConsumerAchievements").Rows(n).Item("EducationalInProg")))

            .Selection.GoTo(-1, , , "Sub3SecBGSF")
            .Selection.TypeText(CStr(ReportDataSet.Tables("ConsumerAchievements").Rows(n).Item("VocationalSet")))
            .Selection.GoTo(-1, , , "Sub3SecBGAF")
            .Selection.TypeText(CStr(ReportDataSet.Tables("ConsumerAchievements").Rows(n).Item("VocationalMet")))
            .Selection.GoTo(-1, , , "Sub3SecBIPF")
            .Selection.TypeText(CStr(ReportDataSet.Tables("ConsumerAchievements").Rows(n).Item("VocationalInProg")))

            .Selection.GoTo(-1, , , "Sub3SecBGSG")
            .Selection.TypeText(CStr(ReportDataSet.Tables("ConsumerAchievements").Rows(n).Item("SelfCareSet")))
            .Selection.GoTo(-1, , , "Sub3SecBGAG")
            .Selection.TypeText(CStr(ReportDataSet.Tables("ConsumerAchievements").Rows(n).Item("SelfCareMet")))
            .Selection.GoTo(-1, , , "Sub3SecBIPG")
            .Selection.TypeText(CStr(ReportDataSet.Tables("ConsumerAchievements").Rows(n).Item("SelfCareInProg")))

            .Selection.GoTo(-1, , , "Sub3SecBGSH")
            .Selection.TypeText(CStr(ReportDataSet.Tables("ConsumerAchievements").Rows(n).Item("InformationAccessSet")))
            .Selection.GoTo(-1, , , "Sub3SecBGAH")
            .Selection.TypeText(CStr(ReportDataSet.Tables("ConsumerAchievements").Rows(n).Item("InformationAccessMet")))
            .Selection.GoTo(-1, , , "Sub3SecBIPH")
            .Selection.TypeText(CStr(ReportDataSet.Tables("ConsumerAchievements").Rows(n).Item("InformationAccessInProg")))

            .Selection.GoTo(-1, , , "Sub3SecBGSI")
            .Selection.TypeText(CStr(ReportDataSet.Tables("ConsumerAchievements").Rows(n).Item("PersonalResourceManagementSet")))
            .Selection.GoTo(-1, , , "Sub3SecBGAI")
            .Selection.TypeText(CStr(ReportDataSet.Tables("ConsumerAchievements").Rows(n).Item("PersonalResourceManagementMet")))
            .Selection.GoTo(-1, , , "Sub3SecBIPI")
            .Selection.TypeText(CStr(ReportDataSet.Tables("ConsumerAchievements").Rows(n).Item("PersonalResourceManagementInProg")))

            .Selection.GoTo(-1, , , "Sub3SecBGSJ")
            .Selection.TypeText(CStr(ReportDataSet.Tables("ConsumerAchievements").Rows(n).Item("RelocationtoCommunityLivingSet")))
            .Selection.GoTo(-1, , , "Sub3SecBGAJ")
            .Selection.TypeText(CStr(ReportDataSet.Tables("ConsumerAchievements").Rows(n).Item("RelocationtoCommunityLivingMet")))
            .Selection.GoTo(-1, , , "Sub3SecBIPJ")
            .Selection.TypeText(CStr(ReportDataSet.Tables("ConsumerAchievements").Rows(n).Item("RelocationtoCommunityLivingInProg")))

            .Selection.GoTo(-1, , , "Sub3SecBGSK")
            .Selection.TypeText(CStr(ReportDataSet.Tables("ConsumerAchievements").Rows(n).Item("CommunityParticipationSet")))
            .Selection.GoTo(-1, , , "Sub3SecBGAK")
            .Selection.TypeText(CStr(ReportDataSet.Tables("ConsumerAchievements").Rows(n).Item("CommunityParticipationMet")))
            .Selection.GoTo(-1, , , "Sub3SecBIPK")
            .Selection.TypeText(CStr(ReportDataSet.Tables("ConsumerAchievements").Rows(n).Item("CommunityParticipationInProg")))

            .Selection.GoTo(-1, , , "Sub3SecBGSL")
            .Selection.TypeText(CStr(ReportDataSet.Tables("ConsumerAchievements").Rows(n).Item("OtherSet")))
            .Selection.GoTo(-1, , , "Sub3SecBGAL")
            .Selection.TypeText(CStr(ReportDataSet.Tables("ConsumerAchievements").Rows(n).Item("OtherMet")))
            .Selection.GoTo(-1, , , "Sub3SecBIPL")
            .Selection.TypeText(CStr(ReportDataSet.Tables("ConsumerAchievements").Rows(n).Item("OtherInProg")))

            '******************
            'SECTION C
            '******************
            'RECORDS A
            'Transition
            .Selection.GoTo(-1, , , "Sub3SecBCRAA")
            ' ImprovedAccess fills three areas (Trans, Healthcare, AssTech) with letters A to C.
            ' In each area, the RA, AA and IP bookmarks take the Req, Ach and Prog columns.
            .Selection.TypeText(CStr(ReportDataSet.Tables("ImprovedAccess").Rows(n).Item("TransReq")))
            .Selection.GoTo(-1, , , "Sub3SecBCAAA")
            .Selection.TypeText(CStr(ReportDataSet.Tables("ImprovedAccess").Rows(n).Item("TransAch")))

            .Selection.GoTo(-1, , , "Sub3SecBCIPA")
            .Selection.TypeText(CStr(ReportDataSet.Tables("ImprovedAccess").Rows(n).Item("TransProg")))

            'Access
            .Selection.GoTo(-1, , , "Sub3SecBCRAB")
            .Selection.TypeText(CStr(ReportDataSet.Tables("ImprovedAccess").Rows(n).Item("HealthcareReq")))
            .Selection.GoTo(-1, , , "Sub3SecBCAAB")
            .Selection.TypeText(CStr(ReportDataSet.Tables("ImprovedAccess").Rows(n).Item("HealthcareAch")))
            .Selection.GoTo(-1, , , "Sub3SecBCIPB")
            .Selection.TypeText(CStr(ReportDataSet.Tables("ImprovedAccess").Rows(n).Item("HealthcareProg")))

            .Selection.GoTo(-1, , , "Sub3SecBCRAC")
            .Selection.TypeText(CStr(ReportDataSet.Tables("ImprovedAccess").Rows(n).Item("AssTechReq")))
            .Selection.GoTo(-1, , , "Sub3SecBCAAC")
            .Selection.TypeText(CStr(ReportDataSet.Tables("ImprovedAccess").Rows(n).Item("AssTechAch")))

            .Selection.GoTo(-1, , , "Sub3SecBCIPC")
            .Selection.TypeText(CStr(ReportDataSet.Tables("ImprovedAccess").Rows(n).Item("AssTechProg")))

            '******************
            'SECTION D
            '******************

            'A. Board and Staff
            .Selection.GoTo(-1, , , "Sub4SecA1")
            ' BoardAndStaff values are typed unchanged. The B1 bookmarks take the decision-making
            ' figures and the B2 bookmarks the other-staff figures, each as total, with
            ' disabilities, and minorities.
            .Selection.TypeText(CStr(ReportDataSet.Tables("BoardAndStaff").Rows(n).Item("TotalBoardMembers")))

            'Record 2 - With Disabilities
            .Selection.GoTo(-1, , , "Sub4SecA2")
            .Selection.TypeText(CStr(ReportDataSet.Tables("BoardAndStaff").Rows(n).Item("BoardWithDisabilities")))

            'Record 3
            .Selection.GoTo(-1, , , "Sub4SecB1_1")
            .Selection.TypeText(CStr(ReportDataSet.Tables("BoardAndStaff").Rows(n).Item("DecisionMakingTotal")))
            .Selection.GoTo(-1, , , "Sub4SecB1_2")
            .Selection.TypeText(CStr(ReportDataSet.Tables("BoardAndStaff").Rows(n).Item("DecisionMakingWithDisabilities")))
            .Selection.GoTo(-1, , , "Sub4SecB1_3")
            .Selection.TypeText(CStr(ReportDataSet.Tables("BoardAndStaff").Rows(n).Item("DecisionMakingMinorities")))

            'Record 4
            .Selection.GoTo(-1, , , "Sub4SecB2_1")
            .Selection.TypeText(CStr(ReportDataSet.Tables("BoardAndStaff").Rows(n).Item("OtherStaffTotal")))
            .Selection.GoTo(-1, , , "Sub4SecB2_2")
            .Selection.TypeText(CStr(ReportDataSet.Tables("BoardAndStaff").Rows(n).Item("OtherStaffWithDisabilities")))
            .Selection.GoTo(-1, , , "Sub4SecB2_3")
            .Selection.TypeText(CStr(ReportDataSet.Tables("BoardAndStaff").Rows(n).Item("OtherStaffMinorities")))

            '******************
            'SECTION E
            '******************
            'SECTION ITEM
            z = 0
            ' z is reset here and now counts only the community activity rows actually written.
            .Selection.GoTo(-1, , , "SectionDItem1")
            For Each row As DataRow In ReportDataSet.Tables("CommunityActivities").Rows
                ' Rows with null Hours are skipped entirely. Kept rows fill five cells in turn:
                ' IssueArea, ActivityType, Hours, Objectives and Outcomes. A null Objectives or
                ' Outcomes still advances the selection, so later values stay in their own
                ' columns.
                If Not IsDBNull(row.Item("Hours")) Then
                    z = z + 1
                    .Selection.InsertRowsBelow(1)
                    .Selection.TypeText(row.Item("IssueArea"))
                    .Selection.MoveRight(Unit:=1, Count:=1)
                    .Selection.TypeText(row.Item("ActivityType"))
                    .Selection.MoveRight(Unit:=1, Count:=1)
                    .Selection.TypeText(row.Item("Hours").ToString)
                    .Selection.MoveRight(Unit:=1, Count:=1)
                    If Not IsDBNull(row.Item("Objectives")) Then
                        .Selection.TypeText(row.Item("Objectives"))
                    End If
                    .Selection.MoveRight(Unit:=1, Count:=1)
                    If Not IsDBNull(row.Item("Outcomes")) Then
                        .Selection.TypeText(row.Item("Outcomes"))
                    End If

                End If
            Next
            'Delete the last row there is an extra row
            If z > 0 Then
                ' Deletion depends on z rather than the table's row count because skipped rows add
                ' nothing. With 3 activities of which 1 has null Hours, z = 2 and the bookmarked
                ' row is removed; if every row lacks Hours, z = 0 and the row stays.
                .Selection.GoTo(-1, , , "SectionDItem1")
                .Selection.Rows.Delete()
            End If

            ' Moving back to ReportTitle means the document is positioned at its title when Word
            ' becomes visible.
            .Selection.GoTo(-1, , , "ReportTitle")
            ' Word is shown only after all filling is done, so an exception earlier in the
            ' sections leaves it hidden.
            .Visible = True
            Try
                ' When SplitSpecial is 0 the active pane's view is switched, otherwise the
                ' window's view is switched. Any failure here is ignored because the document is
                ' already complete.
                If .ActiveWindow.View.SplitSpecial = 0 Then
                    .ActiveWindow.ActivePane.View.Type = 3 'wdPrintView
                Else
                    .ActiveWindow.View.Type = 3 'wdPrintView
                End If
            Catch
            End Try

        End With
    End Sub

End Class
