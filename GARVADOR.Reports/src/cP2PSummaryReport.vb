' Builds the data model for a peer-to-peer summary report. Construction runs in a fixed order: the
' base constructor, then two date windows taken from the report arguments, then the current user
' and anonymous person IDs, then a person collection on the application's data client. Last of all
' it builds an empty DataSet. BuildDataSet adds one typed, named DataTable per report section,
' each with default values and no rows. Other code reaches those tables through dsP2PSummary, so
' the table names and column names set here are the contract with whatever fills and renders the
' report.
Imports fenvibex.DataTools
Imports System.Collections.Specialized
Imports GARVADOR.Core

<CLSCompliant(False)>
Partial Public Class cP2PSummaryReport
  Inherits GARVADOR.Reports.cReportBase

#Region "Class Declarations"
  ''' <summary>
  ''' Start of the current window, read unchanged from the StartDate report argument; it also
  ''' anchors the previous window.
  ''' </summary>
  Protected m_dThisStartDate As DateTime
  ''' <summary>
  ''' Set to one day past the StopDate argument, so it is the midnight that ends the last requested
  ''' day. A test of the form date &lt; stop therefore includes the whole of that day.
  ''' </summary>
  Protected m_dThisStopDate As DateTime
  ''' <summary>
  ''' Start of the previous window: exactly one year before m_dLastStopDate.
  ''' </summary>
  Protected m_dLastStartDate As DateTime
  ''' <summary>
  ''' End of the previous window, equal to the current window's start, so the two windows meet
  ''' without overlapping.
  ''' </summary>
  Protected m_dLastStopDate As DateTime
  ''' <summary>
  ''' The report's single DataSet. It is created in the constructor, filled with empty tables by
  ''' BuildDataSet, and handed out by dsP2PSummary.
  ''' </summary>
  Protected m_dsP2PSummary As DataSet
  ''' <summary>
  ''' Person collection created in the constructor on the application's data client.
  ''' </summary>
  Protected m_oPeople As cColPerson
  ''' <summary>
  ''' Int32 copy of the running user's ID, taken once at construction; later changes to the
  ''' application's user are not seen here.
  ''' </summary>
  Protected m_iUserID As Int32
  ''' <summary>
  ''' Captured once at construction from the application object.
  ''' </summary>
  Protected m_iAnonymousID As Int32
#End Region

#Region "SDC Public Members"

  ''' <summary>
  ''' Overrides the base report's flag with a constant False, whatever the arguments or data.
  ''' </summary>
  Public Overrides ReadOnly Property MailingListSupported() As Boolean
    Get
      Return False
    End Get
  End Property

#End Region

#Region "Class Properties"

  ''' <summary>
  ''' Returns the field itself, not a copy, so rows that callers add or change land in the report's
  ''' own DataSet and its tables.
  ''' </summary>
  Public ReadOnly Property dsP2PSummary() As System.Data.DataSet
    Get
      Return m_dsP2PSummary
    End Get
  End Property
#End Region

#Region "Class Constructor/Destructor"

  ''' <summary>
  ''' The form the Manager calls with the path chosen for the document. The report leaves
  ''' the filled document open in Word for the user to save, so the path is not used.
  ''' </summary>
  Public Sub New(ByVal _oApp As IApplication, ByVal _sDocPath As String, ByVal _oReportArgs As NameValueCollection)
      ' All setup happens in the two-argument overload, so both constructors leave the object in
      ' the same state.
      Me.New(_oApp, _oReportArgs)
  End Sub

  ''' <summary>
  ''' Steps run in dependency order: dates first, because the previous window is derived from the
  ''' current start; the DataSet must exist before BuildDataSet adds tables to it.
  ''' </summary>
  Public Sub New(_oApp As IApplication, ByRef _oReportArgs As NameValueCollection)
    ' The dates below are read from the inherited m_oReportArgs rather than from the parameter, so
    ' they come after this call.
    MyBase.New(_oApp, _oReportArgs)

    ' Populate the date ranges for THIS and LAST YEAR.
    m_dThisStartDate = CType(m_oReportArgs.Get("StartDate"), DateTime)
    ' CType from String uses Visual Basic date conversion under the current culture, and an
    ' unparsable value throws InvalidCastException. Example: StopDate "2024-06-30" gives
    ' 2024-07-01 00:00. Any time part on StopDate is kept and moved forward one day as well.
    m_dThisStopDate = CType(m_oReportArgs.Get("StopDate"), DateTime).AddDays(1)

    ' Read through the _oApp parameter.
    m_iUserID = _oApp.User.UserID     ' Hold the user ID of who's running the report...
    ' Read through the inherited m_oApp, which the base constructor received as _oApp.
    m_iAnonymousID = m_oApp.AnonPersonID   ' Set the anonymousID so we can skip it.

    ' The previous window ends where the current one starts. With an exclusive stop, a date on the
    ' current start day counts only in the current window.
    m_dLastStopDate = m_dThisStartDate
    ' Example: a current start of 2023-07-01 gives a previous window from 2022-07-01 up to
    ' 2023-07-01. That window is always one year long, whatever the current window's length: a
    ' three-month current range is still set against a full prior year. A start of 2024-02-29
    ' gives 2023-02-28.
    m_dLastStartDate = m_dLastStopDate.AddYears(-1)

    With _oApp
      ' The With block only shortens _oApp.DataClient; the collection is built here and kept for
      ' the report's lifetime.
      m_oPeople = New cColPerson(.DataClient, False)
    End With

    ' A fresh DataSet with no tables. BuildDataSet relies on this, because adding a table whose
    ' name already exists in the set throws DuplicateNameException. Calling BuildDataSet twice on
    ' the same set would therefore fail.
    m_dsP2PSummary = New DataSet
    ' Last constructor step; when it returns, every table exists but none has rows.
    BuildDataSet()
  End Sub

  ''' <summary>
  ''' Repeats one pattern per section: make a DataTable, name it, add typed columns with defaults,
  ''' then add it to m_dsP2PSummary. Tables are added in the order written, so code that indexes
  ''' Tables by position depends on this order, while lookups by TableName do not.
  ''' </summary>
  Private Sub BuildDataSet()
    ' Reused for every section. Reassigning it is harmless once a table is added, because the
    ' DataSet keeps its own reference.
    Dim oReportTable As DataTable
    ' Points at the current table's column collection so each block can add columns without
    ' repeating the table reference.
    Dim oCols As DataColumnCollection

#Region "Section A1P2P"
    ' First of the topic tables: Topic label, contact count, people count and decimal time.
    ' SectionA1MSC, SectionA1NYS, SectionA1PTIC and SectionA1F2F share this shape.
    oReportTable = New DataTable
    With oReportTable
      .TableName = "SectionA1P2P"
      oCols = .Columns
      With oCols
        ' Type.GetType with a full core type name resolves to the built-in type. DefaultValue is
        ' applied when a row is made with NewRow, so a new row starts with an empty Topic rather
        ' than DBNull.
        .Add("Topic", Type.GetType("System.String")).DefaultValue = ""
        .Add("Contacts", Type.GetType("System.Int32")).DefaultValue = 0
        .Add("People", Type.GetType("System.Int32")).DefaultValue = 0
        ' The Integer 0 is converted to the column's Decimal type by DataColumn, so the default
        ' reads back as a Decimal zero.
        .Add("Time", Type.GetType("System.Decimal")).DefaultValue = 0
      End With
    End With
    ' Tables.Add also sets the table's DataSet; the same DataTable object cannot then be added to
    ' another DataSet.
    m_dsP2PSummary.Tables.Add(oReportTable)
#End Region
#Region "Section A1MSC"
    ' Same four columns as SectionA1P2P, under its own name.
    oReportTable = New DataTable
    With oReportTable
      .TableName = "SectionA1MSC"
      oCols = .Columns
      With oCols
        .Add("Topic", Type.GetType("System.String")).DefaultValue = ""
        .Add("Contacts", Type.GetType("System.Int32")).DefaultValue = 0
        .Add("People", Type.GetType("System.Int32")).DefaultValue = 0
        .Add("Time", Type.GetType("System.Decimal")).DefaultValue = 0
      End With
    End With
    m_dsP2PSummary.Tables.Add(oReportTable)
#End Region
#Region "Section A1NYS"
    ' Same four columns as SectionA1P2P, under its own name.
    oReportTable = New DataTable
    With oReportTable
      .TableName = "SectionA1NYS"
      oCols = .Columns
      With oCols
        .Add("Topic", Type.GetType("System.String")).DefaultValue = ""
        .Add("Contacts", Type.GetType("System.Int32")).DefaultValue = 0
        .Add("People", Type.GetType("System.Int32")).DefaultValue = 0
        .Add("Time", Type.GetType("System.Decimal")).DefaultValue = 0
      End With
    End With
    m_dsP2PSummary.Tables.Add(oReportTable)
#End Region
#Region "Section A1PTIC"
    ' Same four columns as SectionA1P2P, under its own name.
    oReportTable = New DataTable
    With oReportTable
      .TableName = "SectionA1PTIC"
      oCols = .Columns
      With oCols
        .Add("Topic", Type.GetType("System.String")).DefaultValue = ""
        .Add("Contacts", Type.GetType("System.Int32")).DefaultValue = 0
        .Add("People", Type.GetType("System.Int32")).DefaultValue = 0
        .Add("Time", Type.GetType("System.Decimal")).DefaultValue = 0
      End With
    End With
    m_dsP2PSummary.Tables.Add(oReportTable)
#End Region
#Region "Section A1CoreOutcomes"
    ' Holds six Int32 counters and, unlike the topic tables, no label column; every counter
    ' defaults to 0.
    oReportTable = New DataTable
    With oReportTable
      .TableName = "SectionA1CoreOutcomes"
      oCols = .Columns
      With oCols
        .Add("Core1", Type.GetType("System.Int32")).DefaultValue = 0
        .Add("Core2", Type.GetType("System.Int32")).DefaultValue = 0
        .Add("Core3", Type.GetType("System.Int32")).DefaultValue = 0
        .Add("Core4", Type.GetType("System.Int32")).DefaultValue = 0
        .Add("Core5", Type.GetType("System.Int32")).DefaultValue = 0
        .Add("Core6", Type.GetType("System.Int32")).DefaultValue = 0
      End With
    End With
    m_dsP2PSummary.Tables.Add(oReportTable)
#End Region
#Region "Section A1F2F"
    ' Same four columns as SectionA1P2P.
    oReportTable = New DataTable
    With oReportTable
      .TableName = "SectionA1F2F"
      oCols = .Columns
      With oCols
        .Add("Topic", Type.GetType("System.String")).DefaultValue = ""
        .Add("Contacts", Type.GetType("System.Int32")).DefaultValue = 0
        .Add("People", Type.GetType("System.Int32")).DefaultValue = 0
        .Add("Time", Type.GetType("System.Decimal")).DefaultValue = 0
      End With
    End With
    m_dsP2PSummary.Tables.Add(oReportTable)
#End Region
#Region "Section A2Caregivers"
    ' Two-column name and count table: a caregiver label and its referral count, defaulting to ""
    ' and 0.
    oReportTable = New DataTable
    With oReportTable
      .TableName = "SectionA2Caregivers"
      oCols = .Columns
      With oCols
        .Add("Caregiver", Type.GetType("System.String")).DefaultValue = ""
        .Add("Referrals", Type.GetType("System.Int32")).DefaultValue = 0
      End With
    End With
    m_dsP2PSummary.Tables.Add(oReportTable)
#End Region
#Region "Section A2Organizations"
    ' Same two-column shape as SectionA2Caregivers, with an organization label.
    oReportTable = New DataTable
    With oReportTable
      .TableName = "SectionA2Organizations"
      oCols = .Columns
      With oCols
        .Add("Organization", Type.GetType("System.String")).DefaultValue = ""
        .Add("Referrals", Type.GetType("System.Int32")).DefaultValue = 0
      End With
    End With
    m_dsP2PSummary.Tables.Add(oReportTable)
#End Region
#Region "Section B"
    ' Referral outcome counts next to contact, people and time totals. It has no label column,
    ' unlike SectionC, which adds a Service column.
    oReportTable = New DataTable
    With oReportTable
      .TableName = "SectionB"
      oCols = .Columns
      With oCols
        .Add("Referrals", Type.GetType("System.Int32")).DefaultValue = 0
        .Add("Completed", Type.GetType("System.Int32")).DefaultValue = 0
        .Add("Incomplete", Type.GetType("System.Int32")).DefaultValue = 0
        .Add("Dropped", Type.GetType("System.Int32")).DefaultValue = 0
        .Add("Contacts", Type.GetType("System.Int32")).DefaultValue = 0
        .Add("People", Type.GetType("System.Int32")).DefaultValue = 0
        .Add("Time", Type.GetType("System.Decimal")).DefaultValue = 0
      End With
    End With
    m_dsP2PSummary.Tables.Add(oReportTable)
#End Region
#Region "Section B Completed Matches"
    ' Disability, Age, Gender and County columns, shared with SectionBIncompleteMatches and
    ' SectionCDisability. Age is Int32 with a default of 0, so a row whose age is never set shows
    ' 0 rather than a blank.
    oReportTable = New DataTable
    With oReportTable
      .TableName = "SectionBCompletedMatches"
      oCols = .Columns
      With oCols
        .Add("Disability", Type.GetType("System.String")).DefaultValue = ""
        .Add("Age", Type.GetType("System.Int32")).DefaultValue = 0
        .Add("Gender", Type.GetType("System.String")).DefaultValue = ""
        .Add("County", Type.GetType("System.String")).DefaultValue = ""
      End With
    End With
    m_dsP2PSummary.Tables.Add(oReportTable)
#End Region
#Region "Section B Incomplete Matches"
    ' Same four columns as SectionBCompletedMatches.
    oReportTable = New DataTable
    With oReportTable
      .TableName = "SectionBIncompleteMatches"
      oCols = .Columns
      With oCols
        .Add("Disability", Type.GetType("System.String")).DefaultValue = ""
        .Add("Age", Type.GetType("System.Int32")).DefaultValue = 0
        .Add("Gender", Type.GetType("System.String")).DefaultValue = ""
        .Add("County", Type.GetType("System.String")).DefaultValue = ""
      End With
    End With
    m_dsP2PSummary.Tables.Add(oReportTable)
#End Region
#Region "Section C"
    ' Per-service rows: referral and completion counts, plus a separate CompletedCSHCN count and
    ' the same contact, people and time totals.
    oReportTable = New DataTable
    With oReportTable
      .TableName = "SectionC"
      oCols = .Columns
      With oCols
        .Add("Service", Type.GetType("System.String")).DefaultValue = ""
        .Add("Referrals", Type.GetType("System.Int32")).DefaultValue = 0
        .Add("Completed", Type.GetType("System.Int32")).DefaultValue = 0
        .Add("CompletedCSHCN", Type.GetType("System.Int32")).DefaultValue = 0
        .Add("Contacts", Type.GetType("System.Int32")).DefaultValue = 0
        .Add("People", Type.GetType("System.Int32")).DefaultValue = 0
        .Add("Time", Type.GetType("System.Decimal")).DefaultValue = 0
      End With
    End With
    m_dsP2PSummary.Tables.Add(oReportTable)
#End Region
#Region "Section C Disability"
    ' Same four columns as the Section B match tables.
    oReportTable = New DataTable
    With oReportTable
      .TableName = "SectionCDisability"
      oCols = .Columns
      With oCols
        .Add("Disability", Type.GetType("System.String")).DefaultValue = ""
        .Add("Age", Type.GetType("System.Int32")).DefaultValue = 0
        .Add("Gender", Type.GetType("System.String")).DefaultValue = ""
        .Add("County", Type.GetType("System.String")).DefaultValue = ""
      End With
    End With
    m_dsP2PSummary.Tables.Add(oReportTable)
#End Region
#Region "Section C - F2F Contacts"
    ' Per-service contact totals: Service label, contact count, people count and decimal time.
    oReportTable = New DataTable
    With oReportTable
      .TableName = "SectionCF2FContacts"
      oCols = .Columns
      With oCols
        .Add("Service", Type.GetType("System.String")).DefaultValue = ""
        .Add("Contacts", Type.GetType("System.Int32")).DefaultValue = 0
        .Add("People", Type.GetType("System.Int32")).DefaultValue = 0
        .Add("Time", Type.GetType("System.Decimal")).DefaultValue = 0
      End With
    End With
    m_dsP2PSummary.Tables.Add(oReportTable)
#End Region

#Region "Section C - PTIC Contacts"
    ' Same shape as SectionCF2FContacts.
    oReportTable = New DataTable
    With oReportTable
      .TableName = "SectionCPTICContacts"
      oCols = .Columns
      With oCols
        .Add("Service", Type.GetType("System.String")).DefaultValue = ""
        .Add("Contacts", Type.GetType("System.Int32")).DefaultValue = 0
        .Add("People", Type.GetType("System.Int32")).DefaultValue = 0
        .Add("Time", Type.GetType("System.Decimal")).DefaultValue = 0
      End With
    End With
    m_dsP2PSummary.Tables.Add(oReportTable)
#End Region

#Region "Section D"
    ' First of the eleven-column activity tables. SectionE through SectionI, both J tables, and
    ' SectionL, SectionM and SectionN repeat this shape. Date and EventDate are String columns, so
    ' the code that fills them decides their format. Hours and Units are Decimal with a zero
    ' default.
    oReportTable = New DataTable
    With oReportTable
      .TableName = "SectionD"
      oCols = .Columns
      With oCols
        .Add("Grant", Type.GetType("System.String")).DefaultValue = ""
        .Add("Date", Type.GetType("System.String")).DefaultValue = ""
        .Add("OrgName", Type.GetType("System.String")).DefaultValue = ""
        .Add("Hours", Type.GetType("System.Decimal")).DefaultValue = 0
        .Add("Attendees", Type.GetType("System.Int32")).DefaultValue = 0
        .Add("Staff", Type.GetType("System.String")).DefaultValue = ""
        .Add("Notes", Type.GetType("System.String")).DefaultValue = ""
        .Add("Units", Type.GetType("System.Decimal")).DefaultValue = 0
        .Add("ProjectName", Type.GetType("System.String")).DefaultValue = ""
        .Add("EventName", Type.GetType("System.String")).DefaultValue = ""
        .Add("EventDate", Type.GetType("System.String")).DefaultValue = ""
      End With
    End With
    m_dsP2PSummary.Tables.Add(oReportTable)
#End Region
#Region "Section E"
    ' Same as "Section D" and isn't used but keep for rationality with spreadsheet submission.
    oReportTable = New DataTable
    ' Same eleven columns as SectionD.
    With oReportTable
      .TableName = "SectionE"
      oCols = .Columns
      With oCols
        .Add("Grant", Type.GetType("System.String")).DefaultValue = ""
        .Add("Date", Type.GetType("System.String")).DefaultValue = ""
        .Add("OrgName", Type.GetType("System.String")).DefaultValue = ""
        .Add("Hours", Type.GetType("System.Decimal")).DefaultValue = 0
        .Add("Attendees", Type.GetType("System.Int32")).DefaultValue = 0
        .Add("Staff", Type.GetType("System.String")).DefaultValue = ""
        .Add("Notes", Type.GetType("System.String")).DefaultValue = ""
        .Add("Units", Type.GetType("System.Decimal")).DefaultValue = 0
        .Add("ProjectName", Type.GetType("System.String")).DefaultValue = ""
        .Add("EventName", Type.GetType("System.String")).DefaultValue = ""
        .Add("EventDate", Type.GetType("System.String")).DefaultValue = ""
      End With
    End With
    m_dsP2PSummary.Tables.Add(oReportTable)
#End Region
#Region "Section F"
    ' Same eleven columns as SectionD.
    oReportTable = New DataTable
    With oReportTable
      .TableName = "SectionF"
      oCols = .Columns
      With oCols
        .Add("Grant", Type.GetType("System.String")).DefaultValue = ""
        .Add("Date", Type.GetType("System.String")).DefaultValue = ""
        .Add("OrgName", Type.GetType("System.String")).DefaultValue = ""
        .Add("Hours", Type.GetType("System.Decimal")).DefaultValue = 0
        .Add("Attendees", Type.GetType("System.Int32")).DefaultValue = 0
        .Add("Staff", Type.GetType("System.String")).DefaultValue = ""
        .Add("Notes", Type.GetType("System.String")).DefaultValue = ""
        .Add("Units", Type.GetType("System.Decimal")).DefaultValue = 0
        .Add("ProjectName", Type.GetType("System.String")).DefaultValue = ""
        .Add("EventName", Type.GetType("System.String")).DefaultValue = ""
        .Add("EventDate", Type.GetType("System.String")).DefaultValue = ""
      End With
    End With
    m_dsP2PSummary.Tables.Add(oReportTable)
#End Region
#Region "Section G"
    ' Same eleven columns as SectionD.
    oReportTable = New DataTable
    With oReportTable
      .TableName = "SectionG"
      oCols = .Columns
      With oCols
        .Add("Grant", Type.GetType("System.String")).DefaultValue = ""
        .Add("Date", Type.GetType("System.String")).DefaultValue = ""
        .Add("OrgName", Type.GetType("System.String")).DefaultValue = ""
        .Add("Hours", Type.GetType("System.Decimal")).DefaultValue = 0
        .Add("Attendees", Type.GetType("System.Int32")).DefaultValue = 0
        .Add("Staff", Type.GetType("System.String")).DefaultValue = ""
        .Add("Notes", Type.GetType("System.String")).DefaultValue = ""
        .Add("Units", Type.GetType("System.Decimal")).DefaultValue = 0
        .Add("ProjectName", Type.GetType("System.String")).DefaultValue = ""
        .Add("EventName", Type.GetType("System.String")).DefaultValue = ""
        .Add("EventDate", Type.GetType("System.String")).DefaultValue = ""
      End With
    End With
    m_dsP2PSummary.Tables.Add(oReportTable)
#End Region
#Region "Section H"
    ' Same eleven columns as SectionD.
    oReportTable = New DataTable
    With oReportTable
      .TableName = "SectionH"
      oCols = .Columns
      With oCols
        .Add("Grant", Type.GetType("System.String")).DefaultValue = ""
        .Add("Date", Type.GetType("System.String")).DefaultValue = ""
        .Add("OrgName", Type.GetType("System.String")).DefaultValue = ""
        .Add("Hours", Type.GetType("System.Decimal")).DefaultValue = 0
        .Add("Attendees", Type.GetType("System.Int32")).DefaultValue = 0
        .Add("Staff", Type.GetType("System.String")).DefaultValue = ""
        .Add("Notes", Type.GetType("System.String")).DefaultValue = ""
        .Add("Units", Type.GetType("System.Decimal")).DefaultValue = 0
        .Add("ProjectName", Type.GetType("System.String")).DefaultValue = ""
        .Add("EventName", Type.GetType("System.String")).DefaultValue = ""
        .Add("EventDate", Type.GetType("System.String")).DefaultValue = ""
      End With
    End With
    m_dsP2PSummary.Tables.Add(oReportTable)
#End Region
#Region "Section I"
    ' Same eleven columns as SectionD.
    oReportTable = New DataTable
    With oReportTable
      .TableName = "SectionI"
      oCols = .Columns
      With oCols
        .Add("Grant", Type.GetType("System.String")).DefaultValue = ""
        .Add("Date", Type.GetType("System.String")).DefaultValue = ""
        .Add("OrgName", Type.GetType("System.String")).DefaultValue = ""
        .Add("Hours", Type.GetType("System.Decimal")).DefaultValue = 0
        .Add("Attendees", Type.GetType("System.Int32")).DefaultValue = 0
        .Add("Staff", Type.GetType("System.String")).DefaultValue = ""
        .Add("Notes", Type.GetType("System.String")).DefaultValue = ""
        .Add("Units", Type.GetType("System.Decimal")).DefaultValue = 0
        .Add("ProjectName", Type.GetType("System.String")).DefaultValue = ""
        .Add("EventName", Type.GetType("System.String")).DefaultValue = ""
        .Add("EventDate", Type.GetType("System.String")).DefaultValue = ""
      End With
    End With
    m_dsP2PSummary.Tables.Add(oReportTable)
#End Region
#Region "Section JAccomplishments"
    ' Same eleven columns as SectionD, under its own name.
    oReportTable = New DataTable
    With oReportTable
      .TableName = "SectionJAccomplishments"
      oCols = .Columns
      With oCols
        .Add("Grant", Type.GetType("System.String")).DefaultValue = ""
        .Add("Date", Type.GetType("System.String")).DefaultValue = ""
        .Add("OrgName", Type.GetType("System.String")).DefaultValue = ""
        .Add("Hours", Type.GetType("System.Decimal")).DefaultValue = 0
        .Add("Attendees", Type.GetType("System.Int32")).DefaultValue = 0
        .Add("Staff", Type.GetType("System.String")).DefaultValue = ""
        .Add("Notes", Type.GetType("System.String")).DefaultValue = ""
        .Add("Units", Type.GetType("System.Decimal")).DefaultValue = 0
        .Add("ProjectName", Type.GetType("System.String")).DefaultValue = ""
        .Add("EventName", Type.GetType("System.String")).DefaultValue = ""
        .Add("EventDate", Type.GetType("System.String")).DefaultValue = ""
      End With
    End With
    m_dsP2PSummary.Tables.Add(oReportTable)
#End Region
#Region "Section JChallenges"
    ' Same eleven columns as SectionD; a separate table from SectionJAccomplishments.
    oReportTable = New DataTable
    With oReportTable
      .TableName = "SectionJChallenges"
      oCols = .Columns
      With oCols
        .Add("Grant", Type.GetType("System.String")).DefaultValue = ""
        .Add("Date", Type.GetType("System.String")).DefaultValue = ""
        .Add("OrgName", Type.GetType("System.String")).DefaultValue = ""
        .Add("Hours", Type.GetType("System.Decimal")).DefaultValue = 0
        .Add("Attendees", Type.GetType("System.Int32")).DefaultValue = 0
        .Add("Staff", Type.GetType("System.String")).DefaultValue = ""
        .Add("Notes", Type.GetType("System.String")).DefaultValue = ""
        .Add("Units", Type.GetType("System.Decimal")).DefaultValue = 0
        .Add("ProjectName", Type.GetType("System.String")).DefaultValue = ""
        .Add("EventName", Type.GetType("System.String")).DefaultValue = ""
        .Add("EventDate", Type.GetType("System.String")).DefaultValue = ""
      End With
    End With
    m_dsP2PSummary.Tables.Add(oReportTable)
#End Region

#Region "P2P People Served"
    oReportTable = New DataTable
    With oReportTable
      ' First of the county tables: CountyID as Int32, a County name, and NumServed. NumServed is
      ' a String column, so its values are held as text and default to "" rather than 0.
      ' MSCCountiesServed, NYSCaresCountiesServed, CommunityBuildingCountiesServed,
      ' F2FCountiesServed, PTICCountiesServed and CountiesServed share this shape.
      .TableName = "P2PCountiesServed"
      oCols = .Columns
      With oCols
        .Add("CountyID", Type.GetType("System.Int32")).DefaultValue = 0
        .Add("County", Type.GetType("System.String")).DefaultValue = ""
        .Add("NumServed", Type.GetType("System.String")).DefaultValue = ""
      End With
    End With
    m_dsP2PSummary.Tables.Add(oReportTable)
#End Region
#Region "MSC People Served"
    oReportTable = New DataTable
    With oReportTable
      ' Same three columns as P2PCountiesServed.
      .TableName = "MSCCountiesServed"
      oCols = .Columns
      With oCols
        .Add("CountyID", Type.GetType("System.Int32")).DefaultValue = 0
        .Add("County", Type.GetType("System.String")).DefaultValue = ""
        .Add("NumServed", Type.GetType("System.String")).DefaultValue = ""
      End With
    End With
    m_dsP2PSummary.Tables.Add(oReportTable)
#End Region
#Region "NYSCares People Served"
    oReportTable = New DataTable
    With oReportTable
      ' Same three columns as P2PCountiesServed.
      .TableName = "NYSCaresCountiesServed"
      oCols = .Columns
      With oCols
        .Add("CountyID", Type.GetType("System.Int32")).DefaultValue = 0
        .Add("County", Type.GetType("System.String")).DefaultValue = ""
        .Add("NumServed", Type.GetType("System.String")).DefaultValue = ""
      End With
    End With
    m_dsP2PSummary.Tables.Add(oReportTable)
#End Region
#Region "Community Building People Served"
    oReportTable = New DataTable
    With oReportTable
      ' Same three columns as P2PCountiesServed.
      .TableName = "CommunityBuildingCountiesServed"
      oCols = .Columns
      With oCols
        .Add("CountyID", Type.GetType("System.Int32")).DefaultValue = 0
        .Add("County", Type.GetType("System.String")).DefaultValue = ""
        .Add("NumServed", Type.GetType("System.String")).DefaultValue = ""
      End With
    End With
    m_dsP2PSummary.Tables.Add(oReportTable)
#End Region
#Region "F2F People Served"
    oReportTable = New DataTable
    With oReportTable
      ' Same three columns as P2PCountiesServed.
      .TableName = "F2FCountiesServed"
      oCols = .Columns
      With oCols
        .Add("CountyID", Type.GetType("System.Int32")).DefaultValue = 0
        .Add("County", Type.GetType("System.String")).DefaultValue = ""
        .Add("NumServed", Type.GetType("System.String")).DefaultValue = ""
      End With
    End With
    m_dsP2PSummary.Tables.Add(oReportTable)
#End Region
#Region "PTIC People Served"
    oReportTable = New DataTable
    With oReportTable
      ' Same three columns as P2PCountiesServed.
      .TableName = "PTICCountiesServed"
      oCols = .Columns
      With oCols
        .Add("CountyID", Type.GetType("System.Int32")).DefaultValue = 0
        .Add("County", Type.GetType("System.String")).DefaultValue = ""
        .Add("NumServed", Type.GetType("System.String")).DefaultValue = ""
      End With
    End With
    m_dsP2PSummary.Tables.Add(oReportTable)
#End Region

#Region "People Served"
    oReportTable = New DataTable
    With oReportTable
      ' Same three columns as the other county tables, under a name with no program prefix.
      .TableName = "CountiesServed"
      oCols = .Columns
      With oCols
        .Add("CountyID", Type.GetType("System.Int32")).DefaultValue = 0
        .Add("County", Type.GetType("System.String")).DefaultValue = ""
        .Add("NumServed", Type.GetType("System.String")).DefaultValue = ""
      End With
    End With
    m_dsP2PSummary.Tables.Add(oReportTable)
#End Region

#Region "Section L - Other"
    oReportTable = New DataTable
    With oReportTable
      ' Same eleven columns as SectionD.
      .TableName = "SectionL"
      oCols = .Columns
      With oCols
        .Add("Grant", Type.GetType("System.String")).DefaultValue = ""
        .Add("Date", Type.GetType("System.String")).DefaultValue = ""
        .Add("OrgName", Type.GetType("System.String")).DefaultValue = ""
        .Add("Hours", Type.GetType("System.Decimal")).DefaultValue = 0
        .Add("Attendees", Type.GetType("System.Int32")).DefaultValue = 0
        .Add("Staff", Type.GetType("System.String")).DefaultValue = ""
        .Add("Notes", Type.GetType("System.String")).DefaultValue = ""
        .Add("Units", Type.GetType("System.Decimal")).DefaultValue = 0
        .Add("ProjectName", Type.GetType("System.String")).DefaultValue = ""
        .Add("EventName", Type.GetType("System.String")).DefaultValue = ""
        .Add("EventDate", Type.GetType("System.String")).DefaultValue = ""
      End With
    End With
    m_dsP2PSummary.Tables.Add(oReportTable)
#End Region
#Region "Section M - Headquarters"
    oReportTable = New DataTable
    With oReportTable
      ' Same eleven columns as SectionD.
      .TableName = "SectionM"
      oCols = .Columns
      With oCols
        .Add("Grant", Type.GetType("System.String")).DefaultValue = ""
        .Add("Date", Type.GetType("System.String")).DefaultValue = ""
        .Add("OrgName", Type.GetType("System.String")).DefaultValue = ""
        .Add("Hours", Type.GetType("System.Decimal")).DefaultValue = 0
        .Add("Attendees", Type.GetType("System.Int32")).DefaultValue = 0
        .Add("Staff", Type.GetType("System.String")).DefaultValue = ""
        .Add("Notes", Type.GetType("System.String")).DefaultValue = ""
        .Add("Units", Type.GetType("System.Decimal")).DefaultValue = 0
        .Add("ProjectName", Type.GetType("System.String")).DefaultValue = ""
        .Add("EventName", Type.GetType("System.String")).DefaultValue = ""
        .Add("EventDate", Type.GetType("System.String")).DefaultValue = ""
      End With
    End With
    m_dsP2PSummary.Tables.Add(oReportTable)
#End Region
#Region "Section N - Out of Office"
    oReportTable = New DataTable
    With oReportTable
      ' Same eleven columns as SectionD.
      .TableName = "SectionN"
      oCols = .Columns
      With oCols
        .Add("Grant", Type.GetType("System.String")).DefaultValue = ""
        .Add("Date", Type.GetType("System.String")).DefaultValue = ""
        .Add("OrgName", Type.GetType("System.String")).DefaultValue = ""
        .Add("Hours", Type.GetType("System.Decimal")).DefaultValue = 0
        .Add("Attendees", Type.GetType("System.Int32")).DefaultValue = 0
        .Add("Staff", Type.GetType("System.String")).DefaultValue = ""
        .Add("Notes", Type.GetType("System.String")).DefaultValue = ""
        .Add("Units", Type.GetType("System.Decimal")).DefaultValue = 0
        .Add("ProjectName", Type.GetType("System.String")).DefaultValue = ""
        .Add("EventName", Type.GetType("System.String")).DefaultValue = ""
        .Add("EventDate", Type.GetType("System.String")).DefaultValue = ""
      End With
    End With
    ' SectionN is the last table added, so it holds the final index in Tables.
    m_dsP2PSummary.Tables.Add(oReportTable)
#End Region
  End Sub

#End Region

End Class
