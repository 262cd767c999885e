Imports fenvibex.DataTools
Imports GARVADOR.Core

<CLSCompliant(False)> _
Public Class cP2PSpreadsheetReport
    Inherits cReportBase

    ''' <summary>
    ''' m_dThisStartDate and m_dThisStopDate bound every query in CalculateServices, with the start
    ''' inclusive and the stop exclusive. Once the constructor has finished, m_dThisStopDate already
    ''' holds the day after the stop date the user chose, so any new query must also use "&lt;"
    ''' against it rather than "&lt;=".
    ''' </summary>
    Protected m_dThisStartDate As Date
    Protected m_dThisStopDate As Date
    ''' <summary>
    ''' The constructor sets this pair to the year that ends where the current range begins. Because
    ''' that year ends at m_dThisStartDate and the current range starts there, the two windows share
    ''' no day under the start-inclusive, stop-exclusive rule.
    ''' </summary>
    Protected m_dLastStartDate As Date
    Protected m_dLastStopDate As Date
    ''' <summary>
    ''' Holds the one "SpreadsheetData" table. BuildDataSet creates it from the constructor,
    ''' CalculateServices adds its single row, and ExcelDump reads that row. dsData hands this same
    ''' object to callers.
    ''' </summary>
    Protected m_dsData As DataSet
    ''' <summary>
    ''' Built in the constructor from the application's data client.
    ''' </summary>
    Protected m_oPeople As cColPerson
    ''' <summary>
    ''' Both are set once in the constructor: the user ID from the application's current user, and
    ''' the anonymous ID from the application object.
    ''' </summary>
    Protected m_iUserID, m_iAnonymousID As Integer

    ''' <summary>
    ''' Always False, whatever report arguments were passed.
    ''' </summary>
    Public Overrides ReadOnly Property MailingListSupported() As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Returns the report's own DataSet, not a copy. A caller that reads it before DoReport sees
    ''' the "SpreadsheetData" table with no rows, and after DoReport sees the one row
    ''' CalculateServices adds.
    ''' </summary>
    Public ReadOnly Property dsData() As DataSet
        Get
            Return m_dsData
        End Get
    End Property

    ''' <summary>
    ''' Reads the range from the report arguments and prepares the empty table. No query runs
    ''' until DoReport.
    ''' </summary>
    Public Sub New(ByVal _oApp As IApplication, ByRef _oReportArgs As Collections.Specialized.NameValueCollection)
        ' The lines below read m_oReportArgs and m_oApp, which this constructor never assigns
        ' itself, so they run only after the base constructor has returned.
        MyBase.New(_oApp, _oReportArgs)
        ' The argument string is converted to Date implicitly, using the current culture. A
        ' value that cannot be parsed throws here, before the data set exists.
        m_dThisStartDate = m_oReportArgs.Get("StartDate")
        ' StopDate is moved one day forward so every query can use "Date < stop" and still
        ' take in the whole last day, including entries that carry a time of day. A StopDate
        ' at midnight on day D becomes midnight on D+1. ExcelDump subtracts the day again for
        ' display, so the sheet shows the day the user chose. Without the AddDays(1), the
        ' final day would drop out of every total.
        m_dThisStopDate = CDate(m_oReportArgs.Get("StopDate")).AddDays(1)
        ' The user ID comes from the _oApp argument, while the next line reads the anonymous ID
        ' through m_oApp.
        m_iUserID = _oApp.User.UserID
        m_iAnonymousID = m_oApp.AnonPersonID
        ' The previous stop is set first because the previous start on the next line is derived
        ' from it. A start on 29 February gives a previous start of 28 February the year before,
        ' because AddYears falls back to the last valid day of that month.
        m_dLastStopDate = m_dThisStartDate
        ' The previous window is the year that ends where this one starts. A start at midnight
        ' on day D gives a previous window from the same day one year earlier, up to but not
        ' including D.
        m_dLastStartDate = m_dLastStopDate.AddYears(-1)
        With Me
            ' The person collection is built from the same data client that CalculateServices and
            ' ClearBadData query through m_oApp.
            .m_oPeople = New cColPerson(_oApp.DataClient, False)
            m_dsData = New DataSet()
            ' BuildDataSet must run after m_dsData is created, because it adds its table to
            ' that data set.
            BuildDataSet()
        End With
    End Sub

    ''' <summary>
    ''' Defines the single "SpreadsheetData" table that holds one row of totals. Every column
    ''' has a default of an empty string or 0, so figures that no query fills, or that find
    ''' nothing, appear as 0 in the sheet rather than as DBNull. Column names are used as
    ''' strings here, in CalculateServices and in ExcelDump, so a rename must be made in all
    ''' three.
    ''' </summary>
    Private Sub BuildDataSet()
        Dim dtData As DataTable

        'Create the Data Table
        dtData = New DataTable
        ' The name "SpreadsheetData" is the key CalculateServices and ExcelDump use to find this
        ' table, so it must match the string literals in both.
        dtData.TableName = "SpreadsheetData"
        With dtData.Columns
            'add the columns
            .Add("DateRange", System.Type.GetType("System.String")).DefaultValue = ""
            .Add("ContactPerson", System.Type.GetType("System.String")).DefaultValue = ""
            .Add("CenterName", System.Type.GetType("System.String")).DefaultValue = ""
            .Add("ContactPhone", System.Type.GetType("System.String")).DefaultValue = ""
            ' EdUnits, EdPeople and EdContacts receive no value from any query here, so each holds
            ' its default of 0 in the finished row.
            .Add("EdUnits", System.Type.GetType("System.Int32")).DefaultValue = 0

            ' Units are Decimal because they are hours, possibly fractional, multiplied by
            ' attendees. People and contact counts are Int32.
            .Add("IRUnitsP2P", System.Type.GetType("System.Decimal")).DefaultValue = 0
            .Add("IRUnitsMSC", System.Type.GetType("System.Decimal")).DefaultValue = 0
            .Add("IRUnitsNYSCares", System.Type.GetType("System.Decimal")).DefaultValue = 0
            .Add("TrainingUnitsP2P", System.Type.GetType("System.Decimal")).DefaultValue = 0
            .Add("TrainingUnitsMSC", System.Type.GetType("System.Decimal")).DefaultValue = 0
            .Add("TrainingUnitsMSCPartnership", System.Type.GetType("System.Decimal")).DefaultValue = 0
            .Add("TrainingUnitsHealthCareNotebook", System.Type.GetType("System.Decimal")).DefaultValue = 0
            .Add("TrainingUnitsCommunityBuilding", System.Type.GetType("System.Decimal")).DefaultValue = 0
            .Add("TrainingUnitsNYSCares", System.Type.GetType("System.Decimal")).DefaultValue = 0
            .Add("OtherUnits", System.Type.GetType("System.Decimal")).DefaultValue = 0

            ' People columns receive CInt of a Sum or Count result. A total above the Int32 range
            ' would make CInt throw an OverflowException before the row is ever added to the
            ' table.
            .Add("EdPeople", System.Type.GetType("System.Int32")).DefaultValue = 0
            .Add("IRPeopleP2P", System.Type.GetType("System.Int32")).DefaultValue = 0
            .Add("IRPeopleMSC", System.Type.GetType("System.Int32")).DefaultValue = 0
            .Add("IRPeopleNYSCares", System.Type.GetType("System.Int32")).DefaultValue = 0
            .Add("TrainingPeopleP2P", System.Type.GetType("System.Int32")).DefaultValue = 0
            .Add("TrainingPeopleMSC", System.Type.GetType("System.Int32")).DefaultValue = 0
            .Add("TrainingPeopleMSCPartnership", System.Type.GetType("System.Int32")).DefaultValue = 0
            .Add("TrainingPeopleHealthCareNotebook", System.Type.GetType("System.Int32")).DefaultValue = 0
            .Add("TrainingPeopleCommunityBuilding", System.Type.GetType("System.Int32")).DefaultValue = 0
            .Add("TrainingPeopleNYSCares", System.Type.GetType("System.Int32")).DefaultValue = 0
            .Add("OtherPeople", System.Type.GetType("System.Int32")).DefaultValue = 0

            ' CalculateServices stores IRContacts values with CDec and the group contact counts as
            ' raw objects. The DataRow converts each value to Int32 on assignment, so a whole
            ' count such as 7 is stored exactly.
            .Add("EdContacts", System.Type.GetType("System.Int32")).DefaultValue = 0
            .Add("IRContactsP2P", System.Type.GetType("System.Int32")).DefaultValue = 0
            .Add("IRContactsMSC", System.Type.GetType("System.Int32")).DefaultValue = 0
            .Add("IRContactsNYSCares", System.Type.GetType("System.Int32")).DefaultValue = 0
            .Add("TrainingContactsP2P", System.Type.GetType("System.Int32")).DefaultValue = 0
            .Add("TrainingContactsMSC", System.Type.GetType("System.Int32")).DefaultValue = 0
            .Add("TrainingContactsMSCPartnership", System.Type.GetType("System.Int32")).DefaultValue = 0
            .Add("TrainingContactsHealthCareNotebook", System.Type.GetType("System.Int32")).DefaultValue = 0
            .Add("TrainingContactsCommunityBuilding", System.Type.GetType("System.Int32")).DefaultValue = 0
            .Add("TrainingContactsNYSCares", System.Type.GetType("System.Int32")).DefaultValue = 0
            .Add("OtherContacts", System.Type.GetType("System.Int32")).DefaultValue = 0

            ' The housing, recordkeeping and letterwriting columns are filled in pass 0 from
            ' project codes 6, 2, 14 and 15. Their Contacts columns get no query of their own and
            ' stay at 0.
            .Add("TrainingHousingPeople", System.Type.GetType("System.Int32")).DefaultValue = 0
            .Add("TrainingHousingUnits", System.Type.GetType("System.Decimal")).DefaultValue = 0
            .Add("TrainingHousingContacts", System.Type.GetType("System.Int32")).DefaultValue = 0

            .Add("RecordkeepingEducationPeople", System.Type.GetType("System.Int32")).DefaultValue = 0
            .Add("RecordkeepingEducationUnits", System.Type.GetType("System.Decimal")).DefaultValue = 0
            .Add("RecordkeepingEducationContacts", System.Type.GetType("System.Int32")).DefaultValue = 0

            .Add("RecordkeepingHealthcarePeople", System.Type.GetType("System.Int32")).DefaultValue = 0
            .Add("RecordkeepingHealthcareUnits", System.Type.GetType("System.Decimal")).DefaultValue = 0
            .Add("RecordkeepingHealthcareContacts", System.Type.GetType("System.Int32")).DefaultValue = 0

            .Add("LetterwritingPeople", System.Type.GetType("System.Int32")).DefaultValue = 0
            .Add("LetterwritingUnits", System.Type.GetType("System.Decimal")).DefaultValue = 0
            .Add("LetterwritingContacts", System.Type.GetType("System.Int32")).DefaultValue = 0

            ' Navigating figures come from project code 9 in the grant 2 pass, not from pass 0
            ' like the forum groups that follow.
            .Add("NavigatingPeople", System.Type.GetType("System.Int32")).DefaultValue = 0
            .Add("NavigatingUnits", System.Type.GetType("System.Decimal")).DefaultValue = 0
            .Add("NavigatingContacts", System.Type.GetType("System.Int32")).DefaultValue = 0
            ' The forum groups are filled in pass 0 from project codes 30, 31, 32 and 33.
            ' OtherFamilyForum pools codes 13, 34, 35, 36 and 37 into one figure.
            .Add("FathersForumPeople", System.Type.GetType("System.Int32")).DefaultValue = 0
            .Add("FathersForumUnits", System.Type.GetType("System.Decimal")).DefaultValue = 0
            .Add("FathersForumContacts", System.Type.GetType("System.Int32")).DefaultValue = 0
            .Add("TransitionForumPeople", System.Type.GetType("System.Int32")).DefaultValue = 0
            .Add("TransitionForumUnits", System.Type.GetType("System.Decimal")).DefaultValue = 0
            .Add("TransitionForumContacts", System.Type.GetType("System.Int32")).DefaultValue = 0
            .Add("AHCAForumPeople", System.Type.GetType("System.Int32")).DefaultValue = 0
            .Add("AHCAForumUnits", System.Type.GetType("System.Decimal")).DefaultValue = 0
            .Add("AHCAForumContacts", System.Type.GetType("System.Int32")).DefaultValue = 0
            .Add("AutismForumPeople", System.Type.GetType("System.Int32")).DefaultValue = 0
            .Add("AutismForumUnits", System.Type.GetType("System.Decimal")).DefaultValue = 0
            .Add("AutismForumContacts", System.Type.GetType("System.Int32")).DefaultValue = 0
            .Add("OtherFamilyForumPeople", System.Type.GetType("System.Int32")).DefaultValue = 0
            .Add("OtherFamilyForumUnits", System.Type.GetType("System.Decimal")).DefaultValue = 0
            .Add("OtherFamilyForumContacts", System.Type.GetType("System.Int32")).DefaultValue = 0
            ' Once added, the table belongs to m_dsData. Calling BuildDataSet a second time on the
            ' same data set would throw, because a table named "SpreadsheetData" already exists in
            ' its collection.
            m_dsData.Tables.Add(dtData)
        End With
    End Sub

    ''' <summary>
    ''' Opens a copy of the "P2P Spreadsheet.xls" template in a new Excel instance. It writes
    ''' the center details, the range and the run time, then the figures from the data set, and
    ''' leaves Excel visible for the user. The workbook is neither saved nor closed here.
    ''' </summary>
    Public Sub ExcelDump()
        Dim sTemplate As String
        Dim strTemp As String
        Dim dAccessVersion As Decimal
        Dim vAccessVersion As Object
        Dim oSite As GARVADOR.Core.cSiteProfile

        Try
            ' The path this call returns is the file Excel opens on the next lines. Nothing in
            ' this method saves back to it.
            sTemplate = Me.CreateTemplateCopy("P2P Spreadsheet.xls", Nothing, True)
            ' CreateObject gives a late-bound Excel object, so every ExcelApp member used below is
            ' resolved only at run time. A misnamed member fails only when its line runs, not when
            ' the code is compiled. Each call starts its own Excel process.
            Me.ExcelApp = CreateObject("Excel.Application")

            ' A workbook that has just been opened becomes the active workbook. That is what lets
            ' the unqualified Sheets and ActiveSheet calls below reach this copy rather than
            ' another open file.
            Me.ExcelApp.Workbooks.Open(sTemplate)

            ' The result may be Nothing, DBNull, non-numeric or a number. The lines that follow
            ' reduce all of these to a Decimal before it is compared.
            vAccessVersion = AccessInterop.GetAccessVersionNumber(AccessInterop.GetAccessClassName())

            ' A missing version becomes 0. A non-numeric value leaves dAccessVersion at 0. In both
            ' cases the version test below fails and screen updating is left as Excel started.
            If (IsNothing(vAccessVersion)) OrElse (IsDBNull(vAccessVersion)) Then vAccessVersion = 0


            ' IsNumeric also accepts numeric strings, and CDec parses them using the current
            ' culture. A reported "16.0" gives 16, which passes the test below. A reported "12.0"
            ' gives 12, which leaves screen updating as Excel started it.
            If IsNumeric(vAccessVersion) Then
                dAccessVersion = CDec(vAccessVersion)
            End If

            ' Screen updating is switched off only when a version of 14 or higher is reported.
            If (dAccessVersion >= 14D) Then
                ' Turning screen updating off stops Excel from redrawing after each of the many
                ' cell writes below.
                Me.ExcelApp.Screenupdating = False
            End If
            ' The writes below all go to ActiveSheet, so the "Data" sheet must be selected
            ' first. Otherwise they would land on whichever sheet the template opened on.
            Me.ExcelApp.Sheets("Data").Select()

            strTemp = m_dThisStartDate & "-" & m_dThisStopDate.AddDays(-1)

            ' The range shown subtracts the day added in the constructor. Month names follow
            ' the current culture.
            Me.ExcelApp.ActiveSheet.Cells(3, 2) = Me.m_dThisStartDate.ToString("MMMM d yyyy") & " to " & Me.m_dThisStopDate.AddDays(-1).ToString("MMMM d yyyy")

            ' The site profile is read from the data client on every run. Load must come before
            ' CenterName and Address are read.
            oSite = New cSiteProfile(Me.m_oApp.DataClient)
            oSite.Load()
            ' Cells takes (row, column), so the header goes into B1 for the center name, B2 for
            ' the address, B3 for the range and B4 for the run time.
            Me.ExcelApp.ActiveSheet.Cells(1, 2) = oSite.CenterName
            Me.ExcelApp.ActiveSheet.Cells(2, 2) = oSite.Address
            ' This cell records when the report was generated, not the reporting range.
            Me.ExcelApp.ActiveSheet.Cells(4, 2) = DateTime.Now.ToString("MMMM d yyyy h:mm tt")


            ' Each row writes the same fixed cells, so only the last row's values would
            ' remain; CalculateServices adds exactly one row. Column 2 holds units, column 3
            ' people and column 4 contacts. The row numbers must match the layout of the
            ' "Data" sheet in the template; moving a row there means changing it here.
            For Each oRow As DataRow In m_dsData.Tables.Item("SpreadsheetData").Rows
                ' Rows 9 to 11 take the individual-service figures for grants 1, 2 and 3, with
                ' units in column B, people in C and contacts in D.
                Me.ExcelApp.ActiveSheet.Cells(9, 2) = oRow("IRUnitsP2P")
                Me.ExcelApp.ActiveSheet.Cells(9, 3) = oRow("IRPeopleP2P")
                Me.ExcelApp.ActiveSheet.Cells(9, 4) = oRow("IRContactsP2P")

                Me.ExcelApp.ActiveSheet.Cells(10, 2) = oRow("IRUnitsMSC")
                Me.ExcelApp.ActiveSheet.Cells(10, 3) = oRow("IRPeopleMSC")
                Me.ExcelApp.ActiveSheet.Cells(10, 4) = oRow("IRContactsMSC")

                Me.ExcelApp.ActiveSheet.Cells(11, 2) = oRow("IRUnitsNYSCares")
                Me.ExcelApp.ActiveSheet.Cells(11, 3) = oRow("IRPeopleNYSCares")
                Me.ExcelApp.ActiveSheet.Cells(11, 4) = oRow("IRContactsNYSCares")

                ' Rows 27 to 29 take the grant 2 work-log figures for project codes 7, 11 and 9.
                ' Only units and people are written for these rows, so column D keeps whatever the
                ' template holds.
                Me.ExcelApp.ActiveSheet.Cells(27, 2) = oRow("TrainingUnitsMSC")
                Me.ExcelApp.ActiveSheet.Cells(27, 3) = oRow("TrainingPeopleMSC")

                Me.ExcelApp.ActiveSheet.Cells(28, 2) = oRow("TrainingUnitsMSCPartnership")
                Me.ExcelApp.ActiveSheet.Cells(28, 3) = oRow("TrainingPeopleMSCPartnership")

                Me.ExcelApp.ActiveSheet.Cells(29, 2) = oRow("NavigatingUnits")
                Me.ExcelApp.ActiveSheet.Cells(29, 3) = oRow("NavigatingPeople")

                'Other Services
                Me.ExcelApp.ActiveSheet.Cells(41, 2) = oRow("OtherUnits")
                ' Row 41 takes the service 1 figures that pass 1 computes: units from Consumer
                ' History hours, people from referrals and contacts from history rows.
                Me.ExcelApp.ActiveSheet.Cells(41, 3) = oRow("OtherPeople")
                Me.ExcelApp.ActiveSheet.Cells(41, 4) = oRow("OtherContacts")


                ' Rows 33 to 37 take the forum figures from pass 0, in the order Fathers,
                ' Transition, AHCA, Autism and other family forums.
                Me.ExcelApp.ActiveSheet.Cells(33, 2) = oRow("FathersForumUnits")
                Me.ExcelApp.ActiveSheet.Cells(33, 3) = oRow("FathersForumPeople")

                Me.ExcelApp.ActiveSheet.Cells(34, 2) = oRow("TransitionForumUnits")
                Me.ExcelApp.ActiveSheet.Cells(34, 3) = oRow("TransitionForumPeople")

                Me.ExcelApp.ActiveSheet.Cells(35, 2) = oRow("AHCAForumUnits")
                Me.ExcelApp.ActiveSheet.Cells(35, 3) = oRow("AHCAForumPeople")

                Me.ExcelApp.ActiveSheet.Cells(36, 2) = oRow("AutismForumUnits")
                Me.ExcelApp.ActiveSheet.Cells(36, 3) = oRow("AutismForumPeople")

                Me.ExcelApp.ActiveSheet.Cells(37, 2) = oRow("OtherFamilyForumUnits")
                Me.ExcelApp.ActiveSheet.Cells(37, 3) = oRow("OtherFamilyForumPeople")

                ' Row 16 takes the group figures for services 18 and 20 from pass 1, including
                ' their contact count in column D.
                Me.ExcelApp.ActiveSheet.Cells(16, 2) = oRow("TrainingUnitsP2P")
                Me.ExcelApp.ActiveSheet.Cells(16, 3) = oRow("TrainingPeopleP2P")
                Me.ExcelApp.ActiveSheet.Cells(16, 4) = oRow("TrainingContactsP2P")

                ' Rows 19 to 23 take pass 0 figures for project codes 6, 12, 2, 14 and 15, in that
                ' order. Only units and people are written for these rows.
                Me.ExcelApp.ActiveSheet.Cells(19, 2) = oRow("TrainingHousingUnits")
                Me.ExcelApp.ActiveSheet.Cells(19, 3) = oRow("TrainingHousingPeople")

                Me.ExcelApp.ActiveSheet.Cells(20, 2) = oRow("TrainingUnitsCommunityBuilding")
                Me.ExcelApp.ActiveSheet.Cells(20, 3) = oRow("TrainingPeopleCommunityBuilding")

                Me.ExcelApp.ActiveSheet.Cells(21, 2) = oRow("RecordkeepingHealthcareUnits")
                Me.ExcelApp.ActiveSheet.Cells(21, 3) = oRow("RecordkeepingHealthcarePeople")


                Me.ExcelApp.ActiveSheet.Cells(22, 2) = oRow("RecordkeepingEducationUnits")
                Me.ExcelApp.ActiveSheet.Cells(22, 3) = oRow("RecordkeepingEducationPeople")

                Me.ExcelApp.ActiveSheet.Cells(23, 2) = oRow("LetterwritingUnits")
                Me.ExcelApp.ActiveSheet.Cells(23, 3) = oRow("LetterwritingPeople")
            Next

            ' Screen updating is switched back on under the same test that switched it off.
            ' This happens before the application is made visible, so the user sees the filled
            ' sheet.
            If (dAccessVersion >= 14D) Then Me.ExcelApp.Screenupdating = True
            ' Showing the instance hands the filled, unsaved workbook to the user. The Excel
            ' process stays open after this method returns.
            Me.ExcelApp.Visible = True

        Catch ex As Exception
            ' The exception goes back to DoReport, so the "Spreadsheet Report Finished" message is
            ' not raised.
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Runs every count and sum for the chosen range and stores them in one new row of
    ''' "SpreadsheetData". Work-log figures (ATOutreachID = 2) come from [Work Log] joined to
    ''' Projects by project code. Individual-service figures come from [Consumer History] by
    ''' ServiceID and GrantID, and referral counts from [People-Services-Referrals Junction].
    ''' Every date filter is start inclusive and stop exclusive. It returns True only when all
    ''' queries succeed; otherwise the exception propagates.
    ''' </summary>
    Private Function CalculateServices() As Boolean
        ' One reader variable serves every units block. Each block closes and disposes its reader
        ' before the next query is sent through the data client.
        Dim rsTemp As IDataReader
        Dim iGrant As Integer
        Dim drNewRow As DataRow
        Dim dHours, dTotalHours As Decimal
        Dim lTemp As Integer
        Dim strSQLCommand As String
        Dim objTemp As Object

        Try
            Me.RaiseEventStatusBarText("Calculating Individual Services")
            ' The progress range of 5 matches the five passes of the loop below, and each pass
            ' ends with one increase.
            Me.RaiseEventStatusBarInitProgress(5)
            ' NewRow fills every column with its default, and the row stays detached until the
            ' Rows.Add after the loop. Every pass writes into this same row.
            drNewRow = m_dsData.Tables("SpreadsheetData").NewRow()
            ' These starting values are set again at the top of pass 0 and inside each read loop,
            ' so no figure depends on them.
            lTemp = 1
            dHours = 0
            dTotalHours = 0
            ' There are five passes, matching the progress bar set to 5 above. Pass 0 fills
            ' the work-log figures, which have no grant filter. Passes 1 to 3 fill the
            ' individual services for each grant. Pass 4 runs the individual-service queries,
            ' but no Select Case branch stores its results, so it only advances the progress
            ' bar.
            For iGrant = 0 To 4

                ' Pass 0 holds every work-log figure that has no grant split. Each figure takes
                ' two queries: a Sum of Attendees for people, then a row-by-row read for
                ' person-hours. The second query runs only when the first is above zero.
                If iGrant = 0 Then
                    lTemp = 1
                    dHours = 0
                    ' The totals are reset at the start of pass 0. Each later block resets
                    ' dTotalHours again before accumulating, so no block carries hours over
                    ' from the one before.
                    dTotalHours = 0
                    'People     
                    strSQLCommand = "SELECT Sum(Attendees) FROM [Work Log] INNER JOIN Projects ON [Work Log].ProjectID = Projects.ProjectID WHERE ((([Work Log].[ATOutreachID])=2) AND (([Work Log].[Date])>=" & Me.m_oApp.DataClient.FormatDate(m_dThisStartDate, False) & " And ([Work Log].[Date])<" & Me.m_oApp.DataClient.FormatDate(m_dThisStopDate, False) & ") AND (Projects.ProjectCodeID in (2,13,14,15,16)));"
                    objTemp = Me.m_oApp.DataClient.ExecuteScalar(strSQLCommand)
                    ' Sum over no matching rows returns DBNull. Replacing it with 0 lets CInt
                    ' and the "> 0" test below work.
                    If IsDBNull(objTemp) Then objTemp = 0

                    ' Sum of Attendees counts attendance per entry, not distinct people. Two
                    ' entries of 3 attendees each give 6 even if the same people came both times.
                    drNewRow("TrainingPeopleHealthCareNotebook") = CInt(objTemp)

                    'Units
                    If objTemp > 0 Then
                        ' The WHERE clause must stay identical to the Sum query above, so that the
                        ' people and units figures describe the same entries.
                        strSQLCommand = "SELECT Hours, Attendees FROM [Work Log] INNER JOIN Projects ON [Work Log].ProjectID = Projects.ProjectID WHERE ((([Work Log].[ATOutreachID])=2) AND (([Work Log].[Date])>=" & Me.m_oApp.DataClient.FormatDate(m_dThisStartDate, False) & " And ([Work Log].[Date])<" & Me.m_oApp.DataClient.FormatDate(m_dThisStopDate, False) & ") AND (Projects.ProjectCodeID in (2,13,14,15,16)));"
                        rsTemp = Me.m_oApp.DataClient.ExecuteReader(strSQLCommand)
                        While rsTemp.Read
                            lTemp = 1
                            dHours = 0
                            If Not (IsDBNull(rsTemp.Item("Attendees"))) Then lTemp = CInt(rsTemp.Item("Attendees"))
                            If Not (IsDBNull(rsTemp.Item("Hours"))) Then dHours = CDec(rsTemp.Item("Hours"))
                            ' Units are person-hours: each entry's Hours is multiplied by its
                            ' Attendees. A null Attendees counts as one person and a null
                            ' Hours as zero. Entries of 2 hours with 5 attendees and 1.5 hours
                            ' with null attendees give 2 × 5 + 1.5 × 1 = 11.5 units.
                            dTotalHours += (lTemp * dHours)
                        End While
                        ' The reader is closed before the next query on the data client.
                        rsTemp.Close()
                        rsTemp.Dispose()
                    End If
                    ' When the reader block is skipped, dTotalHours is still the 0 set at the top
                    ' of the pass, so the column receives 0.
                    drNewRow("TrainingUnitsHealthCareNotebook") = dTotalHours


                    lTemp = 1
                    'People     
                    strSQLCommand = "SELECT Sum(Attendees) FROM [Work Log] INNER JOIN Projects ON [Work Log].ProjectID = Projects.ProjectID WHERE ((([Work Log].[ATOutreachID])=2) AND (([Work Log].[Date])>=" & Me.m_oApp.DataClient.FormatDate(m_dThisStartDate, False) & " And ([Work Log].[Date])<" & Me.m_oApp.DataClient.FormatDate(m_dThisStopDate, False) & ") AND ((Projects.ProjectCodeID)=12));"
                    objTemp = Me.m_oApp.DataClient.ExecuteScalar(strSQLCommand)

                    If IsDBNull(objTemp) Then objTemp = 0
                    drNewRow("TrainingPeopleCommunityBuilding") = CInt(objTemp)
                    'Units
                    dTotalHours = 0
                    If objTemp > 0 Then
                        strSQLCommand = "SELECT Hours, Attendees FROM [Work Log] INNER JOIN Projects ON [Work Log].ProjectID = Projects.ProjectID WHERE ((([Work Log].[ATOutreachID])=2) AND (([Work Log].[Date])>=" & Me.m_oApp.DataClient.FormatDate(m_dThisStartDate, False) & " And ([Work Log].[Date])<" & Me.m_oApp.DataClient.FormatDate(m_dThisStopDate, False) & ") AND ((Projects.ProjectCodeID)=12));"
                        rsTemp = Me.m_oApp.DataClient.ExecuteReader(strSQLCommand)
                        While rsTemp.Read
                            lTemp = 1
                            dHours = 0
                            If Not (IsDBNull(rsTemp.Item("Attendees"))) Then lTemp = CInt(rsTemp.Item("Attendees"))
                            If Not (IsDBNull(rsTemp.Item("Hours"))) Then dHours = CDec(rsTemp.Item("Hours"))
                            dTotalHours += (lTemp * dHours)
                        End While
                        rsTemp.Close()
                        rsTemp.Dispose()
                    End If
                    drNewRow("TrainingUnitsCommunityBuilding") = dTotalHours

                    lTemp = 1
                    'People     
                    strSQLCommand = "SELECT Sum(Attendees) FROM [Work Log] INNER JOIN Projects ON [Work Log].ProjectID = Projects.ProjectID WHERE ((([Work Log].[ATOutreachID])=2) AND (([Work Log].[Date])>=" & Me.m_oApp.DataClient.FormatDate(m_dThisStartDate, False) & " And ([Work Log].[Date])<" & Me.m_oApp.DataClient.FormatDate(m_dThisStopDate, False) & ") AND ((Projects.ProjectCodeID)=6));"
                    objTemp = Me.m_oApp.DataClient.ExecuteScalar(strSQLCommand)
                    If IsDBNull(objTemp) Then objTemp = 0

                    drNewRow("TrainingHousingPeople") = CInt(objTemp)
                    'Units
                    dTotalHours = 0
                    If objTemp > 0 Then
                        strSQLCommand = "SELECT Hours, Attendees FROM [Work Log] INNER JOIN Projects ON [Work Log].ProjectID = Projects.ProjectID WHERE ((([Work Log].[ATOutreachID])=2) AND (([Work Log].[Date])>=" & Me.m_oApp.DataClient.FormatDate(m_dThisStartDate, False) & " And ([Work Log].[Date])<" & Me.m_oApp.DataClient.FormatDate(m_dThisStopDate, False) & ") AND ((Projects.ProjectCodeID)=6));"
                        rsTemp = Me.m_oApp.DataClient.ExecuteReader(strSQLCommand)
                        While rsTemp.Read
                            lTemp = 1
                            dHours = 0
                            If Not (IsDBNull(rsTemp.Item("Attendees"))) Then lTemp = CInt(rsTemp.Item("Attendees"))
                            If Not (IsDBNull(rsTemp.Item("Hours"))) Then dHours = CDec(rsTemp.Item("Hours"))
                            dTotalHours += (lTemp * dHours)
                        End While
                        rsTemp.Close()
                        rsTemp.Dispose()
                    End If
                    drNewRow("TrainingHousingUnits") = dTotalHours

                    lTemp = 1
                    'People     
                    strSQLCommand = "SELECT Sum(Attendees) FROM [Work Log] INNER JOIN Projects ON [Work Log].ProjectID = Projects.ProjectID WHERE ((([Work Log].[ATOutreachID])=2) AND (([Work Log].[Date])>=" & Me.m_oApp.DataClient.FormatDate(m_dThisStartDate, False) & " And ([Work Log].[Date])<" & Me.m_oApp.DataClient.FormatDate(m_dThisStopDate, False) & ") AND ((Projects.ProjectCodeID)=2));"
                    objTemp = Me.m_oApp.DataClient.ExecuteScalar(strSQLCommand)
                    If IsDBNull(objTemp) Then objTemp = 0
                    drNewRow("RecordkeepingHealthcarePeople") = CInt(objTemp)
                    'Units
                    dTotalHours = 0
                    If objTemp > 0 Then
                        strSQLCommand = "SELECT Hours, Attendees FROM [Work Log] INNER JOIN Projects ON [Work Log].ProjectID = Projects.ProjectID WHERE ((([Work Log].[ATOutreachID])=2) AND (([Work Log].[Date])>=" & Me.m_oApp.DataClient.FormatDate(m_dThisStartDate, False) & " And ([Work Log].[Date])<" & Me.m_oApp.DataClient.FormatDate(m_dThisStopDate, False) & ") AND ((Projects.ProjectCodeID)=2));"
                        rsTemp = Me.m_oApp.DataClient.ExecuteReader(strSQLCommand)
                        While rsTemp.Read
                            lTemp = 1
                            dHours = 0
                            If Not (IsDBNull(rsTemp.Item("Attendees"))) Then lTemp = CInt(rsTemp.Item("Attendees"))
                            If Not (IsDBNull(rsTemp.Item("Hours"))) Then dHours = CDec(rsTemp.Item("Hours"))
                            dTotalHours += (lTemp * dHours)
                        End While
                        rsTemp.Close()
                        rsTemp.Dispose()
                    End If
                    drNewRow("RecordkeepingHealthcareUnits") = dTotalHours

                    lTemp = 1
                    'People     
                    strSQLCommand = "SELECT Sum(Attendees) FROM [Work Log] INNER JOIN Projects ON [Work Log].ProjectID = Projects.ProjectID WHERE ((([Work Log].[ATOutreachID])=2) AND (([Work Log].[Date])>=" & Me.m_oApp.DataClient.FormatDate(m_dThisStartDate, False) & " And ([Work Log].[Date])<" & Me.m_oApp.DataClient.FormatDate(m_dThisStopDate, False) & ") AND ((Projects.ProjectCodeID)=14));"
                    objTemp = Me.m_oApp.DataClient.ExecuteScalar(strSQLCommand)
                    If IsDBNull(objTemp) Then objTemp = 0
                    drNewRow("RecordkeepingEducationPeople") = CInt(objTemp)
                    'Units
                    dTotalHours = 0
                    If objTemp > 0 Then
                        strSQLCommand = "SELECT Hours, Attendees FROM [Work Log] INNER JOIN Projects ON [Work Log].ProjectID = Projects.ProjectID WHERE ((([Work Log].[ATOutreachID])=2) AND (([Work Log].[Date])>=" & Me.m_oApp.DataClient.FormatDate(m_dThisStartDate, False) & " And ([Work Log].[Date])<" & Me.m_oApp.DataClient.FormatDate(m_dThisStopDate, False) & ") AND ((Projects.ProjectCodeID)=14));"
                        rsTemp = Me.m_oApp.DataClient.ExecuteReader(strSQLCommand)
                        While rsTemp.Read
                            lTemp = 1
                            dHours = 0
                            If Not (IsDBNull(rsTemp.Item("Attendees"))) Then lTemp = CInt(rsTemp.Item("Attendees"))
                            If Not (IsDBNull(rsTemp.Item("Hours"))) Then dHours = CDec(rsTemp.Item("Hours"))
                            dTotalHours += (lTemp * dHours)
                        End While
                        rsTemp.Close()
                        rsTemp.Dispose()
                    End If
                    drNewRow("RecordkeepingEducationUnits") = dTotalHours

                    lTemp = 1
                    'People     
                    strSQLCommand = "SELECT Sum(Attendees) FROM [Work Log] INNER JOIN Projects ON [Work Log].ProjectID = Projects.ProjectID WHERE ((([Work Log].[ATOutreachID])=2) AND (([Work Log].[Date])>=" & Me.m_oApp.DataClient.FormatDate(m_dThisStartDate, False) & " And ([Work Log].[Date])<" & Me.m_oApp.DataClient.FormatDate(m_dThisStopDate, False) & ") AND ((Projects.ProjectCodeID)=15));"
                    objTemp = Me.m_oApp.DataClient.ExecuteScalar(strSQLCommand)
                    If IsDBNull(objTemp) Then objTemp = 0
                    drNewRow("LetterwritingPeople") = CInt(objTemp)
                    'Units
                    dTotalHours = 0
                    If objTemp > 0 Then
                        strSQLCommand = "SELECT Hours, Attendees FROM [Work Log] INNER JOIN Projects ON [Work Log].ProjectID = Projects.ProjectID WHERE ((([Work Log].[ATOutreachID])=2) AND (([Work Log].[Date])>=" & Me.m_oApp.DataClient.FormatDate(m_dThisStartDate, False) & " And ([Work Log].[Date])<" & Me.m_oApp.DataClient.FormatDate(m_dThisStopDate, False) & ") AND ((Projects.ProjectCodeID)=15));"
                        rsTemp = Me.m_oApp.DataClient.ExecuteReader(strSQLCommand)
                        While rsTemp.Read
                            lTemp = 1
                            dHours = 0
                            If Not (IsDBNull(rsTemp.Item("Attendees"))) Then lTemp = CInt(rsTemp.Item("Attendees"))
                            If Not (IsDBNull(rsTemp.Item("Hours"))) Then dHours = CDec(rsTemp.Item("Hours"))
                            dTotalHours += (lTemp * dHours)
                        End While
                        rsTemp.Close()
                        rsTemp.Dispose()
                    End If
                    drNewRow("LetterwritingUnits") = dTotalHours

                    lTemp = 1
                    'People     
                    strSQLCommand = "SELECT Sum(Attendees) FROM [Work Log] INNER JOIN Projects ON [Work Log].ProjectID = Projects.ProjectID WHERE ((([Work Log].[ATOutreachID])=2) AND (([Work Log].[Date])>=" & Me.m_oApp.DataClient.FormatDate(m_dThisStartDate, False) & " And ([Work Log].[Date])<" & Me.m_oApp.DataClient.FormatDate(m_dThisStopDate, False) & ") AND ((Projects.ProjectCodeID)=30));"
                    objTemp = Me.m_oApp.DataClient.ExecuteScalar(strSQLCommand)
                    If IsDBNull(objTemp) Then objTemp = 0
                    drNewRow("FathersForumPeople") = CInt(objTemp)

                    dTotalHours = 0
                    If objTemp > 0 Then
                        strSQLCommand = "SELECT Hours, Attendees FROM [Work Log] INNER JOIN Projects ON [Work Log].ProjectID = Projects.ProjectID WHERE ((([Work Log].[ATOutreachID])=2) AND (([Work Log].[Date])>=" & Me.m_oApp.DataClient.FormatDate(m_dThisStartDate, False) & " And ([Work Log].[Date])<" & Me.m_oApp.DataClient.FormatDate(m_dThisStopDate, False) & ") AND ((Projects.ProjectCodeID)=30));"
                        rsTemp = Me.m_oApp.DataClient.ExecuteReader(strSQLCommand)
                        While rsTemp.Read
                            lTemp = 1
                            dHours = 0
                            If Not (IsDBNull(rsTemp.Item("Attendees"))) Then lTemp = CInt(rsTemp.Item("Attendees"))
                            If Not (IsDBNull(rsTemp.Item("Hours"))) Then dHours = CDec(rsTemp.Item("Hours"))
                            dTotalHours += (lTemp * dHours)
                        End While
                        rsTemp.Close()
                        rsTemp.Dispose()
                    End If
                    drNewRow("FathersForumUnits") = dTotalHours

                    lTemp = 1
                    'People     
                    strSQLCommand = "SELECT Sum(Attendees) FROM [Work Log] INNER JOIN Projects ON [Work Log].ProjectID = Projects.ProjectID WHERE ((([Work Log].[ATOutreachID])=2) AND (([Work Log].[Date])>=" & Me.m_oApp.DataClient.FormatDate(m_dThisStartDate, False) & " And ([Work Log].[Date])<" & Me.m_oApp.DataClient.FormatDate(m_dThisStopDate, False) & ") AND ((Projects.ProjectCodeID)=31));"
                    objTemp = Me.m_oApp.DataClient.ExecuteScalar(strSQLCommand)
                    If IsDBNull(objTemp) Then objTemp = 0
                    drNewRow("TransitionForumPeople") = CInt(objTemp)

                    dTotalHours = 0
                    If objTemp > 0 Then
                        strSQLCommand = "SELECT Hours, Attendees FROM [Work Log] INNER JOIN Projects ON [Work Log].ProjectID = Projects.ProjectID WHERE ((([Work Log].[ATOutreachID])=2) AND (([Work Log].[Date])>=" & Me.m_oApp.DataClient.FormatDate(m_dThisStartDate, False) & " And ([Work Log].[Date])<" & Me.m_oApp.DataClient.FormatDate(m_dThisStopDate, False) & ") AND ((Projects.ProjectCodeID)=31));"
                        rsTemp = Me.m_oApp.DataClient.ExecuteReader(strSQLCommand)
                        While rsTemp.Read
                            lTemp = 1
                            dHours = 0
                            If Not (IsDBNull(rsTemp.Item("Attendees"))) Then lTemp = CInt(rsTemp.Item("Attendees"))
                            If Not (IsDBNull(rsTemp.Item("Hours"))) Then dHours = CDec(rsTemp.Item("Hours"))
                            dTotalHours += (lTemp * dHours)
                        End While
                        rsTemp.Close()
                        rsTemp.Dispose()
                    End If
                    drNewRow("TransitionForumUnits") = dTotalHours

                    lTemp = 1
                    'People     
                    strSQLCommand = "SELECT Sum(Attendees) FROM [Work Log] INNER JOIN Projects ON [Work Log].ProjectID = Projects.ProjectID WHERE ((([Work Log].[ATOutreachID])=2) AND (([Work Log].[Date])>=" & Me.m_oApp.DataClient.FormatDate(m_dThisStartDate, False) & " And ([Work Log].[Date])<" & Me.m_oApp.DataClient.FormatDate(m_dThisStopDate, False) & ") AND ((Projects.ProjectCodeID)=32));"
                    objTemp = Me.m_oApp.DataClient.ExecuteScalar(strSQLCommand)
                    If IsDBNull(objTemp) Then objTemp = 0
                    drNewRow("AHCAForumPeople") = CInt(objTemp)


                    dTotalHours = 0
                    If objTemp > 0 Then
                        strSQLCommand = "SELECT Hours, Attendees FROM [Work Log] INNER JOIN Projects ON [Work Log].ProjectID = Projects.ProjectID WHERE ((([Work Log].[ATOutreachID])=2) AND (([Work Log].[Date])>=" & Me.m_oApp.DataClient.FormatDate(m_dThisStartDate, False) & " And ([Work Log].[Date])<" & Me.m_oApp.DataClient.FormatDate(m_dThisStopDate, False) & ") AND ((Projects.ProjectCodeID)=32));"
                        rsTemp = Me.m_oApp.DataClient.ExecuteReader(strSQLCommand)
                        While rsTemp.Read
                            lTemp = 1
                            dHours = 0
                            If Not (IsDBNull(rsTemp.Item("Attendees"))) Then lTemp = CInt(rsTemp.Item("Attendees"))
                            If Not (IsDBNull(rsTemp.Item("Hours"))) Then dHours = CDec(rsTemp.Item("Hours"))
                            dTotalHours += (lTemp * dHours)
                        End While
                        rsTemp.Close()
                        rsTemp.Dispose()
                    End If
                    drNewRow("AHCAForumUnits") = dTotalHours

                    lTemp = 1
                    'People     
                    strSQLCommand = "SELECT Sum(Attendees) FROM [Work Log] INNER JOIN Projects ON [Work Log].ProjectID = Projects.ProjectID WHERE ((([Work Log].[ATOutreachID])=2) AND (([Work Log].[Date])>=" & Me.m_oApp.DataClient.FormatDate(m_dThisStartDate, False) & " And ([Work Log].[Date])<" & Me.m_oApp.DataClient.FormatDate(m_dThisStopDate, False) & ") AND ((Projects.ProjectCodeID)=33));"
                    objTemp = Me.m_oApp.DataClient.ExecuteScalar(strSQLCommand)
                    If IsDBNull(objTemp) Then objTemp = 0
                    drNewRow("AutismForumPeople") = CInt(objTemp)

                    dTotalHours = 0
                    If objTemp > 0 Then
                        strSQLCommand = "SELECT Hours, Attendees FROM [Work Log] INNER JOIN Projects ON [Work Log].ProjectID = Projects.ProjectID WHERE ((([Work Log].[ATOutreachID])=2) AND (([Work Log].[Date])>=" & Me.m_oApp.DataClient.FormatDate(m_dThisStartDate, False) & " And ([Work Log].[Date])<" & Me.m_oApp.DataClient.FormatDate(m_dThisStopDate, False) & ") AND ((Projects.ProjectCodeID)=33));"
                        rsTemp = Me.m_oApp.DataClient.ExecuteReader(strSQLCommand)
                        While rsTemp.Read
                            lTemp = 1
                            dHours = 0
                            If Not (IsDBNull(rsTemp.Item("Attendees"))) Then lTemp = CInt(rsTemp.Item("Attendees"))
                            If Not (IsDBNull(rsTemp.Item("Hours"))) Then dHours = CDec(rsTemp.Item("Hours"))
                            dTotalHours += (lTemp * dHours)
                        End While
                        rsTemp.Close()
                        rsTemp.Dispose()
                    End If
                    drNewRow("AutismForumUnits") = dTotalHours

                    lTemp = 1
                    'People     
                    strSQLCommand = "SELECT Sum(Attendees) FROM [Work Log] INNER JOIN Projects ON [Work Log].ProjectID = Projects.ProjectID WHERE ((([Work Log].[ATOutreachID])=2) AND (([Work Log].[Date])>=" & Me.m_oApp.DataClient.FormatDate(m_dThisStartDate, False) & " And ([Work Log].[Date])<" & Me.m_oApp.DataClient.FormatDate(m_dThisStopDate, False) & ") AND ((Projects.ProjectCodeID) in (13,34,35,36,37)));"
                    objTemp = Me.m_oApp.DataClient.ExecuteScalar(strSQLCommand)
                    If IsDBNull(objTemp) Then objTemp = 0
                    drNewRow("OtherFamilyForumPeople") = CInt(objTemp)

                    dTotalHours = 0
                    If objTemp > 0 Then
                        strSQLCommand = "SELECT Hours, Attendees FROM [Work Log] INNER JOIN Projects ON [Work Log].ProjectID = Projects.ProjectID WHERE ((([Work Log].[ATOutreachID])=2) AND (([Work Log].[Date])>=" & Me.m_oApp.DataClient.FormatDate(m_dThisStartDate, False) & " And ([Work Log].[Date])<" & Me.m_oApp.DataClient.FormatDate(m_dThisStopDate, False) & ") AND ((Projects.ProjectCodeID) in (13,34,35,36,37)));"
                        rsTemp = Me.m_oApp.DataClient.ExecuteReader(strSQLCommand)
                        While rsTemp.Read
                            lTemp = 1
                            dHours = 0
                            If Not (IsDBNull(rsTemp.Item("Attendees"))) Then lTemp = CInt(rsTemp.Item("Attendees"))
                            If Not (IsDBNull(rsTemp.Item("Hours"))) Then dHours = CDec(rsTemp.Item("Hours"))
                            dTotalHours += (lTemp * dHours)
                        End While
                        rsTemp.Close()
                        rsTemp.Dispose()
                    End If
                    drNewRow("OtherFamilyForumUnits") = dTotalHours

                Else

                    ' These referral and group figures have no GrantID filter. Running them only
                    ' on pass 1 makes each one execute once per report.
                    If iGrant = 1 Then
                        ' In SQL, OutcomeScore <> -1 is not true for a null OutcomeScore, so
                        ' referrals without a score are left out here. The peer-to-peer count
                        ' below adds "or OutcomeScore is Null" to keep them. Count(personID)
                        ' counts referral rows, not distinct people, so one person with two
                        ' referrals ending in the range counts twice.
                        strSQLCommand = "Select Count(personID) from [People-Services-Referrals Junction] Where  EndDate >=" & Me.m_oApp.DataClient.FormatDate(m_dThisStartDate, False) & " And EndDate < " & Me.m_oApp.DataClient.FormatDate(m_dThisStopDate, False) & " And ServiceID in (1) And OutcomeScore <> -1"
                        objTemp = Me.m_oApp.DataClient.ExecuteScalar(strSQLCommand)
                        If IsDBNull(objTemp) Then objTemp = 0
                        'People               
                        If IsNumeric(objTemp) Then drNewRow("OtherPeople") = CInt(objTemp)

                        'Other FACILITATING 1 SUP Groups - Hours (Session)  
                        strSQLCommand = "SELECT Sum(Hours) as H FROM [Consumer History]  WHERE Hours > 0 And (serviceid = " & 1 & ") AND Date>=" & Me.m_oApp.DataClient.FormatDate(m_dThisStartDate, False) & " AND Date<" & Me.m_oApp.DataClient.FormatDate(m_dThisStopDate, False)
                        objTemp = Me.m_oApp.DataClient.ExecuteScalar(strSQLCommand)
                        If IsDBNull(objTemp) Then objTemp = 0
                        If IsNumeric(objTemp) Then drNewRow("OtherUnits") = CDec(objTemp)

                        'Other FACILITATING 1 SUP Groups - # of Clients
                        strSQLCommand = "Select count(PersonID)  from [Consumer History] inner join services on [Consumer History].ServiceID = Services.ServiceID where [Consumer History].ServiceID = 1 And Date >= " & Me.m_oApp.DataClient.FormatDate(m_dThisStartDate, False) & " And Date < " & Me.m_oApp.DataClient.FormatDate(m_dThisStopDate, False) & " group by [Consumer History].ServiceID, Service"
                        objTemp = Me.m_oApp.DataClient.ExecuteScalar(strSQLCommand)
                        If IsNothing(objTemp) OrElse IsDBNull(objTemp) Then objTemp = 0
                        ' The object goes into the row unconverted, and the DataRow turns it into
                        ' the column's Int32.
                        drNewRow("OtherContacts") = objTemp


                        'Peer-to-Peer Groups/Retreat/In-services
                        strSQLCommand = "Select Count(personID) from [People-Services-Referrals Junction] Where EndDate >=" & Me.m_oApp.DataClient.FormatDate(m_dThisStartDate, False) & " And EndDate < " & Me.m_oApp.DataClient.FormatDate(m_dThisStopDate, False) & " And ServiceID in (18,20) And (OutcomeScore <> -1 or OutcomeScore is Null)"
                        objTemp = Me.m_oApp.DataClient.ExecuteScalar(strSQLCommand)
                        If IsDBNull(objTemp) Then objTemp = 0
                        'People               
                        If IsNumeric(objTemp) Then drNewRow("TrainingPeopleP2P") = CInt(objTemp)

                        'FACILITATING 18,20 SUP Groups - Hours (Session)  
                        strSQLCommand = "SELECT Sum(Hours) as H FROM [Consumer History] WHERE Hours > 0 And ServiceID in (18,20) AND [Consumer History].Date>=" & Me.m_oApp.DataClient.FormatDate(m_dThisStartDate, False) & " AND [Consumer History].Date<" & Me.m_oApp.DataClient.FormatDate(m_dThisStopDate, False)
                        objTemp = Me.m_oApp.DataClient.ExecuteScalar(strSQLCommand)
                        If IsDBNull(objTemp) Then objTemp = 0
                        If IsNumeric(objTemp) Then drNewRow("TrainingUnitsP2P") = CDec(objTemp)

                        'FACILITATING 18,20 SUP Groups - # of Clients
                        strSQLCommand = "Select count(PersonID)  from [Consumer History] inner join services on [Consumer History].ServiceID = Services.ServiceID where [Consumer History].ServiceID in (18,20) And Date >= " & Me.m_oApp.DataClient.FormatDate(m_dThisStartDate, False) & " And Date < " & Me.m_oApp.DataClient.FormatDate(m_dThisStopDate, False)
                        objTemp = Me.m_oApp.DataClient.ExecuteScalar(strSQLCommand)
                        If IsNothing(objTemp) OrElse IsDBNull(objTemp) Then objTemp = 0
                        drNewRow("TrainingContactsP2P") = objTemp

                    End If


                    'Client People
                    'Counseling
                    If iGrant = 1 Then
                        'People               
                        strSQLCommand = "SELECT COUNT(PersonID) FROM (SELECT Distinct PersonID FROM [Consumer History] WHERE Hours > 0 And ServiceID in (2,6,19,21) AND GrantID = " & iGrant & " AND Date>=" & Me.m_oApp.DataClient.FormatDate(m_dThisStartDate, False) & " AND Date<" & Me.m_oApp.DataClient.FormatDate(m_dThisStopDate, False) & ")"
                    Else
                        strSQLCommand = "SELECT COUNT(PersonID) FROM (SELECT Distinct PersonID FROM [Consumer History] WHERE Hours > 0 And ServiceID =" & 2 & " AND GrantID = " & iGrant & " AND Date>=" & Me.m_oApp.DataClient.FormatDate(m_dThisStartDate, False) & " AND Date <" & Me.m_oApp.DataClient.FormatDate(m_dThisStopDate, False) & ")"
                    End If
                    ' On pass 4 this query runs with GrantID = 4, but the Select Case has no
                    ' branch for it, so the count is discarded.
                    objTemp = Me.m_oApp.DataClient.ExecuteScalar(strSQLCommand)
                    If IsDBNull(objTemp) Then objTemp = 0
                    If IsNumeric(objTemp) Then
                        ' Each grant writes only its own column, so later passes never overwrite
                        ' an earlier grant's figure.
                        Select Case iGrant
                            Case 1 : drNewRow("IRPeopleP2P") = CInt(objTemp)
                            Case 2 : drNewRow("IRPeopleMSC") = CInt(objTemp)
                            Case 3 : drNewRow("IRPeopleNYSCares") = CInt(objTemp)
                        End Select
                    End If

                    'Client Hours
                    If iGrant = 1 Then
                        strSQLCommand = "SELECT Sum(Hours) as H FROM [Consumer History]  WHERE Hours > 0 And ServiceID in (2,6,19,21) AND GrantID = " & iGrant & " AND Date>=" & Me.m_oApp.DataClient.FormatDate(m_dThisStartDate, False) & " AND Date <" & Me.m_oApp.DataClient.FormatDate(m_dThisStopDate, False)
                    Else
                        strSQLCommand = "SELECT Sum(Hours) as H FROM [Consumer History]  WHERE Hours > 0 And ServiceID =" & 2 & " AND GrantID = " & iGrant & " AND Date>=" & Me.m_oApp.DataClient.FormatDate(m_dThisStartDate, False) & " AND Date <" & Me.m_oApp.DataClient.FormatDate(m_dThisStopDate, False)
                    End If

                    ' Sum over no matching rows gives DBNull, which becomes 0 units for that
                    ' grant.
                    objTemp = Me.m_oApp.DataClient.ExecuteScalar(strSQLCommand)
                    If IsDBNull(objTemp) Then objTemp = 0
                    If IsNumeric(objTemp) Then
                        Select Case iGrant

                            Case 1 : drNewRow("IRUnitsP2P") = CDec(objTemp)
                            Case 2 : drNewRow("IRUnitsMSC") = CDec(objTemp)
                            Case 3 : drNewRow("IRUnitsNYSCares") = CDec(objTemp)

                        End Select
                    End If


                    'Client Contacts
                    If iGrant = 1 Then
                        ' Contacts count history rows with Hours above 0, so repeated sessions
                        ' count once each, unlike the Distinct people count above.
                        strSQLCommand = "SELECT Count(PersonID) as H FROM [Consumer History]  WHERE Hours > 0 And ServiceID in (2,6,19,21) AND GrantID = " & iGrant & " AND Date>=" & Me.m_oApp.DataClient.FormatDate(m_dThisStartDate, False) & " AND Date <" & Me.m_oApp.DataClient.FormatDate(m_dThisStopDate, False)
                    Else
                        strSQLCommand = "SELECT Count(PersonID) as H FROM [Consumer History]  WHERE Hours > 0 And ServiceID =" & 2 & " AND GrantID = " & iGrant & " AND Date>=" & Me.m_oApp.DataClient.FormatDate(m_dThisStartDate, False) & " AND Date <" & Me.m_oApp.DataClient.FormatDate(m_dThisStopDate, False)
                    End If
                    objTemp = Me.m_oApp.DataClient.ExecuteScalar(strSQLCommand)
                    If IsDBNull(objTemp) Then objTemp = 0
                    If IsNumeric(objTemp) Then
                        Select Case iGrant
                            ' The Count result goes through CDec and is then stored in an Int32
                            ' column, so the DataRow converts it back to a whole number.
                            Case 1 : drNewRow("IRContactsP2P") = CDec(objTemp)
                            Case 2 : drNewRow("IRContactsMSC") = CDec(objTemp)
                            Case 3 : drNewRow("IRContactsNYSCares") = CDec(objTemp)

                        End Select
                    End If

                    'Training People
                    'Adding the people
                    objTemp = Me.m_oApp.DataClient.ExecuteScalar("Select Sum(Attendees) from [Work Log] Where ATOutreachID = 2 and Date >= " & Me.m_oApp.DataClient.FormatDate(m_dThisStartDate, False) & " And Date < " & Me.m_oApp.DataClient.FormatDate(m_dThisStopDate, False))
                    If IsDBNull(objTemp) Then objTemp = 0
                    lTemp = 1

                    If IsNumeric(objTemp) Then
                        ' Only grants 2 and 3 have work-log training figures. Grants 1 and 4
                        ' leave every training column for their grant at its default.
                        Select Case iGrant
                            ' Grant 2's work-log training figures come from project codes 7, 11
                            ' and 9, each with its own people and units query.
                            Case 2
                                lTemp = 1
                                'People     
                                strSQLCommand = "SELECT Sum(Attendees) FROM [Work Log] INNER JOIN Projects ON [Work Log].ProjectID = Projects.ProjectID WHERE ((([Work Log].[ATOutreachID])=2) AND (([Work Log].[Date])>=" & Me.m_oApp.DataClient.FormatDate(m_dThisStartDate, False) & " And ([Work Log].[Date])<" & Me.m_oApp.DataClient.FormatDate(m_dThisStopDate, False) & ") AND (Projects.ProjectCodeID in (7)));"
                                objTemp = Me.m_oApp.DataClient.ExecuteScalar(strSQLCommand)
                                If IsDBNull(objTemp) Then objTemp = 0
                                drNewRow("TrainingPeopleMSC") = CInt(objTemp)

                                'Units
                                dTotalHours = 0
                                ' The same rule as pass 0 applies here: units are read only when
                                ' the attendee Sum for code 7 is above 0.
                                If objTemp > 0 Then

                                    strSQLCommand = "SELECT Hours,Attendees FROM [Work Log] INNER JOIN Projects ON [Work Log].ProjectID = Projects.ProjectID WHERE ((([Work Log].[ATOutreachID])=2) AND (([Work Log].[Date])>=" & Me.m_oApp.DataClient.FormatDate(m_dThisStartDate, False) & " And ([Work Log].[Date])<" & Me.m_oApp.DataClient.FormatDate(m_dThisStopDate, False) & ") AND (Projects.ProjectCodeID in (7)));"
                                    rsTemp = Me.m_oApp.DataClient.ExecuteReader(strSQLCommand)

                                    While rsTemp.Read
                                        lTemp = 1
                                        dHours = 0
                                        If Not (IsDBNull(rsTemp.Item("Attendees"))) Then lTemp = CInt(rsTemp.Item("Attendees"))
                                        If Not (IsDBNull(rsTemp.Item("Hours"))) Then dHours = CDec(rsTemp.Item("Hours"))
                                        dTotalHours += (lTemp * dHours)
                                    End While
                                    rsTemp.Close()
                                    rsTemp.Dispose()
                                End If
                                drNewRow("TrainingUnitsMSC") = dTotalHours

                                lTemp = 1
                                'People     
                                strSQLCommand = "SELECT Sum(Attendees) FROM [Work Log] INNER JOIN Projects ON [Work Log].ProjectID = Projects.ProjectID WHERE ((([Work Log].[ATOutreachID])=2) AND (([Work Log].[Date])>=" & Me.m_oApp.DataClient.FormatDate(m_dThisStartDate, False) & " And ([Work Log].[Date])<" & Me.m_oApp.DataClient.FormatDate(m_dThisStopDate, False) & ") AND ((Projects.ProjectCodeID)=11));"
                                objTemp = Me.m_oApp.DataClient.ExecuteScalar(strSQLCommand)
                                If IsDBNull(objTemp) Then objTemp = 0
                                drNewRow("TrainingPeopleMSCPartnership") = CInt(objTemp)
                                'Units
                                dTotalHours = 0
                                If objTemp > 0 Then
                                    strSQLCommand = "SELECT Hours,Attendees FROM [Work Log] INNER JOIN Projects ON [Work Log].ProjectID = Projects.ProjectID WHERE ((([Work Log].[ATOutreachID])=2) AND (([Work Log].[Date])>=" & Me.m_oApp.DataClient.FormatDate(m_dThisStartDate, False) & " And ([Work Log].[Date])<" & Me.m_oApp.DataClient.FormatDate(m_dThisStopDate, False) & ") AND ((Projects.ProjectCodeID)=11));"
                                    rsTemp = Me.m_oApp.DataClient.ExecuteReader(strSQLCommand)

                                    While rsTemp.Read
                                        lTemp = 1
                                        dHours = 0
                                        If Not (IsDBNull(rsTemp.Item("Attendees"))) Then lTemp = CInt(rsTemp.Item("Attendees"))
                                        If Not (IsDBNull(rsTemp.Item("Hours"))) Then dHours = CDec(rsTemp.Item("Hours"))
                                        dTotalHours += (lTemp * dHours)
                                    End While
                                    rsTemp.Close()
                                    rsTemp.Dispose()
                                End If
                                drNewRow("TrainingUnitsMSCPartnership") = dTotalHours

                                lTemp = 1
                                'People     
                                strSQLCommand = "SELECT Sum(Attendees) FROM [Work Log] INNER JOIN Projects ON [Work Log].ProjectID = Projects.ProjectID WHERE ((([Work Log].[ATOutreachID])=2)  AND (([Work Log].[Date])>=" & Me.m_oApp.DataClient.FormatDate(m_dThisStartDate, False) & " And ([Work Log].[Date])<" & Me.m_oApp.DataClient.FormatDate(m_dThisStopDate, False) & ") AND ((Projects.ProjectCodeID)=9));"
                                objTemp = Me.m_oApp.DataClient.ExecuteScalar(strSQLCommand)
                                If IsDBNull(objTemp) Then objTemp = 0
                                drNewRow("NavigatingPeople") = CInt(objTemp)
                                'Units
                                dTotalHours = 0

                                If objTemp > 0 Then
                                    strSQLCommand = "SELECT Hours,Attendees FROM [Work Log] INNER JOIN Projects ON [Work Log].ProjectID = Projects.ProjectID WHERE ((([Work Log].[ATOutreachID])=2) AND (([Work Log].[Date])>=" & Me.m_oApp.DataClient.FormatDate(m_dThisStartDate, False) & " And ([Work Log].[Date])<" & Me.m_oApp.DataClient.FormatDate(m_dThisStopDate, False) & ") AND ((Projects.ProjectCodeID)=9));"
                                    rsTemp = Me.m_oApp.DataClient.ExecuteReader(strSQLCommand)
                                    While rsTemp.Read
                                        lTemp = 1
                                        dHours = 0
                                        If Not (IsDBNull(rsTemp.Item("Attendees"))) Then lTemp = CInt(rsTemp.Item("Attendees"))
                                        If Not (IsDBNull(rsTemp.Item("Hours"))) Then dHours = CDec(rsTemp.Item("Hours"))
                                        dTotalHours += (lTemp * dHours)
                                    End While
                                    rsTemp.Close()
                                    rsTemp.Dispose()
                                End If

                                drNewRow("NavigatingUnits") = dTotalHours

                            ' Grant 3 uses project code 6, the same code that pass 0 used for
                            ' TrainingHousing. TrainingPeopleNYSCares and
                            ' TrainingUnitsNYSCares therefore hold the same figures as the
                            ' housing columns for the same range.
                            Case 3
                                lTemp = 1
                                'People     
                                strSQLCommand = "SELECT Sum(Attendees) FROM [Work Log] INNER JOIN Projects ON [Work Log].ProjectID = Projects.ProjectID WHERE ((([Work Log].[ATOutreachID])=2) AND (([Work Log].[Date])>=" & Me.m_oApp.DataClient.FormatDate(m_dThisStartDate, False) & " And ([Work Log].[Date])<" & Me.m_oApp.DataClient.FormatDate(m_dThisStopDate, False) & ") AND ((Projects.ProjectCodeID)=6));"
                                objTemp = Me.m_oApp.DataClient.ExecuteScalar(strSQLCommand)
                                If IsDBNull(objTemp) Then objTemp = 0
                                drNewRow("TrainingPeopleNYSCares") = CInt(objTemp)
                                'Units
                                dTotalHours = 0

                                If objTemp > 0 Then
                                    ' The filter matches the housing units query in pass 0
                                    ' exactly, so for any range the two units totals come out
                                    ' equal.
                                    strSQLCommand = "SELECT Hours, Attendees FROM [Work Log] INNER JOIN Projects ON [Work Log].ProjectID = Projects.ProjectID WHERE ((([Work Log].[ATOutreachID])=2) AND (([Work Log].[Date])>=" & Me.m_oApp.DataClient.FormatDate(m_dThisStartDate, False) & " And ([Work Log].[Date])<" & Me.m_oApp.DataClient.FormatDate(m_dThisStopDate, False) & ") AND ((Projects.ProjectCodeID)=6));"
                                    rsTemp = Me.m_oApp.DataClient.ExecuteReader(strSQLCommand)
                                    While rsTemp.Read
                                        lTemp = 1
                                        dHours = 0
                                        If Not (IsDBNull(rsTemp.Item("Attendees"))) Then lTemp = CInt(rsTemp.Item("Attendees"))
                                        If Not (IsDBNull(rsTemp.Item("Hours"))) Then dHours = CDec(rsTemp.Item("Hours"))
                                        dTotalHours += (lTemp * dHours)
                                    End While
                                    rsTemp.Close()
                                    rsTemp.Dispose()
                                End If
                                drNewRow("TrainingUnitsNYSCares") = dTotalHours
                        End Select
                    End If
                End If

                ' The progress bar moves once per pass, including pass 4, and reaches the 5 set
                ' before the loop.
                Me.RaiseEventStatusBarIncreaseProgress()
            Next

            ' Each reader was already closed and disposed inside its own block, so this only drops
            ' the variable's last reference.
            rsTemp = Nothing


            ' The row is added once, after all passes, so the table holds a single row per
            ' run. If any query throws, the row is never added and the exception leaves
            ' DoReport before ExcelDump runs. Columns that no query sets keep the DefaultValue
            ' from BuildDataSet.
            m_dsData.Tables("SpreadsheetData").Rows.Add(drNewRow)
            ' The result is returned by assigning to the function name. True is reached only after
            ' the row has been added.
            CalculateServices = True
        Catch ex As Exception
            ' The row stays detached on this path, so the table remains empty for ExcelDump if a
            ' caller goes on to it after catching the error.
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' The order matters. ClearBadData runs before the counts so they see the cleaned table.
    ''' ExcelDump reads the row that CalculateServices adds, so it must come after it. An
    ''' exception in any step stops the steps after it.
    ''' </summary>
    Protected Overrides Sub DoReport()

        ' Status messages are raised before each step, so a listener can tell which step was
        ' running when an exception stopped the report.
        Me.RaiseEventReportStatusMessage("P2P Spreadsheet Report Started")

        ' The deletion runs on every report run, before any figure is read.
        ClearBadData()

        Me.RaiseEventReportStatusMessage("Step 1 of 2:  Calculating Data")
        ' The Boolean result is not read. A failed query reaches the caller as an exception
        ' instead, which also skips ExcelDump.
        Me.CalculateServices()

        Me.RaiseEventReportStatusMessage("Step 2 of 2:  Creating Report")
        ' ExcelDump opens Excel and leaves it visible, so this step needs Excel installed on the
        ' machine that runs the report.
        Me.ExcelDump()
        Me.RaiseEventReportStatusMessage("Spreadsheet Report Finished")
    End Sub

    ''' <summary>
    ''' This permanently deletes junction rows whose PersonID is null, changing stored data and
    ''' not just this report. It runs before the referral counts in CalculateServices.
    ''' </summary>
    Private Sub ClearBadData()
        ' The initial empty string is replaced on the next line before it is used.
        Dim strSQL As String = ""
        strSQL = "Delete from [People-Services-Referrals Junction] where PersonID is null"
        ' The number of rows affected is not read. The statement succeeds whether or not any
        ' null-PersonID rows exist.
        Me.m_oApp.DataClient.ExecuteNonQuery(strSQL)
    End Sub


End Class
