' Builds a people report: it selects people, either all of them or those tied to one grant, turns
' each into a row of demographic, status and quality-check text, and writes the rows into a copy
' of an Excel template. The constructor loads four lookup tables and builds the empty Detail
' table. DoReport then runs three steps in a fixed order. CollectData_GetPeople analyzes
' carried-over people at once and queues everyone else in m_oPeople. CollectData_AnalyzePeople
' analyzes the queue. ExcelDump writes the Detail table out. Dates follow a half-open convention:
' the stop date is stored one day past the last day entered, and the prior period is the year just
' before the start.
Option Explicit On

Imports GARVADOR.Core
Imports GARVADOR.Core.Constants
Imports fenvibex.DataTools
Imports System.IO

<System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Security", "CA2122:DoNotIndirectlyExposeMethodsWithLinkDemands")> <CLSCompliant(False)> Public Class cPeopleReport
    Inherits cReportBase

    ''' <summary>
    ''' Excel column range for the IsAT and ATGoals columns, which are the 17th and 18th columns
    ''' added in BuildDataSet. ExcelDump deletes this range for states other than California, so it
    ''' must move whenever columns are added before them.
    ''' </summary>
    Const CONST_ATColumns As String = "Q:R"

    ''' <summary>
    ''' This period runs from m_dThisStartDate up to but not including m_dThisStopDate, which the
    ''' constructor sets one day past the entered stop date.
    ''' </summary>
    Protected m_dThisStartDate, m_dThisStopDate As Date
    ''' <summary>
    ''' The prior period is the year ending where this period starts; for a start of 1 Jul it runs
    ''' from 1 Jul of the previous year up to that start.
    ''' </summary>
    Protected m_dLastStartDate, m_dLastStopDate As Date
    ''' <summary>
    ''' Holds the single Detail table; each call to analyzePerson adds one row, and ExcelDump reads
    ''' the rows back in insertion order.
    ''' </summary>
    Protected m_dsPeople As DataSet
    ''' <summary>
    ''' Queue of people who were not carried over; CollectData_GetPeople fills it and
    ''' CollectData_AnalyzePeople drains it.
    ''' </summary>
    Protected m_oPeople As cColPerson
    Protected m_iUserID As Integer
    Protected m_iAnonymousID As Integer
    Private m_dtStates As DataTable
    Private m_dtCounties As DataTable
    Private m_dtStaffInitials As DataTable
    Private m_dtCommFormats As DataTable
    ''' <summary>
    ''' Always False, so the base report offers no mailing list for this report.
    ''' </summary>
    Public Overrides ReadOnly Property MailingListSupported() As Boolean
        Get
            Return False
        End Get
    End Property

    Public ReadOnly Property DataSet() As DataSet
        Get
            Return m_dsPeople
        End Get
    End Property


    Public Sub New(ByVal _oApp As IApplication, ByVal _oReportArgs As Specialized.NameValueCollection)

        MyBase.New(_oApp, _oReportArgs)

        m_dThisStartDate = CDate(Me.m_oReportArgs.Get("StartDate"))
        ' Adding one day makes the stop an exclusive bound that still covers the whole last day
        ' entered, so a stop of 30 Jun is stored as 1 Jul.
        m_dThisStopDate = CDate(Me.m_oReportArgs.Get("StopDate")).AddDays(1)
        m_iUserID = _oApp.User.UserID
        m_iAnonymousID = m_oApp.AnonPersonID
        ' The prior period ends where this one starts, so the two periods meet without a gap or an
        ' overlap.
        m_dLastStopDate = m_dThisStartDate
        m_dLastStartDate = m_dLastStopDate.AddYears(-1)
        ' Val turns text it cannot read as a number into 0, and 0 makes CollectData_GetPeople
        ' select every person instead of one grant's people.
        m_iGrantID = CInt(Val(Me.m_oReportArgs.Get("GrantIDs")))

        m_oPeople = New cColPerson(_oApp.DataClient, False)
        m_dsPeople = New DataSet

        ' The Detail table has to exist before any person is analyzed, because analyzePerson
        ' creates its rows from that table.
        BuildDataSet()


        'Load the State Names
        Dim oDA As IDbDataAdapter = m_oApp.DataClient.DataAdapter("select StateID, StateCode from [States]")
        Dim oDS As New DataSet
        oDA.Fill(oDS)
        m_dtStates = oDS.Tables(0).Copy
        oDS.Dispose()

        'Load Counties
        Dim oDA2 As IDbDataAdapter = m_oApp.DataClient.DataAdapter("select CountyID, StateID, County from [Counties]")
        Dim oDS2 As New DataSet
        oDA2.Fill(oDS2)
        m_dtCounties = oDS2.Tables(0).Copy
        oDS2.Dispose()

        ' Load Staff Initials
        Dim oDA3 As IDbDataAdapter = m_oApp.DataClient.DataAdapter("select UserID, Initials from [Database Users]")
        Dim oDS3 As New DataSet
        oDA3.Fill(oDS3)
        m_dtStaffInitials = oDS3.Tables(0).Copy
        oDS3.Dispose()

        'Load the comm format names
        Dim oDA4 As IDbDataAdapter = m_oApp.DataClient.DataAdapter("select CommFormatID, [Description] from [Comm Format Codes]")
        Dim oDS4 As New DataSet
        oDA4.Fill(oDS4)
        m_dtCommFormats = oDS4.Tables(0).Copy
        oDS4.Dispose()
    End Sub

    ''' <summary>
    ''' Cache of consumer goal histories keyed by PersonID, so each person's goals are queried at
    ''' most once per report.
    ''' </summary>
    Private m_hshConsumerGoals As New Hashtable
    ''' <summary>
    ''' A field initializer, so it runs before the constructor body assigns the parsed grant ID; 0
    ''' means no grant filter.
    ''' </summary>
    Private m_iGrantID As Integer = 0

    ''' <summary>
    ''' Loads the goal history for this period on first request for a person and returns the cached
    ''' collection after that.
    ''' </summary>
    Private ReadOnly Property ConsumerGoals(ByVal PersonID As Integer) As cColConsumerGoalHistory
        Get
            If Not m_hshConsumerGoals.Contains(PersonID) Then
                Dim oCGs As New cColConsumerGoalHistory(Me.m_oApp.DataClient, Me.m_oApp.IsReplica)
                oCGs.CollectByPersonIDDuringPeriod(PersonID, _
                                                   Me.m_dThisStartDate, _
                                                   Me.m_dThisStopDate, _
                                                   0)
                m_hshConsumerGoals.Add(PersonID, oCGs)
            End If
            Return CType(m_hshConsumerGoals(PersonID), cColConsumerGoalHistory)
        End Get
    End Property

    ''' <summary>
    ''' Returns the state code for an ID, or an empty string when the table is missing, the ID is
    ''' DBNull or equal to Nothing (an integer 0), or no row matches. When several rows match, the
    ''' first one wins.
    ''' </summary>
    Private ReadOnly Property StateName(ByVal stateID) As String
        Get
            Dim strState As String
            strState = ""
            If m_dtStates IsNot Nothing Then
                ' The parameter is an untyped Object, so the comparison with Nothing is
                ' late-bound, and a zero ID is treated the same as a missing one.
                If Not IsDBNull(stateID) AndAlso stateID <> Nothing Then
                    Dim drState As DataRow()
                    ' The ID is concatenated into a DataTable filter expression, so a numeric ID
                    ' gives a filter such as "StateID = 5".
                    drState = m_dtStates.Select("StateID = " & stateID.ToString)
                    If drState.Length > 0 AndAlso Not IsDBNull(drState(0)("StateCode")) Then
                        strState = CStr(drState(0)("StateCode"))
                    End If
                End If
            End If
            Return strState
        End Get
    End Property

    ''' <summary>
    ''' Works like StateName: it returns the county name, or an empty string for a null, zero or
    ''' unknown ID.
    ''' </summary>
    Private ReadOnly Property CountyName(ByVal countyID) As String
        Get
            Dim strCounty As String
            strCounty = ""
            If Not IsDBNull(countyID) AndAlso countyID <> Nothing AndAlso m_dtCounties IsNot Nothing Then
                Dim drCounty As DataRow()
                drCounty = m_dtCounties.Select("CountyID = " & countyID.ToString)
                If drCounty.Length > 0 AndAlso Not IsDBNull(drCounty(0)("County")) Then
                    strCounty = CStr(drCounty(0)("County"))
                End If
            End If
            Return strCounty
        End Get
    End Property

    ''' <summary>
    ''' Returns the initials of the user who matches the person's assigned UserID, or an empty
    ''' string when there is no match. This is the assigned staff member, not the most recent one.
    ''' </summary>
    Private ReadOnly Property StaffInitials(ByVal UserID) As String
        Get
            Dim strInitials As String
            strInitials = ""
            If Not IsDBNull(UserID) AndAlso UserID <> Nothing AndAlso m_dtStaffInitials IsNot Nothing Then
                Dim drInitials As DataRow()
                drInitials = m_dtStaffInitials.Select("UserID = " & UserID.ToString)
                If drInitials.Length > 0 AndAlso Not IsDBNull(drInitials(0)("Initials")) Then
                    strInitials = CStr(drInitials(0)("Initials"))
                End If
            End If
            Return strInitials
        End Get
    End Property

    ''' <summary>
    ''' Returns the description of the communication format, or an empty string for a null, zero or
    ''' unknown ID.
    ''' </summary>
    Private ReadOnly Property CommFormat(ByVal commFormatID) As String
        Get
            Dim strFormat As String
            strFormat = ""
            If Not IsDBNull(commFormatID) AndAlso commFormatID <> Nothing AndAlso m_dtCommFormats IsNot Nothing Then
                Dim drFormat As DataRow()
                drFormat = m_dtCommFormats.Select("CommFormatID = " & commFormatID.ToString)
                If drFormat.Length > 0 AndAlso Not IsDBNull(drFormat(0)("Description")) Then
                    strFormat = CStr(drFormat(0)("Description"))
                End If
            End If
            Return strFormat
        End Get
    End Property

    ''' <summary>
    ''' Column order matters. ExcelDump writes each column by position, so the column added Nth
    ''' lands in sheet column N. Every column is a string that defaults to an empty string, which is
    ''' why cells that analyzePerson never sets come out blank.
    ''' </summary>
    Private Sub BuildDataSet()

        Dim DetailTable As New DataTable
        DetailTable.TableName = "Detail"

        With DetailTable.Columns
            .Add("DBID", Type.GetType("System.String")).DefaultValue = ""
            .Add("Name", Type.GetType("System.String")).DefaultValue = ""
            .Add("ContactType", Type.GetType("System.String")).DefaultValue = ""
            .Add("Status", Type.GetType("System.String")).DefaultValue = ""
            .Add("InitialEntry", Type.GetType("System.String")).DefaultValue = ""
            .Add("InactiveDate", Type.GetType("System.String")).DefaultValue = ""
            .Add("Inactive", Type.GetType("System.String")).DefaultValue = ""
            .Add("InactiveReason", Type.GetType("System.String")).DefaultValue = ""
            .Add("ILP", Type.GetType("System.String")).DefaultValue = ""
            .Add("Age", Type.GetType("System.String")).DefaultValue = ""
            .Add("Gender", Type.GetType("System.String")).DefaultValue = ""
            .Add("HeadofHousehold", Type.GetType("System.String")).DefaultValue = ""
            .Add("Ethnicity", Type.GetType("System.String")).DefaultValue = ""
            .Add("Race", Type.GetType("System.String")).DefaultValue = ""
            .Add("Disability", Type.GetType("System.String")).DefaultValue = ""
            .Add("RSADisability", Type.GetType("System.String")).DefaultValue = ""
            .Add("IsAT", Type.GetType("System.String")).DefaultValue = ""
            .Add("ATGoals", Type.GetType("System.String")).DefaultValue = ""
            .Add("AnnualIncome", Type.GetType("System.String")).DefaultValue = ""
            .Add("TotalContacts", Type.GetType("System.String")).DefaultValue = ""
            .Add("TotalServiceHours", Type.GetType("System.String")).DefaultValue = ""
            .Add("EmploymentStatus", Type.GetType("System.String")).DefaultValue = ""
            .Add("EducationLevel", Type.GetType("System.String")).DefaultValue = ""
            .Add("Address", Type.GetType("System.String")).DefaultValue = ""
            .Add("City", Type.GetType("System.String")).DefaultValue = ""
            .Add("State", Type.GetType("System.String")).DefaultValue = ""
            .Add("Zip", Type.GetType("System.String")).DefaultValue = ""
            .Add("County", Type.GetType("System.String")).DefaultValue = ""
            .Add("CommFormat", Type.GetType("System.String")).DefaultValue = ""
            .Add("Staff", Type.GetType("System.String")).DefaultValue = ""
            .Add("QCStatus", Type.GetType("System.String")).DefaultValue = ""
            .Add("RecentStaff", Type.GetType("System.String")).DefaultValue = ""
            .Add("RecentCaseNote", Type.GetType("System.String")).DefaultValue = ""
            .Add("Email", Type.GetType("System.String")).DefaultValue = ""
        End With

        m_dsPeople.Tables.Add(DetailTable)

    End Sub

    ''' <summary>
    ''' Sorts people into two groups. Carried-over people are analyzed immediately with carriedOver
    ''' True, and all others are queued in m_oPeople. The Detail table therefore lists carried-over
    ''' people first.
    ''' </summary>
    Private Sub CollectData_GetPeople()

        Dim oPeople As New cColPerson(m_oApp.DataClient, False)

        ' Grant 0 means all people; otherwise only people linked to the grant within this period
        ' are read.
        If m_iGrantID = 0 Then
            oPeople.CollectAll("", Date.MinValue)
        Else
            oPeople.CollectByGrant(m_iGrantID, m_dThisStartDate, m_dThisStopDate, "", Nothing, 0)
        End If

        Me.RaiseEventStatusBarInitProgress(oPeople.Count)

        For Each oPerson As cPerson In oPeople
            ' Active during the prior year, not inactive by its end and not a new consumer this period: carried over
            If oPerson.ActiveDuringPeriod(m_dLastStartDate, m_dLastStopDate, False) _
            AndAlso Not oPerson.BecameInactiveDuringPeriod(Nothing, m_dLastStopDate) _
            AndAlso Not oPerson.BecameConsumerDuringPeriod(m_dThisStartDate, m_dThisStopDate) Then
                ' Carried-over rows are written in this pass, before the queued people are
                ' analyzed.
                analyzePerson(oPerson, True)
            ElseIf oPerson.ActiveDuringPeriod(m_dThisStartDate, m_dThisStopDate, False) Then
                ' Every outcome of this If, and of the Else below, queues the person, so all
                ' people who are not carried over end up in m_oPeople.
                If oPerson.ContactID = Constants.ContactTypes.Inactive And Not oPerson.BecameInactiveDuringPeriod(m_dThisStartDate, m_dThisStopDate) Then
                    m_oPeople.Add(oPerson)
                Else
                    m_oPeople.Add(oPerson)
                End If
            Else
                m_oPeople.Add(oPerson)
            End If
            Me.RaiseEventStatusBarIncreaseProgress()
        Next

        oPeople = Nothing

    End Sub

    ''' <summary>
    ''' Must run after CollectData_GetPeople has filled m_oPeople; it analyzes each queued person
    ''' with carriedOver False.
    ''' </summary>
    Private Sub CollectData_AnalyzePeople()

        Me.RaiseEventStatusBarInitProgress(m_oPeople.Count)

        For Each oPerson As cPerson In m_oPeople
            analyzePerson(oPerson, False)
            Me.RaiseEventStatusBarIncreaseProgress()
        Next oPerson


    End Sub

    ''' <summary>
    ''' Builds one Detail row from a person and the report dates and appends it to the table. The
    ''' Status set in the first block can be overwritten by the inactive block that follows it.
    ''' </summary>
    Private Sub analyzePerson(ByRef oPerson As cPerson, ByVal carriedOver As Boolean)

        Dim dr As DataRow = m_dsPeople.Tables("Detail").NewRow
        dr("DBID") = oPerson.PersonID
        dr("Name") = oPerson.LastName & ", " & oPerson.FirstName
        dr("ContactType") = oPerson.ContactType
        ' When Address2 is empty the join leaves a trailing space, and the next line trims it
        ' away.
        dr("Address") = oPerson.Address.Trim & " " & oPerson.Address2.Trim
        dr("Address") = CStr(dr("Address")).Trim
        dr("City") = oPerson.City
        dr("State") = StateName(oPerson.StateID)
        dr("Zip") = oPerson.ZipCode.Trim
        dr("County") = CountyName(oPerson.CountyID)
        dr("CommFormat") = CommFormat(oPerson.CommFormatID)
        dr("Staff") = StaffInitials(oPerson.UserID)
        dr("Email") = oPerson.Email.Trim


        ' The amount found as of the exclusive stop date is multiplied by 12 to give an annual
        ' figure. For example, 1500 becomes 18000 and is shown as whole currency in the current
        ' culture. A zero amount leaves the column empty.
        Dim dAnnualIncome As Decimal = cIncomeHistory.GetIncomeAmount(m_oApp.DataClient, m_dThisStopDate, oPerson.PersonID)
        If dAnnualIncome <> 0 Then
            dr("AnnualIncome") = (dAnnualIncome * 12).ToString("c0")
        End If

        dr("TotalContacts") = oPerson.ContactCount(m_dThisStartDate, m_dThisStopDate).ToString("n0")

        dr("TotalServiceHours") = oPerson.GetServiceHours(m_dThisStartDate, m_dThisStopDate).ToString("n2")

        'Determine Employment Status
        dr("EmploymentStatus") = oPerson.GetEmploymentStatus(m_oApp.State, m_dThisStopDate.AddDays(-1))

        'Determine highest level of education received
        dr("EducationLevel") = oPerson.GetEducationLevel(m_oApp.State)

        'Is the consumer Head of Household
        If oPerson.HeadofHousehold Then
            dr("HeadofHousehold") = "Yes"
        Else : dr("HeadofHousehold") = "No"
        End If


        ' Carried over from the prior period but not active during this period
        If carriedOver And Not oPerson.ActiveDuringPeriod(m_dThisStartDate, m_dThisStopDate, False) Then
            dr("Status") = "Carried Over - Not Served"

            ' Active during the prior period and did not become inactive during it
        ElseIf oPerson.ActiveDuringPeriod(m_dLastStartDate, m_dLastStopDate, False) AndAlso Not oPerson.BecameInactiveDuringPeriod(m_dLastStartDate, m_dLastStopDate) Then
            ' Is the person also active during this period
            If oPerson.ActiveDuringPeriod(m_dThisStartDate, m_dThisStopDate, False) Then
                dr("Status") = "Carried Over - Served"
            End If

            ' Active during this period only
        ElseIf oPerson.ActiveDuringPeriod(m_dThisStartDate, m_dThisStopDate, False) Then
            If oPerson.ContactID = Constants.ContactTypes.Inactive And Not oPerson.BecameInactiveDuringPeriod(m_dThisStartDate, m_dThisStopDate) Then
                dr("Status") = "Inactive"
            Else
                dr("Status") = "New"
            End If
        End If

        'Initial entry date 
        dr("InitialEntry") = oPerson.InitialEntryDate.ToString("M/dd/yyyy")

        'Find the Inactive Date
        If Not carriedOver AndAlso oPerson.BecameInactiveDuringPeriod(m_dThisStartDate, m_dThisStopDate) Then
            dr("Status") = "New - Became Inactive"
            dr("Inactive") = "Yes"
            dr("InactiveDate") = oPerson.InactiveDate(m_dThisStopDate).ToString("M/dd/yyyy")
            Select Case oPerson.InactiveReason(m_dThisStartDate, m_dThisStopDate)
                Case InactiveCodes.Moved
                    dr("InactiveReason") = "Moved"
                Case InactiveCodes.Withdrew
                    dr("InactiveReason") = "WithDrew"
                Case InactiveCodes.Died
                    dr("InactiveReason") = "Died"
                Case InactiveCodes.GoalsMet
                    dr("InactiveReason") = "MetGoals"
                Case InactiveCodes.Other
                    dr("InactiveReason") = "Other"
            End Select

        ElseIf carriedOver AndAlso oPerson.BecameInactiveDuringPeriod(m_dThisStartDate, m_dThisStopDate) Then
            dr("Status") = "Carried Over - Became Inactive"
            dr("Inactive") = "Yes"
            dr("InactiveDate") = oPerson.InactiveDate(m_dThisStopDate).ToString("M/dd/yyyy")
            Select Case oPerson.InactiveReason(m_dThisStartDate, m_dThisStopDate)
                Case InactiveCodes.Moved
                    dr("InactiveReason") = "Moved"
                Case InactiveCodes.Withdrew
                    dr("InactiveReason") = "WithDrew"
                Case InactiveCodes.Died
                    dr("InactiveReason") = "Died"
                Case InactiveCodes.GoalsMet
                    dr("InactiveReason") = "MetGoals"
                Case InactiveCodes.Other
                    dr("InactiveReason") = "Other"
            End Select

        ElseIf oPerson.ContactID = Constants.ContactTypes.Inactive Then
            dr("Status") = "Inactive"
            dr("Inactive") = "Yes"
            dr("InactiveDate") = oPerson.InactiveDate(m_dThisStopDate).ToString("M/dd/yyyy")
            Select Case oPerson.InactiveReason(m_dThisStartDate, m_dThisStopDate)
                Case InactiveCodes.Moved
                    dr("InactiveReason") = "Moved"
                Case InactiveCodes.Withdrew
                    dr("InactiveReason") = "WithDrew"
                Case InactiveCodes.Died
                    dr("InactiveReason") = "Died"
                Case InactiveCodes.GoalsMet
                    dr("InactiveReason") = "MetGoals"
                Case InactiveCodes.Other
                    dr("InactiveReason") = "Other"
            End Select
        Else

            dr("Inactive") = "No"
            dr("InactiveReason") = "N/A"
            dr("InactiveDate") = "N/A"

        End If

        ' If both flags are set, "Waived" wins because it is assigned last; if neither is set, ILP
        ' stays empty.
        If oPerson.ILPCheck Then dr("ILP") = "Developed"
        If oPerson.ILPWaiver Then dr("ILP") = "Waived"

        ' A DOB equal to Nothing (Date.MinValue), or a negative computed age, is reported as
        ' "Unknown". Age is measured at the exclusive stop date.
        If oPerson.DOB <> Nothing Then
            Dim iAge As Integer = 0
            iAge = ReportingFunctions.PersonsAgebyReportDate(m_oApp.DataClient, oPerson.DOB, Me.m_dThisStopDate)
            If iAge < 0 Then
                dr("Age") = "Unknown"
            Else
                dr("Age") = iAge
            End If
        Else
            dr("Age") = "Unknown"
        End If

        Select Case oPerson.Gender
            Case Constants.Gender.Female
                dr("Gender") = "Female"
            Case Constants.Gender.Male
                dr("Gender") = "Male"
            ' Any gender value other than Female or Male, including an unset one, is shown as
            ' "Other".
            Case Else
                dr("Gender") = "Other"
        End Select

        'Determine consumer's ethnicity
        If oPerson.Hispanic Then
            dr("Ethnicity") = "Hispanic/Latino"
        Else
            dr("Ethnicity") = "Not Hispanic/Latino"
        End If

        'Determine consumer's Race
        Select Case oPerson.EthnicID
            Case Constants.EthnicCodes.Asian
                dr("Race") = "Asian"
            Case Constants.EthnicCodes.Black
                dr("Race") = "Black"
            Case Constants.EthnicCodes.White
                dr("Race") = "White"
            Case Constants.EthnicCodes.IndianOrAlaskan
                dr("Race") = "Indian"
            Case Constants.EthnicCodes.HawaiiOrPacific
                dr("Race") = "Pacific"
            Case Else
                dr("Race") = "Other"
        End Select

        'Disability Name
        If IsDBNull(oPerson.DisabilityID) OrElse oPerson.DisabilityID = Integer.MinValue Then
            dr("Disability") = "Disability Not Entered"
            dr("RSADisability") = "Disability Not Entered"
        Else
            dr("Disability") = cDisabilityCode.GetName(m_oApp.DataClient, oPerson.DisabilityID)
            Select Case oPerson.PrimaryDisabilityDOLCode()
                Case DOLDisabilityCodes.Cognitive
                    dr("RSADisability") = "Cognitive"
                Case DOLDisabilityCodes.Mental
                    dr("RSADisability") = "Mental"
                Case DOLDisabilityCodes.Physical
                    dr("RSADisability") = "Physical"
                Case DOLDisabilityCodes.Hearing
                    dr("RSADisability") = "Hearing"
                Case DOLDisabilityCodes.Vision
                    dr("RSADisability") = "Vision"
                Case DOLDisabilityCodes.Multiple
                    dr("RSADisability") = "Multiple"
                Case DOLDisabilityCodes.Other
                    dr("RSADisability") = "Other"
                Case Else
                    If oPerson.DisabilityID > 0 Then
                        dr("RSADisability") = "Other"
                    Else
                        dr("RSADisability") = "Disability Not Entered"
                    End If
            End Select
        End If

        'Determine if this consumer is an Assistive Technology consumer
        If m_oApp.State = Constants.States.California Then
            If oPerson.IsAT(Me.m_dThisStartDate, Me.m_dThisStopDate) Then
                dr("IsAT") = "Yes"
            Else
                dr("IsAT") = "No"
            End If
            ' ATGoals counts goal-history records in this period that have the AT flag set; the
            ' count starts at 0, so a person with no goals shows 0.
            Dim oCGs As cColConsumerGoalHistory = ConsumerGoals(oPerson.PersonID)
            dr("ATGoals") = 0
            For Each oCG As cConsumerGoalHistory In oCGs
                If oCG.AT Then
                    dr("ATGoals") = CInt(dr("ATGoals")) + 1
                End If
            Next
        End If

        ' QCStatus must come before the case-note check below, which appends to the QC text.
        dr("QCStatus") = QCStatus(oPerson)
        dr("RecentStaff") = GetRecentStaffInitials(oPerson.PersonID)


        'Get the most recent case note for this person. 
        dr("RecentCaseNote") = GetMostRecentCaseNoteDate(oPerson.PersonID)

        'Modify the person's QC status to advise staff if the recent case note 
        'is greater than year old note.
        If IsDate(dr("Recentcasenote")) Then
            ' Age is measured against the current clock, not the report period. A note dated 400
            ' days before today adds the warning no matter what period was chosen.
            If DateTime.Now.Subtract(CDate(dr("RecentCaseNote"))).TotalDays > 365 Then
                dr("QCStatus") &= ", Most recent case note over 1 year old."
            End If
        End If

        m_dsPeople.Tables("Detail").Rows.Add(dr)

    End Sub

    ''' <summary>
    ''' Builds a list of data problems separated by semicolons. Field and database checks run only
    ''' for AT consumers, consumers and inactive people, while the initial-entry check runs for
    ''' every person. It returns "OK" when nothing is found.
    ''' </summary>
    Private Function QCStatus(ByRef operson As cPerson) As String

        Dim sMissing As String = ""
        'Perform checks on active consumers to find reporting defects

        Dim sQry As String
        Dim vRslt

        ' People whose contact type is not listed skip every check in this Select and go straight
        ' to the initial-entry check.
        Select Case operson.ContactID

            Case Constants.ContactTypes.ATConsumer, Constants.ContactTypes.Consumer, Constants.ContactTypes.Inactive


                'Missing DOB
                If operson.DOB = Nothing Then
                    sMissing = "Missing DOB; "
                End If

                'Missing Gender
                If IsDBNull(operson.Gender) Then
                    sMissing = sMissing & "Missing Gender; "
                End If

                'Missing ethnic code
                If IsDBNull(operson.EthnicID) Then
                    sMissing = sMissing & "Missing Ethnicity; "
                End If

                'Missing ILP Info
                If Not operson.ILPCheck And Not operson.ILPWaiver Then
                    sMissing = sMissing & "Missing ILP Info; "
                End If

                'Missing disability 
                If operson.DisabilityID = Integer.MinValue Then
                    sMissing = sMissing & "Missing Disability; "
                ElseIf IsDBNull(operson.PrimaryDisabilityDOLCode()) Then
                    sMissing = sMissing & "Invalid RSA Disability; "
                End If
                'Missing an address
                If IsDBNull(operson.Address) Or IsDBNull(operson.City) Or IsDBNull(operson.StateID) Or IsDBNull(operson.ZipCode) Then
                    sMissing = sMissing & "Bad Address; "
                End If

                'Check for goals during reporting period
                sQry = "SELECT TOP 1 [Consumer Goal History].PersonID From [Consumer Goal History] WHERE " & _
                       "((([Consumer Goal History].GoalStartDate)>=#" & m_dThisStartDate & "# And ([Consumer Goal History].GoalStartDate)<=#" & m_dThisStopDate & "#) " & _
                       "AND (([Consumer Goal History].GoalFinishDate) Is Null Or (([Consumer Goal History].GoalFinishDate)>=#" & m_dThisStartDate & "# " & _
                       "And ([Consumer Goal History].GoalFinishDate)<=#" & m_dThisStopDate & "#)) AND (([Consumer Goal History].PersonID)=" & operson.PersonID & "))"

                vRslt = m_oApp.DataClient.ExecuteScalar(sQry)
                ' A DBNull result is turned into 0, and a result equal to 0 is read as no matching
                ' record.
                If IsDBNull(vRslt) Then vRslt = 0
                If vRslt = 0 Then
                    sMissing = sMissing & "No goals for period; "
                End If



                'Query to check for a service history record during the reporting period
                sQry = "SELECT TOP 1 [Consumer History].PersonID From [Consumer History] WHERE " & _
                       "((([Consumer History].PersonID)=" & operson.PersonID & ") AND (([Consumer History].Date)>=#" & m_dThisStartDate & "# And " & _
                       "([Consumer History].Date)<=#" & m_dThisStopDate & "#) AND (([Consumer History].ServiceID) Is Not Null))"

                vRslt = m_oApp.DataClient.ExecuteScalar(sQry)
                If IsDBNull(vRslt) Then vRslt = 0
                If vRslt = 0 Then


                    'No Service record was found during the reporting period, check for a referral record
                    sQry = "SELECT TOP 1 [People-Services-Referrals Junction].PersonID From [People-Services-Referrals Junction] WHERE " & _
                           "((([People-Services-Referrals Junction].PersonID)=" & operson.PersonID & ") AND (([People-Services-Referrals Junction].EndDate) " & _
                           "Is Null) AND (([People-Services-Referrals Junction].RequestDate)>=#" & m_dThisStartDate & "# And " & _
                           "([People-Services-Referrals Junction].RequestDate)<=#" & m_dThisStopDate & "#)) OR ((([People-Services-Referrals Junction].PersonID)=" & operson.PersonID & ") AND (([People-Services-Referrals Junction].EndDate)>=#" & m_dThisStartDate & "# And ([People-Services-Referrals Junction].EndDate)<=#" & m_dThisStopDate & "#) " & _
                           "AND (([People-Services-Referrals Junction].RequestDate)>=#" & m_dThisStartDate & "# And ([People-Services-Referrals Junction].RequestDate)<=#" & m_dThisStopDate & "#))"

                    vRslt = m_oApp.DataClient.ExecuteScalar(sQry)
                    If IsDBNull(vRslt) Then vRslt = 0
                    If vRslt = 0 Then
                        sMissing = sMissing & "No services for period; "
                    End If

                End If


                'Check to see if inactive consumer has a reason for deactivation.
                If operson.ContactID = Constants.ContactTypes.Inactive Then
                    ' Looks for a history row with HistoryCodeID 6 that carries an InactiveID;
                    ' without one, the inactive person is flagged as having no reason.
                    sQry = "SELECT [Consumer History].PersonID From [Consumer History] WHERE " & _
                           "((([Consumer History].PersonID)=" & operson.PersonID & ") AND (([Consumer History].HistoryCodeID)=6) AND (([Consumer History].InactiveID) Is Not Null))"

                    vRslt = m_oApp.DataClient.ExecuteScalar(sQry)
                    If IsDBNull(vRslt) Then vRslt = 0
                    If vRslt = 0 Then
                        sMissing = sMissing & "No reason for deactivation; "
                    End If
                End If


                ' These extra checks run only for New York. A DBNull state code reads as an
                ' invalid code, and a result equal to 0 reads as no record.
                If m_oApp.State = Constants.States.NewYork Then
                    sQry = "SELECT [Education Levels].StateCode FROM [Education History] INNER JOIN [Education Levels] ON [Education History].EducationLevelID = [Education Levels].EducationLevelID WHERE ((([Education History].PersonID)=" & operson.PersonID & "))"
                    vRslt = m_oApp.DataClient.ExecuteScalar(sQry)
                    If IsDBNull(vRslt) Then
                        sMissing = sMissing & "Invalid VESID education code; "
                    ElseIf vRslt = 0 Then
                        sMissing = sMissing & "No education record; "
                    End If
                    If IsDBNull(operson.PrimaryDisabilityStateCode) Then
                        sMissing = sMissing & "Invalid VESID disability code; "
                    End If
                    sQry = "SELECT TOP 1 [Employment Codes].StateCode FROM [Employment History] INNER JOIN [Employment Codes] ON [Employment History].EmploymentID = [Employment Codes].EmploymentID WHERE ((([Employment History].PersonID)=" & operson.PersonID & "))"
                    vRslt = m_oApp.DataClient.ExecuteScalar(sQry)
                    If IsDBNull(vRslt) Then
                        sMissing = sMissing & "Invalid VESID employment code; "
                    ElseIf vRslt = 0 Then
                        sMissing = sMissing & "No employment record; "
                    End If
                End If

        End Select


        'Query to see if there's an Initial Entry Date History record for this consumer. This is a check independent of being a consumer
        sQry = "SELECT [Consumer History].Date FROM People INNER JOIN [Consumer History] ON People.PersonID = [Consumer History].PersonID WHERE " & _
               "((([Consumer History].HistoryCodeID)=1) AND ((People.PersonID)=" & operson.PersonID & "))"

        vRslt = m_oApp.DataClient.ExecuteScalar(sQry)
        If IsDBNull(vRslt) Then vRslt = 0

        If Not IsDate(vRslt) Then
            sMissing = sMissing & "Missing Initial Entry Record; "
        ElseIf vRslt < Now.AddYears(-25) Or vRslt > Now Then
            sMissing = sMissing & "Bad Date in Intake Record; "
        End If


        If sMissing = "" Then
            sMissing = "OK"
        End If

        Return sMissing

    End Function

    ''' <summary>
    ''' Returns the initials on the person's latest history row by date, or "n/a" when the scalar
    ''' result is DBNull. The LEFT JOIN keeps the row even when the user no longer exists.
    ''' </summary>
    Private Function GetRecentStaffInitials(ByVal _PID As Integer) As String

        Dim sQuery, sMissing As String
        Dim vRslt As Object
        sMissing = "n/a"
        sQuery = "SELECT TOP 1 [Database Users].Initials FROM [Consumer History] LEFT JOIN [Database Users] ON [Consumer History].UserID = [Database Users].UserID WHERE ((([Consumer History].PersonID) = " & _PID & ")) ORDER BY [Consumer History].Date DESC"

        vRslt = m_oApp.DataClient.ExecuteScalar(sQuery)

        If Not IsDBNull(vRslt) Then
            sMissing = CStr(vRslt)
        End If

        Return sMissing

    End Function

    ''' <summary>
    ''' Returns the date of the person's latest history row, formatted as text by CStr, or "n/a"
    ''' when no date is found. analyzePerson parses this text again with IsDate and CDate.
    ''' </summary>
    Private Function GetMostRecentCaseNoteDate(ByVal _PID As Integer) As String

        Dim sQuery, sMissing As String
        Dim vRslt As Object
        sMissing = "n/a"
        sQuery = "SELECT TOP 1 [Consumer History].Date From [Consumer History] WHERE ((([Consumer History].PersonID) = " & _PID & ")) ORDER BY [Consumer History].Date DESC"

        vRslt = m_oApp.DataClient.ExecuteScalar(sQuery)

        If IsDBNull(vRslt) Then
            vRslt = 0
        End If

        If IsDate(vRslt) Then
            sMissing = CStr(vRslt)
        End If

        Return sMissing

    End Function

    ''' <summary>
    ''' Runs the three steps in the required order: selection fills m_oPeople and the carried-over
    ''' rows, analysis completes the Detail table, and ExcelDump writes the table out. The progress
    ''' bar is reset to 1 between steps.
    ''' </summary>
    Protected Overrides Sub DoReport()

        RaiseEventReportStatusMessage("People Report Started")
        RaiseEventStatusBarInitProgress(1)

        RaiseEventReportStatusMessage("Step 1 of 3:  Finding People")
        RaiseEventStatusBarText("Finding People")
        CollectData_GetPeople()

        RaiseEventStatusBarInitProgress(1)

        RaiseEventReportStatusMessage("Step 2 of 3:  Analyzing People")
        RaiseEventStatusBarText("Analyzing People")
        CollectData_AnalyzePeople()

        RaiseEventStatusBarInitProgress(1)

        RaiseEventReportStatusMessage("Step 3 of 3:  Creating Report")
        RaiseEventStatusBarText("Creating Report")
        ExcelDump()

        RaiseEventReportStatusMessage("People Report Finished")

    End Sub

    ''' <summary>
    ''' Copies the PeopleReport.xls template, opens it in a late-bound Excel instance, and fills the
    ''' Summary sheet. It then writes one Demographics row per Detail row, starting at row 3, and
    ''' leaves Excel open and visible. Any exception is rethrown to the caller.
    ''' </summary>
    Public Sub ExcelDump()

        Dim iCol As Integer = 0
        Dim iRow As Integer = 3

        Try
            RaiseEventStatusBarInitProgress(m_dsPeople.Tables("Detail").Rows.Count)

            Dim sPath As String = CreateTemplateCopy("PeopleReport.xls", , True)

            ' ExcelApp holds the late-bound Excel application object, not a workbook. At the
            ' end it is left open and visible for the user instead of being closed.
            ExcelApp = CreateObject("Excel.Application")
            ExcelApp.Workbooks.Open(sPath)
            ' The Access version number decides whether screen updating is switched off. A
            ' missing, DBNull or non-numeric value counts as 0, which leaves screen updating on.
            Dim vAccessVersion As Object = AccessInterop.GetAccessVersionNumber(AccessInterop.GetAccessClassName)

            If IsNothing(vAccessVersion) OrElse IsDBNull(vAccessVersion) Then
                vAccessVersion = 0
            End If

            Dim dAccessVersion As Decimal = 0
            If IsNumeric(vAccessVersion) Then
                dAccessVersion = CDec(vAccessVersion)
            End If

            ' Switching off screen updating speeds up the cell-by-cell writes; it is turned back
            ' on at the same version check before Excel is shown.
            If dAccessVersion >= 14 Then
                ExcelApp.Screenupdating = False
            End If

            ExcelApp.Sheets("Summary").Select()

            ' Subtracting one day gives the inclusive last day the user entered.
            ExcelApp.ActiveSheet.Cells(6, 1) = "Report Period: " & m_dThisStartDate.ToString("MMMM d yyyy") & " to " & m_dThisStopDate.AddDays(-1).ToString("MMMM d yyyy")

            Dim oSiteProfile As New cSiteProfile(m_oApp.DataClient)
            oSiteProfile.Load()
            ExcelApp.ActiveSheet.Cells(8, 1) = oSiteProfile.CenterName
            ExcelApp.ActiveSheet.Cells(9, 1) = oSiteProfile.Address
            Dim sCSZ As String = ""
            ' Builds a city, state and ZIP line: city, then ", " only if there is a city, then the
            ' state code, then the ZIP plus "-" and the Zip9 part when both are present. For
            ' example: "Springfield, IL 62701-1234".
            If oSiteProfile.City <> Nothing Then sCSZ = oSiteProfile.City.Trim
            If sCSZ.Length > 0 Then sCSZ &= ", "
            sCSZ &= StateName(oSiteProfile.StateID)
            If oSiteProfile.ZipCode <> Nothing Then
                sCSZ = sCSZ & " " & oSiteProfile.ZipCode.Trim
                If oSiteProfile.Zip9 <> Nothing Then sCSZ = sCSZ & "-" & oSiteProfile.Zip9
            End If
            ExcelApp.ActiveSheet.Cells(10, 1) = sCSZ

            sCSZ = "Criteria: "
            If m_iGrantID = 0 Then
                sCSZ = sCSZ & "All"
            Else
                ' With a grant filter, the grant names are quoted, so the cell reads as Criteria:
                ' "Name" Consumers.
                sCSZ &= """" & cGrantCode.GetGrantNames(Me.m_oApp.DataClient, CStr(Me.m_iGrantID)) & """"
            End If

            ExcelApp.ActiveSheet.Cells(13, 1) = sCSZ & " Consumers"

            ExcelApp.ActiveSheet.Cells(16, 1) = "Created: " & DateTime.Now.ToString("MMMM d yyyy h:mm tt")
            ExcelApp.ActiveSheet.Cells(16, 4) = "By: " & Me.m_oApp.User.Initials
            ExcelApp.ActiveSheet.Cells(16, 6) = "Software Version: " & m_oApp.DisplayVersion

            If Me.m_oApp.ServerType = DatabaseType.Access Then
                ExcelApp.ActiveSheet.Cells(18, 1) = "Database File: " & Me.m_oApp.AccessPath
            Else
                ExcelApp.ActiveSheet.Cells(18, 1) = "Database: " & Me.m_oApp.SQLServer & ", " & Me.m_oApp.SQLDb
            End If

            iRow = 3
            ' Row 3 is the first data row; row 2 is the header row, which gets the AutoFilter
            ' below.
            ExcelApp.Sheets("Demographics").Select()

            'Data starts at row 3
            For Each dr As DataRow In m_dsPeople.Tables("Detail").Rows

                Dim cols = m_dsPeople.Tables("Detail").Columns.Count
                ' Sheet column iCol takes Detail column iCol - 1, so the sheet columns follow the
                ' order in which BuildDataSet added the columns.
                For iCol = 1 To cols

                    ExcelApp.ActiveSheet.Cells(iRow, iCol) = dr(iCol - 1)

                Next
                iRow += 1
                Me.RaiseEventStatusBarIncreaseProgress()
            Next


            'Delete the assistive technology columns if not an assistive technology state
            If Me.m_oApp.State <> Constants.States.California Then
                ' -4159 is Excel's xlToLeft shift. Deleting Q:R pulls the columns after them two
                ' places to the left.
                Const xlToLeft As Integer = -4159
                ExcelApp.ActiveSheet.Columns(CONST_ATColumns).Delete(Shift:=xlToLeft)
            End If

            ' Selecting row 2 before calling AutoFilter puts the filter dropdowns on the header
            ' row.
            ExcelApp.ActiveSheet.Rows("2:2").Select()
            ExcelApp.Selection.AutoFilter()

            ' Clean up and show
            ExcelApp.ActiveSheet.Cells(1, 1).Select()
            If dAccessVersion >= 14 Then
                ExcelApp.Screenupdating = True
            End If
            ExcelApp.Visible = True

            ' Resetting progress to 0 clears the status bar once the workbook has been shown.
            RaiseEventStatusBarInitProgress(0)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

End Class
