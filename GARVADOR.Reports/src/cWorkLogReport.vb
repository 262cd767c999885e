' Builds an Excel work log report for a date range. The constructor reads the period from the
' report arguments and stores the stop date one day later, so it can act as an exclusive upper
' bound. DoReport calls CollectData and then ExcelDump, and that order matters: CollectData fills
' the shared DataSet and renames its first table WorkLogReport, which is the name ExcelDump looks
' up. CollectData chooses one of four queries, depending on whether the Work Log table has an
' Attendees column and on the P2P flag. ExcelDump copies a workbook template, fills the Summary
' sheet with period, site and database details, and writes one sheet row per data row.
Option Explicit On
Imports System.Data
Imports System.Data.SqlClient
Imports fenvibex.DataTools
Imports GARVADOR.REports.Excel

<CLSCompliant(False)>
Public Class cWorkLogReport
    Inherits GARVADOR.Reports.cReportBase
#Region "Class Level Variables"
    ''' <summary>
    ''' Start of the reporting period as given in the StartDate argument.
    ''' </summary>
    Protected m_dThisStartDate As Date
    ''' <summary>
    ''' Stop date plus one day, set in the constructor; queries compare against it with a strict
    ''' less-than, and ExcelDump subtracts the day again when it prints the period.
    ''' </summary>
    Protected m_dThisStopDate As Date

    Protected m_dLastStartDate As Date
    Protected m_dLastStopDate As Date

    ''' <summary>
    ''' Created once in the constructor, filled by CollectData and read by ExcelDump through the
    ''' table named WorkLogReport.
    ''' </summary>
    Protected m_dsWorkLogReport As DataSet
    ''' <summary>
    ''' Chooses the query variants that take the activity type and AT values from Work Log, and
    ''' makes ExcelDump relabel sheet header columns 10 to 12.
    ''' </summary>
    Protected m_bIsP2P As Boolean = False
    Protected m_iUserID As Integer
#End Region

#Region "Properties"
    Public Overrides ReadOnly Property MailingListSupported As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Gives callers access to the DataSet after CollectData has filled it.
    ''' </summary>
    Public ReadOnly Property dsWorkLogReport As DataSet
        Get
            Return m_dsWorkLogReport
        End Get
    End Property

#End Region


#Region "Contructor"
    Public Sub New(ByVal _oApp As GARVADOR.Core.IApplication, ByRef _oReportArgs As System.Collections.Specialized.NameValueCollection, Optional ByVal _isP2P As Boolean = False)
        MyBase.New(_oApp, _oReportArgs)
        m_dThisStartDate = CDate(m_oReportArgs.Get("StartDate"))
        ' A day is added so that entries timed later on the last requested day still match the
        ' exclusive bound; for example, a stop of day 31 becomes midnight of the next day.
        m_dThisStopDate = CDate(m_oReportArgs.Get("StopDate")).AddDays(1)
        m_iUserID = _oApp.User.UserID
        ' Fill appends to this same DataSet, so it is not cleared between CollectData calls.
        m_dsWorkLogReport = New DataSet
        m_bIsP2P = _isP2P
    End Sub

#End Region
#Region "Private Support Methods"

    ''' <summary>
    ''' Reads the column schema of the Work Log table, builds one of four SELECT statements, and
    ''' fills m_dsWorkLogReport with the result. Every variant returns 22 columns in the same order,
    ''' using '' placeholders where a source is absent, so ExcelDump can write cells by position
    ''' whichever query ran.
    ''' </summary>
    Public Function CollectData() As Boolean
        Dim SQL As String = ""
        Dim dsDBinfo As New System.Data.DataSet 'Holds Table Structures of the Current Database
        Dim bHasAttendeesColumn As Boolean = False  'True If the Attendeed Column exists

        Dim dtWorkLogStructure As DataTable = Nothing

        ' The restriction array for a "Columns" schema query is ordered catalog, schema, table,
        ' column; the Nothing entries leave those unrestricted, so only the table name filters the
        ' rows.
        Dim iFilterArgs() As String = {Nothing, Nothing, "Work Log", Nothing}
        If dtWorkLogStructure Is Nothing Then dtWorkLogStructure = m_oApp.DataClient.GetSchema("Columns", iFilterArgs)
        'Compile the SQL Statement.
        For Each orow As DataRow In dtWorkLogStructure.Rows
            ' An exact match on the column name; any other spelling leaves bHasAttendeesColumn
            ' False and the placeholder variants are used.
            If orow.Item("Column_Name") = "Attendees" Then
                bHasAttendeesColumn = True
            End If
        Next
        ' Without the column, both variants below select '' AS Attendees instead, so column 3
        ' still exists and later columns keep their positions.
        If bHasAttendeesColumn Then
            ' In the P2P variant, column 10 comes from a second alias of Community Activity Codes
            ' joined on Work Log.ATOutreachID, column 12 is Work Log.AT, and Priority Area is an
            ' empty placeholder with no Priority Areas join.
            If m_bIsP2P Then
                SQL = "SELECT [Work Log].[Date], [Work Log].[Hours], [Work Log].[Attendees], " & _
                    "[Database Users].Initials AS [Staff], " & _
                    "[Work Log].[Notes], Organizations.OrgName AS Organization, " & _
                    "[Community Goal History].GoalName AS [Community Activity], " & _
                    "[Community Goal Codes].Goal AS [Goal Type], " & _
                    "[Community Issue Codes].[Issue], " & _
                    "[Community Activity Codes_1].[Activity] AS [Activity Type], " & _
                    "[AT Targeted Outreach].[Description] AS [AT Targeted Outreach], " & _
                    "[Work Log].[AT] As UnderServed," & _
                    " [Outcome Scores].[OutcomeScore]," & _
                    " WorkLogCodes.WorkLogType AS [Entry Type],'' AS PriorityArea, Projects.ProjectName AS [Project], [Project GTE].ProjectGoalTaskName AS [Task], " & _
                    "Events.EventName AS [Event], [Grant Codes].GrantName AS [Grant], CommunityServices.CommunityDesc AS [Community Service], [Work Sites].[Name] AS [Work Site], [Work Sites].[Mileage] " & _
                    "FROM ((((((((((((([Work Log] LEFT JOIN Projects ON [Work Log].ProjectID = Projects.ProjectID) LEFT JOIN [Database Users] ON [Work Log].UserID = [Database Users].UserID) LEFT JOIN Organizations ON [Work Log].OrganizationID = Organizations.OrganizationID) LEFT JOIN [Grant Codes] ON [Work Log].GrantID = [Grant Codes].GrantID) LEFT JOIN CommunityServices ON [Work Log].CommunityServiceID = CommunityServices.CommunityServiceID) LEFT JOIN Events ON [Work Log].EventID = Events.EventID) LEFT JOIN WorkLogCodes ON [Work Log].WorkLogID = WorkLogCodes.WorkLogID) LEFT JOIN (([Community Goal History] LEFT JOIN [Community Issue Codes] ON [Community Goal History].[IssueID] = [Community Issue Codes].[IssueID]) LEFT JOIN [Community Activity Codes] ON [Community Goal History].ActivityID = [Community Activity Codes].ActivityID) ON [Work Log].CommunityGoalHID = [Community Goal History].HID) LEFT JOIN [Work Sites] ON [Work Log].WorkSiteID = [Work Sites].WorkSiteID) LEFT JOIN [Community Goal Codes] ON [Community Goal History].GoalID = [Community Goal Codes].GoalID) LEFT JOIN [Outcome Scores] ON [Community Goal History].OutcomeScore = [Outcome Scores].OutcomeScoreID) LEFT JOIN [AT Targeted Outreach] ON [Community Goal History].ATOutreachID = [AT Targeted Outreach].ATOutreachID) LEFT JOIN [Project GTE] ON [Work Log].ProjectGoalTaskID = [Project GTE].ProjectGoalTaskID) LEFT JOIN [Community Activity Codes] AS [Community Activity Codes_1] ON [Work Log].ATOutreachID = [Community Activity Codes_1].ActivityID " & _
                "WHERE [Work Log].[Date] >=" & m_oApp.DataClient.FormatDate(m_dThisStartDate, False) & " And [Work Log].[Date] <" & m_oApp.DataClient.FormatDate(m_dThisStopDate, False) & " " & _
               "ORDER BY [Work Log].[Date], [Database Users].Initials"
            Else
                ' In the non-P2P variant, Activity comes from the Community Goal History join, AT
                ' comes from Community Goal History, and Priority Area is joined on Work
                ' Log.PriorityAreaID.
                SQL = "SELECT [Work Log].[Date], [Work Log].[Hours], [Work Log].[Attendees], " & _
                    "[Database Users].Initials AS [Staff], " & _
                    "[Work Log].Notes, Organizations.OrgName AS Organization, " & _
                    "[Community Goal History].GoalName AS [Community Activity], " & _
                    "[Community Goal Codes].Goal AS [Goal Type], " & _
                    "[Community Issue Codes].[Issue], " & _
                    "[Community Activity Codes].[Activity], " & _
                    "[AT Targeted Outreach].[Description] AS [AT Targeted Outreach], [Community Goal History].[AT], [Outcome Scores].OutcomeScore, WorkLogCodes.WorkLogType AS [Entry Type]," & _
                    "[Priority Areas].PriorityArea as [Priority Area], Projects.ProjectName AS [Project]," & _
                    "[Project GTE].ProjectGoalTaskName AS [Task], Events.[EventName] AS [Event], " & _
                    "[Grant Codes].GrantName AS [Grant], CommunityServices.CommunityDesc AS [Community Service], " & _
                    "[Work Sites].[Name] AS [Work Site], [Work Sites].Mileage " & _
                    "FROM ((((((((((((([Work Log] LEFT JOIN Projects ON [Work Log].ProjectID = Projects.ProjectID) LEFT JOIN [Database Users] ON [Work Log].UserID = [Database Users].UserID) LEFT JOIN Organizations ON [Work Log].OrganizationID = Organizations.OrganizationID) LEFT JOIN [Grant Codes] ON [Work Log].GrantID = [Grant Codes].GrantID) LEFT JOIN CommunityServices ON [Work Log].CommunityServiceID = CommunityServices.CommunityServiceID) LEFT JOIN Events ON [Work Log].EventID = Events.EventID) LEFT JOIN WorkLogCodes ON [Work Log].WorkLogID = WorkLogCodes.WorkLogID) LEFT JOIN (([Community Goal History] LEFT JOIN [Community Issue Codes] ON [Community Goal History].[IssueID] = [Community Issue Codes].[IssueID]) LEFT JOIN [Community Activity Codes] ON [Community Goal History].ActivityID = [Community Activity Codes].ActivityID) ON [Work Log].CommunityGoalHID = [Community Goal History].HID) LEFT JOIN [Work Sites] ON [Work Log].WorkSiteID = [Work Sites].WorkSiteID) LEFT JOIN [Community Goal Codes] ON [Community Goal History].GoalID = [Community Goal Codes].GoalID) LEFT JOIN [Outcome Scores] ON [Community Goal History].OutcomeScore = [Outcome Scores].OutcomeScoreID) LEFT JOIN [AT Targeted Outreach] ON [Community Goal History].ATOutreachID = [AT Targeted Outreach].ATOutreachID) LEFT JOIN [Project GTE] ON [Work Log].ProjectGoalTaskID = [Project GTE].ProjectGoalTaskID) LEFT JOIN [Priority Areas] ON [Work Log].PriorityAreaID = [Priority Areas].PriorityAreaID " & _
                "WHERE [Work Log].[Date] >=" & m_oApp.DataClient.FormatDate(m_dThisStartDate, False) & " And [Work Log].[Date] <" & m_oApp.DataClient.FormatDate(m_dThisStopDate, False) & " " & _
               "ORDER BY [Work Log].[Date], [Database Users].Initials"
            End If
        Else
            ' Same column selection as the P2P query above, except that Attendees is a literal
            ' empty string.
            If m_bIsP2P Then
                SQL = "SELECT [Work Log].[Date], [Work Log].[Hours], '' AS Attendees, " & _
                    "[Database Users].Initials AS [Staff], " & _
                    "[Work Log].[Notes], Organizations.OrgName AS Organization, " & _
                    "[Community Goal History].GoalName AS [Community Activity], " & _
                    "[Community Goal Codes].Goal AS [Goal Type], " & _
                    "[Community Issue Codes].[Issue], " & _
                    "[Community Activity Codes_1].[Activity] AS [Activity Type], " & _
                     "[AT Targeted Outreach].[Description] AS [AT Targeted Outreach], [Work Log].[AT] as Underserved," & _
                    " [Outcome Scores].[OutcomeScore], WorkLogCodes.WorkLogType AS [Entry Type],'' as PriorityArea, Projects.ProjectName AS [Project]," & _
                   " [Project GTE].ProjectGoalTaskName AS [Task], " & _
                   "Events.EventName AS [Event], [Grant Codes].GrantName AS [Grant], " & _
                   "CommunityServices.CommunityDesc AS [Community Service], " & _
                   "[Work Sites].[Name] AS [Work Site], [Work Sites].[Mileage] " & _
                          "FROM ((((((((((((([Work Log] LEFT JOIN Projects ON [Work Log].ProjectID = Projects.ProjectID) LEFT JOIN [Database Users] ON [Work Log].UserID = [Database Users].UserID) LEFT JOIN Organizations ON [Work Log].OrganizationID = Organizations.OrganizationID) LEFT JOIN [Grant Codes] ON [Work Log].GrantID = [Grant Codes].GrantID) LEFT JOIN CommunityServices ON [Work Log].CommunityServiceID = CommunityServices.CommunityServiceID) LEFT JOIN Events ON [Work Log].EventID = Events.EventID) LEFT JOIN WorkLogCodes ON [Work Log].WorkLogID = WorkLogCodes.WorkLogID) LEFT JOIN (([Community Goal History] LEFT JOIN [Community Issue Codes] ON [Community Goal History].[IssueID] = [Community Issue Codes].[IssueID]) LEFT JOIN [Community Activity Codes] ON [Community Goal History].ActivityID = [Community Activity Codes].ActivityID) ON [Work Log].CommunityGoalHID = [Community Goal History].HID) LEFT JOIN [Work Sites] ON [Work Log].WorkSiteID = [Work Sites].WorkSiteID) LEFT JOIN [Community Goal Codes] ON [Community Goal History].GoalID = [Community Goal Codes].GoalID) LEFT JOIN [Outcome Scores] ON [Community Goal History].OutcomeScore = [Outcome Scores].OutcomeScoreID) LEFT JOIN [AT Targeted Outreach] ON [Community Goal History].ATOutreachID = [AT Targeted Outreach].ATOutreachID) LEFT JOIN [Project GTE] ON [Work Log].ProjectGoalTaskID = [Project GTE].ProjectGoalTaskID) LEFT JOIN [Community Activity Codes] AS [Community Activity Codes_1] ON [Work Log].ATOutreachID = [Community Activity Codes_1].ActivityID " & _
                   "WHERE [Work Log].[Date] >=" & m_oApp.DataClient.FormatDate(m_dThisStartDate, False) & " And [Work Log].[Date] <" & m_oApp.DataClient.FormatDate(m_dThisStopDate, False) & " " & _
               "ORDER BY [Work Log].[Date], [Database Users].Initials"

            Else
                ' Same as the non-P2P query above, except that Attendees is a literal empty
                ' string.
                SQL = "SELECT [Work Log].[Date], [Work Log].[Hours], '' AS Attendees, " & _
                    "[Database Users].Initials AS [Staff], " & _
                    "[Work Log].Notes, Organizations.OrgName AS Organization, " & _
                    "[Community Goal History].GoalName AS [Community Activity], " & _
                    "[Community Goal Codes].Goal AS [Goal Type], " & _
                    "[Community Issue Codes].[Issue], " & _
                    "[Community Activity Codes].[Activity], " & _
                    "[AT Targeted Outreach].[Description] AS [AT Targeted Outreach], [Community Goal History].[AT], [Outcome Scores].OutcomeScore, WorkLogCodes.WorkLogType AS [Entry Type]," & _
                    "[Priority Areas].PriorityArea as [Priority Area], Projects.ProjectName AS [Project]," & _
                   "[Project GTE].ProjectGoalTaskName AS [Task], " & _
                   "Events.[EventName] AS [Event], [Grant Codes].GrantName AS [Grant], " & _
                   "CommunityServices.CommunityDesc AS [Community Service], " & _
                   "[Work Sites].[Name] AS [Work Site], [Work Sites].Mileage " & _
                          "FROM ((((((((((((([Work Log] LEFT JOIN Projects ON [Work Log].ProjectID = Projects.ProjectID) LEFT JOIN [Database Users] ON [Work Log].UserID = [Database Users].UserID) LEFT JOIN Organizations ON [Work Log].OrganizationID = Organizations.OrganizationID) LEFT JOIN [Grant Codes] ON [Work Log].GrantID = [Grant Codes].GrantID) LEFT JOIN CommunityServices ON [Work Log].CommunityServiceID = CommunityServices.CommunityServiceID) LEFT JOIN Events ON [Work Log].EventID = Events.EventID) LEFT JOIN WorkLogCodes ON [Work Log].WorkLogID = WorkLogCodes.WorkLogID) LEFT JOIN (([Community Goal History] LEFT JOIN [Community Issue Codes] ON [Community Goal History].[IssueID] = [Community Issue Codes].[IssueID]) LEFT JOIN [Community Activity Codes] ON [Community Goal History].ActivityID = [Community Activity Codes].ActivityID) ON [Work Log].CommunityGoalHID = [Community Goal History].HID) LEFT JOIN [Work Sites] ON [Work Log].WorkSiteID = [Work Sites].WorkSiteID) LEFT JOIN [Community Goal Codes] ON [Community Goal History].GoalID = [Community Goal Codes].GoalID) LEFT JOIN [Outcome Scores] ON [Community Goal History].OutcomeScore = [Outcome Scores].OutcomeScoreID) LEFT JOIN [AT Targeted Outreach] ON [Community Goal History].ATOutreachID = [AT Targeted Outreach].ATOutreachID) LEFT JOIN [Project GTE] ON [Work Log].ProjectGoalTaskID = [Project GTE].ProjectGoalTaskID) LEFT JOIN [Priority Areas] ON [Work Log].PriorityAreaID = [Priority Areas].PriorityAreaID " & _
           "WHERE [Work Log].[Date] >=" & m_oApp.DataClient.FormatDate(m_dThisStartDate, False) & " And [Work Log].[Date] <" & _
                m_oApp.DataClient.FormatDate(m_dThisStopDate, False) & " " & _
           "ORDER BY [Work Log].[Date], [Database Users].Initials"
            End If
        End If
        Try
            ' The returned DataTable takes the default name from Fill; the next line renames
            ' Tables(0), which is the table ExcelDump indexes by name.
            m_oApp.DataClient.DataAdapter(SQL).Fill(m_dsWorkLogReport)
            dsWorkLogReport.Tables(0).TableName = "WorkLogReport"
        Catch ex As Exception
            ' Any failure from the database or the rename propagates to the caller, so DoReport
            ' stops before ExcelDump runs.
            Throw ex
        End Try
    End Function


#End Region
#Region "Public Methods"
    ''' <summary>
    ''' Runs the two steps in sequence, raising status text and step messages around each one for
    ''' the report UI.
    ''' </summary>
    Protected Overrides Sub DoReport()
        RaiseEventReportStatusMessage("Work Log Report")

        RaiseEventStatusBarText("Collecting Data")
        RaiseEventReportStatusMessage("Step 1 of 2:  Collecting Data")
        ' Must come before ExcelDump, because the WorkLogReport table only exists after this call;
        ' the Boolean result is not inspected.
        CollectData()

        RaiseEventStatusBarText("Creating Report")
        RaiseEventReportStatusMessage("Step 2 of 2:  Creating Report")
        ExcelDump()
        RaiseEventStatusBarText("Report Finished")
        RaiseEventReportStatusMessage("Work Log Report Finished")

    End Sub

    ''' <summary>
    ''' Opens a copy of the WorkLogReport.xls template in a late-bound Excel instance, writes the
    ''' summary header, copies every data row onto the WorkLog sheet, then leaves Excel visible with
    ''' the workbook open for the user.
    ''' </summary>
    Public Sub ExcelDump()
        Dim ICol As Integer = 0
        ' Data starts at sheet row 3 because row 2 of the template holds the column headers, which
        ' the AutoFilter is applied to later.
        Dim IRow As Integer = 3
        Dim oRow As DataRow
        Dim sNewFileName As String
        Dim dAccessVersion As Decimal
        Dim objAccessVersion As Object
        Dim clsSite As GARVADOR.Core.cSiteProfile

        Try
            ' The progress maximum equals the row count, matching the single increase per written
            ' row in the loop below.
            RaiseEventStatusBarInitProgress(m_dsWorkLogReport.Tables("WorkLogReport").Rows.Count)
            ' The template is copied first, so the file that gets opened and edited is the
            ' returned copy, not the template itself.
            sNewFileName = CreateTemplateCopy("WorkLogReport.xls", Nothing, True)

            ' Late-bound COM automation through the Excel ProgID; every Excel member below is
            ' resolved at run time.
            ExcelApp = CreateObject("Excel.Application")

            ExcelApp.Workbooks.Open(sNewFileName)

            'If Access version is 14 or greater turn off screenupdating for a runtime boost
            objAccessVersion = AccessInterop.GetAccessVersionNumber(AccessInterop.GetAccessClassName())
            ' A missing or DBNull version becomes 0; a non-numeric value fails the next test and
            ' leaves dAccessVersion at its default 0, so screen updating stays on.
            If IsNothing(objAccessVersion) OrElse IsDBNull(objAccessVersion) Then objAccessVersion = 0
            If IsNumeric(objAccessVersion) Then dAccessVersion = CType(objAccessVersion, Decimal)
            If dAccessVersion >= 14 Then ExcelApp.Screenupdating = False
            ' Selecting the sheet makes ActiveSheet point at Summary for the cell writes that
            ' follow.
            ExcelApp.Sheets("Summary").Select()
            ' Removing the day added in the constructor prints the stop date the user entered, not
            ' the exclusive bound.
            ExcelApp.ActiveSheet.Cells(6, 1) = "Report Period: " &
                m_dThisStartDate.ToString("MMMM d yyyy") & " to " & m_dThisStopDate.AddDays(-1).ToString("MMMM d yyyy")

            clsSite = New GARVADOR.Core.cSiteProfile(m_oApp.DataClient)
            ' Load fills the profile from the database before its name and address fields are
            ' read.
            clsSite.Load()
            ExcelApp.ActiveSheet.Cells(8, 1) = clsSite.CenterName
            ExcelApp.ActiveSheet.Cells(9, 1) = clsSite.Address

            ' Builds the third address line. For example, city " Springfield ", state code ST,
            ' ZipCode "12345" and Zip9 "6789" give "Springfield, ST 12345-6789".
            Dim sState As String = ""
            ' In VB, comparing a String to Nothing also treats "" as Nothing, so both null and
            ' empty cities are skipped; a city of only spaces passes this test but trims to "", so
            ' no comma is added.
            If clsSite.City <> Nothing Then
                sState = clsSite.City.Trim
            End If
            If sState.Length > 0 Then
                sState &= ", "
            End If
            ' Convert.ToString turns a Nothing or DBNull scalar into "", so an unknown StateID
            ' just adds nothing to the line.
            sState &= Convert.ToString(m_oApp.DataClient.ExecuteScalar("Select StateCode from States where StateID = " &
                clsSite.StateID.ToString))
            If clsSite.ZipCode <> Nothing Then
                sState &= " " & clsSite.ZipCode.Trim
                ' The extended zip suffix is appended only when a base ZipCode is present.
                If clsSite.Zip9 <> Nothing Then
                    sState &= "-" & clsSite.Zip9
                End If
            End If
            ExcelApp.ActiveSheet.Cells(10, 1) = sState

            ' Row 16 of the Summary sheet holds the creation time, the user's initials and the
            ' application version, in columns 1, 4 and 6.
            ExcelApp.ActiveSheet.Cells(16, 1) = "Created: " & DateTime.Now.ToString("MMMM d yyyy h:mm tt")
            ExcelApp.ActiveSheet.Cells(16, 4) = "By: " & m_oApp.User.Initials
            ExcelApp.ActiveSheet.Cells(16, 6) = "Software Version: " & m_oApp.DisplayVersion
            ' Access databases are identified by file path; any other server type by server name
            ' and database name.
            If m_oApp.ServerType = GARVADOR.Core.DatabaseType.Access Then
                ExcelApp.ActiveSheet.Cells(18, 1) = "Database File: " & m_oApp.AccessPath
            Else
                ExcelApp.ActiveSheet.Cells(18, 1) = "Database: " & m_oApp.SQLServer & ", " & m_oApp.SQLDb
            End If

            'This block to Load the WorkLogData

            IRow = 3
            ' Switches ActiveSheet to the data sheet for the header overrides and the row loop.
            ExcelApp.Sheets("WorkLog").Select()
            If m_bIsP2P Then    'This is a Pick2Priority Report so go the extra mile
                ' These overwrite the template's header labels for columns 10 to 12, which in the
                ' P2P query hold Activity Type, AT Targeted Outreach and UnderServed.
                ExcelApp.activesheet.cells(2, 10) = "Activity"
                ExcelApp.activesheet.cells(2, 11) = "Work Log Activity Type"
                ExcelApp.activesheet.cells(2, 12) = "Underserved"
            End If
            For Each oRow In m_dsWorkLogReport.Tables("WorkLogReport").Rows
                ' Sheet columns are 1-based while DataRow items are 0-based, so cell column ICol
                ' receives item ICol - 1; column 1 gets Date.
                For ICol = 1 To m_dsWorkLogReport.Tables("WorkLogReport").Columns.Count
                    ExcelApp.ActiveSheet.Cells(IRow, ICol) = oRow(ICol - 1)
                Next
                ' One sheet row per DataRow, in the query's date-then-initials order.
                IRow += 1
                RaiseEventStatusBarIncreaseProgress()
            Next oRow
            ' The filter is applied to header row 2, so the data rows from row 3 down become
            ' filterable.
            ExcelApp.ActiveSheet.Rows("2:2").Select()
            ExcelApp.Selection.AutoFilter()
            ' Columns 5 to 7 hold Notes, Organization and Community Activity, the free-text
            ' fields, so they wrap instead of spreading across the sheet.
            ExcelApp.ActiveSheet.Columns(5).WrapText = True
            ExcelApp.ActiveSheet.Columns(6).WrapText = True
            ExcelApp.ActiveSheet.Columns(7).WrapText = True
            ' Selecting A1 leaves the view at the top of the sheet when Excel is shown.
            ExcelApp.ActiveSheet.Cells(1, 1).Select()

            'If Access version is 14 or greater screenupdating was turned off for a runtime boost - turning back on here
            If dAccessVersion >= 14 Then ExcelApp.Screenupdating = True
            ' The workbook is not saved or closed here; showing Excel hands it to the user.
            ExcelApp.Visible = True

        Catch ex As Exception
            ' Exceptions from the Excel automation or the site lookups are passed to DoReport's
            ' caller.
            Throw ex
        End Try

    End Sub
#End Region


End Class
