' Builds the NYS ACCES-VR export of people served in the report period and writes it into a copy
' of a CSV template opened in Excel. DoReport calls GetExportData, which fills the shared
' m_dtExportTable, and then CSVDump, which copies that table cell by cell into the sheet, so the
' table must be filled before CSVDump runs. GetExportData reads m_dThisStartDate and
' m_dThisStopDate as a half-open period. Its funding checks read m_sVRGrants and m_sOtherGrants,
' which must hold comma-separated grant ID lists of the form VRGrants and OtherGrants return. The
' remaining helpers turn stored codes into the export's text labels.
Imports GARVADOR.Core
Imports GARVADOR.Core.Constants
Imports fenvibex.DataTools

Partial Public Class cNYACCESExport
    Inherits cReportBase

#Region "Properties and Variables"


#End Region

#Region "Constructor"


#End Region

#Region "Destructor"


#End Region

#Region "Methods"


#Region "NYACCES VR Export Files"

    ''' <summary>
    ''' Runs one query per NYServiceCodes value and adds a row for each person and service date it
    ''' returns. A person can appear several times, once per date and per service code. People whose
    ''' Load fails are skipped. Progress advances once per service code, not once per person, and
    ''' the finished table is sorted by DateOfService.
    ''' </summary>
    Private Function GetExportData() As Boolean
        Try
            ' GetNames and GetValues both order the enum members by value, so codes(i) and
            ' values(i) refer to the same member; only values is read in the loop.
            Dim codes As String() = [Enum].GetNames(GetType(Constants.NYServiceCodes))
            ' The cast to Integer() relies on the enum's underlying type being Integer.
            Dim values() As Integer = CType([Enum].GetValues(GetType(Constants.NYServiceCodes)), Integer())
            Dim q As String = ""

            RaiseEventStatusBarText("Gathering People For Export")
            RaiseEventStatusBarInitProgress(values.Length)

            ' Recreated on each call, so rows from an earlier run are discarded.
            m_dtExportTable = New DataTable

            With m_dtExportTable
                .Columns.Add("IDKey")
                ' Only the two date columns are typed DateTime, so the final sort on DateOfService
                ' is chronological rather than textual; every other column holds strings.
                .Columns.Add("DateOfService", System.Type.GetType("System.DateTime"))
                .Columns.Add("CSRInitiationDate", System.Type.GetType("System.DateTime"))
                .Columns.Add("City")
                .Columns.Add("State")
                .Columns.Add("Zip")
                .Columns.Add("County")
                .Columns.Add("VeteranStatus")
                .Columns.Add("DOB")
                .Columns.Add("Disabilities")
                .Columns.Add("Gender")
                .Columns.Add("RaceEthnicity")
                .Columns.Add("EmploymentStatus")
                .Columns.Add("EducationStatus")
                .Columns.Add("RegisteredVoter")
                .Columns.Add("ServiceCategory")
                .Columns.Add("FundingSource")
                .Columns.Add("Insurance")
                .Columns.Add("Housing")
                .Columns.Add("PeopleServed")
            End With

            For i As Integer = 0 To codes.Length - 1
                ' The UNION of consumer history dates and referral request dates also removes
                ' duplicate PersonID/date pairs within one service code. Referrals are selected by
                ' EndDate but report RequestDate. Both filters are half-open: on or after the
                ' start date and strictly before the stop date.
                q = "(SELECT [Consumer History].PersonID, Date as ServiceDate FROM [Consumer History] INNER JOIN Services ON [Consumer History].ServiceID = Services.ServiceID WHERE Services.StateServiceCode=" & values(i) & " AND [Consumer History].Date>=" & m_oApp.DataClient.FormatDate(m_dThisStartDate, False) & " AND [Consumer History].Date<" & m_oApp.DataClient.FormatDate(m_dThisStopDate, False) & ")" & _
                " UNION (SELECT [People-Services-Referrals Junction].PersonID, RequestDate as ServiceDate FROM [People-Services-Referrals Junction] INNER JOIN Services ON [People-Services-Referrals Junction].ServiceID = Services.ServiceID WHERE [Services].StateServiceCode=" & values(i) & " AND [People-Services-Referrals Junction].EndDate>=" & m_oApp.DataClient.FormatDate(m_dThisStartDate, False) & " AND [People-Services-Referrals Junction].EndDate<" & m_oApp.DataClient.FormatDate(m_dThisStopDate, False) & ")"

                Dim ds As New DataSet()
                m_oApp.DataClient.DataAdapter(q).Fill(ds)

                Dim x As Integer = 1
                For Each r As DataRow In ds.Tables(0).Rows
                    Dim oPerson As New cPerson(m_oApp.DataClient, False)
                    ' A person who cannot be loaded adds no row at all.
                    If oPerson.Load(CInt(r("PersonID"))) Then
                        Dim nr As DataRow = m_dtExportTable.NewRow
                        nr("IDKey") = oPerson.PersonID

                        Dim dt As DateTime = r("ServiceDate")
                        ' The short date string is parsed back into the DateTime column, so any
                        ' time of day is dropped.
                        nr("DateOfService") = dt.ToShortDateString

                        nr("CSRInitiationDate") = oPerson.InitialEntryDate.ToShortDateString

                        nr("City") = oPerson.City
                        nr("State") = oPerson.StateCode
                        nr("Zip") = oPerson.ZipCode
                        nr("County") = oPerson.County

                        ' Anyone not flagged as a veteran is exported as Non-Veteran rather than
                        ' left blank.
                        Dim veteranstatus As String = "Non-Veteran"
                        If oPerson.Veteran = True Then veteranstatus = "Veteran"
                        nr("VeteranStatus") = veteranstatus

                        nr("DOB") = oPerson.DOB.ToShortDateString

                        'Disability Category
                        If oPerson.ContactID = Constants.ContactTypes.Inactive OrElse oPerson.ContactID = Constants.ContactTypes.Consumer OrElse oPerson.ContactID = Constants.ContactTypes.IandR Then
                            ' Disabilities are exported only for the Inactive, Consumer and I&R
                            ' contact types; for every other contact type the column stays DBNull.
                            nr("Disabilities") = getDisabilityString(oPerson.PersonID)
                        End If

                        Dim genderstr As String = ""
                        Select Case oPerson.Gender
                            Case Constants.Gender.Female : genderstr = "Female"
                            Case Constants.Gender.Male : genderstr = "Male"
                        End Select
                        ' A gender other than Female or Male leaves the column DBNull instead of
                        ' an empty string; the same pattern is used for the later optional
                        ' columns.
                        If genderstr.Length > 0 Then nr("Gender") = genderstr

                        Dim raceethnic As String = ""
                        ' The Hispanic flag wins unless the ethnicity is TwoOrMore. For example,
                        ' Hispanic with EthnicID Asian exports the Hispanic label, while Hispanic
                        ' with TwoOrMore exports "Two Or More Races".
                        If oPerson.Hispanic = True And oPerson.EthnicID <> GARVADOR.Core.Constants.EthnicCodes.TwoOrMore Then
                            raceethnic = "Hispanic/Latino Or any race Or Hispanic/Latino only"
                        Else
                            Select Case oPerson.EthnicID
                                Case GARVADOR.Core.Constants.EthnicCodes.Asian : raceethnic = "Asian"
                                Case GARVADOR.Core.Constants.EthnicCodes.Black : raceethnic = "Black Or African American"
                                Case GARVADOR.Core.Constants.EthnicCodes.White : raceethnic = "White"
                                Case GARVADOR.Core.Constants.EthnicCodes.Hispanic : raceethnic = "Hispanic/Latino Or any race Or Hispanic/Latino only"
                                Case GARVADOR.Core.Constants.EthnicCodes.HawaiiOrPacific : raceethnic = "Native Hawaiian Or other Pacific Islander"
                                Case GARVADOR.Core.Constants.EthnicCodes.HawaiiOrPacific : raceethnic = "Native Hawaiian Or other Pacific Islander"
                                Case GARVADOR.Core.Constants.EthnicCodes.TwoOrMore : raceethnic = "Two Or More Races"
                            End Select
                        End If
                        If raceethnic.Length > 0 Then nr("RaceEthnicity") = raceethnic

                        ' Takes the state code of the most recent employment record by FromDate.
                        ' The LEFT JOIN lets a record with no matching code return DBNull, which
                        ' becomes 0 below.
                        q = "SELECT TOP 1 [Employment Codes].StateCode" & _
                                    " FROM [Employment History] LEFT JOIN [Employment Codes] ON [Employment History].EmploymentID = [Employment Codes].EmploymentID" & _
                                    " WHERE ((([Employment History].PersonID) = " & oPerson.PersonID & "))" & _
                                    " ORDER BY [Employment History].FromDate DESC;"
                        Dim oResults = m_oApp.DataClient.ExecuteScalar(q)
                        If IsDBNull(oResults) Then oResults = 0
                        Dim emplstr As String = ""
                        ' Only state codes 1, 2, 3 and 7 produce a label. Code 0 and any other
                        ' code, such as 4, leave EmploymentStatus empty.
                        If CInt(oResults) >= 0 Then
                            Select Case CInt(oResults)
                                Case 0 'Unknown
                                Case 1 : emplstr = "Full-Time"
                                Case 2 : emplstr = "Part-Time"
                                Case 3 : emplstr = "Looking for Job"
                                Case 7 : emplstr = "Segregated Work"
                            End Select
                        End If
                        If emplstr.Length > 0 Then nr("EmploymentStatus") = emplstr

                        ' Same lookup as employment, using the most recent education record by its
                        ' Date.
                        q = "SELECT TOP 1 [Education Levels].StateCode" & _
                            " FROM [Education History] LEFT JOIN [Education Levels] ON [Education History].EducationLevelID = [Education Levels].EducationLevelID" & _
                            " WHERE ((([Education History].PersonID) = " & oPerson.PersonID & "))" & _
                            " ORDER BY [Education History].Date DESC;"
                        oResults = m_oApp.DataClient.ExecuteScalar(q)
                        If IsDBNull(oResults) Then oResults = 0
                        Dim edustr As String = ""
                        ' Codes 1, 2, 10, 4 and 0 (including a null code) leave the column empty.
                        ' Codes 6, 7 and 8 share one label. Only a negative code reaches the Else
                        ' branch and exports "None".
                        If CInt(oResults) >= 0 Then
                            Select Case CInt(oResults)
                                Case 1 'Ungraded
                                Case 2 'Elementary
                                Case 10 ' Special Education certificate
                                Case 3 : edustr = "Regents diploma"
                                Case 5 : edustr = "Individualized Education Program (IEP) Or Skills And Achievement Commencement Credential"
                                Case 6 : edustr = "Completed post-secondary program"
                                Case 7 : edustr = "Completed post-secondary program"
                                Case 8 : edustr = "Completed post-secondary program"
                                Case 9 : edustr = "Other"
                            End Select
                        Else
                            edustr = "None"
                        End If
                        oResults = Nothing
                        If edustr.Length > 0 Then nr("EducationStatus") = edustr

                        Dim regevoter As String = "No"
                        If oPerson.Voter = True Then regevoter = "Yes"
                        nr("RegisteredVoter") = regevoter

                        Dim servicecat As String = ""
                        ' Maps service code 1 to 26 onto the letters A to Z by adding 64 to get
                        ' the character code. For example, 3 + 64 = 67 gives "C". Values outside 1
                        ' to 26 leave ServiceCategory empty.
                        If values(i) > 0 AndAlso values(i) < 27 Then servicecat = Convert.ToChar(values(i) + 64).ToString
                        If servicecat.Length > 0 Then nr("ServiceCategory") = servicecat

                        Dim fundingsource As String = ""
                        Dim hasVRfunding As Boolean = False
                        Dim hasOtherfunding As Boolean = False

                        If VRFunded(oPerson.PersonID) = True Then hasVRfunding = True
                        If OtherFunded(oPerson.PersonID) = True Then hasOtherfunding = True

                        ' A label is written only when exactly one kind of funding is present.
                        ' When both kinds are present, or neither is, FundingSource stays empty.
                        If hasOtherfunding = True AndAlso hasVRfunding = False Then
                            fundingsource = "Other Funding Only"
                        ElseIf hasVRfunding = True AndAlso hasOtherfunding = False Then
                            fundingsource = "ACCES VR funding only"
                        End If
                        If fundingsource.Length > 0 Then nr("FundingSource") = fundingsource

                        Dim peopleserved As String = ""
                        ' Only the agency and family/friend contact types get a label; everyone
                        ' else is left blank as the default of a person served.
                        If oPerson.ContactID = Constants.ContactTypes.AgencyOrgContact Then
                            peopleserved = "Other including Businesses/Agencies"
                        ElseIf oPerson.ContactID = Constants.ContactTypes.FamilyFriend Then
                            peopleserved = "Family Members"
                        Else
                            'Person ( default )
                        End If
                        If peopleserved.Length > 0 Then nr("PeopleServed") = peopleserved

                        ' Uses the latest housing record dated on or before the stop date, with no
                        ' lower bound. This is inclusive of the stop date, unlike the service
                        ' query above. The raw HousingID is mapped directly instead of a state
                        ' code.
                        q = "SELECT top 1 [Housing History].HousingID FROM [Housing History] where personid = " & oPerson.PersonID & " And [Housing History].Date <= " & m_oApp.DataClient.FormatDate(m_dThisStopDate, False) & " Order by [Housing History].Date Desc"
                        oResults = m_oApp.DataClient.ExecuteScalar(q)
                        If IsDBNull(oResults) Then oResults = 0
                        Dim housingstr As String = ""
                        ' A missing or null HousingID becomes 0, which falls to Case Else and
                        ' exports "Other"; only a negative ID exports "None".
                        If CInt(oResults) >= 0 Then
                            Select Case CInt(oResults)
                                Case 5 : housingstr = "Own Home"
                                Case 7 : housingstr = "Housing Assistance"
                                Case 1 : housingstr = "Homeless"
                                Case 4 : housingstr = "Facility Setting" 'Institutional Setting"
                                Case 2 : housingstr = "Facility Setting" 'Institutional Setting"
                                Case 8 : housingstr = "Rent Home"
                                Case Else 'Other
                                    housingstr = "Other" 'Other
                            End Select
                        Else
                            housingstr = "None"
                        End If
                        If housingstr.Length > 0 Then nr("Housing") = housingstr

                        ' Latest insurance record on or before the stop date. As with housing, 0
                        ' from a missing record maps to "Other", while a negative ID leaves the
                        ' column empty.
                        q = "SELECT top 1 [Insurance History].InsuranceID FROM [Insurance History] where personid = " & oPerson.PersonID & " And [Insurance History].Date <= " & m_oApp.DataClient.FormatDate(m_dThisStopDate, False) & " Order by [Insurance History].Date Desc"
                        oResults = m_oApp.DataClient.ExecuteScalar(q)
                        If IsDBNull(oResults) Then oResults = 0
                        Dim insurestr As String = ""
                        If CInt(oResults) >= 0 Then
                            Select Case CInt(oResults)
                                Case 1 : insurestr = "Private Insurance"
                                Case 2 : insurestr = "Medicaid"
                                Case 3 : insurestr = "Medicare"
                                Case 4 : insurestr = "None"
                                Case Else : insurestr = "Other"
                            End Select
                        End If
                        If insurestr.Length > 0 Then nr("Insurance") = insurestr

                        m_dtExportTable.Rows.Add(nr)
                    End If
                    x += 1
                Next
                RaiseEventStatusBarIncreaseProgress()
            Next
            ' Setting DefaultView.Sort alone does not reorder Rows, which CSVDump iterates.
            ' ToTable therefore replaces the table with a sorted copy.
            m_dtExportTable.DefaultView.Sort = "DateOfService ASC"
            m_dtExportTable = m_dtExportTable.DefaultView.ToTable
            Return True
        Catch ex As Exception
            ' Errors are passed to the caller, so DoReport stops before CSVDump when data
            ' gathering fails.
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns the labels for a person's distinct state disability IDs joined by ", ". For example,
    ''' IDs 2 and 10 give "Autism, Epilepsy". Null, zero and unlisted IDs are skipped, and the label
    ''' order follows the query's row order, which has no ORDER BY.
    ''' </summary>
    Public Function getDisabilityString(ByVal nPeepID As Integer) As String
        Dim sDisab As String = ""
        Dim oStateDisabil

        Dim q As String = ""
        ' The LEFT JOIN keeps disabilities that have no state code; they come back as DBNull and
        ' are turned into 0 and skipped below.
        q = "SELECT Distinct [State Disability Codes].StateDisabilityID FROM [Disabilities] INNER JOIN ([Disability Codes] LEFT JOIN [State Disability Codes] ON [Disability Codes].StateCode = [State Disability Codes].StateDisabilityID) ON [Disabilities].DisabilityID = [Disability Codes].DisabilityID WHERE ((([Disabilities].PersonID)= " & nPeepID & "));"
        Dim ds As New DataSet()
        m_oApp.DataClient.DataAdapter(q).Fill(ds)

        For Each row As DataRow In ds.Tables(0).Rows
            oStateDisabil = row.Item("StateDisabilityID")
            If IsDBNull(oStateDisabil) Then oStateDisabil = 0

            If CInt(oStateDisabil) > 0 Then
                Select Case CInt(oStateDisabil)
                    Case 1 : sDisab = sDisab & "Amputation, "
                    Case 2 : sDisab = sDisab & "Autism, "
                    Case 3 : sDisab = sDisab & "Back injury, "
                    Case 4 : sDisab = sDisab & "Blindness, "
                    Case 5 : sDisab = sDisab & "Cerebral palsy, "
                    Case 6 : sDisab = sDisab & "Deafness, "
                    Case 7 : sDisab = sDisab & "Deaf/Blind, "
                    Case 8 : sDisab = sDisab & "Emotional/behavioral disabilities, "
                    Case 9 : sDisab = sDisab & "Environmental And other related illnesses, "
                    Case 10 : sDisab = sDisab & "Epilepsy, "
                    Case 11 : sDisab = sDisab & "Hard of hearing, "
                    Case 12 : sDisab = sDisab & "HIV/AIDS, "
                    Case 13 : sDisab = sDisab & "Learning Disability, "
                    Case 14 : sDisab = sDisab & "Low Vision, "
                    Case 15 : sDisab = sDisab & "Mental Illness, "
                    Case 16 : sDisab = sDisab & "Intellectual Disability, "
                    Case 17 : sDisab = sDisab & "Spinal cord injury, "
                    Case 18 : sDisab = sDisab & "Neuromuscular, "
                    Case 19 : sDisab = sDisab & "Other cognitive disabilities, "
                    Case 20 : sDisab = sDisab & "Other congenital birth anomaly, "
                    Case 21 : sDisab = sDisab & "Other mental illnesses, "
                    Case 22 : sDisab = sDisab & "Other physical disabilities, "
                    Case 23 : sDisab = sDisab & "Other mental illnesses, "
                    Case 24 : sDisab = sDisab & "Other physical disabilities, "
                    Case 25 : sDisab = sDisab & "Muscular dystrophy, "
                    Case 26 : sDisab = sDisab & "Spina bifida, "
                    Case 27 : sDisab = sDisab & "Substance Abuse, "
                    Case 28 : sDisab = sDisab & "Traumatic And other brain injuries, "
                End Select
            End If
        Next
        ds.Dispose()
        ds = Nothing

        ' Removes the trailing ", " that each label adds. An empty result stays empty.
        If sDisab.Length > 0 Then sDisab = sDisab.Remove(sDisab.Length - 2)
        Return sDisab
    End Function

    ''' <summary>
    ''' The Boolean returned by GetExportData is ignored. Only an exception from it prevents CSVDump
    ''' from running.
    ''' </summary>
    Protected Overrides Sub DoReport()
        RaiseEventReportStatusMessage("NYS ACCES-VR CSV Export Started")

        RaiseEventReportStatusMessage("Step 1 of 2:  Collecting Individual Services")
        GetExportData()

        RaiseEventReportStatusMessage("Step 2 of 2:  Creating Report")
        'Create the report
        CSVDump()
        RaiseEventReportStatusMessage("NYS ACCES-VR CSV Export Finished")
    End Sub

#End Region

#End Region

#Region "Helper Methods"
    ''' <summary>
    ''' Returns the IDs of grants coded ACCES-VR that have an accounting code, as a comma list such
    ''' as "4,9", or an empty string when none exist. The result is used as an SQL IN list.
    ''' </summary>
    Private Function VRGrants() As String
        Dim sVRGrants As String = ""
        Dim q As String
        q = "Select GrantID from [Grant Codes] where GrantCode = 'ACCES-VR' and AccountingCode is not null"
        Dim oDA As IDbDataAdapter = m_oApp.DataClient.DataAdapter(q)
        Dim oVRGrantsDT As DataTable
        Dim ds As New DataSet
        oDA.Fill(ds)
        oVRGrantsDT = ds.Tables(0).Copy
        ds.Dispose()

        If oVRGrantsDT.Rows.Count > 0 Then
            For Each row As DataRow In oVRGrantsDT.Rows
                sVRGrants = sVRGrants & row("GrantID") & ","
            Next
        End If

        ' Removes the final comma added after the last ID.
        If sVRGrants.Length > 0 Then sVRGrants = sVRGrants.Remove(sVRGrants.Length - 1)
        Return sVRGrants
    End Function

    Private Function OtherGrants() As String
        Dim sGrants As String = ""
        Dim q As String
        ' Selects grants with an accounting code and any other grant code. The explicit IS NULL
        ' test is needed because GrantCode <> 'ACCES-VR' is not true for a null GrantCode in SQL.
        q = "Select GrantID from [Grant Codes] where (GrantCode <> 'ACCES-VR' or GrantCode is Null) and AccountingCode is not null"
        Dim oDA As IDbDataAdapter = m_oApp.DataClient.DataAdapter(q)
        Dim oGrantsDT As DataTable
        Dim ds As New DataSet
        oDA.Fill(ds)
        oGrantsDT = ds.Tables(0).Copy
        ds.Dispose()

        If oGrantsDT.Rows.Count > 0 Then
            For Each row As DataRow In oGrantsDT.Rows
                sGrants = sGrants & row("GrantID") & ","
            Next
        End If

        If sGrants.Length > 0 Then sGrants = sGrants.Remove(sGrants.Length - 1)
        Return sGrants
    End Function

    ''' <summary>
    ''' True when the person has at least one VR-grant intake in the period. An intake counts when
    ''' it is still open and started before the stop date, or when it ended within the half-open
    ''' period. An intake ending on or after the stop date matches neither branch.
    ''' </summary>
    Private Function VRFunded(ByVal _PersonID As Integer) As Boolean
        VRFunded = False
        Try
            ' An empty grant list would make the IN clause invalid, so the query is skipped and
            ' the result stays False.
            If m_sVRGrants.Length > 0 Then
                Dim q As String
                q = "SELECT COUNT(GrantID) FROM [Intake History] WHERE PersonID=" & _PersonID & " AND GrantId in (" & m_sVRGrants & ") And ((StartDate < " & m_oApp.DataClient.FormatDate(m_dThisStopDate, False) & " And EndDate is Null) OR (EndDate >= " & m_oApp.DataClient.FormatDate(m_dThisStartDate, False) & " And EndDate < " & m_oApp.DataClient.FormatDate(m_dThisStopDate, False) & " ))"
                Dim oRes = m_oApp.DataClient.ExecuteScalar(q)
                ' The IsNumeric check keeps a null or non-numeric scalar from reaching CInt; such
                ' a result counts as not funded.
                If IsNumeric(oRes) Then If CInt(oRes) > 0 Then VRFunded = True
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Same test as VRFunded, applied to the non-VR grant list.
    ''' </summary>
    Private Function OtherFunded(ByVal _PersonID As Integer) As Boolean
        OtherFunded = False
        Try
            If m_sOtherGrants.Length > 0 Then
                Dim q As String
                q = "SELECT COUNT(GrantID) FROM [Intake History] WHERE PersonID=" & _PersonID & " AND GrantId in (" & m_sOtherGrants & ") And ((StartDate < " & m_oApp.DataClient.FormatDate(m_dThisStopDate, False) & " And EndDate is Null) OR (EndDate >= " & m_oApp.DataClient.FormatDate(m_dThisStartDate, False) & " And EndDate < " & m_oApp.DataClient.FormatDate(m_dThisStopDate, False) & " ))"
                Dim oRes = m_oApp.DataClient.ExecuteScalar(q)
                If IsNumeric(oRes) Then If CInt(oRes) > 0 Then OtherFunded = True
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Runs the same query as OtherFunded but needs more than one matching intake, counted across
    ''' all non-VR grants.
    ''' </summary>
    Private Function OtherFundedMultiple(ByVal _PersonID As Integer) As Boolean
        OtherFundedMultiple = False
        Try
            If m_sOtherGrants.Length > 0 Then
                Dim q As String
                q = "SELECT COUNT(GrantID) FROM [Intake History] WHERE PersonID=" & _PersonID & " AND GrantId in (" & m_sOtherGrants & ") And ((StartDate < " & m_oApp.DataClient.FormatDate(m_dThisStopDate, False) & " And EndDate is Null) OR (EndDate >= " & m_oApp.DataClient.FormatDate(m_dThisStartDate, False) & " And EndDate < " & m_oApp.DataClient.FormatDate(m_dThisStopDate, False) & " ))"
                Dim oRes = m_oApp.DataClient.ExecuteScalar(q)
                If IsNumeric(oRes) Then If CInt(oRes) > 1 Then OtherFundedMultiple = True
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Copies the NYCSVExport.csv template, opens the copy in Excel through late-bound COM, and
    ''' writes m_dtExportTable starting at row 2. The workbook is left open and visible in Excel.
    ''' </summary>
    Public Sub CSVDump()
        Dim c As Integer = 0
        Dim r As Integer = 3
        Dim [oR] As DataRow
        Dim xlApp As String
        Dim ExcelVer As Decimal
        Dim AccessVer As Object

        Try
            RaiseEventStatusBarInitProgress(m_dtExportTable.Rows.Count)

            'Create copy of Template
            xlApp = CreateTemplateCopy("NYCSVExport.csv", Nothing, True)

            'Open Excel
            ExcelApp = CreateObject("Excel.Application")
            ExcelApp.Workbooks.Open(xlApp)

            ' The Excel version is taken from the installed Access version number. A missing,
            ' DBNull or non-numeric value leaves ExcelVer at 0, so screen updating is left on.
            AccessVer = AccessInterop.GetAccessVersionNumber(AccessInterop.GetAccessClassName)
            If IsNothing(AccessVer) OrElse IsDBNull(AccessVer) Then
                AccessVer = 0
            End If
            If IsNumeric(AccessVer) Then
                ExcelVer = CDec(AccessVer)
            End If
            ' Turning off screen updating during the cell-by-cell writes is done only for version
            ' 14 and above; it is turned back on after the loop.
            If ExcelVer >= 14 Then ExcelApp.Screenupdating = False

            'Fill Template with Data
            r = 2
            ' The template copy must contain a sheet named NYCSVExport, or Select fails.
            ExcelApp.Sheets("NYCSVExport").Select()
            For Each [oR] In m_dtExportTable.Rows
                For c = 1 To m_dtExportTable.Columns.Count
                    ' Columns are written in the table's column order: Excel column c takes
                    ' zero-based table column c - 1. The template's layout must match the column
                    ' order added in GetExportData.
                    ExcelApp.ActiveSheet.Cells(r, c) = [oR](c - 1)
                Next
                r += 1
                RaiseEventStatusBarIncreaseProgress()
            Next

            If ExcelVer >= 14 Then ExcelApp.Screenupdating = True
            ' Shows the filled workbook to the user; it is not saved by this method.
            ExcelApp.Visible = True

        Catch ex As Exception
            Throw ex
        End Try
    End Sub

#End Region


End Class
