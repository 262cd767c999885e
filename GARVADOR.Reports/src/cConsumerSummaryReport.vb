Option Explicit On 

Imports GARVADOR.Core
Imports fenvibex.DataTools
Imports System.Collections.Specialized
Imports GARVADOR.Core.Constants

''' <summary>
''' Builds the consumer summary workbook for one reporting period. The constructor reads the
''' arguments, loads the lookup tables and creates the empty report tables. DoReport then sorts
''' people into consumer and I&amp;R rows, fills the per-service and goal tables, and ExcelDump
''' copies each table onto its own sheet of a template workbook. One of four collection modes
''' applies, tested in this order: Chapter 2 (people with BFS grant history), NY ACCES (everyone,
''' under New York rules), all grants (GrantIDs absent or 0), and a single grant.
''' </summary>
<CLSCompliant(False)> Public Class cConsumerSummaryReport
    Inherits GARVADOR.Reports.cReportBase

    ''' <summary>
    ''' Range on the Demographics sheet that holds the IsAT and ATGoals columns. Detail's columns
    ''' are written from column A in table order, and those two are the 20th and 21st, which are T
    ''' and U. ExcelDump deletes this range outside California, where analyzeConsumer leaves both
    ''' empty. Adding or removing a Detail column before IsAT shifts them, and this constant has to
    ''' move with them.
    ''' </summary>
    Const CONST_ATColumns As String = "T:U"

    ''' <summary>
    ''' First day of the period, inclusive; every period query compares against it with &gt;=.
    ''' </summary>
    Protected m_dThisStartDate As Date
    ''' <summary>
    ''' The day after the requested stop date. The constructor adds one day so queries can use &lt;
    ''' as an exclusive bound and still take in the whole last day. Code that needs the last day
    ''' itself, such as the Summary heading and the employment status lookup, subtracts the day
    ''' again.
    ''' </summary>
    Protected m_dThisStopDate As Date
    ''' <summary>
    ''' Together with m_dLastStopDate this marks the year before the period, ending where the period
    ''' starts. CollectData_GetConsumers treats a person as carried over when they were active in
    ''' this window, had not been inactivated before it ended, and did not become a consumer
    ''' afterwards.
    ''' </summary>
    Protected m_dLastStartDate As Date
    Protected m_dLastStopDate As Date
    ''' <summary>
    ''' Holds the ten tables made by BuildDataSet. Each analyze and CollectData method appends rows
    ''' to it, ExcelDump reads it, and DoReport disposes it and sets it to Nothing at the end.
    ''' </summary>
    Protected m_dsCILRDataSet As DataSet
    Protected m_oPeople As cColPerson
    ''' <summary>
    ''' People whose goals go to the Consumer Goals sheet. Only the all-grants loop and the
    ''' single-grant/Chapter 2 loop of CollectData_GetConsumers fill it, so it stays empty in NY
    ''' ACCES mode, where that step is skipped and the sheet is hidden.
    ''' </summary>
    Protected m_AllConsumerTypePeople As cColPerson
    ''' <summary>
    ''' The people whose ADP flag CollectData_DisabilityDetail reads. CollectData_GetConsumers sets
    ''' it in NY ACCES and all-grants modes, and SetActiveDuringPeriod sets it in the other two, so
    ''' it exists in every mode before step 7 runs.
    ''' </summary>
    Protected m_AllPeople As cColPerson
    ''' <summary>
    ''' Set to 1 for an automatic saved run and to the logged-in user's ID otherwise.
    ''' </summary>
    Protected m_iUserID As Integer
    ''' <summary>
    ''' ID of the application's anonymous person. It is passed to GetDistinctPeopleByService, and
    ''' CollectData_RSAServices uses it to add one summary row of anonymous I&amp;R contacts.
    ''' </summary>
    Protected m_iAnonymousID As Integer
    ''' <summary>
    ''' Lookup copies loaded once by the constructor and searched by StateName, CountyName,
    ''' StaffInitials and CommFormat, so building a row needs no query for these names.
    ''' </summary>
    Private m_dtStates As DataTable
    Private m_dtCounties As DataTable
    Private m_dtStaffInitials As DataTable
    Private m_dtCommFormats As DataTable
    ''' <summary>
    ''' Goal collections keyed by person ID, filled lazily by ConsumerGoals so that each person's
    ''' goals are queried at most once per run.
    ''' </summary>
    Private m_hshConsumerGoals As Hashtable = New Hashtable
    ''' <summary>
    ''' Grant taken from the GrantIDs argument. A value of 0 means no single grant was chosen and
    ''' selects the all-grants branch of CollectData_GetConsumers.
    ''' </summary>
    Private m_iGrantID As Integer = 0
    Private m_Chapter2 As Boolean
    ''' <summary>
    ''' When set, each row's name, address, phones and email are written blank, while the person ID,
    ''' city, state, zip and county still appear.
    ''' </summary>
    Private m_AnonResults As Boolean
    ''' <summary>
    ''' When set, step 7 adds case notes to the Notes table and ExcelDump fills the Notes sheet;
    ''' otherwise that sheet is hidden.
    ''' </summary>
    Private m_IncludeNotes As Boolean
    ''' <summary>
    ''' NY ACCES mode changes how people are classified, skips steps 2, 3, 5 and 6, counts services
    ''' by state service code, and hides the sheets those steps would fill.
    ''' </summary>
    Private m_bNYACCES As Boolean
    ''' <summary>
    ''' A saved run records user ID 1, writes "Generated Automatically" on the Summary sheet, and
    ''' saves the workbook with Excel hidden instead of showing it.
    ''' </summary>
    Private m_bSaveCopy As Boolean

    ''' <summary>
    ''' Always False; this report never offers a mailing list.
    ''' </summary>
    Overrides ReadOnly Property MailingListSupported() As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Exposes the report tables. They exist from construction until DoReport finishes, after which
    ''' this property returns Nothing.
    ''' </summary>
    ReadOnly Property DataSet() As System.Data.DataSet
        Get
            Return m_dsCILRDataSet
        End Get
    End Property

    ''' <summary>
    ''' Returns the person's goal history for the period, querying only on the first request and
    ''' serving the cached collection afterwards. analyzeConsumer (California AT goal count) and
    ''' CollectData_ConsumerGoals both call it, so a consumer's goals are loaded once even when both
    ''' need them. The exclusive stop date is passed as the end of the period.
    ''' </summary>
    Private ReadOnly Property ConsumerGoals(ByVal PersonID As Integer) As cColConsumerGoalHistory
        Get
            If Not m_hshConsumerGoals.Contains(PersonID) Then
                Dim col As New cColConsumerGoalHistory(m_oApp.DataClient, m_oApp.IsReplica)
                col.CollectByPersonIDDuringPeriod(PersonID, m_dThisStartDate, m_dThisStopDate, 0)
                m_hshConsumerGoals.Add(PersonID, col)
            End If
            Return CType(m_hshConsumerGoals(PersonID), cColConsumerGoalHistory)

        End Get
    End Property

    ''' <summary>
    ''' Returns the state code for a state ID, or "" when the lookup table is absent, the ID is
    ''' DBNull, no row matches, or the code is null. The parameter is untyped, so the comparison
    ''' with Nothing is late-bound, and an ID of 0 equals Nothing and also yields "".
    ''' </summary>
    Private ReadOnly Property StateName(ByVal stateID) As String
        Get
            Dim sTempState As String
            Dim rTempState() As DataRow
            sTempState = ""

            If Not m_dtStates Is Nothing Then
                If Not IsDBNull(stateID) AndAlso stateID <> Nothing Then
                    ' The ID is concatenated into a DataTable filter expression, so it must be
                    ' numeric text for the filter to parse.
                    rTempState = m_dtStates.Select("StateID = " & stateID.ToString())
                    If rTempState.Length > 0 Then
                        If Not IsDBNull(rTempState(0)("StateCode")) Then
                            sTempState = CStr(rTempState(0)("StateCode"))
                        End If
                    End If
                End If
            End If

            Return sTempState

        End Get
    End Property

    ''' <summary>
    ''' Returns the county name for a county ID under the same rules as StateName. IDs come from
    ''' CountyIDByReportDate, so a county of 0 gives "".
    ''' </summary>
    Private ReadOnly Property CountyName(ByVal countyID) As String
        Get
            Dim sTempCounty As String
            Dim rTempCounty() As DataRow
            sTempCounty = ""

            If Not IsDBNull(countyID) AndAlso countyID <> Nothing Then
                If Not m_dtCounties Is Nothing Then
                    rTempCounty = m_dtCounties.Select("CountyID = " & countyID.ToString())
                    If rTempCounty.Length > 0 Then
                        If Not IsDBNull(rTempCounty(0)("County")) Then
                            sTempCounty = CStr(rTempCounty(0)("County"))
                        End If
                    End If
                End If
            End If

            Return sTempCounty

        End Get
    End Property

    ''' <summary>
    ''' Returns a staff member's initials from the [Database Users] copy, or "" for DBNull, 0, an
    ''' unknown user or null initials.
    ''' </summary>
    Private ReadOnly Property StaffInitials(ByVal UserID) As String
        Get
            Dim sTempInitial As String
            Dim rTempInitial() As DataRow
            sTempInitial = ""

            If Not IsDBNull(UserID) AndAlso UserID <> Nothing Then
                If Not m_dtStaffInitials Is Nothing Then
                    rTempInitial = m_dtStaffInitials.Select("UserID = " & UserID.ToString())
                    If rTempInitial.Length > 0 Then
                        If Not IsDBNull(rTempInitial(0)("Initials")) Then
                            sTempInitial = CStr(rTempInitial(0)("Initials"))
                        End If
                    End If
                End If
            End If

            Return sTempInitial

        End Get
    End Property

    ''' <summary>
    ''' Returns the communication format description. Unlike the other lookups there is no
    ''' comparison with Nothing, so an ID of 0 is looked up and returns a description if a row with
    ''' that ID exists.
    ''' </summary>
    Private ReadOnly Property CommFormat(ByVal commFormatID) As String
        Get
            Dim sTempFormat As String
            Dim rTempFormat() As DataRow
            sTempFormat = ""

            If Not IsDBNull(commFormatID) Then
                If Not m_dtCommFormats Is Nothing Then
                    rTempFormat = m_dtCommFormats.Select("CommFormatID = " & commFormatID.ToString())
                    If rTempFormat.Length > 0 Then
                        If Not IsDBNull(rTempFormat(0)("Description")) Then
                            sTempFormat = CStr(rTempFormat(0)("Description"))
                        End If
                    End If
                End If
            End If

            Return sTempFormat

        End Get
    End Property


    ''' <summary>
    ''' Finds the county already written for a person, so later tables reuse the county on that
    ''' person's Detail or IandRDetail row instead of querying again. It only sees rows added so
    ''' far, which is why DoReport runs CollectData_GetConsumers first. Callers fall back to
    ''' CountyIDByReportDate when this returns "".
    ''' </summary>
    Private ReadOnly Property PersonCounty(ByVal _PersonID) As String
        Get
            Dim sTempCounty As String
            Dim rTempCounty() As DataRow
            sTempCounty = ""

            If Not IsDBNull(_PersonID) AndAlso _PersonID <> Nothing Then
                If Not m_dsCILRDataSet.Tables("Detail") Is Nothing Then
                    ' DBID is a string column, so the ID is quoted in the filter.
                    rTempCounty = m_dsCILRDataSet.Tables("Detail").Select("DBID = '" & _PersonID & "'")
                    If rTempCounty.Length > 0 Then
                        If Not IsDBNull(rTempCounty(0)("County")) Then
                            sTempCounty = rTempCounty(0)("County").ToString
                        End If
                    End If
                    ' IandRDetail is searched only when there is no Detail row at all. A Detail
                    ' row with an empty county returns "" without trying IandRDetail.
                    If rTempCounty.Length = 0 Then
                        If Not m_dsCILRDataSet.Tables("IandRDetail") Is Nothing Then
                            rTempCounty = m_dsCILRDataSet.Tables("IandRDetail").Select("DBID = '" & _PersonID & "'")
                            If rTempCounty.Length > 0 Then
                                If Not IsDBNull(rTempCounty(0)("County")) Then
                                    sTempCounty = rTempCounty(0)("County").ToString
                                End If
                            End If
                        End If
                    End If
                End If
            End If

            Return sTempCounty

        End Get
    End Property

    ''' <summary>
    ''' The optional flags select the report mode and output. StartDate and StopDate must be present
    ''' and parse as dates, or construction throws. BuildDataSet and the lookup loads run here, so
    ''' the tables and lookups are ready before DoReport.
    ''' </summary>
    Public Sub New(ByVal _oApp As IApplication, ByVal _oReportArgs As System.Collections.Specialized.NameValueCollection, _
    Optional ByVal _Chapter2 As Boolean = False, Optional ByVal _AnonResults As Boolean = False, _
    Optional ByVal _IncludeNotes As Boolean = False, Optional ByVal _NYACCES As Boolean = False, Optional ByVal _SaveReport As Boolean = False)

        MyBase.New(_oApp, _oReportArgs)

        m_dThisStartDate = CDate(m_oReportArgs.Get("StartDate"))
        ' One day is added so that period queries can use < m_dThisStopDate and still include all
        ' of the requested last day.
        m_dThisStopDate = CDate(m_oReportArgs.Get("StopDate")).AddDays(1)
        ' For saved runs user ID 1 is used in place of the current user's.
        If _SaveReport = True Then
            m_iUserID = 1
        Else
            m_iUserID = _oApp.User.UserID
        End If
        m_iAnonymousID = m_oApp.AnonPersonID
        m_dLastStopDate = m_dThisStartDate
        ' The comparison window is exactly one year back from the period start.
        m_dLastStartDate = m_dLastStopDate.AddYears(-1)
        m_Chapter2 = _Chapter2
        m_bNYACCES = _NYACCES
        m_bSaveCopy = _SaveReport
        m_AnonResults = _AnonResults
        m_IncludeNotes = _IncludeNotes
        ' Val reads only the leading number of GrantIDs. A missing or non-numeric argument gives 0
        ' (all grants), and a list such as "3,5" gives 3, because Val stops at the comma.
        m_iGrantID = CInt(Val(m_oReportArgs.Get("GrantIDs")))

        m_oPeople = New cColPerson(_oApp.DataClient, False)
        m_dsCILRDataSet = New DataSet
        ' The tables must exist before any analyze method calls NewRow on them.
        BuildDataSet()

        ' Each lookup is filled into a temporary DataSet and copied out, so the kept table stands
        ' alone after the temporary set is disposed.
        Dim da As IDbDataAdapter = m_oApp.DataClient.DataAdapter("select StateID, StateCode from [States]")
        Dim oDS As DataSet
        oDS = New DataSet
        da.Fill(oDS)
        m_dtStates = oDS.Tables(0).Copy
        oDS.Dispose()

        da = m_oApp.DataClient.DataAdapter("select CountyID, StateID, County from [Counties]")
        oDS = New DataSet
        da.Fill(oDS)
        m_dtCounties = oDS.Tables(0).Copy
        oDS.Dispose()

        da = m_oApp.DataClient.DataAdapter("select UserID, Initials from [Database Users]")
        oDS = New DataSet
        da.Fill(oDS)
        m_dtStaffInitials = oDS.Tables(0).Copy
        oDS.Dispose()

        da = m_oApp.DataClient.DataAdapter("select CommFormatID, [Description] from [Comm Format Codes]")
        oDS = New DataSet
        da.Fill(oDS)
        m_dtCommFormats = oDS.Tables(0).Copy
        oDS.Dispose()

    End Sub

    ''' <summary>
    ''' Creates the ten report tables. Every column is a String defaulting to "", so cells never
    ''' hold DBNull and numbers or dates assigned later are stored as text. ExcelDump writes columns
    ''' by position from column A, so the order here is the sheet layout, and the templates'
    ''' headings must follow it.
    ''' </summary>
    Private Sub BuildDataSet()

        Dim dt As DataTable
        Dim dc As DataColumnCollection
        Dim dcol As DataColumn

        ' Detail receives one row per consumer from analyzeConsumer and becomes the Demographics
        ' sheet.
        dt = New DataTable
        dt.TableName = "Detail"
        dc = dt.Columns
        dcol = dc.Add("DBID", System.Type.GetType("System.String"))
        dcol.DefaultValue = ""
        dcol = dc.Add("Name", System.Type.GetType("System.String"))
        dcol.DefaultValue = ""
        dcol = dc.Add("HomePhone", System.Type.GetType("System.String"))
        dcol.DefaultValue = ""
        dcol = dc.Add("WorkPhone", System.Type.GetType("System.String"))
        dcol.DefaultValue = ""
        dcol = dc.Add("Status", System.Type.GetType("System.String"))
        dcol.DefaultValue = ""
        dcol = dc.Add("InitialEntry", System.Type.GetType("System.String"))
        dcol.DefaultValue = ""
        dcol = dc.Add("BecameConsumer", System.Type.GetType("System.String"))
        dcol.DefaultValue = ""
        dcol = dc.Add("InactiveDate", System.Type.GetType("System.String"))
        dcol.DefaultValue = ""
        dcol = dc.Add("Inactive", System.Type.GetType("System.String"))
        dcol.DefaultValue = ""
        dcol = dc.Add("InactiveReason", System.Type.GetType("System.String"))
        dcol.DefaultValue = ""
        dcol = dc.Add("ILP", System.Type.GetType("System.String"))
        dcol.DefaultValue = ""
        dcol = dc.Add("Age", System.Type.GetType("System.String"))
        dcol.DefaultValue = ""
        dcol = dc.Add("Gender", System.Type.GetType("System.String"))
        dcol.DefaultValue = ""
        dcol = dc.Add("HeadofHousehold", System.Type.GetType("System.String"))
        dcol.DefaultValue = ""
        dcol = dc.Add("Ethnicity", System.Type.GetType("System.String"))
        dcol.DefaultValue = ""
        dcol = dc.Add("Race", System.Type.GetType("System.String"))
        dcol.DefaultValue = ""
        dcol = dc.Add("Disability", System.Type.GetType("System.String"))
        dcol.DefaultValue = ""
        dcol = dc.Add("RSADisability", System.Type.GetType("System.String"))
        dcol.DefaultValue = ""
        dcol = dc.Add("StateDisability", System.Type.GetType("System.String"))
        dcol.DefaultValue = ""
        ' IsAT and ATGoals are columns T and U of Demographics; see CONST_ATColumns.
        dcol = dc.Add("IsAT", System.Type.GetType("System.String"))
        dcol.DefaultValue = ""
        dcol = dc.Add("ATGoals", System.Type.GetType("System.String"))
        dcol.DefaultValue = ""
        dcol = dc.Add("AnnualIncome", System.Type.GetType("System.String"))
        dcol.DefaultValue = ""
        dcol = dc.Add("TotalContacts", System.Type.GetType("System.String"))
        dcol.DefaultValue = ""
        dcol = dc.Add("TotalServiceHours", System.Type.GetType("System.String"))
        dcol.DefaultValue = ""
        dcol = dc.Add("EmploymentStatus", System.Type.GetType("System.String"))
        dcol.DefaultValue = ""
        dcol = dc.Add("EducationLevel", System.Type.GetType("System.String"))
        dcol.DefaultValue = ""
        dcol = dc.Add("Address", System.Type.GetType("System.String"))
        dcol.DefaultValue = ""
        dcol = dc.Add("City", System.Type.GetType("System.String"))
        dcol.DefaultValue = ""
        dcol = dc.Add("State", System.Type.GetType("System.String"))
        dcol.DefaultValue = ""
        dcol = dc.Add("Zip", System.Type.GetType("System.String"))
        dcol.DefaultValue = ""
        dcol = dc.Add("County", System.Type.GetType("System.String"))
        dcol.DefaultValue = ""
        dcol = dc.Add("Email", System.Type.GetType("System.String"))
        dcol.DefaultValue = ""
        dcol = dc.Add("CommFormat", System.Type.GetType("System.String"))
        dcol.DefaultValue = ""
        dcol = dc.Add("Staff", System.Type.GetType("System.String"))
        dcol.DefaultValue = ""
        dcol = dc.Add("QCStatus", System.Type.GetType("System.String"))
        dcol.DefaultValue = ""
        dcol = dc.Add("RecentStaff", System.Type.GetType("System.String"))
        dcol.DefaultValue = ""
        dcol = dc.Add("RecentCaseNote", System.Type.GetType("System.String"))
        dcol.DefaultValue = ""
        dcol = dc.Add("Veteran", System.Type.GetType("System.String"))
        dcol.DefaultValue = ""
        dcol = dc.Add("FamilySize", System.Type.GetType("System.String"))
        dcol.DefaultValue = ""
        dcol = dc.Add("VoterStatus", System.Type.GetType("System.String"))
        dcol.DefaultValue = ""
        m_dsCILRDataSet.Tables.Add(dt)

        ' RSAServices receives one row per person per 704 service code, plus an optional anonymous
        ' I&R summary row.
        dt = New DataTable
        dt.TableName = "RSAServices"
        dc = dt.Columns
        dcol = dc.Add("PersonID", System.Type.GetType("System.String"))
        dcol.DefaultValue = ""
        dcol = dc.Add("Name", System.Type.GetType("System.String"))
        dcol.DefaultValue = ""
        dcol = dc.Add("Service", System.Type.GetType("System.String"))
        dcol.DefaultValue = ""
        dcol = dc.Add("Contacts", System.Type.GetType("System.String"))
        dcol.DefaultValue = ""
        dcol = dc.Add("Hours", System.Type.GetType("System.String"))
        dcol.DefaultValue = ""
        dcol = dc.Add("Zip", System.Type.GetType("System.String"))
        dcol.DefaultValue = ""
        dcol = dc.Add("City", System.Type.GetType("System.String"))
        dcol.DefaultValue = ""
        dcol = dc.Add("County", System.Type.GetType("System.String"))
        dcol.DefaultValue = ""
        m_dsCILRDataSet.Tables.Add(dt)

        ' ServicesDetail receives one row per person per service (or per state service code in NY
        ' ACCES mode). Service and 704Service are columns D and E, which ExcelDump deletes in NY
        ' ACCES mode, where they stay empty.
        dt = New DataTable
        dt.TableName = "ServicesDetail"
        dc = dt.Columns
        dcol = dc.Add("PersonID", System.Type.GetType("System.String"))
        dcol.DefaultValue = ""
        dcol = dc.Add("Name", System.Type.GetType("System.String"))
        dcol.DefaultValue = ""
        dcol = dc.Add("ContactType", System.Type.GetType("System.String"))
        dcol.DefaultValue = ""
        dcol = dc.Add("Service", System.Type.GetType("System.String"))
        dcol.DefaultValue = ""
        dcol = dc.Add("704Service", System.Type.GetType("System.String"))
        dcol.DefaultValue = ""
        dcol = dc.Add("StateService", System.Type.GetType("System.String"))
        dcol.DefaultValue = ""
        dcol = dc.Add("Contacts", System.Type.GetType("System.String"))
        dcol.DefaultValue = ""
        dcol = dc.Add("Hours", System.Type.GetType("System.String"))
        dcol.DefaultValue = ""
        dcol = dc.Add("Zip", System.Type.GetType("System.String"))
        dcol.DefaultValue = ""
        dcol = dc.Add("City", System.Type.GetType("System.String"))
        dcol.DefaultValue = ""
        dcol = dc.Add("County", System.Type.GetType("System.String"))
        dcol.DefaultValue = ""
        m_dsCILRDataSet.Tables.Add(dt)

        ' ConsumerGoals receives one row per goal of each person in m_AllConsumerTypePeople.
        dt = New DataTable
        dt.TableName = "ConsumerGoals"
        dc = dt.Columns
        dcol = dc.Add("PersonID", System.Type.GetType("System.String"))
        dcol.DefaultValue = ""
        dcol = dc.Add("Name", System.Type.GetType("System.String"))
        dcol.DefaultValue = ""
        dcol = dc.Add("Type", System.Type.GetType("System.String"))
        dcol.DefaultValue = ""
        dcol = dc.Add("AccessCategory", System.Type.GetType("System.String"))
        dcol.DefaultValue = ""
        dcol = dc.Add("Met", System.Type.GetType("System.String"))
        dcol.DefaultValue = ""
        dcol = dc.Add("Start", System.Type.GetType("System.String"))
        dcol.DefaultValue = ""
        dcol = dc.Add("Finish", System.Type.GetType("System.String"))
        dcol.DefaultValue = ""
        dcol = dc.Add("Dropped", System.Type.GetType("System.String"))
        dcol.DefaultValue = ""
        dcol = dc.Add("Staff", System.Type.GetType("System.String"))
        dcol.DefaultValue = ""
        dcol = dc.Add("AT", System.Type.GetType("System.String"))
        dcol.DefaultValue = ""
        dcol = dc.Add("Zip", System.Type.GetType("System.String"))
        dcol.DefaultValue = ""
        dcol = dc.Add("City", System.Type.GetType("System.String"))
        dcol.DefaultValue = ""
        dcol = dc.Add("County", System.Type.GetType("System.String"))
        dcol.DefaultValue = ""
        dcol = dc.Add("GoalDescription", System.Type.GetType("System.String"))
        dcol.DefaultValue = ""
        m_dsCILRDataSet.Tables.Add(dt)

        ' CommunityGoals receives one row per community goal in the period, with no link to a
        ' person.
        dt = New DataTable
        dt.TableName = "CommunityGoals"
        dc = dt.Columns
        dcol = dc.Add("Activity", System.Type.GetType("System.String"))
        dcol.DefaultValue = ""
        dcol = dc.Add("Type", System.Type.GetType("System.String"))
        dcol.DefaultValue = ""
        dcol = dc.Add("Met", System.Type.GetType("System.String"))
        dcol.DefaultValue = ""
        dcol = dc.Add("Start", System.Type.GetType("System.String"))
        dcol.DefaultValue = ""
        dcol = dc.Add("Finish", System.Type.GetType("System.String"))
        dcol.DefaultValue = ""
        dcol = dc.Add("Dropped", System.Type.GetType("System.String"))
        dcol.DefaultValue = ""
        m_dsCILRDataSet.Tables.Add(dt)

        ' IandRDetail receives people counted outside the consumer count; it is written to the
        ' "Other People" sheet and is the second source searched by PersonCounty.
        dt = New DataTable
        dt.TableName = "IandRDetail"
        dc = dt.Columns
        dcol = dc.Add("DBID", System.Type.GetType("System.String"))
        dcol.DefaultValue = ""
        dcol = dc.Add("Name", System.Type.GetType("System.String"))
        dcol.DefaultValue = ""
        dcol = dc.Add("ContactType", System.Type.GetType("System.String"))
        dcol.DefaultValue = ""
        dcol = dc.Add("Age", System.Type.GetType("System.String"))
        dcol.DefaultValue = ""
        dcol = dc.Add("Gender", System.Type.GetType("System.String"))
        dcol.DefaultValue = ""
        dcol = dc.Add("HomePhone", System.Type.GetType("System.String"))
        dcol.DefaultValue = ""
        dcol = dc.Add("WorkPhone", System.Type.GetType("System.String"))
        dcol.DefaultValue = ""
        dcol = dc.Add("Email", System.Type.GetType("System.String"))
        dcol.DefaultValue = ""
        dcol = dc.Add("Ethnicity", System.Type.GetType("System.String"))
        dcol.DefaultValue = ""
        dcol = dc.Add("Race", System.Type.GetType("System.String"))
        dcol.DefaultValue = ""
        dcol = dc.Add("Disability", System.Type.GetType("System.String"))
        dcol.DefaultValue = ""
        dcol = dc.Add("RSADisability", System.Type.GetType("System.String"))
        dcol.DefaultValue = ""
        dcol = dc.Add("StateDisability", System.Type.GetType("System.String"))
        dcol.DefaultValue = ""
        dcol = dc.Add("TotalContacts", System.Type.GetType("System.String"))
        dcol.DefaultValue = ""
        dcol = dc.Add("TotalServiceHours", System.Type.GetType("System.String"))
        dcol.DefaultValue = ""
        dcol = dc.Add("Address", System.Type.GetType("System.String"))
        dcol.DefaultValue = ""
        dcol = dc.Add("City", System.Type.GetType("System.String"))
        dcol.DefaultValue = ""
        dcol = dc.Add("State", System.Type.GetType("System.String"))
        dcol.DefaultValue = ""
        dcol = dc.Add("Zip", System.Type.GetType("System.String"))
        dcol.DefaultValue = ""
        dcol = dc.Add("County", System.Type.GetType("System.String"))
        dcol.DefaultValue = ""
        dcol = dc.Add("CommFormat", System.Type.GetType("System.String"))
        dcol.DefaultValue = ""
        dcol = dc.Add("Staff", System.Type.GetType("System.String"))
        dcol.DefaultValue = ""
        m_dsCILRDataSet.Tables.Add(dt)

        ' UnduplicatedServed receives one row per person active during the period, from
        ' CollectData_DisabilityDetail.
        dt = New DataTable
        dt.TableName = "UnduplicatedServed"
        dc = dt.Columns
        dcol = dc.Add("DBID", System.Type.GetType("System.String"))
        dcol.DefaultValue = ""
        dcol = dc.Add("Name", System.Type.GetType("System.String"))
        dcol.DefaultValue = ""
        dcol = dc.Add("Disability", System.Type.GetType("System.String"))
        dcol.DefaultValue = ""
        dcol = dc.Add("Address", System.Type.GetType("System.String"))
        dcol.DefaultValue = ""
        dcol = dc.Add("City", System.Type.GetType("System.String"))
        dcol.DefaultValue = ""
        dcol = dc.Add("Zip", System.Type.GetType("System.String"))
        dcol.DefaultValue = ""
        dcol = dc.Add("County", System.Type.GetType("System.String"))
        dcol.DefaultValue = ""
        dcol = dc.Add("Phone", System.Type.GetType("System.String"))
        dcol.DefaultValue = ""
        dcol = dc.Add("Status", System.Type.GetType("System.String"))
        dcol.DefaultValue = ""
        dcol = dc.Add("TotalContacts", System.Type.GetType("System.String"))
        dcol.DefaultValue = ""
        dcol = dc.Add("TotalServiceHours", System.Type.GetType("System.String"))
        dcol.DefaultValue = ""
        m_dsCILRDataSet.Tables.Add(dt)

        ' Disability1 to Disability10 hold up to ten disability names per person, in the order set
        ' by analyzeDisabilities.
        dt = New DataTable
        dt.TableName = "DisabilityDetail"
        dc = dt.Columns
        dcol = dc.Add("DBID", System.Type.GetType("System.String"))
        dcol.DefaultValue = ""
        dcol = dc.Add("Name", System.Type.GetType("System.String"))
        dcol.DefaultValue = ""
        dcol = dc.Add("Status", System.Type.GetType("System.String"))
        dcol.DefaultValue = ""
        dcol = dc.Add("Disability1", System.Type.GetType("System.String"))
        dcol.DefaultValue = ""
        dcol = dc.Add("Disability2", System.Type.GetType("System.String"))
        dcol.DefaultValue = ""
        dcol = dc.Add("Disability3", System.Type.GetType("System.String"))
        dcol.DefaultValue = ""
        dcol = dc.Add("Disability4", System.Type.GetType("System.String"))
        dcol.DefaultValue = ""
        dcol = dc.Add("Disability5", System.Type.GetType("System.String"))
        dcol.DefaultValue = ""
        dcol = dc.Add("Disability6", System.Type.GetType("System.String"))
        dcol.DefaultValue = ""
        dcol = dc.Add("Disability7", System.Type.GetType("System.String"))
        dcol.DefaultValue = ""
        dcol = dc.Add("Disability8", System.Type.GetType("System.String"))
        dcol.DefaultValue = ""
        dcol = dc.Add("Disability9", System.Type.GetType("System.String"))
        dcol.DefaultValue = ""
        dcol = dc.Add("Disability10", System.Type.GetType("System.String"))
        dcol.DefaultValue = ""
        m_dsCILRDataSet.Tables.Add(dt)

        ' Notes receives one row per case note or referral in the period, or one blank-note row
        ' for a person with none.
        dt = New DataTable
        dt.TableName = "Notes"
        dc = dt.Columns
        dcol = dc.Add("DBID", System.Type.GetType("System.String"))
        dcol.DefaultValue = ""
        dcol = dc.Add("Name", System.Type.GetType("System.String"))
        dcol.DefaultValue = ""
        dcol = dc.Add("Status", System.Type.GetType("System.String"))
        dcol.DefaultValue = ""
        dcol = dc.Add("Date", System.Type.GetType("System.String"))
        dcol.DefaultValue = ""
        dcol = dc.Add("Service", System.Type.GetType("System.String"))
        dcol.DefaultValue = ""
        dcol = dc.Add("Notes", System.Type.GetType("System.String"))
        dcol.DefaultValue = ""
        m_dsCILRDataSet.Tables.Add(dt)

        ' Income1..10 and IncomeAmount1..10 hold up to ten income sources and their amounts as
        ' pairs.
        dt = New DataTable
        dt.TableName = "IncomeDetail"
        dc = dt.Columns
        dcol = dc.Add("DBID", System.Type.GetType("System.String"))
        dcol.DefaultValue = ""
        dcol = dc.Add("Name", System.Type.GetType("System.String"))
        dcol.DefaultValue = ""
        dcol = dc.Add("Status", System.Type.GetType("System.String"))
        dcol.DefaultValue = ""
        dcol = dc.Add("Income1", System.Type.GetType("System.String"))
        dcol.DefaultValue = ""
        dcol = dc.Add("IncomeAmount1", System.Type.GetType("System.String"))
        dcol.DefaultValue = ""
        dcol = dc.Add("Income2", System.Type.GetType("System.String"))
        dcol.DefaultValue = ""
        dcol = dc.Add("IncomeAmount2", System.Type.GetType("System.String"))
        dcol.DefaultValue = ""
        dcol = dc.Add("Income3", System.Type.GetType("System.String"))
        dcol.DefaultValue = ""
        dcol = dc.Add("IncomeAmount3", System.Type.GetType("System.String"))
        dcol.DefaultValue = ""
        dcol = dc.Add("Income4", System.Type.GetType("System.String"))
        dcol.DefaultValue = ""
        dcol = dc.Add("IncomeAmount4", System.Type.GetType("System.String"))
        dcol.DefaultValue = ""
        dcol = dc.Add("Income5", System.Type.GetType("System.String"))
        dcol.DefaultValue = ""
        dcol = dc.Add("IncomeAmount5", System.Type.GetType("System.String"))
        dcol.DefaultValue = ""
        dcol = dc.Add("Income6", System.Type.GetType("System.String"))
        dcol.DefaultValue = ""
        dcol = dc.Add("IncomeAmount6", System.Type.GetType("System.String"))
        dcol.DefaultValue = ""
        dcol = dc.Add("Income7", System.Type.GetType("System.String"))
        dcol.DefaultValue = ""
        dcol = dc.Add("IncomeAmount7", System.Type.GetType("System.String"))
        dcol.DefaultValue = ""
        dcol = dc.Add("Income8", System.Type.GetType("System.String"))
        dcol.DefaultValue = ""
        dcol = dc.Add("IncomeAmount8", System.Type.GetType("System.String"))
        dcol.DefaultValue = ""
        dcol = dc.Add("Income9", System.Type.GetType("System.String"))
        dcol.DefaultValue = ""
        dcol = dc.Add("IncomeAmount9", System.Type.GetType("System.String"))
        dcol.DefaultValue = ""
        dcol = dc.Add("Income10", System.Type.GetType("System.String"))
        dcol.DefaultValue = ""
        dcol = dc.Add("IncomeAmount10", System.Type.GetType("System.String"))
        dcol.DefaultValue = ""
        m_dsCILRDataSet.Tables.Add(dt)

    End Sub

    ''' <summary>
    ''' Step 1: chooses the population by mode and writes Detail and IandRDetail rows by classifying
    ''' each person as carried over, new, or not a consumer for this period. It also sets the ADP
    ''' flag that later steps read and fills m_AllConsumerTypePeople for the goals step.
    ''' </summary>
    Private Sub CollectData_GetConsumers()

        Dim oPeople As New cColPerson(m_oApp.DataClient, False)
        m_AllConsumerTypePeople = New cColPerson(m_oApp.DataClient, False)
        Dim GrantFlag As Boolean = False

        If m_Chapter2 Then
            ' Chapter 2 collects by consumer history under the BFS grant and then goes through the
            ' general loop at the end of this method.
            oPeople.CollectByConsumerHistory(m_dThisStartDate, m_dThisStopDate, ReportingFunctions.getBFSGrantID(m_oApp.DataClient), True)
        ElseIf m_bNYACCES Then
            m_AllPeople = New cColPerson(m_oApp.DataClient, False)
            m_AllPeople.CollectAll()
        ElseIf m_iGrantID = 0 Then
            m_AllPeople = New cColPerson(m_oApp.DataClient, False)
            m_AllPeople.CollectAll()
            GrantFlag = True
        Else
            ' A single grant collects only AT consumers, consumers and inactive people with
            ' activity under that grant.
            oPeople.CollectByGrant(m_iGrantID, m_dThisStartDate, m_dThisStopDate, "", _
            New ContactTypes() {ContactTypes.ATConsumer, ContactTypes.Consumer, ContactTypes.Inactive})
        End If

        ' The progress bar gets one step per 20 people plus 2; 400 people give 22 steps. When
        ' m_AllPeople is used, the bar is set up again from that count, because oPeople is then
        ' empty.
        RaiseEventStatusBarInitProgress(CInt(oPeople.Count / 20 + 2))

        If m_bNYACCES Or GrantFlag = True Then
            RaiseEventStatusBarInitProgress(CInt(m_AllPeople.Count / 20 + 2))
        End If

        ' cnt starts at 1 and the bar advances each time it reaches a multiple of 20.
        Dim cnt As Integer = 1

        If m_bNYACCES Then
            Dim oPerson As cPerson

            For Each oPerson In m_AllPeople

                ' ADP is reset for each person so the flag reflects only this period.
                oPerson.ADP = False

                If oPerson.ActiveDuringPeriod(m_dThisStartDate, m_dThisStopDate, False) Then
                    oPerson.ADP = True

                    Select Case oPerson.ContactID
                        Case ContactTypes.Consumer, ContactTypes.Inactive
                            ' Current consumers pass, and so do inactive people whose inactivation
                            ' happened on or after the start, since they were still consumers for
                            ' part of the period.
                            If oPerson.ContactID <> ContactTypes.Inactive OrElse _
                            oPerson.BecameInactiveDuringPeriod(m_dThisStartDate, Date.MaxValue) Then
                                ' New during the period: entered on or after the start and not
                                ' made a consumer after it, or made a consumer within it. For
                                ' example, someone entered before the period but made a consumer
                                ' inside it takes this branch as new, not carried over.
                                If (oPerson.DateEntered >= m_dThisStartDate AndAlso Not oPerson.BecameConsumerDuringPeriod(m_dThisStopDate, Date.MaxValue)) OrElse oPerson.BecameConsumerDuringPeriod(m_dThisStartDate, m_dThisStopDate) Then
                                    'carried over or new during
                                    analyzeConsumer(oPerson, False)
                                ElseIf oPerson.BecameConsumerDuringPeriod(m_dThisStopDate, Date.MaxValue) Then
                                    ' Made a consumer only after the period, so listed among the
                                    ' other people. Without an I&R service in the period the row
                                    ' is labelled as not counted.
                                    If ReportingFunctions.NYReceivedIRService(m_oApp.DataClient, oPerson.PersonID, m_dThisStartDate, m_dThisStopDate) Then
                                        analyzeIandR(oPerson)
                                    Else
                                        analyzeIandR(oPerson, , True)
                                    End If
                                Else
                                    'recorded as inactive during period for NY but not inactive currently
                                    analyzeConsumer(oPerson, True)
                                End If
                            ElseIf oPerson.ContactID = ContactTypes.Inactive AndAlso Not oPerson.BecameInactiveDuringPeriod(m_dThisStartDate, Date.MaxValue) Then
                                If ReportingFunctions.NYReceivedIRService(m_oApp.DataClient, oPerson.PersonID, m_dThisStartDate, m_dThisStopDate) Then
                                    analyzeIandR(oPerson)
                                Else
                                    analyzeIandR(oPerson, , True)
                                End If
                            End If
                        Case ContactTypes.IandR
                            ' I&R contacts without a disability (DBNull or the Integer.MinValue
                            ' sentinel) are listed as other non-disabled. The next test is its
                            ' exact complement, so each I&R person produces one row.
                            If IsDBNull(oPerson.DisabilityID) OrElse oPerson.DisabilityID = Integer.MinValue Then
                                analyzeIandR(oPerson, True)
                            End If
                            If Not IsDBNull(oPerson.DisabilityID) AndAlso oPerson.DisabilityID > Integer.MinValue Then
                                If ReportingFunctions.NYReceivedIRService(m_oApp.DataClient, oPerson.PersonID, m_dThisStartDate, m_dThisStopDate) Then
                                    analyzeIandR(oPerson)
                                Else
                                    analyzeIandR(oPerson, , True)
                                End If
                            End If
                        ' AT consumers and every other contact type land here. Family/friend
                        ' contacts are always listed; the rest only when they have no disability.
                        Case Else
                            'Quick QC fix
                            If oPerson.ActiveDuringPeriod(m_dThisStartDate, m_dThisStopDate, False) Then
                                Select Case oPerson.ContactID
                                    Case ContactTypes.FamilyFriend
                                        analyzeIandR(oPerson)
                                    Case Else
                                        If IsDBNull(oPerson.DisabilityID) OrElse oPerson.DisabilityID = Integer.MinValue Then
                                            analyzeIandR(oPerson, True)
                                        End If
                                End Select
                            End If
                    End Select
                End If
                cnt += 1
                If cnt Mod 20 = 0 Then RaiseEventStatusBarIncreaseProgress()
            Next oPerson

        ElseIf GrantFlag Then

            Dim oPerson As cPerson

            For Each oPerson In m_AllPeople

                If oPerson.ActiveDuringPeriod(m_dThisStartDate, m_dThisStopDate, False) Then
                    oPerson.ADP = True
                End If

                If oPerson.ContactID = ContactTypes.Consumer Or oPerson.ContactID = ContactTypes.Inactive Or oPerson.ContactID = ContactTypes.ATConsumer Then

                    ' Carried over: active in the year before, not inactivated at any time before
                    ' this period began, and not made a consumer from the start onward. These rows
                    ' are written even if the person was not active this period; analyzeConsumer
                    ' then marks them "Not Served".
                    If oPerson.ActiveDuringPeriod(m_dLastStartDate, m_dLastStopDate, False) AndAlso _
                    Not oPerson.BecameInactiveDuringPeriod(Date.MinValue, m_dLastStopDate) AndAlso Not oPerson.BecameConsumerDuringPeriod(m_dThisStartDate, Date.MaxValue) Then

                        'carried over
                        analyzeConsumer(oPerson, True)

                    ElseIf oPerson.ADP = True Then

                        ' Among the other people active this period, this catches those
                        ' inactivated before the start, those made a consumer after the period,
                        ' and those reactivated after it. Anyone else active is new during the
                        ' period.
                        If (oPerson.ContactID = ContactTypes.Inactive AndAlso Not oPerson.BecameInactiveDuringPeriod(m_dThisStartDate, Date.MaxValue)) OrElse (oPerson.BecameConsumerDuringPeriod(m_dThisStopDate, Date.MaxValue) OrElse oPerson.ReactivatedConsumerDuringPeriod(m_dThisStopDate, Date.MaxValue)) Then
                            'recorded as inactive during period for NY but not inactive currently

                            'or became consumer during reporting period OR re-activated
                            If oPerson.BecameConsumerDuringPeriod(m_dThisStopDate, Date.MaxValue) Then
                                analyzeIandR(oPerson)
                            ElseIf oPerson.ReactivatedConsumerDuringPeriod(m_dThisStopDate, Date.MaxValue) AndAlso oPerson.BecameInactiveDuringPeriod(Date.MinValue, m_dThisStartDate) AndAlso Not oPerson.BecameInactiveDuringPeriod(m_dThisStartDate, m_dThisStopDate) Then
                                analyzeIandR(oPerson, False, False, True)
                            ElseIf oPerson.ContactID = ContactTypes.Consumer Then
                                'covers situation where current contact is consumer but reactivated during period which also occurred in the past
                                analyzeConsumer(oPerson, False)
                            End If
                        Else
                            'new during
                            analyzeConsumer(oPerson, False)
                        End If

                    End If
                    ' Every consumer-type person is added here whether or not they were active
                    ' this period, so their goals are still looked up.
                    m_AllConsumerTypePeople.Add(oPerson)

                End If

                cnt += 1
                If cnt Mod 20 = 0 Then RaiseEventStatusBarIncreaseProgress()
            Next oPerson

        Else

            Dim oPerson As cPerson

            ' Chapter 2 and single-grant people. The test is the same as in the all-grants loop,
            ' but there is no contact-type filter and no fallback to a consumer row when neither
            ' I&R case applies.
            For Each oPerson In oPeople

                If oPerson.ActiveDuringPeriod(m_dThisStartDate, m_dThisStopDate, False) Then
                    oPerson.ADP = True
                End If

                If oPerson.ActiveDuringPeriod(m_dLastStartDate, m_dLastStopDate, False) AndAlso _
                Not oPerson.BecameInactiveDuringPeriod(Date.MinValue, m_dLastStopDate) AndAlso Not oPerson.BecameConsumerDuringPeriod(m_dThisStartDate, Date.MaxValue) Then

                    'carried over
                    analyzeConsumer(oPerson, True)

                ElseIf oPerson.ADP = True Then

                    If (oPerson.ContactID = ContactTypes.Inactive AndAlso Not oPerson.BecameInactiveDuringPeriod(m_dThisStartDate, Date.MaxValue)) OrElse (oPerson.BecameConsumerDuringPeriod(m_dThisStopDate, Date.MaxValue) OrElse oPerson.ReactivatedConsumerDuringPeriod(m_dThisStopDate, Date.MaxValue)) Then

                        'recorded as inactive during period for NY but not inactive currently

                        'or became consumer during reporting period OR re-activated
                        If oPerson.BecameConsumerDuringPeriod(m_dThisStopDate, Date.MaxValue) Then
                            analyzeIandR(oPerson)
                        ElseIf oPerson.ReactivatedConsumerDuringPeriod(m_dThisStopDate, Date.MaxValue) AndAlso oPerson.BecameInactiveDuringPeriod(Date.MinValue, m_dThisStartDate) AndAlso Not oPerson.BecameInactiveDuringPeriod(m_dThisStartDate, m_dThisStopDate) Then
                            analyzeIandR(oPerson, False, False, True)

                        End If
                    Else
                        'new during
                        analyzeConsumer(oPerson, False)
                    End If

                End If

                cnt += 1
                If cnt Mod 20 = 0 Then RaiseEventStatusBarIncreaseProgress()

                ' Every collected person is added, including those that produced no row.
                m_AllConsumerTypePeople.Add(oPerson)

            Next oPerson

        End If


        oPeople = Nothing

    End Sub

    ''' <summary>
    ''' Step 2 for Chapter 2 and single-grant modes: loads m_AllPeople and sets ADP on each person
    ''' active in the period. NY ACCES and all-grants modes exit at once because
    ''' CollectData_GetConsumers already filled m_AllPeople and set the flag.
    ''' </summary>
    Private Sub SetActiveDuringPeriod()

        ' Exits for NY ACCES, and for all grants when not in Chapter 2. Chapter 2 with grant 0
        ' continues and loads everyone.
        If m_bNYACCES Or (m_bNYACCES = False AndAlso m_Chapter2 = False AndAlso m_iGrantID = 0) Then
            Exit Sub
        End If

        m_AllPeople = New cColPerson(m_oApp.DataClient, False)

        If m_iGrantID = 0 Then
            m_AllPeople.CollectAll()
        Else
            ' Unlike the single-grant collection in step 1, no contact-type list is passed, so
            ' this population can also include non-consumers who become I&R rows in step 7.
            m_AllPeople.CollectByGrant(m_iGrantID, m_dThisStartDate, m_dThisStopDate, "")
        End If

        ' One progress step per 100 people plus 2.
        RaiseEventStatusBarInitProgress(CInt(m_AllPeople.Count / 100 + 2))

        Dim cnt As Integer = 0
        Dim oPerson As cPerson

        For Each oPerson In m_AllPeople
            If oPerson.ActiveDuringPeriod(m_dThisStartDate, m_dThisStopDate, False) Then
                oPerson.ADP = True
            End If

            cnt += 1
            If cnt Mod 100 = 0 Then RaiseEventStatusBarIncreaseProgress()
        Next oPerson

    End Sub

    ''' <summary>
    ''' Step 7: for each person flagged active during the period, writes disability, unduplicated
    ''' and optional note rows. Outside NY ACCES it also writes income rows and I&amp;R rows for
    ''' current non-consumers, skipping inactive people whose inactivation fell on or after the
    ''' start.
    ''' </summary>
    Private Sub CollectData_DisabilityDetail()

        RaiseEventStatusBarInitProgress(CInt(m_AllPeople.Count / 100 + 2))

        Dim cnt As Integer = 1
        Dim oPerson As cPerson

        For Each oPerson In m_AllPeople

            If oPerson.ADP Then

                analyzeDisabilities(oPerson)
                ' Runs before the I&R row at the end of this block, so for a person whose only I&R
                ' row is added here, PersonCounty finds nothing and the county is queried by date.
                analyzeUnduplicated(oPerson)
                If m_IncludeNotes Then getAllNotes(oPerson)

                If Not m_bNYACCES Then
                    analyzeIncome(oPerson)

                    ' Consumers and AT consumers already have Detail rows; only the others may get
                    ' an I&R row here.
                    If oPerson.ContactID <> ContactTypes.Consumer AndAlso oPerson.ContactID <> ContactTypes.ATConsumer Then

                        If oPerson.ContactID <> ContactTypes.Inactive Then
                            analyzeIandR(oPerson)
                        ElseIf oPerson.ContactID = ContactTypes.Inactive And Not oPerson.BecameInactiveDuringPeriod(m_dThisStartDate, Date.MaxValue) Then
                            analyzeIandR(oPerson)
                        End If
                    End If
                End If


            End If
            cnt += 1
            If cnt Mod 100 = 0 Then RaiseEventStatusBarIncreaseProgress()
        Next oPerson

    End Sub


    ''' <summary>
    ''' Writes one Detail row, called from step 1 with carriedOver telling whether the person counts
    ''' as carried over from the year before. Besides copying fields it computes age, annual income,
    ''' status text and QC messages, running several queries per person, which is where much of the
    ''' report's time goes.
    ''' </summary>
    Private Sub analyzeConsumer(ByRef oPerson As cPerson, ByVal carriedOver As Boolean)

        Dim oRow As DataRow = m_dsCILRDataSet.Tables("Detail").NewRow

        oRow("DBID") = oPerson.PersonID

        If m_AnonResults Then
            oRow("Name") = ""
            oRow("HomePhone") = ""
            oRow("WorkPhone") = ""
            oRow("Email") = ""
            oRow("Address") = ""
        Else
            oRow("Name") = oPerson.LastName & ", " & oPerson.FirstName
            oRow("HomePhone") = StringFormatting.PhoneNumber(oPerson.HomePhone)
            oRow("WorkPhone") = StringFormatting.PhoneNumber(oPerson.WorkPhone)
            oRow("Email") = oPerson.Email
            ' Both address lines are trimmed and joined with a space, then trimmed again so that
            ' an empty second line leaves no trailing space.
            oRow("Address") = (oPerson.Address.Trim & " " & oPerson.Address2.Trim).Trim
        End If

        oRow("City") = oPerson.City
        oRow("State") = StateName(oPerson.StateID)
        oRow("Zip") = oPerson.ZipCode.Trim

        Dim countyID As Integer = 0
        ' The county is looked up as of the exclusive stop date, not taken from the current
        ' record.
        countyID = ReportingFunctions.CountyIDByReportDate(m_oApp.DataClient, oPerson.PersonID, m_dThisStopDate)
        oRow("County") = CountyName(countyID)

        oRow("CommFormat") = CommFormat(oPerson.CommFormatID)
        oRow("Staff") = StaffInitials(oPerson.UserID)

        ' The income amount is annualized by multiplying by 12 and formatted as currency with no
        ' decimals in the current culture: 1250 becomes 15000, shown in en-US as "$15,000". A zero
        ' amount leaves the cell empty.
        Dim dcAnnualIncome As Decimal = cIncomeHistory.GetIncomeAmount(m_oApp.DataClient, m_dThisStopDate, oPerson.PersonID)

        If Not dcAnnualIncome = 0 Then
            oRow("AnnualIncome") = (dcAnnualIncome * 12).ToString("c0")
        End If


        ' Counts are formatted without decimals and hours with two, so 3.5 hours becomes "3.50".
        oRow("TotalContacts") = oPerson.ContactCount(m_dThisStartDate, m_dThisStopDate).ToString("n0")
        oRow("TotalServiceHours") = oPerson.GetServiceHours(m_dThisStartDate, m_dThisStopDate).ToString("n2")
        ' Employment status is taken on the last day of the period, one day before the exclusive
        ' stop.
        oRow("EmploymentStatus") = oPerson.GetEmploymentStatus(CType(m_oApp.State, GARVADOR.Core.Constants.States), m_dThisStopDate.AddDays(-1))
        oRow("EducationLevel") = oPerson.GetEducationLevel(CType(m_oApp.State, GARVADOR.Core.Constants.States))

        If oPerson.HeadofHousehold Then
            oRow("HeadofHousehold") = "Yes"
        Else
            oRow("HeadofHousehold") = "No"
        End If

        oRow("InitialEntry") = oPerson.InitialEntryDate.ToString("M/dd/yyyy")
        oRow("BecameConsumer") = oPerson.BecameConsumerDate.ToString("M/dd/yyyy")

        ' Served means active during the period. Status text is composed from the two flags: a
        ' carried-over person not served who became inactive gets "Carried Over - Not Served (Not
        ' included in 704) - Became Inactive", while new people never get a served part.
        Dim tempServedBool As Boolean = oPerson.ActiveDuringPeriod(m_dThisStartDate, m_dThisStopDate, False)
        Dim tempInactiveBool As Boolean = oPerson.BecameInactiveDuringPeriod(m_dThisStartDate, m_dThisStopDate)
        Dim Status As String = ""

        If carriedOver = True Then
            Status = "Carried Over"
            If tempServedBool = True Then
                Status = Status & " - Served"
            Else
                Status = Status & " - Not Served (Not included in 704)"
            End If
            If tempInactiveBool = True Then
                Status = Status & " - Became Inactive"
            End If
        Else
            Status = "New"
            If tempInactiveBool = True Then
                Status = Status & " - Became Inactive"
            End If
        End If

        oRow("Status") = Status

        ' Inactive fields are filled only when inactivation happened inside the period. An
        ' inactive code not listed below leaves InactiveReason empty.
        If tempInactiveBool = True Then
            oRow("Inactive") = "Yes"
            oRow("InactiveDate") = oPerson.InactiveDate(m_dThisStopDate).ToString("M/dd/yyyy")
            Select Case oPerson.InactiveReason(m_dThisStartDate, m_dThisStopDate)

                Case InactiveCodes.Moved
                    oRow("InactiveReason") = "Moved"

                Case InactiveCodes.Withdrew
                    oRow("InactiveReason") = "WithDrew"

                Case InactiveCodes.Died
                    oRow("InactiveReason") = "Died"

                Case InactiveCodes.GoalsMet
                    oRow("InactiveReason") = "MetGoals"

                Case InactiveCodes.Other
                    oRow("InactiveReason") = "Other"

            End Select
        Else
            oRow("Inactive") = "No"
            oRow("InactiveReason") = "N/A"
            oRow("InactiveDate") = "N/A"
        End If


        ' When both flags are set, "Waived" overwrites "Developed"; with neither, ILP stays empty.
        If oPerson.ILPCheck Then oRow("ILP") = "Developed"
        If oPerson.ILPWaiver Then oRow("ILP") = "Waived"

        If oPerson.DOB <> Nothing Then
            Dim age As Integer = 0
            ' A negative age, meaning a birth date after the stop date, is shown as "Unknown".
            age = ReportingFunctions.PersonsAgebyReportDate(m_oApp.DataClient, oPerson.DOB, m_dThisStopDate)
            If age < 0 Then
                oRow("Age") = "Unknown"
            Else
                oRow("Age") = age
            End If
        Else
            oRow("Age") = "Unknown"

        End If

        Select Case oPerson.Gender
            Case Gender.Female
                oRow("Gender") = "Female"
            Case Gender.Male
                oRow("Gender") = "Male"
            Case Else
                oRow("Gender") = "Other"
        End Select

        If oPerson.Hispanic = True Then
            oRow("Ethnicity") = "Hispanic/Latino"
        Else
            oRow("Ethnicity") = "Not Hispanic/Latino"
        End If

        Select Case oPerson.EthnicID
            Case EthnicCodes.Asian
                oRow("Race") = "Asian"

            Case EthnicCodes.Black
                oRow("Race") = "Black"

            Case EthnicCodes.White
                oRow("Race") = "White"

            Case EthnicCodes.Hispanic
                oRow("Race") = "Hispanic"

            Case EthnicCodes.IndianOrAlaskan
                oRow("Race") = "Indian"

            Case EthnicCodes.HawaiiOrPacific
                oRow("Race") = "Pacific"

            Case EthnicCodes.TwoOrMore
                oRow("Race") = "Two or More"

            Case Else
                oRow("Race") = "Other"
        End Select

        ' A DBNull disability leaves all three disability cells empty. The Integer.MinValue
        ' sentinel marks an unentered disability, and a DOL code outside the listed cases becomes
        ' "Other" unless the disability ID is 0.
        If Not IsDBNull(oPerson.DisabilityID) Then
            If oPerson.DisabilityID <> Integer.MinValue Then
                oRow("Disability") = cDisabilityCode.GetName(m_oApp.DataClient, oPerson.DisabilityID)
                oRow("StateDisability") = cDisabilityCode.GetStateName(m_oApp.DataClient, oPerson.DisabilityID)
                Select Case oPerson.PrimaryDisabilityDOLCode
                    Case DOLDisabilityCodes.Cognitive
                        oRow("RSADisability") = "Cognitive"

                    Case DOLDisabilityCodes.Mental
                        oRow("RSADisability") = "Mental"

                    Case DOLDisabilityCodes.Physical
                        oRow("RSADisability") = "Physical"

                    Case DOLDisabilityCodes.Hearing
                        oRow("RSADisability") = "Hearing"

                    Case DOLDisabilityCodes.Vision
                        oRow("RSADisability") = "Vision"

                    Case DOLDisabilityCodes.Multiple
                        oRow("RSADisability") = "Multiple"

                    Case DOLDisabilityCodes.Other
                        oRow("RSADisability") = "Other"

                    Case Else
                        If oPerson.DisabilityID <> 0 Then
                            oRow("RSADisability") = "Other"
                        Else
                            oRow("RSADisability") = "Disability Not Entered"
                        End If

                End Select
            Else
                oRow("Disability") = "Disability Not Entered"
                oRow("RSADisability") = "Disability Not Entered"
                oRow("StateDisability") = "Disability Not Entered"

            End If
        End If

        'KS Changes
        If m_oApp.State = States.California Then

            ' California only: IsAT records AT involvement in the period, and ATGoals counts the
            ' person's period goals flagged AT, using the cached goal collection.
            If oPerson.IsAT(m_dThisStartDate, m_dThisStopDate) Then
                oRow("IsAT") = "Yes"
            Else
                oRow("IsAT") = "No"
            End If

            Dim colConsumerGoals As cColConsumerGoalHistory
            colConsumerGoals = ConsumerGoals(oPerson.PersonID)
            Dim oConsumerGoal As cConsumerGoalHistory
            ' ATGoals is seeded with 0 so the running count can be read back with CInt even if no
            ' AT goal exists.
            oRow("ATGoals") = 0
            For Each oConsumerGoal In colConsumerGoals
                If oConsumerGoal.AT = True Then
                    oRow("ATGoals") = CInt(oRow("ATGoals")) + 1
                End If
            Next oConsumerGoal

        End If

        oRow("QCStatus") = QCStatus(oPerson)

        oRow("RecentStaff") = GetRecentStaffInitials(oPerson.PersonID)
        oRow("RecentCaseNote") = GetMostRecentCaseNoteDate(oPerson.PersonID)
        'Veteran! 
        oRow("Veteran") = IIf(oPerson.Veteran, "Yes", "No")
        'FamilySize! 
        oRow("FamilySize") = oPerson.FamilySize

        'Show Not_Qualified status code if More than 1 year since latest case note 
        If Not IsDBNull(oRow("RecentCaseNote")) AndAlso IsDate(oRow("RecentCaseNote")) Then
            ' The age of the latest note is measured from the current clock, not from the period.
            ' "n/a" from GetMostRecentCaseNoteDate fails IsDate and is skipped.
            If Date.Now.Subtract(CDate(oRow("RecentCaseNote"))).TotalDays > 365 Then
                If IsDBNull(oRow("QCStatus")) Then
                    oRow("QCStatus") = ""
                Else
                    ' QCStatus never returns an empty string, so the message is appended after a
                    ' separator. "OK" becomes "OK; Most recent case note over 1 year old.", while
                    ' "Missing DOB; " already ends in ";" after trimming and gets the message
                    ' directly.
                    If Not oRow("QCStatus").ToString.Trim.EndsWith(";") Then oRow("QCStatus") = oRow("QCStatus").ToString.Trim & "; "
                End If
                oRow("QCStatus") &= "Most recent case note over 1 year old."
            End If
        End If

        m_dsCILRDataSet.Tables("Detail").Rows.Add(oRow)

    End Sub

    ''' <summary>
    ''' Builds a semicolon-separated list of data problems for the Demographics QCStatus column,
    ''' returning "OK" when none are found. Consumer types get field, goal, service, deactivation
    ''' and New York code checks; every contact type gets the initial entry check. Each check
    ''' appends its own "; " terminator.
    ''' </summary>
    Private Function QCStatus(ByRef operson As cPerson) As String

        'If InitialEntry Record missing, don't throw important data errors
        Dim sTemp As String = ""
        Dim sql As String
        Dim objGoals As Object

        Select Case operson.ContactID

            ' Only consumer, AT consumer and inactive contacts get the field and activity checks.
            Case ContactTypes.ATConsumer, ContactTypes.Consumer, ContactTypes.Inactive

                'DOB
                If (operson.DOB = Nothing OrElse operson.DOB = Nothing) Then sTemp = "Missing DOB; "

                'Gender
                If operson.Gender = Nothing OrElse operson.Gender = 0 Then sTemp &= "Missing Gender; "

                'Ethnicity
                If [Enum].IsDefined(GetType(GARVADOR.Core.Constants.EthnicCodes), operson.EthnicID) = False Then sTemp &= "Missing Ethnicity; "

                'ILP
                If operson.ILPCheck = False AndAlso operson.ILPWaiver = False Then sTemp &= "Missing ILP Info; "

                'Disability
                If operson.DisabilityID = Integer.MinValue Then
                    sTemp &= "Missing Disability; "
                ElseIf [Enum].IsDefined(GetType(GARVADOR.Core.Constants.DOLDisabilityCodes), operson.PrimaryDisabilityDOLCode) = False Then
                    ' A disability is present but its DOL code is not a defined DOLDisabilityCodes
                    ' value.
                    sTemp &= "Invalid RSA Disability; "
                End If

                'Address
                If operson.Address = Nothing OrElse operson.Address.Trim.Length = 0 OrElse operson.City = Nothing OrElse operson.City.Trim.Length = 0 OrElse operson.StateID = Nothing OrElse operson.StateID = 0 OrElse operson.ZipCode = Nothing OrElse operson.ZipCode.Trim.Length = 0 Then sTemp &= "Bad Address; "

                'Goals
                sql = "SELECT Count([Consumer Goal History].HID) From [Consumer Goal History] WHERE ([Consumer Goal History].PersonID=" & operson.PersonID & " AND (([Consumer Goal History].GoalStartDate>=" & m_oApp.DataClient.FormatDate(m_dThisStartDate) & " AND [Consumer Goal History].GoalStartDate" & "<" & m_oApp.DataClient.FormatDate(m_dThisStopDate) & ") OR ([Consumer Goal History].GoalFinishDate>=" & m_oApp.DataClient.FormatDate(m_dThisStartDate) & " AND [Consumer Goal History].GoalFinishDate" & "<" & m_oApp.DataClient.FormatDate(m_dThisStopDate) & ")))"
                objGoals = m_oApp.DataClient.ExecuteScalar(sql)

                If IsDBNull(objGoals) Then objGoals = 0

                ' With no goals in the period, a second count looks for goals started before the
                ' stop and still open after the period's last day. For example, this yields "No
                ' goals for period, but goals in progress; ".
                If Convert.ToInt32(objGoals) = 0 Then
                    sTemp &= "No goals for period"
                    sql = "SELECT Count([Consumer Goal History].HID) From [Consumer Goal History] WHERE ([Consumer Goal History].GoalStartDate" & "<" & m_oApp.DataClient.FormatDate(m_dThisStopDate) & " AND (([Consumer Goal History].GoalFinishDate Is Null) Or ([Consumer Goal History].GoalFinishDate" & ">" & m_oApp.DataClient.FormatDate(m_dThisStopDate.AddDays(-1)) & ")) AND [Consumer Goal History].PersonID=" & operson.PersonID & ")"
                    objGoals = m_oApp.DataClient.ExecuteScalar(sql)
                    If IsDBNull(objGoals) Then objGoals = 0
                    If Convert.ToInt32(objGoals) > 0 Then sTemp &= ", but goals in progress"
                    sTemp &= "; "
                End If
                'Services
                ' Modified to also check for prospective referrals 6/2005
                sql = "SELECT Count([Consumer History].HID) From [Consumer History] WHERE ((([Consumer History].PersonID)=" & operson.PersonID & ") AND (([Consumer History].Date)>=" & m_oApp.DataClient.FormatDate(m_dThisStartDate) & " And ([Consumer History].Date)<" & m_oApp.DataClient.FormatDate(m_dThisStopDate) & ") AND (([Consumer History].ServiceID) Is Not Null))"
                objGoals = m_oApp.DataClient.ExecuteScalar(sql)

                If IsDBNull(objGoals) Then objGoals = 0
                If Convert.ToInt32(objGoals) = 0 Then
                    sql = "SELECT Count([People-Services-Referrals Junction].HID) From [People-Services-Referrals Junction] WHERE (([People-Services-Referrals Junction].PersonID=" & operson.PersonID & ") AND ([People-Services-Referrals Junction].RequestDate>=" & m_oApp.DataClient.FormatDate(m_dThisStartDate) & ") AND ([People-Services-Referrals Junction].RequestDate<" & m_oApp.DataClient.FormatDate(m_dThisStopDate) & ") AND (([People-Services-Referrals Junction].EndDate Is Null) OR ([People-Services-Referrals Junction].EndDate>=" & m_oApp.DataClient.FormatDate(m_dThisStartDate) & ")))"
                    objGoals = m_oApp.DataClient.ExecuteScalar(sql)

                    If IsDBNull(objGoals) Then objGoals = 0
                    If Convert.ToInt32(objGoals) = 0 Then sTemp &= "No services for period; "
                End If

                ' See if they were inactivated and have a reason. This check is a bit out of our bailiwick,
                ' but not prohibitively far, I think
                If operson.ContactID = ContactTypes.Inactive Then
                    ' Counts history entries with HistoryCodeID 6 and a non-null InactiveID at any
                    ' date; none adds the deactivation message.
                    sql = "SELECT Count([Consumer History].HID) From [Consumer History] WHERE ((([Consumer History].PersonID)=" & operson.PersonID & ") AND (([Consumer History].HistoryCodeID)=6) AND (([Consumer History].InactiveID) Is Not Null))"
                    objGoals = m_oApp.DataClient.ExecuteScalar(sql)
                    If IsDBNull(objGoals) Then objGoals = 0
                    If Convert.ToInt32(objGoals) = 0 Then sTemp &= "No reason for deactivation; "
                End If

                ' Miscellaneous good checks for Needs Files, and Why they are not in there.
                If m_oApp.State = States.NewYork Then
                    'Check for Education Level 
                    sql = "SELECT [Education Levels].StateCode FROM [Education History] INNER JOIN [Education Levels]" & _
                    " ON [Education History].EducationLevelID = [Education Levels].EducationLevelID WHERE " & _
                    "((([Education History].PersonID)=" & operson.PersonID & "))"
                    objGoals = m_oApp.DataClient.ExecuteScalar(sql)

                    If IsDBNull(objGoals) = True Then
                        sTemp &= "Invalid VESID education code; "
                    ElseIf objGoals = 0 Then
                        sTemp &= "Unknown education record; "
                    End If


                    'Check for Disability Code
                    If operson.PrimaryDisabilityStateCode = 0 Then
                        sTemp &= "Invalid VESID disability code; "
                    End If

                    ' TOP 1 with no ORDER BY takes whichever employment record the database
                    ' returns first.
                    sql = "SELECT TOP 1 [Employment Codes].StateCode" & _
                    " FROM [Employment History] INNER JOIN [Employment Codes] ON [Employment History].EmploymentID = [Employment Codes].EmploymentID WHERE " & _
                    "((([Employment History].PersonID)=" & operson.PersonID & "))"
                    objGoals = m_oApp.DataClient.ExecuteScalar(sql)

                    If IsDBNull(objGoals) = True Then
                        sTemp &= "Invalid VESID employment code; "
                    ElseIf objGoals = 0 Then
                        sTemp &= "Unknown employment record; "
                    End If

                End If

        End Select

        'Check the Initial Entry Record for All Contact Types.
        'Check for Initial Entry Record
        Dim dteRes As Object
        Dim dteIntake As Date

        ' Takes the date of the person's history entry with HistoryCodeID 1.
        sql = "SELECT [Consumer History].Date FROM People INNER JOIN [Consumer History] ON People.PersonID = [Consumer History].PersonID WHERE ((([Consumer History].HistoryCodeID)=1) AND ((People.PersonID)=" & operson.PersonID & "))"
        dteRes = m_oApp.DataClient.ExecuteScalar(sql)

        'If bad data, put default bad value in dteIntake to generate errors.
        dteIntake = System.DateTime.MinValue

        If Not IsDBNull(dteRes) Then
            dteIntake = Convert.ToDateTime(dteRes)
        End If

        If dteIntake = Nothing OrElse dteIntake = Nothing Then
            sTemp &= "Missing Initial Entry Record; "
        Else

            ' An intake date more than 25 years before now, or later than now, is reported as bad.
            If dteIntake < Date.Now.AddYears(-25) OrElse dteIntake > Date.Now Then
                sTemp &= "Bad Date in Intake Record; "
            End If

        End If

        If sTemp = "" Then sTemp = "OK"
        Return sTemp

    End Function

    ''' <summary>
    ''' Returns the initials of the user on the person's most recent history entry. The LEFT JOIN
    ''' keeps the entry when the user row is gone, giving DBNull and therefore "n/a".
    ''' </summary>
    Private Function GetRecentStaffInitials(ByVal _PID As Integer) As String

        Dim _sql As String
        Dim sTemp As String = "n/a"

        _sql = "SELECT TOP 1 [Database Users].Initials FROM [Consumer History] LEFT JOIN [Database Users]" & _
        " ON [Consumer History].UserID = [Database Users].UserID WHERE ((([Consumer History].PersonID) = " & _PID & "))" & _
        " ORDER BY [Consumer History].Date DESC"

        Dim objRes As Object = m_oApp.DataClient.ExecuteScalar(_sql)

        If Not IsDBNull(objRes) Then
            sTemp = CStr(objRes)
        End If

        Return sTemp

    End Function

    ''' <summary>
    ''' Returns the date of the person's most recent history entry of any kind as text in the
    ''' current culture, or "n/a". analyzeConsumer parses it back with CDate and IsDate.
    ''' </summary>
    Private Function GetMostRecentCaseNoteDate(ByVal _PID As Integer) As String

        Dim sql As String
        Dim date1 As Object
        Dim sTemp As String = "n/a"
        sql = "SELECT TOP 1 [Consumer History].Date" & _
        " From [Consumer History] WHERE ((([Consumer History].PersonID) = " & _PID & "))" & _
        " ORDER BY [Consumer History].Date DESC"

        date1 = m_oApp.DataClient.ExecuteScalar(sql)
        ' DBNull is replaced by 0, which IsDate rejects, so the result stays "n/a".
        If IsDBNull(date1) Then date1 = 0

        If IsDate(date1) Then sTemp = CStr(date1)

        Return sTemp

    End Function


    ''' <summary>
    ''' Writes one row of the "Other People" sheet. _bNoDis marks a person without a disability,
    ''' _bIRnoIRService one without an I&amp;R service in the period, and _Zombie an inactive person
    ''' reactivated after the period; these flags choose only the ContactType label.
    ''' </summary>
    Private Sub analyzeIandR(ByRef oPerson As cPerson, Optional ByVal _bNoDis As Boolean = False, Optional ByVal _bIRnoIRService As Boolean = False, Optional ByVal _Zombie As Boolean = False)
        'Create New Row
        Dim oRow As DataRow = m_dsCILRDataSet.Tables("IandRDetail").NewRow

        oRow("DBID") = oPerson.PersonID
        If m_AnonResults Then
            oRow("Name") = ""
            oRow("Address") = ""
            oRow("HomePhone") = ""
            oRow("WorkPhone") = ""
            oRow("Email") = ""
        Else
            oRow("Name") = oPerson.LastName & ", " & oPerson.FirstName
            oRow("Address") = (oPerson.Address.Trim & " " & oPerson.Address2.Trim).Trim
            oRow("HomePhone") = StringFormatting.PhoneNumber(oPerson.HomePhone)
            oRow("WorkPhone") = StringFormatting.PhoneNumber(oPerson.WorkPhone)
            oRow("Email") = oPerson.Email
        End If

        ' NY ACCES labels combine contact type and flags. An I&R contact gets "I&R PWD" with a
        ' service, the "(NOT COUNTED IN REPORT)" variant without one, and "Other Non Disabled"
        ' without a disability. Family/friend contacts get "Family", and consumers and inactive
        ' people get their own service-dependent labels.
        If m_bNYACCES Then
            If oPerson.ContactID = ContactTypes.IandR AndAlso _bNoDis = False AndAlso _bIRnoIRService = False Then
                oRow("ContactType") = "I&R PWD"
            ElseIf oPerson.ContactID = ContactTypes.IandR AndAlso _bNoDis = False AndAlso _bIRnoIRService <> False Then
                oRow("ContactType") = "(NOT COUNTED IN REPORT) I&R PWD - NO IR Service"
            ElseIf oPerson.ContactID = ContactTypes.IandR AndAlso _bNoDis <> False AndAlso _bIRnoIRService = False Then
                oRow("ContactType") = "Other Non Disabled"

            ElseIf oPerson.ContactID = ContactTypes.FamilyFriend Then
                oRow("ContactType") = "Family"

            ElseIf oPerson.ContactID = ContactTypes.Consumer AndAlso _bIRnoIRService = False Then
                oRow("ContactType") = "I&R PWD - Became Consumer after Report Period"
            ElseIf oPerson.ContactID = ContactTypes.Consumer AndAlso _bIRnoIRService <> False Then
                oRow("ContactType") = "(NOT COUNTED IN REPORT) I&R PWD - No IR Service - Became Consumer after Report Period"
            ElseIf oPerson.ContactID = ContactTypes.Inactive AndAlso _bIRnoIRService = False AndAlso _bNoDis <> False Then
                oRow("ContactType") = "Other Non Disabled - Inactive (not during period) (Received IR Service) No disability"
            ElseIf oPerson.ContactID = ContactTypes.Inactive AndAlso _bIRnoIRService = False Then
                oRow("ContactType") = "Inactive (not during period) (Received IR Service)"
            ElseIf oPerson.ContactID = ContactTypes.Inactive AndAlso _bIRnoIRService <> False Then
                oRow("ContactType") = "(NOT COUNTED IN REPORT) Inactive (not during period) (NO IR Service)"
            Else
                oRow("ContactType") = "Other Non Disabled"
            End If
        Else
            ' Outside NY ACCES the label is one of the two fixed inactive texts, or the person's
            ' contact type description.
            If oPerson.ContactID = ContactTypes.Inactive AndAlso _Zombie = False Then
                oRow("ContactType") = "Inactive (not during period) (Received Service)"
            ElseIf _Zombie = True Then
                oRow("ContactType") = "Inactive (not during period) (Received Service) - Reactivates in Future"
            Else
                oRow("ContactType") = oPerson.ContactType
            End If
        End If

        oRow("City") = oPerson.City
        oRow("State") = StateName(oPerson.StateID)
        oRow("Zip") = oPerson.ZipCode.Trim

        Dim countyID As Integer = 0
        countyID = ReportingFunctions.CountyIDByReportDate(m_oApp.DataClient, oPerson.PersonID, m_dThisStopDate)
        oRow("County") = CountyName(countyID)

        oRow("CommFormat") = CommFormat(oPerson.CommFormatID)
        oRow("Staff") = StaffInitials(oPerson.UserID)

        oRow("TotalContacts") = oPerson.ContactCount(m_dThisStartDate, m_dThisStopDate).ToString("n0")
        oRow("TotalServiceHours") = oPerson.GetServiceHours(m_dThisStartDate, m_dThisStopDate).ToString("n2")

        If oPerson.DOB <> Nothing Then
            ' Age is the year difference, minus one if the birthday in the stop year falls after
            ' the stop date. A year difference of 40 with that birthday still ahead gives 39. The
            ' date of birth is passed through a string and parsed again in the current culture.
            Dim iAge As Integer = DateDiff(DateInterval.Year, Date.Parse(CStr(oPerson.DOB)), m_dThisStopDate)
            If Date.Parse(CStr(oPerson.DOB)).AddYears(iAge) > m_dThisStopDate Then
                iAge -= 1
            End If
            If iAge < 0 Then
                oRow("Age") = "Unknown"
            Else
                oRow("Age") = iAge
            End If
        Else
            oRow("Age") = "Unknown"
        End If

        Select Case oPerson.Gender
            Case Gender.Female
                oRow("Gender") = "Female"
            Case Gender.Male
                oRow("Gender") = "Male"
            Case Else
                oRow("Gender") = "Other"
        End Select

        If oPerson.Hispanic = True Then
            oRow("Ethnicity") = "Hispanic/Latino"
        Else
            oRow("Ethnicity") = "Not Hispanic/Latino"
        End If

        Select Case oPerson.EthnicID
            Case EthnicCodes.Asian
                oRow("Race") = "Asian"

            Case EthnicCodes.Black
                oRow("Race") = "Black"

            Case EthnicCodes.White
                oRow("Race") = "White"

            Case EthnicCodes.Hispanic
                oRow("Race") = "Hispanic"

            Case EthnicCodes.IndianOrAlaskan
                oRow("Race") = "Indian"

            Case EthnicCodes.HawaiiOrPacific
                oRow("Race") = "Pacific"

            Case EthnicCodes.TwoOrMore
                oRow("Race") = "Two or More"

            Case Else
                oRow("Race") = "Other"
        End Select

        ' DBNull and the Integer.MinValue sentinel both show "Disability Not Entered". Here DOL
        ' code Other falls to Case Else, which gives "Other" only for a positive disability ID.
        If Not IsDBNull(oPerson.DisabilityID) AndAlso oPerson.DisabilityID > Integer.MinValue Then
            oRow("Disability") = cDisabilityCode.GetName(m_oApp.DataClient, oPerson.DisabilityID)
            oRow("StateDisability") = cDisabilityCode.GetStateName(m_oApp.DataClient, oPerson.DisabilityID)
            Select Case oPerson.PrimaryDisabilityDOLCode
                Case DOLDisabilityCodes.Cognitive
                    oRow("RSADisability") = "Cognitive"

                Case DOLDisabilityCodes.Mental
                    oRow("RSADisability") = "Mental"

                Case DOLDisabilityCodes.Physical
                    oRow("RSADisability") = "Physical"

                Case DOLDisabilityCodes.Hearing
                    oRow("RSADisability") = "Hearing"

                Case DOLDisabilityCodes.Vision
                    oRow("RSADisability") = "Vision"

                Case DOLDisabilityCodes.Multiple
                    oRow("RSADisability") = "Multiple"

                Case Else
                    If oPerson.DisabilityID > 0 Then
                        oRow("RSADisability") = "Other"
                    Else
                        oRow("RSADisability") = "Disability Not Entered"
                    End If
            End Select
        Else
            oRow("Disability") = "Disability Not Entered"
            oRow("RSADisability") = "Disability Not Entered"
            oRow("StateDisability") = "Disability Not Entered"
        End If

        m_dsCILRDataSet.Tables("IandRDetail").Rows.Add(oRow)

    End Sub

    ''' <summary>
    ''' Writes one row per person active in the period. It uses only the first address line and the
    ''' home phone, and leaves Disability empty when none is set.
    ''' </summary>
    Private Sub analyzeUnduplicated(ByRef oPerson As cPerson)

        Dim oRow As DataRow = m_dsCILRDataSet.Tables("UnduplicatedServed").NewRow
        oRow("DBID") = oPerson.PersonID

        If m_AnonResults Then
            oRow("Name") = ""
            oRow("Address") = ""
            oRow("Phone") = ""
        Else
            oRow("Name") = oPerson.LastName & ", " & oPerson.FirstName
            oRow("Address") = oPerson.Address
            oRow("Phone") = StringFormatting.PhoneNumber(oPerson.HomePhone)
        End If

        If Not IsDBNull(oPerson.ContactID) Then
            oRow("Status") = oPerson.ContactType
            ' An empty contact type description means the ID has no description; the raw ID is
            ' shown as "Value Not Valid (n)".
            If oRow("Status").ToString.Length = 0 Then oRow("Status") = "Value Not Valid (" & oPerson.ContactID & ")"
        Else
            oRow("Status") = "Value Not Set"
        End If

        If Not IsDBNull(oPerson.DisabilityID) AndAlso oPerson.DisabilityID <> Integer.MinValue Then
            oRow("Disability") = cDisabilityCode.GetName(m_oApp.DataClient, oPerson.DisabilityID)
        End If

        oRow("TotalContacts") = oPerson.ContactCount(m_dThisStartDate, m_dThisStopDate).ToString("n0")
        oRow("TotalServiceHours") = oPerson.GetServiceHours(m_dThisStartDate, m_dThisStopDate).ToString("n2")

        oRow("Zip") = oPerson.ZipCode.Trim
        oRow("City") = oPerson.City

        Dim counties As String = ""
        Dim countyID As Integer = 0

        ' The county is reused from the person's Detail or IandRDetail row when one exists,
        ' otherwise looked up by date.
        counties = PersonCounty(oPerson.PersonID)
        If counties.Length = 0 Then
            countyID = ReportingFunctions.CountyIDByReportDate(m_oApp.DataClient, oPerson.PersonID, m_dThisStopDate)
            counties = CountyName(countyID)
        End If
        oRow("County") = counties

        m_dsCILRDataSet.Tables("UnduplicatedServed").Rows.Add(oRow)

    End Sub

    ''' <summary>
    ''' Writes the person's disabilities into Disability1..Disability10, ordered by the disorder
    ''' column ascending. The count check keeps writes inside those ten columns even if more rows
    ''' came back.
    ''' </summary>
    Private Sub analyzeDisabilities(ByRef oPerson As cPerson)
        'Create New Row
        Dim oRow As DataRow = m_dsCILRDataSet.Tables("DisabilityDetail").NewRow
        Dim _sql As String = ""
        oRow("DBID") = oPerson.PersonID

        If m_AnonResults Then
            oRow("Name") = ""
        Else
            oRow("Name") = oPerson.LastName & ", " & oPerson.FirstName
        End If

        If Not IsDBNull(oPerson.ContactID) Then
            oRow("Status") = oPerson.ContactType
            If oRow("Status").ToString.Length = 0 Then oRow("Status") = "Value Not Valid (" & oPerson.ContactID & ")"
        Else
            oRow("Status") = "Value Not Set"
        End If

        _sql = "Select Top 10 DisabilityName from [Disabilities] inner join [Disability Codes] on [Disabilities].DisabilityID = [disability Codes].DisabilityID where personid = " & oPerson.PersonID & " order by disorder asc"
        Dim da As IDbDataAdapter = m_oApp.DataClient.DataAdapter(_sql)
        Dim oDS As DataSet
        oDS = New DataSet
        da.Fill(oDS)
        Dim oTable As New DataTable
        oTable = oDS.Tables(0).Copy
        oDS.Dispose()

        Dim _column As String = ""
        Dim _cnt As Integer = 1
        For Each orow2 As DataRow In oTable.Rows
            If _cnt < 11 Then
                _column = "Disability" & _cnt
                oRow(_column) = orow2("DisabilityName")
            End If
            _cnt += 1

        Next

        m_dsCILRDataSet.Tables("DisabilityDetail").Rows.Add(oRow)

    End Sub

    ''' <summary>
    ''' Writes the person's period case notes and referrals, one row each, sorted by date. A
    ''' template row holds the identity fields and is copied into each note row through ItemArray;
    ''' it is added on its own only when there are no notes, so every active person appears at least
    ''' once.
    ''' </summary>
    Private Sub getAllNotes(ByRef oPerson As cPerson)
        'Create New Row
        Dim oRow As DataRow = m_dsCILRDataSet.Tables("Notes").NewRow
        Dim _sql As String = ""
        oRow("DBID") = oPerson.PersonID

        If m_AnonResults Then
            oRow("Name") = ""
        Else
            oRow("Name") = oPerson.LastName & ", " & oPerson.FirstName
        End If


        If Not IsDBNull(oPerson.ContactID) Then
            oRow("Status") = oPerson.ContactType
            If oRow("Status").ToString.Length = 0 Then oRow("Status") = "Value Not Valid (" & oPerson.ContactID & ")"
        Else
            oRow("Status") = "Value Not Set"
        End If

        ' The UNION merges consumer history entries and referrals (by request date) into one
        ' date-ordered list, and, as in SQL, drops rows that are exact duplicates.
        _sql = "select * from ( " & _
        "select service,notes,date " & _
        "from [consumer history] " & _
        "left join Services on [consumer history].serviceid = services.serviceid " & _
        "where personid =" & oPerson.PersonID & " And Date >= " & m_oApp.DataClient.FormatDate(m_dThisStartDate) & " And Date < " & m_oApp.DataClient.FormatDate(m_dThisStopDate) & _
        " union " & _
        "select service,notes,requestdate as [date] " & _
        "from [people-services-referrals junction] " & _
        "left join Services on [people-services-referrals junction].serviceid = services.serviceid " & _
        "where personid =" & oPerson.PersonID & " And RequestDate >= " & m_oApp.DataClient.FormatDate(m_dThisStartDate) & " And RequestDate < " & m_oApp.DataClient.FormatDate(m_dThisStopDate) & _
        ") order by date"


        Dim da As IDbDataAdapter = m_oApp.DataClient.DataAdapter(_sql)
        Dim oDS As DataSet
        oDS = New DataSet
        da.Fill(oDS)
        Dim oTable As New DataTable
        oTable = oDS.Tables(0).Copy
        oDS.Dispose()

        For Each orow2 As DataRow In oTable.Rows
            Dim oNoteRow As DataRow = m_dsCILRDataSet.Tables("Notes").NewRow
            oNoteRow.ItemArray = oRow.ItemArray
            oNoteRow("Date") = orow2("Date")
            oNoteRow("Service") = orow2("Service")
            oNoteRow("Notes") = orow2("Notes")
            m_dsCILRDataSet.Tables("Notes").Rows.Add(oNoteRow)
        Next

        If oTable.Rows.Count = 0 Then m_dsCILRDataSet.Tables("Notes").Rows.Add(oRow)

    End Sub

    ''' <summary>
    ''' Writes up to ten income sources with their raw amounts; these are not annualized as
    ''' AnnualIncome is.
    ''' </summary>
    Private Sub analyzeIncome(ByRef oPerson As cPerson)
        'Create New Row
        Dim oRow As DataRow = m_dsCILRDataSet.Tables("IncomeDetail").NewRow
        Dim _sql As String = ""
        oRow("DBID") = oPerson.PersonID

        If m_AnonResults Then
            oRow("Name") = ""
        Else
            oRow("Name") = oPerson.LastName & ", " & oPerson.FirstName
        End If

        If Not IsDBNull(oPerson.ContactID) Then
            oRow("Status") = oPerson.ContactType
            If oRow("Status").ToString.Length = 0 Then oRow("Status") = "Value Not Valid (" & oPerson.ContactID & ")"
        Else
            oRow("Status") = "Value Not Set"
        End If

        ' An income counts if it is open and started before the stop, ended within the period, or
        ' started before the stop and ends on or after it. TOP 10 without ORDER BY leaves the
        ' choice among more than ten rows to the database.
        _sql = "select top 10 amount,description from [income history] inner join [Benefits Source Codes]" & _
        " on [income History].incomeid = [Benefits Source Codes].BenefitCodeID" & _
        " where personid =" & oPerson.PersonID & " And ((StartDate < " & m_oApp.DataClient.FormatDate(m_dThisStopDate) & " And EndDate is null) Or  (EndDate >= " & m_oApp.DataClient.FormatDate(m_dThisStartDate) & " And Enddate <= " & m_oApp.DataClient.FormatDate(m_dThisStopDate) & ") " & _
        " OR (StartDate < " & m_oApp.DataClient.FormatDate(m_dThisStopDate) & " And EndDAte >= " & m_oApp.DataClient.FormatDate(m_dThisStopDate) & "))"

        Dim da As IDbDataAdapter = m_oApp.DataClient.DataAdapter(_sql)
        Dim oDS As DataSet
        oDS = New DataSet
        da.Fill(oDS)
        Dim oTable As New DataTable
        oTable = oDS.Tables(0).Copy
        oDS.Dispose()

        Dim _column As String = ""
        Dim _cnt As Integer = 1
        For Each orow2 As DataRow In oTable.Rows
            _column = "Income" & _cnt
            oRow(_column) = orow2("Description")
            _column = "IncomeAmount" & _cnt
            oRow(_column) = orow2("Amount")
            _cnt += 1
        Next

        m_dsCILRDataSet.Tables("IncomeDetail").Rows.Add(oRow)

    End Sub

    ''' <summary>
    ''' Step 3 outside NY ACCES: for each 704 service code, writes one row per person with completed
    ''' services under that code, giving that person's contacts and hours for it. A person served
    ''' under several codes appears once per code.
    ''' </summary>
    Private Sub CollectData_RSAServices()

        Dim oCodes() As Integer = [Enum].GetValues(GetType(ISServiceCodes))
        ' One progress step per service code.
        RaiseEventStatusBarInitProgress(oCodes.Length)

        Dim oRow As DataRow

        For Each eService As ISServiceCodes In oCodes

            Dim oTable As DataTable
            Dim oTableReader As DataTableReader
            oTable = ReportingFunctions.GetDistinctPeopleByService(m_oApp.DataClient, m_dThisStartDate, m_dThisStopDate, eService, _
            ReportingFunctions.GetPeopleByServiceOptions.ServicesCompleted, m_iGrantID, , m_iAnonymousID, True)


            oTableReader = oTable.CreateDataReader

            Do While oTableReader.Read
                oRow = m_dsCILRDataSet.Tables("RSAServices").NewRow
                oRow("PersonID") = oTableReader("PersonID")
                If m_AnonResults Then
                    oRow("Name") = ""
                Else
                    oRow("Name") = oTableReader("LastName") & ", " & oTableReader("FirstName")
                End If
                oRow("Zip") = oTableReader("ZipCode")

                Dim counties As String = ""
                Dim countyID As Integer = 0

                ' The county comes from the person's earlier Detail or IandRDetail row, or from a
                ' dated lookup.
                counties = PersonCounty(oTableReader("PersonID"))
                If counties.Length = 0 Then
                    countyID = ReportingFunctions.CountyIDByReportDate(m_oApp.DataClient, CInt(oTableReader("PersonID")), m_dThisStopDate)
                    counties = CountyName(countyID)
                End If
                oRow("County") = counties

                oRow("City") = oTableReader("City")
                oRow("Service") = [Enum].GetName(GetType(ISServiceCodes), eService)
                oRow("Contacts") = ReportingFunctions.GetServiceCountByPerson(m_oApp.DataClient, m_dThisStartDate, m_dThisStopDate, eService, ReportingFunctions.GetPeopleByServiceOptions.ServicesCompleted, CInt(oTableReader("PersonID")))
                oRow("Hours") = ReportingFunctions.GetServiceHoursByPerson(m_oApp.DataClient, m_dThisStartDate, m_dThisStopDate, eService, ReportingFunctions.GetPeopleByServiceOptions.ServicesCompleted, CInt(oTableReader("PersonID")))
                m_dsCILRDataSet.Tables("RSAServices").Rows.Add(oRow)
            Loop

            oTableReader.Close()
            oTableReader = Nothing
            oTable.Dispose()
            oTable = Nothing

            ' After the I&R code only, and only with an anonymous person set and no single grant
            ' chosen, one summary row adds the anonymous person's I&R contacts and hours.
            If eService = ISServiceCodes.IandR AndAlso m_iAnonymousID <> Nothing AndAlso m_iGrantID = 0 Then

                Dim iContacts As Integer = ReportingFunctions.GetServiceCountByPerson(m_oApp.DataClient, m_dThisStartDate, m_dThisStopDate, ISServiceCodes.IandR, ReportingFunctions.GetPeopleByServiceOptions.ServicesCompleted, m_iAnonymousID)
                Dim dblHours As Decimal = ReportingFunctions.GetServiceHoursByPerson(m_oApp.DataClient, m_dThisStartDate, m_dThisStopDate, ISServiceCodes.IandR, ReportingFunctions.GetPeopleByServiceOptions.ServicesCompleted, m_iAnonymousID)

                oRow = m_dsCILRDataSet.Tables("RSAServices").NewRow
                oRow("PersonID") = "N/A"
                oRow("Name") = "N/A"
                oRow("Service") = "Unduplicated Anonymous I&R Services"
                oRow("Contacts") = iContacts
                oRow("Hours") = dblHours
                m_dsCILRDataSet.Tables("RSAServices").Rows.Add(oRow)

            End If

            RaiseEventStatusBarIncreaseProgress()

        Next

    End Sub

    ''' <summary>
    ''' Step 4: one row per person per service. Outside NY ACCES each Services row is its own group
    ''' and carries its name and 704 code. In NY ACCES people are grouped by distinct state service
    ''' code, with no ServiceID, and service names stay empty.
    ''' </summary>
    Private Sub CollectData_ServicesDetail()

        Dim sQuery As String = ""
        Dim oRow As DataRow
        If m_bNYACCES = False Then
            sQuery = "Select ServiceID,StateServiceCode,ISServiceCode,Service from Services where Service is Not Null"
        Else
            sQuery = "Select distinct StateServiceCode from Services where Service is Not Null and StateServiceCode is not null"
        End If

        Dim da As IDbDataAdapter = m_oApp.DataClient.DataAdapter(sQuery)
        Dim oDS As DataSet
        oDS = New DataSet
        da.Fill(oDS)
        Dim oTable As New DataTable
        oTable = oDS.Tables(0).Copy
        oDS.Dispose()

        ' One progress step per service row, or per state code in NY ACCES mode.
        RaiseEventStatusBarInitProgress(oTable.Rows.Count)

        For Each orow2 As DataRow In oTable.Rows

            Dim oTable2 As DataTable
            Dim oTableReader2 As DataTableReader
            If m_bNYACCES = False Then
                ' A ServiceID of -1 is passed in NY ACCES mode, where grouping is by the state
                ' code given as the last argument.
                oTable2 = ReportingFunctions.GetDistinctPeopleByService(m_oApp.DataClient, m_dThisStartDate, m_dThisStopDate, Nothing, ReportingFunctions.GetPeopleByServiceOptions.ServicesCompleted, m_iGrantID, , m_iAnonymousID, True, False, CInt(orow2("ServiceID")), m_bNYACCES)
            Else
                oTable2 = ReportingFunctions.GetDistinctPeopleByService(m_oApp.DataClient, m_dThisStartDate, m_dThisStopDate, Nothing, ReportingFunctions.GetPeopleByServiceOptions.ServicesCompleted, m_iGrantID, , m_iAnonymousID, True, False, -1, m_bNYACCES, CInt(orow2("StateServiceCode")))
            End If

            oTableReader2 = oTable2.CreateDataReader

            Do While oTableReader2.Read

                Dim iServiceCode As Integer = 0
                If m_bNYACCES = False AndAlso Not IsDBNull(orow2("ISServiceCode")) Then
                    iServiceCode = CInt(orow2("ISServiceCode"))
                End If

                oRow = m_dsCILRDataSet.Tables("ServicesDetail").NewRow
                oRow("PersonID") = oTableReader2("PersonID")
                If m_AnonResults Then
                    oRow("Name") = ""
                Else
                    oRow("Name") = oTableReader2("LastName") & ", " & oTableReader2("FirstName")
                End If

                Dim ContactType As String = ""

                If Not IsDBNull(oTableReader2("ContactID")) Then
                    ' The contact type description is queried for each row rather than taken from
                    ' a lookup table.
                    Dim _sql As String = "Select Description from [Contact Codes] where ContactID =" & oTableReader2("ContactID")
                    ContactType = CStr(m_oApp.DataClient.ExecuteScalar(_sql))
                End If

                oRow("ContactType") = ContactType
                oRow("Zip") = oTableReader2("ZipCode")

                Dim counties As String = ""
                Dim countyID As Integer = 0

                counties = PersonCounty(oTableReader2("PersonID"))
                If counties.Length = 0 Then
                    countyID = ReportingFunctions.CountyIDByReportDate(m_oApp.DataClient, CInt(oTableReader2("PersonID")), m_dThisStopDate)
                    counties = CountyName(countyID)
                End If
                oRow("County") = counties

                oRow("City") = oTableReader2("City")
                If m_bNYACCES = False Then
                    oRow("Service") = orow2("Service")
                    ' The 704 code is the service's ISServiceCode name, or "Not Set" when it is
                    ' null or 0.
                    If iServiceCode > 0 Then
                        oRow("704Service") = [Enum].GetName(GetType(ISServiceCodes), iServiceCode)
                    Else
                        oRow("704Service") = "Not Set"
                    End If

                End If
                If m_oApp.State = States.California Or m_oApp.State = States.Michigan Or m_oApp.State = States.SouthDakota Then
                    'KS Changes
                    If Not IsDBNull(orow2("StateServiceCode")) AndAlso orow2("StateServiceCode") > 0 Then
                        If m_oApp.State = States.California Then
                            ' The Select finds the Services row with orow2's own ServiceID, so
                            ' iService is that row's StateServiceCode. Only California code 1 is
                            ' named; other codes leave StateService empty.
                            Dim iService As Integer = CInt(oTable.Select("[ServiceID] ='" & orow2("ServiceID") & "'")(0)("StateServiceCode"))
                            Select Case iService
                                Case 1
                                    oRow("StateService") = "AT"
                            End Select
                        ElseIf m_oApp.State = States.Michigan Then
                            Dim iService As Integer = CInt(oTable.Select("[ServiceID] ='" & orow2("ServiceID") & "'")(0)("StateServiceCode"))
                            oRow("StateService") = [Enum].GetName(GetType(MIConsumerServiceCodes), iService)
                        ElseIf m_oApp.State = States.SouthDakota Then
                            Dim iService As Integer = CInt(oTable.Select("[ServiceID] ='" & orow2("ServiceID") & "'")(0)("StateServiceCode"))
                            ' State codes 7, 12 and 20, and any code not listed, leave
                            ' StateService empty.
                            Select Case iService

                                Case 1
                                    oRow("StateService") = "Individual and Systems Advocacy"
                                Case 2
                                    oRow("StateService") = "Independent Skills Training and Life Skill Training Services"
                                Case 3
                                    oRow("StateService") = "Information and Referral"
                                Case 4
                                    oRow("StateService") = "Peer Counseling"
                                Case 5
                                    oRow("StateService") = "Children's Service"
                                Case 6
                                    oRow("StateService") = "Communication Services"
                                Case 8
                                    oRow("StateService") = "Employment/Vocational Services"
                                Case 9
                                    oRow("StateService") = "Family Services"
                                Case 10
                                    oRow("StateService") = "Housing and Shelter Services"
                                Case 11
                                    oRow("StateService") = "Mobility Training"
                                Case 13
                                    oRow("StateService") = "Personal Assistance Services"
                                Case 14
                                    oRow("StateService") = "Preventive Services"
                                Case 15
                                    oRow("StateService") = "Recreational Services"
                                Case 16
                                    oRow("StateService") = "Rehabilitation Technology Services"
                                Case 17
                                    oRow("StateService") = "Transportation Services"
                                Case 18
                                    oRow("StateService") = "Youth Transition Services"
                                Case 19
                                    oRow("StateService") = "Home Modifications and Assistive Devices(HMAD)"
                                Case 21
                                    oRow("StateService") = "Travel-Core"
                                Case 22
                                    oRow("StateService") = "Travel-Other"
                                Case 23
                                    oRow("StateService") = "Telecommunications Adaptive Devices(TAD)"
                                Case 24
                                    oRow("StateService") = "Assistive Technology(AT)"
                                Case 25
                                    oRow("StateService") = "Prostheses, Orthotics, and Other Appliances"
                            End Select
                        End If
                    End If
                End If

                If m_oApp.State = States.NewYork Then

                    If Not IsDBNull(orow2("StateServiceCode")) AndAlso orow2("StateServiceCode") > 0 Then
                        oRow("StateService") = [Enum].GetName(GetType(NYServiceCodes), orow2("StateServiceCode"))
                    End If
                End If
                ' In NY ACCES mode contacts and hours are totalled by state service code;
                ' otherwise by ServiceID. The service code argument is 0 in both.
                If m_bNYACCES Then
                    oRow("Contacts") = ReportingFunctions.GetServiceCountByPerson(m_oApp.DataClient, m_dThisStartDate, m_dThisStopDate, 0, ReportingFunctions.GetPeopleByServiceOptions.ServicesCompleted, CInt(oTableReader2("PersonID")), , CInt(orow2("StateServiceCode")))
                    oRow("Hours") = ReportingFunctions.GetServiceHoursByPerson(m_oApp.DataClient, m_dThisStartDate, m_dThisStopDate, 0, ReportingFunctions.GetPeopleByServiceOptions.ServicesCompleted, CInt(oTableReader2("PersonID")), , CInt(orow2("StateServiceCode")))
                Else
                    oRow("Contacts") = ReportingFunctions.GetServiceCountByPerson(m_oApp.DataClient, m_dThisStartDate, m_dThisStopDate, 0, ReportingFunctions.GetPeopleByServiceOptions.ServicesCompleted, CInt(oTableReader2("PersonID")), CInt(orow2("ServiceID")))
                    oRow("Hours") = ReportingFunctions.GetServiceHoursByPerson(m_oApp.DataClient, m_dThisStartDate, m_dThisStopDate, 0, ReportingFunctions.GetPeopleByServiceOptions.ServicesCompleted, CInt(oTableReader2("PersonID")), CInt(orow2("ServiceID")))
                End If
                m_dsCILRDataSet.Tables("ServicesDetail").Rows.Add(oRow)

            Loop

            oTableReader2.Close()
            oTableReader2 = Nothing
            oTable2.Dispose()
            oTable2 = Nothing

            RaiseEventStatusBarIncreaseProgress()

        Next

    End Sub

    ''' <summary>
    ''' Step 5 outside NY ACCES: one row per goal of each collected consumer, using the cached goal
    ''' collections. Progress advances once per person, not per goal.
    ''' </summary>
    Private Sub CollectData_ConsumerGoals()

        RaiseEventStatusBarInitProgress(m_AllConsumerTypePeople.Count)

        For Each operson As cPerson In m_AllConsumerTypePeople

            Dim oConsumerGoals As cColConsumerGoalHistory = ConsumerGoals(operson.PersonID)

            For Each oGoal As cConsumerGoalHistory In oConsumerGoals

                Dim oRow As DataRow = m_dsCILRDataSet.Tables("ConsumerGoals").NewRow
                ' A goal counts as met only if it finished inside the period and was not dropped;
                ' an OutcomeScore of -1 is what the Dropped column reports as dropped.
                Dim bMetGoal As Boolean = (oGoal.GoalFinishDate >= m_dThisStartDate AndAlso oGoal.GoalFinishDate < m_dThisStopDate AndAlso oGoal.OutcomeScore <> -1)

                oRow("PersonID") = oGoal.PersonID


                If m_AnonResults Then
                    oRow("Name") = ""
                Else
                    oRow("Name") = operson.LastName & ", " & operson.FirstName
                End If

                oRow("Zip") = operson.ZipCode
                oRow("City") = operson.City

                Dim counties As String = ""
                Dim countyID As Integer = 0

                counties = PersonCounty(operson.PersonID)
                If counties.Length = 0 Then
                    countyID = ReportingFunctions.CountyIDByReportDate(m_oApp.DataClient, operson.PersonID, m_dThisStopDate)
                    counties = CountyName(countyID)
                End If
                oRow("County") = counties

                oRow("GoalDescription") = oGoal.Notes

                ' Several achievement IDs share one label (3 and 11, 4 and 14, 8 and 13); unlisted
                ' IDs, including 12, become "Other".
                Select Case oGoal.AchievementID

                    Case 1
                        oRow("Type") = "Self-Advocacy / Self-Empowerment"
                    Case 2
                        oRow("Type") = "Communication"
                    Case 3, 11
                        oRow("Type") = "Mobility / Transportation"
                    Case 4, 14
                        oRow("Type") = "Community-Based Living"
                    Case 5
                        oRow("Type") = "Educational"
                    Case 6
                        oRow("Type") = "Vocational"
                    Case 7
                        oRow("Type") = "Self-Care"
                    Case 8, 13
                        oRow("Type") = "Information Access / Technology"
                    Case 9
                        oRow("Type") = "Personal Resource Management"
                    Case 10
                        oRow("Type") = "Relocation to Community-Based Living"
                    Case 15
                        oRow("Type") = "Community / Social Participation"
                    Case Else
                        oRow("Type") = "Other"
                End Select
                'IL - "Community-Based Living"

                If bMetGoal Then
                    oRow("Met") = "Yes"
                Else
                    oRow("Met") = "No"
                End If

                ' Dates on or before 1/1/1001, such as the DateTime.MinValue default, are treated
                ' as unset and leave the cell empty.
                If oGoal.GoalStartDate > #1/1/1001# Then
                    oRow("Start") = oGoal.GoalStartDate
                End If
                If oGoal.GoalFinishDate > #1/1/1001# Then
                    oRow("Finish") = oGoal.GoalFinishDate
                End If
                If oGoal.OutcomeScore = -1 Then
                    oRow("Dropped") = "Yes"
                Else
                    oRow("Dropped") = "No"
                End If
                oRow("Staff") = StaffInitials(oGoal.UserID)

                If m_oApp.State = States.California AndAlso oGoal.AT Then
                    oRow("AT") = "Yes"
                End If

                ' Access codes 1 to 3 are named; any other value leaves AccessCategory empty.
                If oGoal.AccessCode = 1 Then
                    oRow("AccessCategory") = "Assistive Technology"
                ElseIf oGoal.AccessCode = 2 Then
                    oRow("AccessCategory") = "Health Care Services"
                ElseIf oGoal.AccessCode = 3 Then
                    oRow("AccessCategory") = "Transportation"
                End If

                m_dsCILRDataSet.Tables("ConsumerGoals").Rows.Add(oRow)

            Next oGoal

            RaiseEventStatusBarIncreaseProgress()
            oConsumerGoals = Nothing

        Next operson

    End Sub

    ''' <summary>
    ''' Step 6 outside NY ACCES: one row per community goal in the period.
    ''' </summary>
    Private Sub CollectData_CommunityGoals()

        Dim oCommunityGoals As New cColCommunityGoalHistory(m_oApp.DataClient, False)
        oCommunityGoals.CollectByPeriod(m_dThisStartDate, m_dThisStopDate, 0)

        RaiseEventStatusBarInitProgress(oCommunityGoals.Count)

        For Each oGoal As cCommunityGoalHistory In oCommunityGoals

            Dim oRow As DataRow = m_dsCILRDataSet.Tables("CommunityGoals").NewRow
            ' Unlike consumer goals, a community goal counts as met on its finish date alone, even
            ' when OutcomeScore marks it dropped.
            Dim bMetGoal As Boolean = (oGoal.GoalFinishDate >= m_dThisStartDate AndAlso oGoal.GoalFinishDate < m_dThisStopDate)
            oRow("Activity") = oGoal.GoalName

            ' A GoalID not listed leaves Type empty rather than "Other".
            Select Case oGoal.GoalID

                Case 2
                    oRow("Type") = "CommunityIntegration"
                Case 1
                    oRow("Type") = "Collaborational"
                Case 3
                    oRow("Type") = "Educational"
                Case 4
                    oRow("Type") = "Housing"
                Case 5
                    oRow("Type") = "InformationAccess"
                Case 6
                    oRow("Type") = "Mobility"
                Case 8
                    oRow("Type") = "PersonalAssistant"
                Case 9
                    oRow("Type") = "BarrierRemoval"
                Case 10
                    oRow("Type") = "Vocational"
                Case 7
                    oRow("Type") = "Other"

            End Select

            If bMetGoal Then
                oRow("Met") = "Yes"
            Else
                oRow("Met") = "No"
            End If

            If oGoal.GoalStartDate > #1/1/1001# Then
                oRow("Start") = oGoal.GoalStartDate
            End If
            If oGoal.GoalFinishDate > #1/1/1001# Then
                oRow("Finish") = oGoal.GoalFinishDate
            End If
            If oGoal.OutcomeScore = -1 Then
                oRow("Dropped") = "Yes"
            Else
                oRow("Dropped") = "No"
            End If

            m_dsCILRDataSet.Tables("CommunityGoals").Rows.Add(oRow)

            RaiseEventStatusBarIncreaseProgress()

        Next oGoal

        oCommunityGoals = Nothing

        ' Resets the progress bar after the goal loop.
        RaiseEventStatusBarInitProgress(1)

    End Sub

    ''' <summary>
    ''' Runs the eight steps in a required order. Step 1 must come first: it fills Detail and
    ''' IandRDetail, which PersonCounty reads in later steps, and m_AllConsumerTypePeople, which
    ''' step 5 reads. Step 2 or step 1 must set m_AllPeople before step 7. NY ACCES skips steps 2,
    ''' 3, 5 and 6. The tables and lookups are disposed afterwards, so each instance supports a
    ''' single run.
    ''' </summary>
    Protected Overrides Sub DoReport()

        RaiseEventReportStatusMessage("Consumer Summary Report Started")
        RaiseEventStatusBarInitProgress(1)

        RaiseEventReportStatusMessage("Step 1 of 8:  Gathering People")
        RaiseEventStatusBarText("Finding Consumers")
        CollectData_GetConsumers()

        RaiseEventReportStatusMessage("Step 2 of 8:  Setting Properties")
        RaiseEventStatusBarText("Analyzing Activity")
        ' NY ACCES already has m_AllPeople and ADP from step 1.
        If m_bNYACCES = False Then SetActiveDuringPeriod()
        RaiseEventStatusBarInitProgress(1)

        RaiseEventReportStatusMessage("Step 3 of 8:  Checking RSA Services")
        RaiseEventStatusBarText("Checking RSA Services")
        If m_bNYACCES = False Then CollectData_RSAServices()
        RaiseEventStatusBarInitProgress(1)

        RaiseEventReportStatusMessage("Step 4 of 8:  Checking Services Detail")
        RaiseEventStatusBarText("Checking Services Detail")
        CollectData_ServicesDetail()
        RaiseEventStatusBarInitProgress(1)

        RaiseEventReportStatusMessage("Step 5 of 8:  Finding Consumer Achievements")
        RaiseEventStatusBarText("Consumer Achievements")
        If m_bNYACCES = False Then CollectData_ConsumerGoals()
        RaiseEventStatusBarInitProgress(1)

        RaiseEventReportStatusMessage("Step 6 of 8:  Finding Community Achievements")
        RaiseEventStatusBarText("Community Achievements")
        If m_bNYACCES = False Then CollectData_CommunityGoals()
        RaiseEventStatusBarInitProgress(1)

        RaiseEventReportStatusMessage("Step 7 of 8:  Gathering Additional Detail")
        RaiseEventStatusBarText("Disability Detail")
        CollectData_DisabilityDetail()
        RaiseEventStatusBarInitProgress(1)

        RaiseEventReportStatusMessage("Step 8 of 8:  Creating Report")
        RaiseEventStatusBarText("Creating Report")
        ExcelDump()

        RaiseEventReportStatusMessage("Consumer Summary Report Finished")

        ' Releasing the tables and lookups after ExcelDump leaves the DataSet property returning
        ' Nothing.
        m_dsCILRDataSet.Dispose()
        m_dsCILRDataSet = Nothing
        m_dtStates.Dispose()
        m_dtStates = Nothing
        m_dtCounties.Dispose()
        m_dtCounties = Nothing
        m_dtStaffInitials.Dispose()
        m_dtStaffInitials = Nothing
        m_dtCommFormats.Dispose()
        m_dtCommFormats = Nothing

    End Sub

    ''' <summary>
    ''' Opens a copy of the ConsumerSummary.xls template in Excel via late-bound COM, fills the
    ''' Summary header, then copies each report table cell by cell from row 3 and column A of its
    ''' sheet, turning on AutoFilter for row 2. It then hides sheets not used in this mode and
    ''' either saves the workbook or shows Excel.
    ''' </summary>
    Public Sub ExcelDump()
        Dim iColumn As Integer = 0
        Dim iRow As Integer = 3
        Dim oRow As DataRow
        Dim sFileName As String
        Dim dblExcelVersion As Decimal = 0
        Dim objExcelVerTemp As Object = Nothing

        Try

            ' 15 progress steps are reserved for the stages of the export.
            RaiseEventStatusBarInitProgress(15)

            'KS Changes
            sFileName = CreateTemplateCopy("ConsumerSummary.xls")

            RaiseEventStatusBarIncreaseProgress()

            ExcelApp = CreateObject("Excel.Application")

            RaiseEventStatusBarIncreaseProgress()

            ExcelApp.Workbooks.Open(sFileName)

            RaiseEventStatusBarIncreaseProgress()

            'Check if excel > 2010
            Try
                ' The installed version number is read through AccessInterop's class name lookup;
                ' any failure is swallowed and treated below as version 0.
                objExcelVerTemp = AccessInterop.GetAccessVersionNumber(AccessInterop.GetAccessClassName)
            Catch exVersion As Exception
            End Try

            ' Missing, null or non-numeric results count as 0, so screen updating stays on.
            If IsNothing(objExcelVerTemp) OrElse IsDBNull(objExcelVerTemp) = True Then objExcelVerTemp = 0

            If IsNumeric(objExcelVerTemp) Then
                dblExcelVersion = CDec(objExcelVerTemp)

            Else
                'Assume Version identifies doesn't work...
                'Assume Older Version
            End If

            '14 = Office 2010 (other versions unknown)
            If dblExcelVersion >= 14 Then ExcelApp.Screenupdating = False


            ExcelApp.Sheets("Summary").Select()
            ' The period is shown as inclusive, so one day is taken off the exclusive stop date.
            ExcelApp.ActiveSheet.Cells(6, 1) = "Report Period: " & m_dThisStartDate.ToString("MMMM d yyyy") & " to " & m_dThisStopDate.AddDays(-1).ToString("MMMM d yyyy")
            Dim oSiteProfile As New cSiteProfile(m_oApp.DataClient)
            oSiteProfile.Load()
            ExcelApp.ActiveSheet.Cells(8, 1) = oSiteProfile.CenterName
            ExcelApp.ActiveSheet.Cells(9, 1) = oSiteProfile.Address

            Dim _cs1 As String = ""

            ' The city/state/zip line is built as "City, ST zip", and the zip+4 part is appended
            ' with a hyphen only when a zip code exists.
            If oSiteProfile.City <> Nothing Then
                _cs1 = oSiteProfile.City.Trim
            End If
            If _cs1.Length > 0 Then _cs1 &= ", "
            _cs1 &= StateName(oSiteProfile.StateID)
            If oSiteProfile.ZipCode <> Nothing Then
                _cs1 &= " " & oSiteProfile.ZipCode.Trim
                If oSiteProfile.Zip9 <> Nothing Then _cs1 &= "-" & oSiteProfile.Zip9
            End If

            ExcelApp.ActiveSheet.Cells(10, 1) = _cs1
            _cs1 = "Criteria: "
            If m_bNYACCES Then _cs1 &= " NY ACCES Report Detail "
            If m_Chapter2 Then _cs1 &= " Chapter 2 Report Detail "
            ' A grant of 0 prints "All"; otherwise the grant name is quoted. Any mode markers come
            ' first, so the cell reads for example "Criteria:  Chapter 2 Report Detail All
            ' Consumers".
            If m_iGrantID = 0 Then
                _cs1 &= "All"
            Else
                _cs1 = _cs1 & """" & GARVADOR.Core.cGrantCode.GetGrantNames(m_oApp.DataClient, CStr(m_iGrantID)) & """"
            End If
            ExcelApp.ActiveSheet.Cells(13, 1) = _cs1 & " Consumers"
            ExcelApp.ActiveSheet.Cells(16, 1) = "Created: " & Date.Now.ToString("MMMM d yyyy h:mm tt")

            If m_bSaveCopy = True Then
                ExcelApp.ActiveSheet.Cells(16, 4) = "By: Generated Automatically "
            Else
                ExcelApp.ActiveSheet.Cells(16, 4) = "By: " & m_oApp.User.Initials
            End If

            ExcelApp.ActiveSheet.Cells(16, 6) = "Software Version: " & m_oApp.DisplayVersion

            ' The database location is shown as the Access file path or as the SQL Server name and
            ' database, depending on the server type.
            If m_oApp.ServerType = DatabaseType.Access Then
                ExcelApp.ActiveSheet.Cells(18, 1) = "Database File: " & m_oApp.AccessPath
            Else
                ExcelApp.ActiveSheet.Cells(18, 1) = "Database: " & m_oApp.SQLServer & ", " & m_oApp.SQLDb
            End If

            iRow = 3

            ExcelApp.Sheets("Demographics").Select()


            For Each oRow In m_dsCILRDataSet.Tables("Detail").Rows
                Dim iColumnCount As Integer = m_dsCILRDataSet.Tables("Detail").Columns.Count
                iColumn = 1
                ' Values are copied by column index, so sheet column n receives table column n-1;
                ' each cell costs one COM call.
                Do While iColumn <= iColumnCount
                    ExcelApp.ActiveSheet.Cells(iRow, iColumn) = oRow(iColumn - 1)
                    iColumn += 1
                Loop
                iRow += 1
            Next oRow

            RaiseEventStatusBarIncreaseProgress()

            If m_oApp.State <> States.California Then

                ' -4159 is Excel's xlToLeft shift constant. Deleting T:U removes the
                ' California-only IsAT and ATGoals columns.
                ExcelApp.ActiveSheet.Columns(CONST_ATColumns).Delete(Shift:=-4159)

            End If

            ' Row 2 of each sheet is filtered, since the data starts on row 3.
            ExcelApp.ActiveSheet.Rows("2:2").Select()
            ExcelApp.Selection.AutoFilter()

            iRow = 3

            '//RSA Services
            ExcelApp.Sheets("RSA Services").Select()

            For Each oRow In m_dsCILRDataSet.Tables("RSAServices").Rows
                Dim iColumnCount As Integer = m_dsCILRDataSet.Tables("RSAServices").Columns.Count
                iColumn = 1
                Do While iColumn <= iColumnCount
                    ExcelApp.ActiveSheet.Cells(iRow, iColumn) = oRow(iColumn - 1)
                    iColumn += 1
                Loop
                iRow += 1
            Next oRow
            RaiseEventStatusBarIncreaseProgress()
            ExcelApp.ActiveSheet.Rows("2:2").Select()
            ExcelApp.Selection.AutoFilter()

            iRow = 3

            '//Services Detail
            ExcelApp.Sheets("Services Detail").Select()

            For Each oRow In m_dsCILRDataSet.Tables("ServicesDetail").Rows
                Dim iColumnCount As Integer = m_dsCILRDataSet.Tables("ServicesDetail").Columns.Count
                iColumn = 1
                Do While iColumn <= iColumnCount
                    ExcelApp.ActiveSheet.Cells(iRow, iColumn) = oRow(iColumn - 1)
                    iColumn += 1
                Loop
                iRow += 1
            Next oRow
            RaiseEventStatusBarIncreaseProgress()

            If m_bNYACCES Then
                ' Columns D and E of Services Detail are Service and 704Service, which
                ' CollectData_ServicesDetail leaves empty in NY ACCES mode.
                ExcelApp.ActiveSheet.Columns("D:E").Delete(Shift:=-4159)
            End If

            ExcelApp.ActiveSheet.Rows("2:2").Select()
            ExcelApp.Selection.AutoFilter()

            iRow = 3

            '//Consumer Goals
            ExcelApp.Sheets("Consumer Goals").Select()

            For Each oRow In m_dsCILRDataSet.Tables("ConsumerGoals").Rows
                Dim iColumnCount As Integer = m_dsCILRDataSet.Tables("ConsumerGoals").Columns.Count
                iColumn = 1
                Do While iColumn <= iColumnCount
                    ExcelApp.ActiveSheet.Cells(iRow, iColumn) = oRow(iColumn - 1)
                    iColumn += 1
                Loop
                iRow += 1
            Next oRow
            RaiseEventStatusBarIncreaseProgress()
            ExcelApp.ActiveSheet.Rows("2:2").Select()
            ExcelApp.Selection.AutoFilter()

            iRow = 3

            '//Community Goals
            ExcelApp.Sheets("Community Goals").Select()

            For Each oRow In m_dsCILRDataSet.Tables("CommunityGoals").Rows
                Dim iColumnCount As Integer = m_dsCILRDataSet.Tables("CommunityGoals").Columns.Count
                iColumn = 1
                Do While iColumn <= iColumnCount
                    ExcelApp.ActiveSheet.Cells(iRow, iColumn) = oRow(iColumn - 1)
                    iColumn += 1
                Loop
                iRow += 1
            Next oRow
            RaiseEventStatusBarIncreaseProgress()
            ExcelApp.ActiveSheet.Rows("2:2").Select()
            ExcelApp.Selection.AutoFilter()

            iRow = 3

            ExcelApp.Sheets("Other People").Select()

            For Each oRow In m_dsCILRDataSet.Tables("IandRDetail").Rows
                Dim iColumnCount As Integer = m_dsCILRDataSet.Tables("IandRDetail").Columns.Count
                iColumn = 1
                Do While iColumn <= iColumnCount
                    ExcelApp.ActiveSheet.Cells(iRow, iColumn) = oRow(iColumn - 1)
                    iColumn += 1
                Loop
                iRow += 1
            Next oRow
            RaiseEventStatusBarIncreaseProgress()
            ExcelApp.ActiveSheet.Rows("2:2").Select()
            ExcelApp.Selection.AutoFilter()

            ExcelApp.ActiveSheet.Cells(1, 1).Select()

            iRow = 3

            ExcelApp.Sheets("Unduplicated Served").Select()

            For Each oRow In m_dsCILRDataSet.Tables("UnduplicatedServed").Rows
                Dim iColumnCount As Integer = m_dsCILRDataSet.Tables("UnduplicatedServed").Columns.Count
                iColumn = 1
                Do While iColumn <= iColumnCount
                    ExcelApp.ActiveSheet.Cells(iRow, iColumn) = oRow(iColumn - 1)
                    iColumn += 1
                Loop
                iRow += 1
            Next oRow
            RaiseEventStatusBarIncreaseProgress()
            ExcelApp.ActiveSheet.Rows("2:2").Select()
            ExcelApp.Selection.AutoFilter()

            ExcelApp.ActiveSheet.Cells(1, 1).Select()

            iRow = 3

            ExcelApp.Sheets("Disability Detail").Select()

            For Each oRow In m_dsCILRDataSet.Tables("DisabilityDetail").Rows
                Dim iColumnCount As Integer = m_dsCILRDataSet.Tables("DisabilityDetail").Columns.Count
                iColumn = 1
                Do While iColumn <= iColumnCount
                    ExcelApp.ActiveSheet.Cells(iRow, iColumn) = oRow(iColumn - 1)
                    iColumn += 1
                Loop
                iRow += 1
            Next oRow
            RaiseEventStatusBarIncreaseProgress()
            ExcelApp.ActiveSheet.Rows("2:2").Select()
            ExcelApp.Selection.AutoFilter()

            ExcelApp.ActiveSheet.Cells(1, 1).Select()
            If m_IncludeNotes = True Then
                iRow = 3


                ExcelApp.Sheets("Notes").Select()

                For Each oRow In m_dsCILRDataSet.Tables("Notes").Rows
                    Dim iColumnCount As Integer = m_dsCILRDataSet.Tables("Notes").Columns.Count
                    iColumn = 1
                    Do While iColumn <= iColumnCount
                        ExcelApp.ActiveSheet.Cells(iRow, iColumn) = oRow(iColumn - 1)
                        iColumn += 1
                    Loop
                    iRow += 1
                Next oRow
                RaiseEventStatusBarIncreaseProgress()
                ExcelApp.ActiveSheet.Rows("2:2").Select()
                ExcelApp.Selection.AutoFilter()

                ExcelApp.ActiveSheet.Cells(1, 1).Select()
            Else
                ' Without notes the Notes sheet stays in the workbook but hidden.
                ExcelApp.Sheets("Notes").Select()
                ExcelApp.ActiveSheet.visible = False
            End If


            iRow = 3

            ExcelApp.Sheets("Income Detail").Select()

            For Each oRow In m_dsCILRDataSet.Tables("IncomeDetail").Rows
                Dim iColumnCount As Integer = m_dsCILRDataSet.Tables("IncomeDetail").Columns.Count
                iColumn = 1
                Do While iColumn <= iColumnCount
                    ExcelApp.ActiveSheet.Cells(iRow, iColumn) = oRow(iColumn - 1)
                    iColumn += 1
                Loop
                iRow += 1
            Next oRow
            RaiseEventStatusBarIncreaseProgress()
            ExcelApp.ActiveSheet.Rows("2:2").Select()
            ExcelApp.Selection.AutoFilter()

            ExcelApp.ActiveSheet.Cells(1, 1).Select()

            ' NY ACCES mode hides the four sheets whose steps it skips or whose tables it does not
            ' fill.
            If m_bNYACCES Then
                ExcelApp.Sheets("Consumer Goals").Select()
                ExcelApp.ActiveSheet.visible = False
                ExcelApp.Sheets("Community Goals").Select()
                ExcelApp.ActiveSheet.visible = False
                ExcelApp.Sheets("Income Detail").Select()
                ExcelApp.ActiveSheet.visible = False
                ExcelApp.Sheets("RSA Services").Select()
                ExcelApp.ActiveSheet.visible = False
            End If

            ExcelApp.Sheets("Demographics").Select()
            ExcelApp.ActiveSheet.Cells(1, 1).Select()

            ' Screen updating is restored only when it was turned off.
            If dblExcelVersion >= 14 Then ExcelApp.Screenupdating = True

            If m_bSaveCopy Then
                ExcelApp.Visible = False
                ' A saved run writes "Consumer Summary.xls" into a Reports folder under the
                ' directory of AccessPath, with Excel kept hidden.
                Dim _fileDir As String = System.IO.Path.GetDirectoryName(m_oApp.AccessPath)
                ExcelApp.ActiveWorkbook.SaveAs(_fileDir & "\Reports\Consumer Summary" & ".xls")


            Else
                ' Interactive runs show Excel to the user and reset the progress bar.
                ExcelApp.Visible = True
                RaiseEventStatusBarInitProgress(0)
            End If

        Catch ex As Exception
            Throw ex

        End Try


    End Sub

End Class
