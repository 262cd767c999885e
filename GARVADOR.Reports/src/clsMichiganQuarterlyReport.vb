' Builds a quarterly service report whose quarters are numbered from October. The constructor
' turns the StartDate and StopDate arguments into an exclusive stop date, four quarter windows and
' a flag for the quarter the stop date falls in, then creates an empty one-table DataSet. DoReport
' runs CalculateReport, which fills a single row for every quarter up to the flagged one, and then
' ExcelDump, which writes that row into a copy of an Excel template and shows it. Person counts
' are taken cumulatively from the report start and reduced by the earlier quarters, while hours
' are summed per quarter window. The three query helpers turn a null database result into 0.
Imports fenvibex.DataTools
Imports GARVADOR.Core
Imports GARVADOR.Core.Constants

<System.CLSCompliant(False)> _
Public Class clsMichiganQuarterlyReport
    Inherits cReportBase


    ''' <summary>
    ''' Inclusive first day of the report, taken from the StartDate argument; every cumulative
    ''' person count starts here.
    ''' </summary>
    Protected m_dReportStartDate As Date
    ''' <summary>
    ''' Exclusive upper bound: the StopDate argument plus one day, so queries that compare with
    ''' "&lt;" still include the whole last day. Code that needs the day the user entered subtracts
    ''' the day again.
    ''' </summary>
    Protected m_dReportStopDate As Date

    ''' <summary>
    ''' Exclusive end of the first quarter, three months after the report start: a start of Oct 1
    ''' gives Jan 1.
    ''' </summary>
    Protected m_d1stQtrStopDate As Date 'aka end of the 1st quarter
    Protected m_d2ndQtrStartDate As Date 'Aka end of the 1st quarter
    ''' <summary>
    ''' The later quarter stops are stepped from the report start in three-month jumps and are not
    ''' clipped to the report stop date.
    ''' </summary>
    Protected m_d2ndQtrStopDate As Date
    Protected m_d3rdQtrStartDate As Date
    Protected m_d3rdQtrStopDate As Date
    Protected m_d4thQtrStartDate As Date
    ''' <summary>
    ''' The fourth quarter is the only one that ends at the report stop date rather than at a
    ''' three-month step.
    ''' </summary>
    Protected m_d4thQtrStopDate As Date
    ''' <summary>
    ''' Holds the single MIQTRDATA table built in the constructor; CalculateReport adds its only
    ''' row.
    ''' </summary>
    Protected m_dsData As DataSet
    Protected m_oPeople As cColPerson

    Protected m_iUserID As Integer
    Protected m_iAnonymousID As Integer
    ''' <summary>
    ''' The constructor sets exactly one of these four flags, because its month ranges cover all
    ''' twelve months. The set flag decides how many quarters CalculateReport fills and which
    ''' ordinal appears in the sheet title.
    ''' </summary>
    Protected m_b1stQtr As Boolean = False
    Protected m_b2ndQtr As Boolean = False
    Protected m_b3rdQtr As Boolean = False
    Protected m_b4thQtr As Boolean = False

    Public Overrides ReadOnly Property MailingListSupported() As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Exposes the DataSet to callers; its table has no row until CalculateReport has run.
    ''' </summary>
    Public ReadOnly Property dsData() As DataSet
        Get
            Return m_dsData
        End Get
    End Property

    ''' <summary>
    ''' Order matters here: the quarter flags and windows are derived from the parsed dates, and
    ''' BuildDataSet needs m_dsData to exist before it adds its table.
    ''' </summary>
    Public Sub New(ByVal _oApp As IApplication, _
             ByRef _oReportArgs As System.Collections.Specialized.NameValueCollection)
        MyBase.New(_oApp, _oReportArgs)

        m_dReportStartDate = CType(m_oReportArgs.Get("StartDate"), Date)
        m_dReportStopDate = CType(m_oReportArgs.Get("StopDate"), Date).AddDays(1)

        ' The user ID is kept so that ExcelDump can load the database user.
        m_iUserID = _oApp.User.UserID
        m_iAnonymousID = m_oApp.AnonPersonID

        ' The quarter is chosen from the month of the entered stop day, which is the stored stop
        ' minus one day. October to December is the 1st quarter, January to March the 2nd, April
        ' to June the 3rd and July to September the 4th. For example, a StopDate of March 31 is
        ' stored as April 1, its month is 3, and so the 2nd quarter is flagged.
        If m_dReportStopDate.AddDays(-1).Month >= 10 And m_dReportStopDate.AddDays(-1).Month <= 12 Then
            m_b1stQtr = True
        ElseIf m_dReportStopDate.AddDays(-1).Month >= 1 And m_dReportStopDate.AddDays(-1).Month <= 3 Then
            m_b2ndQtr = True
        ElseIf m_dReportStopDate.AddDays(-1).Month >= 4 And m_dReportStopDate.AddDays(-1).Month <= 6 Then
            m_b3rdQtr = True
        ElseIf m_dReportStopDate.AddDays(-1).Month >= 7 And m_dReportStopDate.AddDays(-1).Month <= 9 Then
            m_b4thQtr = True
        End If

        ' Quarter boundaries for a start of Oct 1: the 1st quarter ends (exclusive) on Jan 1, the
        ' 2nd on Apr 1 and the 3rd on Jul 1.
        m_d1stQtrStopDate = m_dReportStartDate.AddMonths(3)
        m_d2ndQtrStopDate = m_d1stQtrStopDate.AddMonths(3)
        m_d3rdQtrStopDate = m_d2ndQtrStopDate.AddMonths(3)

        ' Each quarter starts exactly where the previous one stops, so the half-open windows
        ' [start, stop) neither overlap nor leave gaps between them.
        m_d2ndQtrStartDate = m_d1stQtrStopDate
        m_d3rdQtrStartDate = m_d2ndQtrStopDate
        m_d4thQtrStartDate = m_d3rdQtrStopDate
        m_d4thQtrStopDate = m_dReportStopDate

        With _oApp
            m_oPeople = New cColPerson(.DataClient, False)
        End With

        ' The DataSet must exist before BuildDataSet runs, because BuildDataSet adds its table to
        ' it.
        m_dsData = New DataSet
        BuildDataSet()

    End Sub

    ''' <summary>
    ''' Defines one table with header text columns and eleven measures for each of four quarters.
    ''' Each measure name carries a Qtr1 to Qtr4 suffix, and CalculateReport and ExcelDump look the
    ''' columns up by that exact name. Every numeric column defaults to 0, and NewRow applies those
    ''' defaults, so any quarter that CalculateReport skips stays 0 on the sheet.
    ''' </summary>
    Private Sub BuildDataSet()
        Dim oTable As DataTable = New DataTable
        oTable.TableName = "MIQTRDATA"
        With oTable.Columns
            ' The header text columns default to empty strings; nothing in this class assigns
            ' them.
            .Add("DateRange", Type.GetType("System.String")).DefaultValue = ""
            .Add("ContactPerson", Type.GetType("System.String")).DefaultValue = ""
            .Add("CenterName", Type.GetType("System.String")).DefaultValue = ""
            .Add("ContactPhone", Type.GetType("System.String")).DefaultValue = ""

            ' The peer relationships and other IL skills columns are Int32. Every other measure
            ' column is Decimal, whether it receives work-log hours or a person count.
            .Add("PeerRelationshipsQtr1", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("CommunityAdvocacyQtr1", Type.GetType("System.Decimal")).DefaultValue = 0
            .Add("TechnicalAssistanceQtr1", Type.GetType("System.Decimal")).DefaultValue = 0
            .Add("PublicInfoQtr1", Type.GetType("System.Decimal")).DefaultValue = 0
            .Add("OutreachQtr1", Type.GetType("System.Decimal")).DefaultValue = 0
            .Add("CollaborationQtr1", Type.GetType("System.Decimal")).DefaultValue = 0
            .Add("IandRQtr1", Type.GetType("System.Decimal")).DefaultValue = 0
            .Add("ILSkillsQtr1", Type.GetType("System.Decimal")).DefaultValue = 0
            .Add("IndAdvocacyQtr1", Type.GetType("System.Decimal")).DefaultValue = 0
            .Add("CommunityTransitionsQtr1", Type.GetType("System.Decimal")).DefaultValue = 0
            .Add("OtherILSkillsQtr1", Type.GetType("System.Int32")).DefaultValue = 0

            .Add("PeerRelationshipsQtr2", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("CommunityAdvocacyQtr2", Type.GetType("System.Decimal")).DefaultValue = 0
            .Add("TechnicalAssistanceQtr2", Type.GetType("System.Decimal")).DefaultValue = 0
            .Add("PublicInfoQtr2", Type.GetType("System.Decimal")).DefaultValue = 0
            .Add("OutreachQtr2", Type.GetType("System.Decimal")).DefaultValue = 0
            .Add("CollaborationQtr2", Type.GetType("System.Decimal")).DefaultValue = 0
            .Add("IandRQtr2", Type.GetType("System.Decimal")).DefaultValue = 0
            .Add("ILSkillsQtr2", Type.GetType("System.Decimal")).DefaultValue = 0
            .Add("IndAdvocacyQtr2", Type.GetType("System.Decimal")).DefaultValue = 0
            .Add("CommunityTransitionsQtr2", Type.GetType("System.Decimal")).DefaultValue = 0
            .Add("OtherILSkillsQtr2", Type.GetType("System.Int32")).DefaultValue = 0

            .Add("PeerRelationshipsQtr3", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("CommunityAdvocacyQtr3", Type.GetType("System.Decimal")).DefaultValue = 0
            .Add("TechnicalAssistanceQtr3", Type.GetType("System.Decimal")).DefaultValue = 0
            .Add("PublicInfoQtr3", Type.GetType("System.Decimal")).DefaultValue = 0
            .Add("OutreachQtr3", Type.GetType("System.Decimal")).DefaultValue = 0
            .Add("CollaborationQtr3", Type.GetType("System.Decimal")).DefaultValue = 0
            .Add("IandRQtr3", Type.GetType("System.Decimal")).DefaultValue = 0
            .Add("ILSkillsQtr3", Type.GetType("System.Decimal")).DefaultValue = 0
            .Add("IndAdvocacyQtr3", Type.GetType("System.Decimal")).DefaultValue = 0
            .Add("CommunityTransitionsQtr3", Type.GetType("System.Decimal")).DefaultValue = 0
            .Add("OtherILSkillsQtr3", Type.GetType("System.Int32")).DefaultValue = 0

            .Add("PeerRelationshipsQtr4", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("CommunityAdvocacyQtr4", Type.GetType("System.Decimal")).DefaultValue = 0
            .Add("TechnicalAssistanceQtr4", Type.GetType("System.Decimal")).DefaultValue = 0
            .Add("PublicInfoQtr4", Type.GetType("System.Decimal")).DefaultValue = 0
            .Add("OutreachQtr4", Type.GetType("System.Decimal")).DefaultValue = 0
            .Add("CollaborationQtr4", Type.GetType("System.Decimal")).DefaultValue = 0
            .Add("IandRQtr4", Type.GetType("System.Decimal")).DefaultValue = 0
            .Add("ILSkillsQtr4", Type.GetType("System.Decimal")).DefaultValue = 0
            .Add("IndAdvocacyQtr4", Type.GetType("System.Decimal")).DefaultValue = 0
            .Add("CommunityTransitionsQtr4", Type.GetType("System.Decimal")).DefaultValue = 0
            .Add("OtherILSkillsQtr4", Type.GetType("System.Int32")).DefaultValue = 0
        End With

        m_dsData.Tables.Add(oTable)
    End Sub

    ''' <summary>
    ''' Writes the computed row into a workbook opened through late-bound Excel automation. It reads
    ''' row 0 of MIQTRDATA, so CalculateReport must have run first; otherwise the row lookup throws.
    ''' </summary>
    Public Sub ExcelDump()
        Dim iRowCount As Integer = 0
        Try
            ' The workbook Excel opens is the path returned by CreateTemplateCopy for the named
            ' template file.
            Dim strTempPath As String = CreateTemplateCopy("Michigan Quarterly Report Form.xlsx", Nothing, True)
            Dim strReportTitle As String
            ExcelApp = CreateObject("Excel.Application")
            ExcelApp.Workbooks.Open(strTempPath)
            Dim oVersionNum As Object
            Dim oVersion As Decimal
            ' The installed Access version decides whether screen updating is suspended during the
            ' cell writes. A missing, null or non-numeric version leaves oVersion at 0, so screen
            ' updating is then left alone.
            oVersionNum = AccessInterop.GetAccessVersionNumber(AccessInterop.GetAccessClassName())
            If IsNothing(oVersionNum) OrElse IsDBNull(oVersionNum) Then
                oVersionNum = 0
            End If
            If IsNumeric(oVersionNum) Then
                oVersion = CDec(oVersionNum)
            End If

            ' Screen updating is turned off only for version 14 and later, and it is turned back
            ' on at the end under the same test, so the two calls stay paired.
            If oVersion >= 14 Then ExcelApp.Screenupdating = False

            ExcelApp.Sheets("Sheet1").Select()
            strReportTitle = "DHHS-MRS-CIL Quarterly Report Form "
            ' For Ohio the title prefix is replaced; the quarter ordinal and the date range are
            ' appended after either prefix.
            If m_oApp.State = Constants.States.Ohio Then strReportTitle = "Ohio SPIL Report "

            If m_b1stQtr Then
                strReportTitle += "1st"
            ElseIf m_b2ndQtr Then
                strReportTitle += "2nd"
            ElseIf m_b3rdQtr Then
                strReportTitle += "3rd"
            ElseIf m_b4thQtr Then
                strReportTitle += "4th"
            End If

            ' The printed range ends on the day the user entered, which undoes the extra day added
            ' in the constructor: a StopDate of March 31 is stored as April 1 and printed as March
            ' 31.
            strReportTitle += " Quarter: " & Format(m_dReportStartDate, "MMMM d, yyyy") & " through " & Format(m_dReportStopDate.AddDays(-1), "MMMM d, yyyy")

            ' Cell (1,1) receives the finished title.
            ExcelApp.ActiveSheet.Cells(1, 1) = strReportTitle
            Dim oUser As cDatabaseUser = New cDatabaseUser(m_oApp.DataClient)
            oUser.Load(m_iUserID)
            With ExcelApp
                ' Row 2, column 6 takes the center name; the query has no WHERE clause.
                .ActiveSheet.Cells(2, 6) = m_oApp.DataClient.ExecuteScalar("SELECT CenterName FROM [Site Profile]")
                ' Each measure has a fixed row in the template, and its four quarters go to
                ' columns 8 through 11 in order. If the template layout changes, these coordinates
                ' must change with it.
                .ActiveSheet.Cells(12, 8) = m_dsData.Tables("MIQTRDATA").Rows(iRowCount).Item("PeerRelationshipsQtr1")
                .ActiveSheet.Cells(12, 9) = m_dsData.Tables("MIQTRDATA").Rows(iRowCount).Item("PeerRelationshipsQtr2")
                .ActiveSheet.Cells(12, 10) = m_dsData.Tables("MIQTRDATA").Rows(iRowCount).Item("PeerRelationshipsQtr3")
                .ActiveSheet.Cells(12, 11) = m_dsData.Tables("MIQTRDATA").Rows(iRowCount).Item("PeerRelationshipsQtr4")
                .ActiveSheet.Cells(20, 8) = m_dsData.Tables("MIQTRDATA").Rows(iRowCount).Item("CommunityAdvocacyQtr1")
                .ActiveSheet.Cells(20, 9) = m_dsData.Tables("MIQTRDATA").Rows(iRowCount).Item("CommunityAdvocacyQtr2")
                .ActiveSheet.Cells(20, 10) = m_dsData.Tables("MIQTRDATA").Rows(iRowCount).Item("CommunityAdvocacyQtr3")
                .ActiveSheet.Cells(20, 11) = m_dsData.Tables("MIQTRDATA").Rows(iRowCount).Item("CommunityAdvocacyQtr4")
                .ActiveSheet.Cells(25, 8) = m_dsData.Tables("MIQTRDATA").Rows(iRowCount).Item("TechnicalAssistanceQtr1")
                .ActiveSheet.Cells(25, 9) = m_dsData.Tables("MIQTRDATA").Rows(iRowCount).Item("TechnicalAssistanceQtr2")
                .ActiveSheet.Cells(25, 10) = m_dsData.Tables("MIQTRDATA").Rows(iRowCount).Item("TechnicalAssistanceQtr3")
                .ActiveSheet.Cells(25, 11) = m_dsData.Tables("MIQTRDATA").Rows(iRowCount).Item("TechnicalAssistanceQtr4")
                .ActiveSheet.Cells(28, 8) = m_dsData.Tables("MIQTRDATA").Rows(iRowCount).Item("PublicInfoQtr1")
                .ActiveSheet.Cells(28, 9) = m_dsData.Tables("MIQTRDATA").Rows(iRowCount).Item("PublicInfoQtr2")
                .ActiveSheet.Cells(28, 10) = m_dsData.Tables("MIQTRDATA").Rows(iRowCount).Item("PublicInfoQtr3")
                .ActiveSheet.Cells(28, 11) = m_dsData.Tables("MIQTRDATA").Rows(iRowCount).Item("PublicInfoQtr4")
                .ActiveSheet.Cells(32, 8) = m_dsData.Tables("MIQTRDATA").Rows(iRowCount).Item("OutreachQtr1")
                .ActiveSheet.Cells(32, 9) = m_dsData.Tables("MIQTRDATA").Rows(iRowCount).Item("OutreachQtr2")
                .ActiveSheet.Cells(32, 10) = m_dsData.Tables("MIQTRDATA").Rows(iRowCount).Item("OutreachQtr3")
                .ActiveSheet.Cells(32, 11) = m_dsData.Tables("MIQTRDATA").Rows(iRowCount).Item("OutreachQtr4")
                .ActiveSheet.Cells(34, 8) = m_dsData.Tables("MIQTRDATA").Rows(iRowCount).Item("CollaborationQtr1")
                .ActiveSheet.Cells(34, 9) = m_dsData.Tables("MIQTRDATA").Rows(iRowCount).Item("CollaborationQtr2")
                .ActiveSheet.Cells(34, 10) = m_dsData.Tables("MIQTRDATA").Rows(iRowCount).Item("CollaborationQtr3")
                .ActiveSheet.Cells(34, 11) = m_dsData.Tables("MIQTRDATA").Rows(iRowCount).Item("CollaborationQtr4")
                .ActiveSheet.Cells(37, 8) = m_dsData.Tables("MIQTRDATA").Rows(iRowCount).Item("IandRQtr1")
                .ActiveSheet.Cells(37, 9) = m_dsData.Tables("MIQTRDATA").Rows(iRowCount).Item("IandRQtr2")
                .ActiveSheet.Cells(37, 10) = m_dsData.Tables("MIQTRDATA").Rows(iRowCount).Item("IandRQtr3")
                .ActiveSheet.Cells(37, 11) = m_dsData.Tables("MIQTRDATA").Rows(iRowCount).Item("IandRQtr4")
                .ActiveSheet.Cells(39, 8) = m_dsData.Tables("MIQTRDATA").Rows(iRowCount).Item("ILSkillsQtr1")
                .ActiveSheet.Cells(39, 9) = m_dsData.Tables("MIQTRDATA").Rows(iRowCount).Item("ILSkillsQtr2")
                .ActiveSheet.Cells(39, 10) = m_dsData.Tables("MIQTRDATA").Rows(iRowCount).Item("ILSkillsQtr3")
                .ActiveSheet.Cells(39, 11) = m_dsData.Tables("MIQTRDATA").Rows(iRowCount).Item("ILSkillsQtr4")
                .ActiveSheet.Cells(41, 8) = m_dsData.Tables("MIQTRDATA").Rows(iRowCount).Item("IndAdvocacyQtr1")
                .ActiveSheet.Cells(41, 9) = m_dsData.Tables("MIQTRDATA").Rows(iRowCount).Item("IndAdvocacyQtr2")
                .ActiveSheet.Cells(41, 10) = m_dsData.Tables("MIQTRDATA").Rows(iRowCount).Item("IndAdvocacyQtr3")
                .ActiveSheet.Cells(41, 11) = m_dsData.Tables("MIQTRDATA").Rows(iRowCount).Item("IndAdvocacyQtr4")
                .ActiveSheet.Cells(43, 8) = m_dsData.Tables("MIQTRDATA").Rows(iRowCount).Item("CommunityTransitionsQtr1")
                .ActiveSheet.Cells(43, 9) = m_dsData.Tables("MIQTRDATA").Rows(iRowCount).Item("CommunityTransitionsQtr2")
                .ActiveSheet.Cells(43, 10) = m_dsData.Tables("MIQTRDATA").Rows(iRowCount).Item("CommunityTransitionsQtr3")
                .ActiveSheet.Cells(43, 11) = m_dsData.Tables("MIQTRDATA").Rows(iRowCount).Item("CommunityTransitionsQtr4")
                .ActiveSheet.Cells(47, 8) = m_dsData.Tables("MIQTRDATA").Rows(iRowCount).Item("OtherILSkillsQtr1")
                .ActiveSheet.Cells(47, 9) = m_dsData.Tables("MIQTRDATA").Rows(iRowCount).Item("OtherILSkillsQtr2")
                .ActiveSheet.Cells(47, 10) = m_dsData.Tables("MIQTRDATA").Rows(iRowCount).Item("OtherILSkillsQtr3")
                .ActiveSheet.Cells(47, 11) = m_dsData.Tables("MIQTRDATA").Rows(iRowCount).Item("OtherILSkillsQtr4")
            End With
            If oVersion >= 14 Then
                ExcelApp.Screenupdating = True
            End If
            ' Excel is left running and visible with the filled workbook; this method neither
            ' saves nor closes it.
            ExcelApp.Visible = True
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Report entry point. The data must be calculated before the spreadsheet is written, because
    ''' ExcelDump reads the row that CalculateReport adds.
    ''' </summary>
    Protected Overrides Sub DoReport()

        RaiseEventReportStatusMessage("Quarterly Spreadsheet Report Started")

        RaiseEventReportStatusMessage("Step 1 of 2:  Calculating Data")
        CalculateReport()

        RaiseEventReportStatusMessage("Step 2 of 2:  Creating Report")
        ExcelDump()

        RaiseEventReportStatusMessage("Spreadsheet Report Finished")
    End Sub

    ''' <summary>
    ''' Fills a single row quarter by quarter, up to and including the flagged quarter. Each quarter
    ''' block reads the earlier quarters' values from the same row, so the blocks must run in this
    ''' order.
    ''' </summary>
    Private Sub CalculateReport()

        Dim dr As DataRow
        Dim iTotalSteps As Integer

        dr = m_dsData.Tables("MIQTRDATA").NewRow

        ' Each quarter block raises four progress steps, so the total is 4 times the quarter
        ' number: 4 for the 1st quarter and up to 16 for the 4th.
        iTotalSteps = 4
        If m_b2ndQtr Then
            iTotalSteps = 8
        ElseIf m_b3rdQtr Then
            iTotalSteps = 12
        ElseIf m_b4thQtr Then
            iTotalSteps = 16
        End If
        RaiseEventStatusBarInitProgress(iTotalSteps)

        ' The 1st-quarter person counts cover the report start up to the exclusive 1st-quarter
        ' stop. Peer counseling counts requested services, while I&R, skills training and advocacy
        ' count completed services.
        dr("PeerRelationshipsQtr1") = ReportingFunctions.GetDistinctPeopleByServiceCount(m_oApp.DataClient, m_dReportStartDate, m_d1stQtrStopDate, ISServiceCodes.PeerCounseling, ReportingFunctions.GetPeopleByServiceOptions.ServicesRequested, 0, "", 0, True, False, -1, False, -1, "")
        dr("IandRQtr1") = ReportingFunctions.GetDistinctPeopleByServiceCount(m_oApp.DataClient, m_dReportStartDate, m_d1stQtrStopDate, ISServiceCodes.IandR, ReportingFunctions.GetPeopleByServiceOptions.ServicesCompleted, 0, "", 0, True, False, -1, False, -1, "")
        dr("ILSkillsQtr1") = ReportingFunctions.GetDistinctPeopleByServiceCount(m_oApp.DataClient, m_dReportStartDate, m_d1stQtrStopDate, ISServiceCodes.SkillsTraining, ReportingFunctions.GetPeopleByServiceOptions.ServicesCompleted, 0, "", 0, True, False, -1, False, -1, "")
        dr("IndAdvocacyQtr1") = ReportingFunctions.GetDistinctPeopleByServiceCount(m_oApp.DataClient, m_dReportStartDate, m_d1stQtrStopDate, ISServiceCodes.Advocacy, ReportingFunctions.GetPeopleByServiceOptions.ServicesCompleted, 0, "", 0, True, False, -1, False, -1, "")

        RaiseEventStatusBarIncreaseProgress()

        ' Activity IDs 1 to 5 select which community activity's work-log hours fill each column.
        ' The same mapping repeats in every quarter block.
        dr("CommunityAdvocacyQtr1") = getWorkLogHours(m_dReportStartDate, m_d1stQtrStopDate, 1)
        dr("TechnicalAssistanceQtr1") = getWorkLogHours(m_dReportStartDate, m_d1stQtrStopDate, 2) 'Any TA (AT VL CMS Backdoor)
        dr("PublicInfoQtr1") = getWorkLogHours(m_dReportStartDate, m_d1stQtrStopDate, 3) 'Classroom/Public Training/Info
        dr("OutreachQtr1") = getWorkLogHours(m_dReportStartDate, m_d1stQtrStopDate, 4)
        dr("CollaborationQtr1") = getWorkLogHours(m_dReportStartDate, m_d1stQtrStopDate, 5)
        RaiseEventStatusBarIncreaseProgress()


        ' Priority area 9 is counted over the same window as the other 1st-quarter person counts.
        dr("CommunityTransitionsQtr1") = getPriorityAreaDisCount(m_dReportStartDate, m_d1stQtrStopDate, 9) 'Community Transitions
        RaiseEventStatusBarIncreaseProgress()
        ' People with a non-core service in the window; the 1st-quarter value becomes the base
        ' that later quarters subtract.
        dr("OtherILSkillsQtr1") = getPeepsWOCoreService(m_dReportStartDate, m_d1stQtrStopDate)
        RaiseEventStatusBarIncreaseProgress()

        If m_b2ndQtr OrElse m_b3rdQtr OrElse m_b4thQtr Then
            ' Later quarters re-count from the report start through this quarter's stop and then
            ' subtract the earlier quarters, so each quarter shows only the growth of the
            ' cumulative distinct count. For example, 30 people through the 2nd quarter minus 12
            ' in the 1st quarter leaves 18.
            dr("PeerRelationshipsQtr2") = ReportingFunctions.GetDistinctPeopleByServiceCount(m_oApp.DataClient, m_dReportStartDate, m_d2ndQtrStopDate, ISServiceCodes.PeerCounseling, ReportingFunctions.GetPeopleByServiceOptions.ServicesRequested, 0, "", 0, True, False, -1, False, -1, "") - dr("PeerRelationshipsQtr1")
            dr("IandRQtr2") = ReportingFunctions.GetDistinctPeopleByServiceCount(m_oApp.DataClient, m_dReportStartDate, m_d2ndQtrStopDate, ISServiceCodes.IandR, ReportingFunctions.GetPeopleByServiceOptions.ServicesCompleted, 0, "", 0, True, False, -1, False, -1, "") - dr("IandRQtr1")
            dr("ILSkillsQtr2") = ReportingFunctions.GetDistinctPeopleByServiceCount(m_oApp.DataClient, m_dReportStartDate, m_d2ndQtrStopDate, ISServiceCodes.SkillsTraining, ReportingFunctions.GetPeopleByServiceOptions.ServicesCompleted, 0, "", 0, True, False, -1, False, -1, "") - dr("ILSkillsQtr1")
            dr("IndAdvocacyQtr2") = ReportingFunctions.GetDistinctPeopleByServiceCount(m_oApp.DataClient, m_dReportStartDate, m_d2ndQtrStopDate, ISServiceCodes.Advocacy, ReportingFunctions.GetPeopleByServiceOptions.ServicesCompleted, 0, "", 0, True, False, -1, False, -1, "") - dr("IndAdvocacyQtr1")
            RaiseEventStatusBarIncreaseProgress()

            ' Hours add up across quarters, so they are summed over this quarter's own window
            ' instead of cumulatively.
            dr("CommunityAdvocacyQtr2") = getWorkLogHours(m_d2ndQtrStartDate, m_d2ndQtrStopDate, 1)
            dr("TechnicalAssistanceQtr2") = getWorkLogHours(m_d2ndQtrStartDate, m_d2ndQtrStopDate, 2) 'Any TA (AT VL CMS Backdoor)
            dr("PublicInfoQtr2") = getWorkLogHours(m_d2ndQtrStartDate, m_d2ndQtrStopDate, 3) 'Classroom/Public Training/Info
            dr("OutreachQtr2") = getWorkLogHours(m_d2ndQtrStartDate, m_d2ndQtrStopDate, 4)
            dr("CollaborationQtr2") = getWorkLogHours(m_d2ndQtrStartDate, m_d2ndQtrStopDate, 5)
            RaiseEventStatusBarIncreaseProgress()


            ' The same cumulative-minus-earlier rule applies to the priority-area count.
            dr("CommunityTransitionsQtr2") = getPriorityAreaDisCount(m_dReportStartDate, m_d2ndQtrStopDate, 9) - dr("CommunityTransitionsQtr1") 'Community Transitions
            RaiseEventStatusBarIncreaseProgress()
            dr("OtherILSkillsQtr2") = getPeepsWOCoreService(m_dReportStartDate, m_d2ndQtrStopDate) - dr("OtherILSkillsQtr1")
            RaiseEventStatusBarIncreaseProgress()

        End If

        If m_b3rdQtr OrElse m_b4thQtr Then
            ' The 3rd quarter uses the same rule, subtracting the sum of the 1st- and 2nd-quarter
            ' values already stored in the row.
            dr("PeerRelationshipsQtr3") = ReportingFunctions.GetDistinctPeopleByServiceCount(m_oApp.DataClient, m_dReportStartDate, m_d3rdQtrStopDate, ISServiceCodes.PeerCounseling, ReportingFunctions.GetPeopleByServiceOptions.ServicesRequested, 0, "", 0, True, False, -1, False, -1, "") - (dr("PeerRelationshipsQtr1") + dr("PeerRelationshipsQtr2"))
            dr("IandRQtr3") = ReportingFunctions.GetDistinctPeopleByServiceCount(m_oApp.DataClient, m_dReportStartDate, m_d3rdQtrStopDate, ISServiceCodes.IandR, ReportingFunctions.GetPeopleByServiceOptions.ServicesCompleted, 0, "", 0, True, False, -1, False, -1, "") - (dr("IandRQtr1") + dr("IandRQtr2"))
            dr("ILSkillsQtr3") = ReportingFunctions.GetDistinctPeopleByServiceCount(m_oApp.DataClient, m_dReportStartDate, m_d3rdQtrStopDate, ISServiceCodes.SkillsTraining, ReportingFunctions.GetPeopleByServiceOptions.ServicesCompleted, 0, "", 0, True, False, -1, False, -1, "") - (dr("ILSkillsQtr1") + dr("ILSkillsQtr2"))
            dr("IndAdvocacyQtr3") = ReportingFunctions.GetDistinctPeopleByServiceCount(m_oApp.DataClient, m_dReportStartDate, m_d3rdQtrStopDate, ISServiceCodes.Advocacy, ReportingFunctions.GetPeopleByServiceOptions.ServicesCompleted, 0, "", 0, True, False, -1, False, -1, "") - (dr("IndAdvocacyQtr1") + dr("IndAdvocacyQtr2"))
            RaiseEventStatusBarIncreaseProgress()

            ' The 3rd-quarter hours window runs from the 2nd-quarter stop to the 3rd-quarter stop.
            dr("CommunityAdvocacyQtr3") = getWorkLogHours(m_d3rdQtrStartDate, m_d3rdQtrStopDate, 1)
            dr("TechnicalAssistanceQtr3") = getWorkLogHours(m_d3rdQtrStartDate, m_d3rdQtrStopDate, 2) 'Any TA (AT VL CMS Backdoor)
            dr("PublicInfoQtr3") = getWorkLogHours(m_d3rdQtrStartDate, m_d3rdQtrStopDate, 3) 'Classroom/Public Training/Info
            dr("OutreachQtr3") = getWorkLogHours(m_d3rdQtrStartDate, m_d3rdQtrStopDate, 4)
            dr("CollaborationQtr3") = getWorkLogHours(m_d3rdQtrStartDate, m_d3rdQtrStopDate, 5)
            RaiseEventStatusBarIncreaseProgress()

            ' The count through the 3rd quarter is reduced by the two earlier quarters' values.
            dr("CommunityTransitionsQtr3") = getPriorityAreaDisCount(m_dReportStartDate, m_d3rdQtrStopDate, 9) - (dr("CommunityTransitionsQtr1") + dr("CommunityTransitionsQtr2")) 'Community Transitions
            RaiseEventStatusBarIncreaseProgress()
            dr("OtherILSkillsQtr3") = getPeepsWOCoreService(m_dReportStartDate, m_d3rdQtrStopDate) - (dr("OtherILSkillsQtr1") + dr("OtherILSkillsQtr2"))
            RaiseEventStatusBarIncreaseProgress()

        End If

        If m_b4thQtr Then
            ' The 4th-quarter cumulative counts run to the report stop date and subtract the three
            ' earlier quarters.
            dr("PeerRelationshipsQtr4") = ReportingFunctions.GetDistinctPeopleByServiceCount(m_oApp.DataClient, m_dReportStartDate, m_d4thQtrStopDate, ISServiceCodes.PeerCounseling, ReportingFunctions.GetPeopleByServiceOptions.ServicesRequested, 0, "", 0, True, False, -1, False, -1, "") - (dr("PeerRelationshipsQtr1") + dr("PeerRelationshipsQtr2") + dr("PeerRelationshipsQtr3"))
            dr("IandRQtr4") = ReportingFunctions.GetDistinctPeopleByServiceCount(m_oApp.DataClient, m_dReportStartDate, m_d4thQtrStopDate, ISServiceCodes.IandR, ReportingFunctions.GetPeopleByServiceOptions.ServicesCompleted, 0, "", 0, True, False, -1, False, -1, "") - (dr("IandRQtr1") + dr("IandRQtr2") + dr("IandRQtr3"))
            dr("ILSkillsQtr4") = ReportingFunctions.GetDistinctPeopleByServiceCount(m_oApp.DataClient, m_dReportStartDate, m_d4thQtrStopDate, ISServiceCodes.SkillsTraining, ReportingFunctions.GetPeopleByServiceOptions.ServicesCompleted, 0, "", 0, True, False, -1, False, -1, "") - (dr("ILSkillsQtr1") + dr("ILSkillsQtr2") + dr("ILSkillsQtr3"))
            dr("IndAdvocacyQtr4") = ReportingFunctions.GetDistinctPeopleByServiceCount(m_oApp.DataClient, m_dReportStartDate, m_d4thQtrStopDate, ISServiceCodes.Advocacy, ReportingFunctions.GetPeopleByServiceOptions.ServicesCompleted, 0, "", 0, True, False, -1, False, -1, "") - (dr("IndAdvocacyQtr1") + dr("IndAdvocacyQtr2") + dr("IndAdvocacyQtr3"))
            RaiseEventStatusBarIncreaseProgress()

            ' The 4th-quarter hours window runs from the 3rd-quarter stop to the report stop date.
            dr("CommunityAdvocacyQtr4") = getWorkLogHours(m_d4thQtrStartDate, m_d4thQtrStopDate, 1)
            dr("TechnicalAssistanceQtr4") = getWorkLogHours(m_d4thQtrStartDate, m_d4thQtrStopDate, 2) 'Any TA (AT VL CMS Backdoor)
            dr("PublicInfoQtr4") = getWorkLogHours(m_d4thQtrStartDate, m_d4thQtrStopDate, 3) 'Classroom/Public Training/Info
            dr("OutreachQtr4") = getWorkLogHours(m_d4thQtrStartDate, m_d4thQtrStopDate, 4)
            dr("CollaborationQtr4") = getWorkLogHours(m_d4thQtrStartDate, m_d4thQtrStopDate, 5)
            RaiseEventStatusBarIncreaseProgress()

            dr("CommunityTransitionsQtr4") = getPriorityAreaDisCount(m_dReportStartDate, m_d4thQtrStopDate, 9) - (dr("CommunityTransitionsQtr1") + dr("CommunityTransitionsQtr2") + dr("CommunityTransitionsQtr3")) 'Community Transitions
            RaiseEventStatusBarIncreaseProgress()
            dr("OtherILSkillsQtr4") = getPeepsWOCoreService(m_dReportStartDate, m_d4thQtrStopDate) - (dr("OtherILSkillsQtr1") + dr("OtherILSkillsQtr2") + dr("OtherILSkillsQtr3"))
            RaiseEventStatusBarIncreaseProgress()
        End If

        ' The row joins the table only after every quarter has been filled; ExcelDump reads it as
        ' row 0.
        m_dsData.Tables("MIQTRDATA").Rows.Add(dr)
    End Sub 'CalculateReport

    ''' <summary>
    ''' Sums the work-log hours dated within [start, stop) for community goals of one activity ID
    ''' whose span overlaps the window. A goal overlaps when it started before the stop and is
    ''' either unfinished or finished after the start. Dates are inserted as literals formatted by
    ''' the data client.
    ''' </summary>
    Private Function getWorkLogHours(ByVal _startDate As Date, ByVal _stopDate As Date, ByVal _commActCodeID As Integer) As Decimal
        Dim sSQL As String = "SELECT Sum((SELECT Sum(Hours) FROM [Work Log] WHERE [Work Log].CommunityGoalHID=[Community Goal History].HID AND Date>=" & m_oApp.DataClient.FormatDate(_startDate, False) & " AND DATE <" & m_oApp.DataClient.FormatDate(_stopDate, False) & ")) AS Hours FROM [Community Goal History] INNER JOIN [Community Activity Codes] ON [Community Goal History].ActivityID = [Community Activity Codes].ActivityID WHERE (([Community Goal History].GoalStartDate<" & m_oApp.DataClient.FormatDate(_stopDate, False) & ") AND ([Community Goal History].GoalFinishDate Is Null Or [Community Goal History].GoalFinishDate>" & m_oApp.DataClient.FormatDate(_startDate, False) & ") AND ([Community Goal History].ActivityID =" & _commActCodeID & "));"

        Dim oHours As Object = m_oApp.DataClient.ExecuteScalar(sSQL)
        ' A null sum, meaning no matching goals or logs, becomes 0 hours.
        If IsDBNull(oHours) OrElse IsNothing(oHours) Then oHours = 0
        Return CType(oHours, Decimal)
    End Function

    ''' <summary>
    ''' Counts the distinct people with consumer history under a priority area in [start, stop),
    ''' then adds the distinct people with referrals requested under that area in the same window.
    ''' The two counts are added rather than merged, so a person found in both tables counts twice.
    ''' </summary>
    Public Function getPriorityAreaDisCount(ByVal _StartDate As Date, _
       ByVal _StopDate As Date, ByVal _PriorityAreaID As Integer) As Integer
        Dim iCount As Integer = 0
        Dim sSQL As String = "Select Count(PersonID) from (" & _
            "Select Distinct personID from [Consumer History] where PriorityAreaID =" & _
            _PriorityAreaID & " And [Date] >=" & m_oApp.DataClient.FormatDate(_StartDate, False) & _
            " And [Date] <" & m_oApp.DataClient.FormatDate(_StopDate, False) & ");"

        Dim oMiscCount As Object = m_oApp.DataClient.ExecuteScalar(sSQL)
        ' A null result counts as 0; the second query is handled the same way.
        If IsDBNull(oMiscCount) OrElse IsNothing(oMiscCount) Then oMiscCount = 0
        iCount = CType(oMiscCount, Integer)

        sSQL = "Select Count(PersonID) from (" & _
            "Select Distinct personID from [People-Services-Referrals Junction] where PriorityAreaID =" & _
            _PriorityAreaID & " And [RequestDate] >=" & m_oApp.DataClient.FormatDate(_StartDate, False) & _
            " And [RequestDate] <" & m_oApp.DataClient.FormatDate(_StopDate, False) & ");"

        oMiscCount = m_oApp.DataClient.ExecuteScalar(sSQL)
        If IsDBNull(oMiscCount) OrElse IsNothing(oMiscCount) Then oMiscCount = 0
        iCount += CType(oMiscCount, Integer)

        Return iCount
    End Function

    ''' <summary>
    ''' Counts the distinct people who, within [start, stop), have either a consumer history entry
    ''' whose service's ISServiceCode is outside 1, 8, 9 and 12, or a service referral ending in the
    ''' window whose service code is outside that set. The left joins keep every person, but the
    ''' WHERE tests drop anyone without a qualifying history entry or referral.
    ''' </summary>
    Public Function getPeepsWOCoreService(ByVal _StartDate As Date, _
        ByVal _StopDate As Date) As Integer
        Dim sSQL As String
        sSQL = "SELECT Count(PersonID) AS DistinctServiceCount " & _
    "FROM (SELECT DISTINCT People.PersonID FROM (((People LEFT JOIN [People-Services-Referrals Junction] ON People.PersonID = [People-Services-Referrals Junction].PersonID) LEFT JOIN Services ON [People-Services-Referrals Junction].ServiceID = Services.ServiceID) LEFT JOIN ([Consumer History] LEFT JOIN Services AS HistoryServices ON [Consumer History].ServiceID = HistoryServices.ServiceID) ON People.PersonID = [Consumer History].PersonID)  " & _
    "WHERE (((HistoryServices.ISServiceCode not in (1,8,9,12) AND [Consumer History].Date>=" & m_oApp.DataClient.FormatDate(_StartDate, False) & " AND [Consumer History].Date<" & m_oApp.DataClient.FormatDate(_StopDate, False) & ")  " & _
    "OR (Services.ISServiceCode not in (1,8,9,12) AND [People-Services-Referrals Junction].EndDate>=" & m_oApp.DataClient.FormatDate(_StartDate, False) & " AND [People-Services-Referrals Junction].EndDate<" & m_oApp.DataClient.FormatDate(_StopDate, False) & "))))"

        Dim oMiscCount As Object
        oMiscCount = m_oApp.DataClient.ExecuteScalar(sSQL)
        ' A null count becomes 0.
        If IsDBNull(oMiscCount) OrElse IsNothing(oMiscCount) Then oMiscCount = 0
        Return CType(oMiscCount, Integer)
    End Function


End Class
