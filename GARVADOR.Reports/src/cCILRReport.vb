' Builds a quarterly statistics workbook of consumers served. The constructor fixes the reporting
' window and creates empty tables, DoReport runs eight calculation steps that add summary rows to
' those tables, and ExcelDump copies the rows into a spreadsheet template opened through
' late-bound Excel. CollectStatisticData must run first because it fills the inherited People list
' that the achievement, AT and zip steps walk. The other steps query the database directly through
' m_oApp.DataClient over the same half-open window: the start is included and the stop is
' excluded. Goal histories and outreach records are cached in fields, so steps that share them
' load them only once.
Imports GARVADOR.Core
Imports System.Runtime.InteropServices
Imports fenvibex.DataTools
Imports System.IO

''' <summary>
''' Derives from cReportBase, which supplies m_oApp, m_oReportArgs, the People list, the status-bar
''' and progress events, CreateTemplateCopy and the ExcelApp object that every step here relies on.
''' </summary>
<CLSCompliant(False)> _
Public Class cCILRReport
    Inherits cReportBase

#Region "Member Properties"

    ''' <summary>
    ''' Inclusive lower bound of the current period. Every query and every period check in the class
    ''' compares with &gt;= against this value.
    ''' </summary>
    Protected m_dThisStartDate As Date
    ''' <summary>
    ''' Exclusive upper bound of the current period. The constructor stores one day past the
    ''' requested StopDate, so a "&lt; stop" test keeps the whole last day. Display code subtracts
    ''' that day again.
    ''' </summary>
    Protected m_dThisStopDate As Date
    ''' <summary>
    ''' Start of the previous period, one year before the current start. It is used only by the
    ''' carried-over test in CollectStatisticData.
    ''' </summary>
    Protected m_dLastStartDate As Date
    ''' <summary>
    ''' End of the previous period. It equals the current start, so the two windows meet without a
    ''' gap or an overlap.
    ''' </summary>
    Protected m_dLastStopDate As Date
    ''' <summary>
    ''' Holds the nine tables built by BuildDataSet. Each Calculate step adds its row or rows, and
    ''' ExcelDump reads row 0 of each table by name.
    ''' </summary>
    Protected m_dsCILRDataSet As DataSet
    ''' <summary>
    ''' The ID of the user who ran the report. ExcelDump loads that user's name, email and phone
    ''' into the Consumers Served sheet.
    ''' </summary>
    Protected m_iUserID As Integer
    ''' <summary>
    ''' The anonymous person ID. It is excluded from the distinct I&amp;R person counts, then added
    ''' back as a row count when no county filter applies, and it is also passed to the I&amp;R
    ''' count query in CalculateATData.
    ''' </summary>
    Protected m_iAnonymousID As Integer
    ''' <summary>
    ''' A comma-separated list of county IDs that is spliced as-is into SQL IN clauses and a
    ''' DataTable filter. A zero-length value means no county filter; the code tests its Length, so
    ''' the argument is expected to be present.
    ''' </summary>
    Protected m_sCountyIDs As String

    ''' <summary>
    ''' Cache of goal-history collections keyed by PersonID, filled lazily by ConsumerGoals.
    ''' CalculateConsumerAchievements and CalculateATData both walk every person's goals, so the
    ''' second step reuses the first step's loads.
    ''' </summary>
    Private m_hshConsumerGoals As New Hashtable()

    ''' <summary>
    ''' Outreach records for the current period. The field is Nothing until the Outreaches property
    ''' is first read, and the collection is then shared by CalculateCommunityServices and
    ''' CalculateOutreach.
    ''' </summary>
    Private m_Outreaches As cColOutreach

#End Region

#Region " Public Instance Properties"
    '-------------------------------------------------------------
    Public Overrides ReadOnly Property MailingListSupported As Boolean
        Get
            ' Tells the base class that this report can produce a mailing list.
            ' CollectStatisticData clears IncludeInMailingList on People entries whose inactive
            ' reason is Moved or Died.
            Return (True)
        End Get
    End Property
    '-------------------------------------------------------------
    Public ReadOnly Property DataSet() As DataSet
        Get
            ' Exposes the working DataSet. Before DoReport it holds only empty table schemas, and
            ' each table gains rows only once its Calculate step has run.
            Return m_dsCILRDataSet
        End Get
    End Property
    '-------------------------------------------------------------
    Private ReadOnly Property ConsumerGoals(ByVal PersonID As Integer) As cColConsumerGoalHistory
        Get
            ' On a cache miss, loads this person's goals for the current window and stores them.
            ' The window dates are fixed in the constructor, so a cached entry stays valid for the
            ' whole report and each PersonID is queried at most once.
            If Not m_hshConsumerGoals.Contains(PersonID) Then

                Dim oConsumerGoals As New cColConsumerGoalHistory(m_oApp.DataClient, m_oApp.IsReplica)
                oConsumerGoals.CollectByPersonIDDuringPeriod(PersonID, m_dThisStartDate, m_dThisStopDate, 0)
                m_hshConsumerGoals.Add(PersonID, oConsumerGoals)

            End If

            ' The Hashtable returns Object, and the value is converted to cColConsumerGoalHistory
            ' on return. Callers get the same collection instance on every read for a given
            ' PersonID.
            Return m_hshConsumerGoals(PersonID)
        End Get
    End Property
    '-------------------------------------------------------------
    Private ReadOnly Property Outreaches() As cColOutreach
        Get
            ' Lazy load: the first caller pays for the date-range query, and later callers, such
            ' as CalculateOutreach after CalculateCommunityServices, get the same collection
            ' without another round trip.
            If m_Outreaches Is Nothing Then

                Me.m_Outreaches = New cColOutreach(m_oApp.DataClient, m_oApp.IsReplica)
                Me.m_Outreaches.CollectByDateRange(Me.m_dThisStartDate, Me.m_dThisStopDate, False)

            End If

            Return Me.m_Outreaches
        End Get

    End Property

#End Region

#Region " New "
    '-------------------------------------------------------------' New
    Public Sub New(ByVal _oApp As IApplication, ByRef _oReportArgs As Collections.Specialized.NameValueCollection)
        ' The base constructor runs first because it sets m_oApp and m_oReportArgs, and both are
        ' read in the lines below.
        MyBase.New(_oApp, _oReportArgs)

        ' The string argument is converted implicitly to Date. A missing or unparseable StartDate
        ' fails here, before any table is built.
        m_dThisStartDate = m_oReportArgs.Get("StartDate")
        ' Adds one day to make the bound exclusive. For example, a StopDate on day D becomes
        ' midnight of day D+1, so records time-stamped late on day D still pass "< stop".
        m_dThisStopDate = CDate(m_oReportArgs.Get("StopDate")).AddDays(1)
        m_iUserID = _oApp.User.UserID
        m_iAnonymousID = m_oApp.AnonPersonID
        ' The previous window is the year ending at the current start. For example, a current
        ' start on the first of month M in year N gives a previous window from the first of M in
        ' year N-1 up to, but not including, the current start.
        m_dLastStopDate = m_dThisStartDate
        m_dLastStartDate = m_dLastStopDate.AddYears(-1)
        ' Stored unchanged. Later code treats a zero-length value as "all counties" and otherwise
        ' splices it into SQL, so the value must be a plain numeric list such as "3,5".
        m_sCountyIDs = m_oReportArgs.Get("CountyIDs")
        m_dsCILRDataSet = New DataSet


        ' The schemas are built here, not in DoReport, so every Calculate method can call NewRow
        ' on any table by name no matter which order the steps run in.
        BuildDataSet()

    End Sub

#End Region

#Region " Public Instance Methods"
    '-------------------------------------------------------------
    Private Sub BuildDataSet()

        ' Builds the nine report tables. The same variable is reused for each new DataTable once
        ' the previous one has been added to the DataSet. Every numeric column gets DefaultValue
        ' 0, so NewRow produces zeros and the "+= 1" updates in the Calculate methods start from 0
        ' rather than DBNull.
        Dim dtConsumersServed As New DataTable

        dtConsumersServed.TableName = "ConsumersServed"

        With dtConsumersServed.Columns
            ' Setting DefaultValue on the DataColumn returned by Add is what fills new rows with
            ' 0. Without it, "row(x) += 1" would meet DBNull and fail.
            .Add("CarriedOver", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("CarriedOverServed", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("NewThisPeriod", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("Inactive_Moved", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("Inactive_Withdrew", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("Inactive_Died", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("Inactive_MetGoals", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("Inactive_Other", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("ILP_Waived", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("ILP_Developed", Type.GetType("System.Int32")).DefaultValue = 0
        End With

        ' ConsumersServed holds both the intake counts and the exit-reason and ILP counts, all
        ' filled by CollectStatisticData.
        m_dsCILRDataSet.Tables.Add(dtConsumersServed)

        'Table 3
        dtConsumersServed = New DataTable()
        dtConsumersServed.TableName = "Demographics"
        With dtConsumersServed.Columns
            .Add("Age_Under14", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("Age_14to24", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("Age_25to59", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("Age_60andUp", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("Age_NotReported", Type.GetType("System.Int32")).DefaultValue = 0

            .Add("Gender_Male", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("Gender_Female", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("Gender_Unknown", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("Gender_Decline", Type.GetType("System.Int32")).DefaultValue = 0

            .Add("Ethnicity_Hispanic", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("Ethnicity_NonHispanic", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("Race_Indian", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("Race_Asian", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("Race_Black", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("Race_Pacific", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("Race_White", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("Race_Unknown", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("Race_Hispanic", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("Race_TwoOrMore", Type.GetType("System.Int32")).DefaultValue = 0

            .Add("Disability_Cognitive", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("Disability_Mental", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("Disability_Physical", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("Disability_Hearing", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("Disability_Vision", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("Disability_Multiple", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("Disability_Other", Type.GetType("System.Int32")).DefaultValue = 0

            .Add("Disability_TBI", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("Disability_LD", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("Disability_DD", Type.GetType("System.Int32")).DefaultValue = 0

            ' These three columns are verification counts written only to the Verify Data sheet.
            ' They overlap with the race columns above and are not part of that breakdown.
            .Add("Race_Other&NotHispanic", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("Race_Valid&Hispanic", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("Race_Latino&NotHispanic", Type.GetType("System.Int32")).DefaultValue = 0

        End With

        m_dsCILRDataSet.Tables.Add(dtConsumersServed)

        'Table 4
        dtConsumersServed = New DataTable()
        dtConsumersServed.TableName = "IndividualServices"

        ' Creates one Int32 column per ISServiceCodes member name. CalculateIndividualServices
        ' fills them by the same names, and ExcelDump reads fixed names such as "Advocacy" and
        ' "IandR", so the enum's member names must include every name the dump reads.
        Dim strServiceTypes() As String = System.Enum.GetNames(GetType(Constants.ISServiceCodes))
        Dim n As Integer
        For n = 0 To strServiceTypes.Length - 1
            dtConsumersServed.Columns.Add(strServiceTypes(n), Type.GetType("System.Int32")).DefaultValue = 0
        Next

        m_dsCILRDataSet.Tables.Add(dtConsumersServed)

        dtConsumersServed = New DataTable()
        dtConsumersServed.TableName = "ConsumerAchievements"
        With dtConsumersServed.Columns
            .Add("SelfAdvocacySet", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("SelfAdvocacyMet", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("CommunicationSet", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("CommunicationMet", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("MobilitySet", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("MobilityMet", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("CommunityServicesSet", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("CommunityServicesMet", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("EducationalSet", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("EducationalMet", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("VocationalSet", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("VocationalMet", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("SelfCareSet", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("SelfCareMet", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("InformationAccessSet", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("InformationAccessMet", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("PersonalResourceManagementSet", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("PersonalResourceManagementMet", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("RelocationtoCommunityLivingSet", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("RelocationtoCommunityLivingMet", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("CommunityParticipationSet", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("CommunityParticipationMet", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("OtherSet", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("OtherMet", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("DiversionSet", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("DiversionMet", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("YouthSet", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("YouthMet", Type.GetType("System.Int32")).DefaultValue = 0
        End With

        m_dsCILRDataSet.Tables.Add(dtConsumersServed)

        'table 7 community services
        dtConsumersServed = New DataTable()
        dtConsumersServed.TableName = "CommunityServices"
        With dtConsumersServed.Columns
            ' Decimal columns, because the values are summed hours from work logs and outreaches
            ' and can be fractional.
            .Add("Advocacy", Type.GetType("System.Decimal")).DefaultValue = 0
            .Add("Technical", Type.GetType("System.Decimal")).DefaultValue = 0
            .Add("Education", Type.GetType("System.Decimal")).DefaultValue = 0
            .Add("Outreach", Type.GetType("System.Decimal")).DefaultValue = 0
            .Add("Collaboration", Type.GetType("System.Decimal")).DefaultValue = 0
            .Add("Other", Type.GetType("System.Decimal")).DefaultValue = 0
        End With
        m_dsCILRDataSet.Tables.Add(dtConsumersServed)


        'table 9 AT outreach
        dtConsumersServed = New DataTable()
        dtConsumersServed.TableName = "ATOutReach"
        With dtConsumersServed.Columns
            .Add("NetworkingHours", Type.GetType("System.Decimal")).DefaultValue = 0
            .Add("WorkshopHours", Type.GetType("System.Decimal")).DefaultValue = 0
            ' This is the only Int32 column in ATOutReach, because it sums handout counts rather
            ' than hours.
            .Add("PublicationsNumberOfContacts", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("GeneralHours", Type.GetType("System.Decimal")).DefaultValue = 0
            .Add("TargetedMentalHealth", Type.GetType("System.Decimal")).DefaultValue = 0
            .Add("TargetedTBI", Type.GetType("System.Decimal")).DefaultValue = 0
            .Add("TargetedMultiCultural", Type.GetType("System.Decimal")).DefaultValue = 0
            .Add("TargetedSeniors", Type.GetType("System.Decimal")).DefaultValue = 0
            .Add("TargetedYouth", Type.GetType("System.Decimal")).DefaultValue = 0
            .Add("TargetedRural", Type.GetType("System.Decimal")).DefaultValue = 0
            .Add("TargetedVendors", Type.GetType("System.Decimal")).DefaultValue = 0
            .Add("TargetedOther", Type.GetType("System.Decimal")).DefaultValue = 0
        End With
        m_dsCILRDataSet.Tables.Add(dtConsumersServed)

        ' 11 other AT statistics
        dtConsumersServed = New DataTable()
        dtConsumersServed.TableName = "ATOtherStats"
        With dtConsumersServed.Columns
            ' These columns are Decimal although CalculateATData adds whole counts to them. The
            ' I&R values come straight from a query result, so the Decimal type absorbs whatever
            ' numeric type the query returns.
            .Add("TotalATConsumers", Type.GetType("System.Decimal")).DefaultValue = 0
            .Add("ATGoalsSet", Type.GetType("System.Decimal")).DefaultValue = 0
            .Add("ATGoalsMet", Type.GetType("System.Decimal")).DefaultValue = 0
            .Add("ATIR_Consumers", Type.GetType("System.Decimal")).DefaultValue = 0
            .Add("ATIR_Family", Type.GetType("System.Decimal")).DefaultValue = 0
            .Add("ATIR_Providers", Type.GetType("System.Decimal")).DefaultValue = 0
            .Add("ATIR_Educators", Type.GetType("System.Decimal")).DefaultValue = 0
            .Add("ATIR_Employers", Type.GetType("System.Decimal")).DefaultValue = 0
            .Add("ATIR_Vendors", Type.GetType("System.Decimal")).DefaultValue = 0
            .Add("ATIR_Other", Type.GetType("System.Decimal")).DefaultValue = 0
        End With
        m_dsCILRDataSet.Tables.Add(dtConsumersServed)

        dtConsumersServed = New DataTable()
        dtConsumersServed.TableName = "ATOptionalServices"
        With dtConsumersServed.Columns
            ' One Hours, ConsumersServed and ServiceCount triple for each of the five grant IDs
            ' that CalculateOptionalAT walks, in the same order that loop fills them.
            .Add("TrainingHours", Type.GetType("System.Decimal")).DefaultValue = 0
            .Add("TrainingConsumersServed", Type.GetType("System.Decimal")).DefaultValue = 0
            .Add("TrainingServiceCount", Type.GetType("System.Decimal")).DefaultValue = 0
            .Add("FundingHours", Type.GetType("System.Decimal")).DefaultValue = 0
            .Add("FundingConsumersServed", Type.GetType("System.Decimal")).DefaultValue = 0
            .Add("FundingServiceCount", Type.GetType("System.Decimal")).DefaultValue = 0
            .Add("RecyclingHours", Type.GetType("System.Decimal")).DefaultValue = 0
            .Add("RecyclingConsumersServed", Type.GetType("System.Decimal")).DefaultValue = 0
            .Add("RecyclingServiceCount", Type.GetType("System.Decimal")).DefaultValue = 0
            .Add("RepairHours", Type.GetType("System.Decimal")).DefaultValue = 0
            .Add("RepairConsumersServed", Type.GetType("System.Decimal")).DefaultValue = 0
            .Add("RepairServiceCount", Type.GetType("System.Decimal")).DefaultValue = 0
            .Add("OtherHours", Type.GetType("System.Decimal")).DefaultValue = 0
            .Add("OtherConsumersServed", Type.GetType("System.Decimal")).DefaultValue = 0
            .Add("OtherServiceCount", Type.GetType("System.Decimal")).DefaultValue = 0
        End With
        m_dsCILRDataSet.Tables.Add(dtConsumersServed)

        'Zip Info
        dtConsumersServed = New DataTable()
        dtConsumersServed.TableName = "ZipInfo"
        With dtConsumersServed.Columns
            ' Zip is typed Int32, so the string zip from CalculateZipCodeInformation's scratch
            ' table is converted on assignment. Only values that pass IsNumeric are ever stored
            ' here.
            .Add("Zip", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("NumberServed", Type.GetType("System.Int32")).DefaultValue = 0
        End With
        m_dsCILRDataSet.Tables.Add(dtConsumersServed)

    End Sub
    ''' <summary>
    ''' Selects the consumers to report, fills the inherited People list with carried-over and new
    ''' consumers, and counts exits, ILPs and demographics for those People. Later steps depend on
    ''' People, so this must run first. It returns True or throws; it never returns False.
    ''' </summary>
    Public Function CollectStatisticData() As Boolean
        Dim funcStatus As Boolean = False
        Try

            Dim oConsumer As cPerson
            Dim oColCilrPeople As New cColPerson(m_oApp.DataClient, False)

            RaiseEventStatusBarText("Finding Consumers")
            ' Starts the progress bar at 1 so it shows activity during the slow collection query,
            ' then resets it to the real count once the people are known.
            RaiseEventStatusBarInitProgress(1)

            ' Loads every person whose contact type is AT consumer, consumer or inactive, limited
            ' to the county list and to records up to the exclusive stop date. Classification then
            ' happens per person below.
            oColCilrPeople.CollectByContactTypes({Constants.ContactTypes.ATConsumer, Constants.ContactTypes.Consumer, Constants.ContactTypes.Inactive}, _
                                              m_sCountyIDs, 0, Me.m_dThisStopDate)

            RaiseEventStatusBarInitProgress(oColCilrPeople.Count)

            ' Both rows stay detached until the end of the method, so an exception leaves both
            ' tables empty.
            Dim rowConsumersServed As DataRow = m_dsCILRDataSet.Tables("ConsumersServed").NewRow()
            Dim rowDemographics As DataRow = m_dsCILRDataSet.Tables("Demographics").NewRow()

            rowConsumersServed("CarriedOver") = 0
            rowConsumersServed("CarriedOverServed") = 0
            rowConsumersServed("NewThisPeriod") = 0

            For Each oConsumer In oColCilrPeople

                ' ADP caches "active during this period" on the person, so the carried-over and
                ' new-consumer branches below can test it without recomputing.
                If oConsumer.ActiveDuringPeriod(m_dThisStartDate, m_dThisStopDate, False) Then
                    oConsumer.ADP = True
                End If

                ' Skips anyone who became a consumer from the stop date onward, because they were
                ' not yet consumers during this period.
                If Not oConsumer.BecameConsumerDuringPeriod(m_dThisStopDate, Date.MaxValue) Then

                    ' Carried over means active in the previous year, not made inactive at any
                    ' time up to the current start, and not newly made a consumer this period. For
                    ' example, a person active last year who stayed active adds 1 to CarriedOver
                    ' even if they received no service this period.
                    If oConsumer.ActiveDuringPeriod(m_dLastStartDate, m_dLastStopDate, False) AndAlso Not oConsumer.BecameInactiveDuringPeriod(Date.MinValue, m_dLastStopDate) AndAlso Not oConsumer.BecameConsumerDuringPeriod(m_dThisStartDate, m_dThisStopDate) Then

                        'consumers who were active during the previous period and carried over
                        rowConsumersServed("CarriedOver") = rowConsumersServed("CarriedOver") + 1
                        ' Only carried-over people who were also active this period count as
                        ' served and join People. The rest appear in CarriedOver only.
                        If oConsumer.ADP Then
                            rowConsumersServed("CarriedOverServed") += 1
                            ' The two Boolean arguments are swapped between this call and the
                            ' new-consumer call below, and they mark which of the two branches
                            ' added the person.
                            Me.People.Add(New cReportBase.Consumer(oConsumer, True, False))
                        End If

                    ElseIf Not oConsumer.ADP OrElse ((oConsumer.ContactID <> Constants.ContactTypes.Consumer AndAlso oConsumer.ContactID <> 0) OrElse (Not oConsumer.ReactivatedConsumerDuringPeriod(m_dThisStopDate, Date.MaxValue) OrElse Not oConsumer.BecameInactiveDuringPeriod(Date.MinValue, m_dThisStartDate) OrElse oConsumer.BecameInactiveDuringPeriod(m_dThisStartDate, m_dThisStopDate))) Then

                        ' Reached when the carried-over test fails. A person counts as new only if
                        ' they were active this period and either their contact type is not
                        ' Inactive, or they became inactive from the current start onward. For
                        ' example, an Inactive-type person made inactive mid-period still counts
                        ' as new.
                        If oConsumer.ADP AndAlso (oConsumer.ContactID <> Constants.ContactTypes.Inactive Or oConsumer.BecameInactiveDuringPeriod(m_dThisStartDate, Date.MaxValue)) Then
                            rowConsumersServed("NewThisPeriod") = rowConsumersServed("NewThisPeriod") + 1
                            Me.People.Add(New cReportBase.Consumer(oConsumer, False, True))
                        End If

                    End If
                End If


                Me.RaiseEventStatusBarIncreaseProgress()

            Next

            ' Drops the reference to the full candidate list. Only the People entries are needed
            ' from here on.
            oColCilrPeople = Nothing

            RaiseEventStatusBarText("Calculating Demographics")
            ' The second pass walks only the People chosen above, so exit reasons, ILPs and
            ' demographics describe served consumers rather than every candidate.
            RaiseEventStatusBarInitProgress(Me.People.Count)
            For ireportConsumer As Integer = 0 To Me.People.Count - 1
                ' Consumer is a Structure: the copy is put back at the end so that a cleared
                ' mailing-list flag reaches CreateMailingList.
                Dim reportConsumer As cReportBase.Consumer = Me.People(ireportConsumer)

                oConsumer = reportConsumer.Person

                Dim ConsumerID As Integer = oConsumer.PersonID

                ' Only people who went inactive inside this period are candidates for an
                ' exit-reason count.
                If oConsumer.BecameInactiveDuringPeriod(m_dThisStartDate, m_dThisStopDate) Then

                    Dim dtInact As Date = oConsumer.InactiveDate(m_dThisStopDate)
                    Dim dtReact As Date = oConsumer.ReactivationDate(m_dThisStopDate)


                    ' Both dates are taken as of the exclusive stop date, and a reason is counted
                    ' only when the last inactivation is later than the last reactivation. For
                    ' example, a person inactivated on day 10 and reactivated on day 20 of the
                    ' period is not counted as an exit.
                    If dtInact > dtReact Then

                        ' Looks up the reason for the inactivation within this period. A code not
                        ' listed in the cases adds to no column.
                        Select Case oConsumer.InactiveReason(m_dThisStartDate, m_dThisStopDate)
                            Case Constants.InactiveCodes.Moved
                                rowConsumersServed("Inactive_Moved") += 1
                                ' Moved and Died are the two reasons that also drop the person
                                ' from the mailing list. Withdrew, GoalsMet and Other only update
                                ' the count.
                                reportConsumer.IncludeInMailingList = False
                            Case Constants.InactiveCodes.Withdrew
                                ' Column lookup by name ignores case when no two columns differ
                                ' only by case, so "Inactive_WithDrew" reaches the
                                ' Inactive_Withdrew column. The same applies to "InActive_Other"
                                ' below.
                                rowConsumersServed("Inactive_WithDrew") += 1
                            Case Constants.InactiveCodes.Died
                                rowConsumersServed("Inactive_Died") += 1
                                reportConsumer.IncludeInMailingList = False
                            Case Constants.InactiveCodes.GoalsMet
                                rowConsumersServed("Inactive_MetGoals") += 1
                            Case Constants.InactiveCodes.Other
                                rowConsumersServed("InActive_Other") += 1
                        End Select

                    End If

                End If

                ' The ILP developed and ILP waived flags are tested independently, so one person
                ' can add to both columns.
                If oConsumer.ILPCheck Then
                    rowConsumersServed("ILP_Developed") += 1
                End If
                If oConsumer.ILPWaiver Then
                    rowConsumersServed("ILP_Waived") += 1
                End If

                'Demographics

                If oConsumer.DOB <> Nothing Then
                    ' Computes the age at the exclusive stop date. A DOB equal to the default Date
                    ' value counts as not reported, as does a negative age. For example, age 24
                    ' goes to Age_14to24, and age 25 goes to Age_25to59.
                    Dim intAge As Integer = ReportingFunctions.PersonsAgebyReportDate(m_oApp.DataClient, oConsumer.DOB, m_dThisStopDate)

                    If intAge < 0 Then
                        rowDemographics("Age_NotReported") += 1
                    ElseIf intAge < 14 Then
                        rowDemographics("Age_Under14") += 1
                    ElseIf intAge < 25 Then
                        rowDemographics("Age_14to24") += 1
                    ElseIf intAge < 60 Then
                        rowDemographics("Age_25to59") += 1
                    Else
                        rowDemographics("Age_60andUp") += 1
                    End If
                Else
                    rowDemographics("Age_NotReported") += 1
                End If

                ' Any gender value other than Female or Male, including an unset one, is counted
                ' as Gender_Unknown.
                Select Case oConsumer.Gender
                    Case Constants.Gender.Female
                        rowDemographics("Gender_Female") += 1

                    Case Constants.Gender.Male
                        rowDemographics("Gender_Male") += 1

                    Case Else
                        rowDemographics("Gender_Unknown") += 1
                End Select


                ' The Hispanic flag takes precedence over EthnicID except for TwoOrMore. For
                ' example, a person flagged Hispanic with EthnicID White counts only in
                ' Race_Hispanic, while one flagged Hispanic with TwoOrMore counts in
                ' Race_TwoOrMore.
                If oConsumer.Hispanic And oConsumer.EthnicID <> Constants.EthnicCodes.TwoOrMore Then
                    rowDemographics("Race_Hispanic") += 1
                Else
                    Select Case oConsumer.EthnicID
                        Case Constants.EthnicCodes.Asian
                            rowDemographics("Race_Asian") += 1
                        Case Constants.EthnicCodes.Black
                            rowDemographics("Race_Black") += 1
                        Case Constants.EthnicCodes.White
                            rowDemographics("Race_White") += 1
                        Case Constants.EthnicCodes.Hispanic
                            rowDemographics("Race_Hispanic") += 1
                        Case Constants.EthnicCodes.IndianOrAlaskan
                            rowDemographics("Race_Indian") += 1
                        Case Constants.EthnicCodes.HawaiiOrPacific
                            rowDemographics("Race_Pacific") += 1
                        Case Constants.EthnicCodes.TwoOrMore
                            rowDemographics("Race_TwoOrMore") += 1
                        Case Else
                            rowDemographics("Race_Unknown") += 1
                    End Select

                End If


                'verification counts

                'consumers without a race assigned and not flagged as hispanic
                If oConsumer.EthnicID = 0 And Not oConsumer.Hispanic Then
                    rowDemographics("Race_Other&NotHispanic") += 1
                End If


                ' Counts people who have a non-Hispanic race code and the Hispanic flag.
                ' Race_Hispanic already absorbed these people above, so the Verify Data sheet adds
                ' this count back to its adjusted total.
                If oConsumer.EthnicID <> 0 And oConsumer.EthnicID <> Constants.EthnicCodes.Hispanic And oConsumer.Hispanic Then
                    rowDemographics("Race_Valid&Hispanic") += 1
                End If

                'consumers with hispanic ethnicity and not flagged as hispanic
                If oConsumer.EthnicID = Constants.EthnicCodes.Hispanic And Not oConsumer.Hispanic Then
                    rowDemographics("Race_Latino&NotHispanic") += 1
                End If


                ' Each person's primary disability maps to exactly one column. Any code outside
                ' the six listed falls into Disability_Other.
                Select Case oConsumer.PrimaryDisabilityDOLCode()
                    Case Constants.DOLDisabilityCodes.Cognitive
                        rowDemographics("Disability_Cognitive") += 1
                    Case Constants.DOLDisabilityCodes.Mental
                        rowDemographics("Disability_Mental") += 1
                    Case Constants.DOLDisabilityCodes.Physical
                        rowDemographics("Disability_Physical") += 1
                    Case Constants.DOLDisabilityCodes.Hearing
                        rowDemographics("Disability_Hearing") += 1
                    Case Constants.DOLDisabilityCodes.Vision
                        rowDemographics("Disability_Vision") += 1
                    Case Constants.DOLDisabilityCodes.Multiple
                        rowDemographics("Disability_Multiple") += 1
                    Case Else
                        rowDemographics("Disability_Other") += 1

                End Select

                ' The state disability code is counted in addition to the code above. A person can
                ' add to Disability_Physical and to Disability_TBI, for example. A missing value
                ' or an unlisted code adds nothing here.
                Dim objPrimDisStaCode As Object = oConsumer.PrimaryDisabilityStateCode()

                If objPrimDisStaCode <> Nothing Then
                    Select Case CInt(objPrimDisStaCode)
                        Case Constants.StateDisabilityCodes.TBI
                            rowDemographics("Disability_TBI") += 1
                        Case Constants.StateDisabilityCodes.LD
                            rowDemographics("Disability_LD") += 1
                        Case Constants.StateDisabilityCodes.DD
                            rowDemographics("Disability_DD") += 1
                    End Select
                End If

                Me.RaiseEventStatusBarIncreaseProgress()
                Me.People(ireportConsumer) = reportConsumer
            Next

            ' The rows are attached only after both loops finish. ExcelDump reads Rows(0) of each
            ' table, so a failure before this point makes the dump fail too.
            m_dsCILRDataSet.Tables("ConsumersServed").Rows.Add(rowConsumersServed)
            m_dsCILRDataSet.Tables("Demographics").Rows.Add(rowDemographics)

            funcStatus = True


        Catch ex As Exception
            ' Re-throws the exception, so a caller either gets True or an exception. The False
            ' initial value is never returned.
            Throw (ex)
        End Try

        Return (funcStatus)

    End Function

    ''' <summary>
    ''' Counts, for each individual-service code, the distinct people served in the window,
    ''' optionally restricted to the county list. The result is one row in IndividualServices. It
    ''' returns True or throws.
    ''' </summary>
    Public Function CalculateIndividualServices() As Boolean


        Dim funcStatus As Boolean = False
        Try
            Dim strEntryExitHours As String
            Dim strEntryExitUsers As String
            Dim objData As Object
            Dim row As DataRow

            Dim strServiceTypes() As String = System.Enum.GetNames(GetType(Constants.ISServiceCodes))
            ' Enum.GetNames and Enum.GetValues both list members in the order of their underlying
            ' values, so strServiceTypes(n) and iServiceCodes(n) refer to the same member.
            Dim iServiceCodes() As Integer = CType([Enum].GetValues(GetType(Constants.ISServiceCodes)), Integer())
            RaiseEventStatusBarText("Calculating Individual Services")
            RaiseEventStatusBarInitProgress(iServiceCodes.Length)

            Dim n As Integer

            row = m_dsCILRDataSet.Tables("IndividualServices").NewRow()

            Dim peopleSql As String = ""
            Dim consumerHistorySql As String = ""
            Dim peopleServiceReferrals As String = ""

            ' Builds the county filter once, before the per-code loop, so the housing lookup runs
            ' a single time no matter how many service codes there are.
            If Me.m_sCountyIDs.Length > 0 Then
                Dim cSql As String = ""
                ' For each person with housing history, finds the county of their latest housing
                ' record (highest HID) dated before the stop date. People whose only records come
                ' later get a null county.
                cSql = "SELECT hh1.PersonID ,(select TOP 1 hh2.CountyID from [Housing History] as hh2 where hh2.PersonID = hh1.PersonID and hh2.[Date] < " & m_oApp.DataClient.FormatDate(Me.m_dThisStopDate, False) & " ORDER BY hh2.[HID] DESC) as CID from [Housing History] hh1 Inner Join People on hh1.PersonID = People.PersonID  group by hh1.personid "

                Dim oDataSet As New DataSet()
                m_oApp.DataClient.DataAdapter(cSql).Fill(oDataSet)

                Dim personList As String = ""

                ' DataTable.Select applies the county list as an in-memory expression. A null CID
                ' is excluded, and a person whose latest county is in the list joins personList.
                ' For example, people 4 and 9 give "4,9,".
                For Each row2 As DataRow In oDataSet.Tables(0).Select("CID is not null AND CID in (" & Me.m_sCountyIDs & ")")
                    personList &= row2("PersonID") & ","
                Next

                ' Trims the trailing comma. An empty list becomes "Null", so "IN (Null)" matches
                ' no one and every county-filtered count comes out 0 instead of producing invalid
                ' SQL.
                If personList.Length > 0 Then
                    personList = personList.Remove(personList.Length - 1, 1)
                Else
                    personList = "Null"
                End If

                ' Each fragment ends with "AND" so it can be spliced in front of the next WHERE
                ' condition. The three fragments differ only in which table's PersonID they
                ' qualify.
                peopleSql = "People.PersonID in (" & personList & ") AND"
                consumerHistorySql = "[Consumer History].PersonID in (" & personList & ") AND"
                peopleServiceReferrals = "[People-Services-Referrals Junction].PersonID in (" & personList & ") AND"
                oDataSet = Nothing


            End If

            For n = 0 To strServiceTypes.Length - 1

                ' There are three branches. Ordinary codes match on ISServiceCode and are limited
                ' to ContactID 0, 1 or 7. AssistiveDevices matches on StateServiceCode instead.
                ' IandR has no ContactID limit but excludes the anonymous person.
                If iServiceCodes(n) <> Constants.ISServiceCodes.IandR Then

                    If iServiceCodes(n) <> Constants.ISServiceCodes.AssistiveDevices Then

                        If Me.m_sCountyIDs.Length > 0 Then
                            ' UNION removes duplicates, so a person with both a consumer-history
                            ' entry dated in the window and a referral ending in the window counts
                            ' once. For example, 3 history-only people, 2 referral-only people and
                            ' 1 person with both give 6.
                            strEntryExitUsers = "SELECT COUNT(PersonID) FROM (SELECT DISTINCT PersonID FROM (SELECT [Consumer History].PersonID FROM People INNER JOIN ([Consumer History] INNER JOIN Services ON [Consumer History].ServiceID = Services.ServiceID) ON People.PersonID = [Consumer History].PersonID WHERE People.ContactID IN (0,1,7) AND " & peopleSql & " Services.ISServiceCode=" & CStr(iServiceCodes(n)) & " AND [Consumer History].Date>=" & m_oApp.DataClient.FormatDate(Me.m_dThisStartDate, False) & " AND [Consumer History].Date<" & m_oApp.DataClient.FormatDate(Me.m_dThisStopDate, False) & " UNION SELECT [People-Services-Referrals Junction].PersonID FROM ([People-Services-Referrals Junction] INNER JOIN Services ON [People-Services-Referrals Junction].ServiceID = Services.ServiceID) INNER JOIN People ON [People-Services-Referrals Junction].PersonID = People.PersonID WHERE People.ContactID IN (0,1,7) AND [Services].ISServiceCode=" & CStr(iServiceCodes(n)) & " AND " & peopleSql & " [People-Services-Referrals Junction].EndDate>=" & m_oApp.DataClient.FormatDate(Me.m_dThisStartDate, False) & " AND [People-Services-Referrals Junction].EndDate<" & m_oApp.DataClient.FormatDate(Me.m_dThisStopDate, False) & "))"
                        Else
                            strEntryExitUsers = "SELECT COUNT(PersonID) FROM (SELECT DISTINCT PersonID FROM (SELECT [Consumer History].PersonID FROM People INNER JOIN ([Consumer History] INNER JOIN Services ON [Consumer History].ServiceID = Services.ServiceID) ON People.PersonID = [Consumer History].PersonID WHERE People.ContactID IN (0,1,7) AND Services.ISServiceCode=" & CStr(iServiceCodes(n)) & " AND [Consumer History].Date>=" & m_oApp.DataClient.FormatDate(Me.m_dThisStartDate, False) & " AND [Consumer History].Date<" & m_oApp.DataClient.FormatDate(Me.m_dThisStopDate, False) & " UNION SELECT [People-Services-Referrals Junction].PersonID FROM ([People-Services-Referrals Junction] INNER JOIN Services ON [People-Services-Referrals Junction].ServiceID = Services.ServiceID) INNER JOIN People ON [People-Services-Referrals Junction].PersonID = People.PersonID WHERE People.ContactID IN (0,1,7) AND [Services].ISServiceCode=" & CStr(iServiceCodes(n)) & " AND [People-Services-Referrals Junction].EndDate>=" & m_oApp.DataClient.FormatDate(Me.m_dThisStartDate, False) & " AND [People-Services-Referrals Junction].EndDate<" & m_oApp.DataClient.FormatDate(Me.m_dThisStopDate, False) & "))"
                        End If

                    ElseIf Me.m_sCountyIDs.Length > 0 Then
                        ' AssistiveDevices is selected by StateServiceCode = 1 rather than by its
                        ' ISServiceCode, with the same contact-type, date and county limits as the
                        ' ordinary branch.
                        strEntryExitUsers = "SELECT COUNT(PersonID) FROM (SELECT DISTINCT PersonID FROM (SELECT [Consumer History].PersonID FROM People INNER JOIN ([Consumer History] INNER JOIN Services ON [Consumer History].ServiceID = Services.ServiceID) ON People.PersonID = [Consumer History].PersonID WHERE People.ContactID IN (0,1,7) AND " & peopleSql & " Services.StateServiceCode = 1 AND [Consumer History].Date>=" & m_oApp.DataClient.FormatDate(Me.m_dThisStartDate, False) & " AND [Consumer History].Date<" & m_oApp.DataClient.FormatDate(Me.m_dThisStopDate, False) & " UNION SELECT [People-Services-Referrals Junction].PersonID FROM ([People-Services-Referrals Junction] INNER JOIN Services ON [People-Services-Referrals Junction].ServiceID = Services.ServiceID) INNER JOIN People ON [People-Services-Referrals Junction].PersonID = People.PersonID WHERE People.ContactID IN (0,1,7) AND " & peopleSql & " [Services].StateServiceCode = 1 AND [People-Services-Referrals Junction].EndDate>=" & m_oApp.DataClient.FormatDate(Me.m_dThisStartDate, False) & " AND [People-Services-Referrals Junction].EndDate<" & m_oApp.DataClient.FormatDate(Me.m_dThisStopDate, False) & "))"
                    Else
                        strEntryExitUsers = "SELECT COUNT(PersonID) FROM (SELECT DISTINCT PersonID FROM (SELECT [Consumer History].PersonID FROM People INNER JOIN ([Consumer History] INNER JOIN Services ON [Consumer History].ServiceID = Services.ServiceID) ON People.PersonID = [Consumer History].PersonID WHERE People.ContactID IN (0,1,7) AND Services.StateServiceCode = 1 AND [Consumer History].Date>=" & m_oApp.DataClient.FormatDate(Me.m_dThisStartDate, False) & " AND [Consumer History].Date<" & m_oApp.DataClient.FormatDate(Me.m_dThisStopDate, False) & " UNION SELECT [People-Services-Referrals Junction].PersonID FROM ([People-Services-Referrals Junction] INNER JOIN Services ON [People-Services-Referrals Junction].ServiceID = Services.ServiceID) INNER JOIN People ON [People-Services-Referrals Junction].PersonID = People.PersonID WHERE People.ContactID IN (0,1,7) AND [Services].StateServiceCode = 1 AND [People-Services-Referrals Junction].EndDate>=" & m_oApp.DataClient.FormatDate(Me.m_dThisStartDate, False) & " AND [People-Services-Referrals Junction].EndDate<" & m_oApp.DataClient.FormatDate(Me.m_dThisStopDate, False) & "))"
                    End If

                    ' A non-numeric scalar leaves the column at its default 0.
                    objData = m_oApp.DataClient.ExecuteScalar(strEntryExitUsers)


                    If IsNumeric(objData) Then
                        row(strServiceTypes(n)) = CInt(objData)
                    End If
                Else

                    ' In the IandR branch, history and referrals are joined only to Services, not
                    ' to People. The person filter is therefore applied through the
                    ' consumerHistorySql and peopleServiceReferrals fragments rather than
                    ' peopleSql.
                    If Me.m_sCountyIDs.Length > 0 Then
                        strEntryExitUsers = "SELECT COUNT(PersonID) FROM (SELECT DISTINCT PersonID FROM (SELECT [Consumer History].PersonID FROM [Consumer History] INNER JOIN Services ON [Consumer History].ServiceID = Services.ServiceID WHERE " & consumerHistorySql & " [Consumer History].PersonID <> " & Me.m_iAnonymousID & " AND Services.ISServiceCode=" & CStr(iServiceCodes(n)) & " AND [Consumer History].Date>=" & m_oApp.DataClient.FormatDate(Me.m_dThisStartDate, False) & " AND [Consumer History].Date<" & m_oApp.DataClient.FormatDate(Me.m_dThisStopDate, False) & " UNION SELECT [People-Services-Referrals Junction].PersonID FROM [People-Services-Referrals Junction] INNER JOIN Services ON [People-Services-Referrals Junction].ServiceID = Services.ServiceID WHERE " & peopleServiceReferrals & " [People-Services-Referrals Junction].PersonID <> " & Me.m_iAnonymousID & " AND [Services].ISServiceCode=" & CStr(iServiceCodes(n)) & " AND EndDate>=" & m_oApp.DataClient.FormatDate(Me.m_dThisStartDate, False) & " AND EndDate<" & m_oApp.DataClient.FormatDate(Me.m_dThisStopDate, False) & "))"
                    Else
                        strEntryExitUsers = "SELECT COUNT(PersonID) FROM (SELECT DISTINCT PersonID FROM (SELECT [Consumer History].PersonID FROM [Consumer History] INNER JOIN Services ON [Consumer History].ServiceID = Services.ServiceID WHERE [Consumer History].PersonID <> " & Me.m_iAnonymousID & " AND Services.ISServiceCode=" & CStr(iServiceCodes(n)) & " AND [Consumer History].Date>=" & m_oApp.DataClient.FormatDate(Me.m_dThisStartDate, False) & " AND [Consumer History].Date<" & m_oApp.DataClient.FormatDate(Me.m_dThisStopDate, False) & " UNION SELECT [People-Services-Referrals Junction].PersonID FROM [People-Services-Referrals Junction] INNER JOIN Services ON [People-Services-Referrals Junction].ServiceID = Services.ServiceID WHERE [People-Services-Referrals Junction].PersonID <> " & Me.m_iAnonymousID & " AND [Services].ISServiceCode=" & CStr(iServiceCodes(n)) & " AND EndDate>=" & m_oApp.DataClient.FormatDate(Me.m_dThisStartDate, False) & " AND EndDate<" & m_oApp.DataClient.FormatDate(Me.m_dThisStopDate, False) & "))"
                    End If

                    objData = m_oApp.DataClient.ExecuteScalar(strEntryExitUsers)

                    If IsNumeric(objData) Then
                        row(strServiceTypes(n)) = CInt(objData)
                    End If

                    ' The anonymous person's I&R contacts are added as a row count, not a person
                    ' count, and only when no county filter applies. For example, 5 distinct named
                    ' people plus 3 anonymous referral rows give 8.
                    If Me.m_iAnonymousID <> 0 AndAlso Me.m_sCountyIDs.Length = 0 Then

                        strEntryExitHours = "SELECT COUNT(HID) FROM [People-Services-Referrals Junction] LEFT JOIN [Services] ON [People-Services-Referrals Junction].ServiceID = [Services].ServiceID WHERE PersonID=" & Me.m_iAnonymousID & " AND  Services.ISServiceCode=" & CStr(iServiceCodes(n)) & " AND [People-Services-Referrals Junction].EndDate>=" & m_oApp.DataClient.FormatDate(Me.m_dThisStartDate, False) & " AND [People-Services-Referrals Junction].EndDate<" & m_oApp.DataClient.FormatDate(Me.m_dThisStopDate, False)
                        objData = m_oApp.DataClient.ExecuteScalar(strEntryExitHours)

                        If IsNumeric(objData) Then
                            ' The cell value and objData are both Objects, so the addition is
                            ' resolved at run time as numeric addition.
                            row(strServiceTypes(n)) += objData
                        End If

                    End If

                End If

                Me.RaiseEventStatusBarIncreaseProgress()


            Next

            ' The row is added once after every code has been processed. An exception in any query
            ' leaves the table without a row.
            m_dsCILRDataSet.Tables("IndividualServices").Rows.Add(row)

            funcStatus = True

        Catch ex As Exception
            Throw (ex)
        End Try

        Return (funcStatus)

    End Function

    ''' <summary>
    ''' For each life area, counts how many People have at least one goal in that area (Set) and how
    ''' many finished one in the window with an outcome score (Met). A person counts at most once
    ''' per area in each column. It returns True or throws.
    ''' </summary>
    Public Function CalculateConsumerAchievements() As Boolean
        Dim funcStatus As Boolean = False

        RaiseEventStatusBarText("Calculating Consumer Achievements")
        ' The progress bar is set before the Try block, and the count is People, not goals.
        RaiseEventStatusBarInitProgress(Me.People.Count)

        Try


            Dim row As DataRow = m_dsCILRDataSet.Tables("ConsumerAchievements").NewRow()

            Dim oConsumerGoals As cColConsumerGoalHistory

            Dim GoalSet As Boolean

            For Each reportConsumer As cReportBase.Consumer In Me.People

                Dim currentConsumer As cPerson = reportConsumer.Person
                ' Uses the shared cache, so CalculateATData later reuses these same goal
                ' collections without querying again.
                oConsumerGoals = Me.ConsumerGoals(currentConsumer.PersonID)


                ' These flags are reset for each person. They make every area count a person at
                ' most once in Set and once in Met, however many goals the person has there.
                Dim selfAdvocacySet As Boolean = False
                Dim selfAdvocacyMet As Boolean = False
                Dim communicationSet As Boolean = False
                Dim communicationMet As Boolean = False
                Dim mobilitySet As Boolean = False
                Dim mobilityMet As Boolean = False
                Dim communityservicesSet As Boolean = False
                Dim communityservicesMet As Boolean = False
                Dim educationalSet As Boolean = False
                Dim educationalMet As Boolean = False
                Dim vocationalSet As Boolean = False
                Dim vocationalMet As Boolean = False
                Dim selfCareSet As Boolean = False
                Dim selfCareMet As Boolean = False
                Dim informationAccessSet As Boolean = False
                Dim informationAccessMet As Boolean = False
                Dim personalResourceManagementSet As Boolean = False
                Dim personalResourceManagementMet As Boolean = False
                Dim relocationtoCommunityLivingSet As Boolean = False
                Dim relocationtoCommunityLivingMet As Boolean = False
                Dim communityParticipationSet As Boolean = False
                Dim communityParticipationMet As Boolean = False
                Dim otherSet As Boolean = False
                Dim otherMet As Boolean = False
                Dim diversionSet As Boolean = False
                Dim diversionMet As Boolean = False
                Dim youthSet As Boolean = False
                Dim youthMet As Boolean = False

                For Each consumerGoal As cConsumerGoalHistory In oConsumerGoals

                    'a goal counts as met when it was finished during the period with an outcome score
                    GoalSet = (consumerGoal.GoalFinishDate >= Me.m_dThisStartDate _
                                    AndAlso consumerGoal.GoalFinishDate < Me.m_dThisStopDate _
                                    AndAlso consumerGoal.OutcomeScore <> -1)

                    ' Maps each achievement ID to a column pair, with IDs 3/11, 4/14 and 8/13
                    ' sharing a column pair. For example, goals with IDs 3, 11 and 3, where only
                    ' the second was finished in the window with a score, add 1 to MobilitySet and
                    ' 1 to MobilityMet.
                    Select Case consumerGoal.AchievementID()
                        Case 1
                            If Not selfAdvocacySet Then
                                row("SelfAdvocacySet") += 1
                                selfAdvocacySet = True
                            End If
                            If GoalSet AndAlso Not selfAdvocacyMet Then
                                row("SelfAdvocacyMet") += 1
                                selfAdvocacyMet = True
                            End If
                        Case 2
                            If Not communicationSet Then
                                row("CommunicationSet") += 1
                                communicationSet = True
                            End If
                            If GoalSet AndAlso Not communicationMet Then
                                row("CommunicationMet") += 1
                                communicationMet = True
                            End If
                        Case 3, 11
                            If Not mobilitySet Then
                                row("MobilitySet") += 1
                                mobilitySet = True
                            End If
                            If GoalSet AndAlso Not mobilityMet Then
                                row("MobilityMet") += 1
                                mobilityMet = True
                            End If
                        Case 4, 14
                            If Not communityservicesSet Then
                                row("CommunityServicesSet") += 1
                                communityservicesSet = True
                            End If
                            If GoalSet AndAlso Not communityservicesMet Then
                                row("CommunityServicesMet") += 1
                                communityservicesMet = True
                            End If
                        Case 5
                            If Not educationalSet Then
                                row("EducationalSet") += 1
                                educationalSet = True
                            End If
                            If GoalSet AndAlso Not educationalMet Then
                                row("EducationalMet") += 1
                                educationalMet = True
                            End If
                        Case 6
                            If Not vocationalSet Then
                                row("VocationalSet") += 1
                                vocationalSet = True
                            End If
                            If GoalSet AndAlso Not vocationalMet Then
                                row("VocationalMet") += 1
                                vocationalMet = True
                            End If
                        Case 7
                            If Not selfCareSet Then
                                row("SelfCareSet") += 1
                                selfCareSet = True
                            End If
                            If GoalSet AndAlso Not selfCareMet Then
                                row("SelfCareMet") += 1
                                selfCareMet = True
                            End If
                        Case 8, 13
                            If Not informationAccessSet Then
                                row("InformationAccessSet") += 1
                                informationAccessSet = True
                            End If
                            If GoalSet AndAlso Not informationAccessMet Then
                                row("InformationAccessMet") += 1
                                informationAccessMet = True
                            End If
                        Case 9
                            If Not personalResourceManagementSet Then
                                row("PersonalResourceManagementSet") += 1
                                personalResourceManagementSet = True
                            End If
                            If GoalSet AndAlso Not personalResourceManagementMet Then
                                row("PersonalResourceManagementMet") += 1
                                personalResourceManagementMet = True
                            End If
                        Case 10
                            If Not relocationtoCommunityLivingSet Then
                                row("RelocationtoCommunityLivingSet") += 1
                                relocationtoCommunityLivingSet = True
                            End If
                            If GoalSet AndAlso Not relocationtoCommunityLivingMet Then
                                row("RelocationtoCommunityLivingMet") += 1
                                relocationtoCommunityLivingMet = True
                            End If
                        Case 15
                            If Not communityParticipationSet Then
                                row("CommunityParticipationSet") += 1
                                communityParticipationSet = True
                            End If
                            If GoalSet AndAlso Not communityParticipationMet Then
                                row("CommunityParticipationMet") += 1
                                communityParticipationMet = True
                            End If
                        Case 16
                            If Not diversionSet Then
                                row("DiversionSet") += 1
                                diversionSet = True
                            End If
                            If GoalSet AndAlso Not diversionMet Then
                                row("DiversionMet") += 1
                                diversionMet = True
                            End If
                        Case 17
                            If Not youthSet Then
                                row("YouthSet") += 1
                                youthSet = True
                            End If
                            If GoalSet AndAlso Not youthMet Then
                                row("YouthMet") += 1
                                youthMet = True
                            End If
                        ' Any ID not named above, such as 12 or anything beyond 17, is counted
                        ' under Other.
                        Case Else
                            If Not otherSet Then
                                row("OtherSet") += 1
                                otherSet = True
                            End If
                            If GoalSet AndAlso Not otherMet Then
                                row("OtherMet") += 1
                                otherMet = True
                            End If


                    End Select


                Next
                ' Clears only the local reference. The collection stays in m_hshConsumerGoals for
                ' CalculateATData.
                oConsumerGoals = Nothing


                Me.RaiseEventStatusBarIncreaseProgress()
            Next
            ' A single totals row is added after all people have been processed.
            m_dsCILRDataSet.Tables("ConsumerAchievements").Rows.Add(row)


            funcStatus = True

        Catch ex As Exception
            Throw (ex)

        End Try

        Return (funcStatus)

    End Function
    '-------------------------------------------------------------
    Public Sub CalculateCommunityServices()

        ' Sums community-service hours from the work log and from the shared outreach collection
        ' into six Decimal columns. It writes one row to CommunityServices.
        Dim WorkLog As New cColWorkLog(m_oApp.DataClient, False)
        Dim row As DataRow = m_dsCILRDataSet.Tables("CommunityServices").NewRow()

        RaiseEventStatusBarText("Calculating Community Services")

        ' Progress is 0 while the work log loads, then covers both the work-log and outreach
        ' entries.
        RaiseEventStatusBarInitProgress(0)
        ' Collects with False as the third argument. CalculateOutreach passes True at the same
        ' position.
        WorkLog.CollectByDateRange(Me.m_dThisStartDate, Me.m_dThisStopDate, False, 0)
        RaiseEventStatusBarInitProgress(WorkLog.Count + Me.Outreaches.Count)

        Dim w As cWorkLog
        For Each w In WorkLog

            ' Entries with non-numeric hours or service ID are skipped. A service ID outside the
            ' listed cases adds to no column.
            If IsNumeric(w.Hours) AndAlso IsNumeric(w.CommunityServiceID) Then
                Select Case w.CommunityServiceID
                    Case Constants.CommunityServices.Advocacy
                        row("Advocacy") += w.Hours
                    Case Constants.CommunityServices.Technical
                        row("Technical") += w.Hours
                    ' Publications, Education and Registries all fold into the single Education
                    ' column.
                    Case Constants.CommunityServices.Publications, Constants.CommunityServices.Education, Constants.CommunityServices.Registries
                        row("Education") += w.Hours
                    Case Constants.CommunityServices.Outreach
                        row("Outreach") += w.Hours
                    Case Constants.CommunityServices.Collaboration
                        row("Collaboration") += w.Hours
                    Case Constants.CommunityServices.Other
                        row("Other") += w.Hours
                End Select
            End If
            Me.RaiseEventStatusBarIncreaseProgress()
        Next

        Dim oOutreach As cOutreach

        ' The first read of Outreaches here triggers its lazy load, and CalculateOutreach later
        ' reuses the same collection.
        For Each oOutreach In Me.Outreaches

            If IsNumeric(oOutreach.Hours) AndAlso IsNumeric(oOutreach.CommunityServiceID) Then
                Select Case oOutreach.CommunityServiceID
                    Case Constants.CommunityServices.Advocacy
                        row("Advocacy") += oOutreach.Hours
                    Case Constants.CommunityServices.Technical
                        row("Technical") += oOutreach.Hours
                    Case Constants.CommunityServices.Publications, Constants.CommunityServices.Education, Constants.CommunityServices.Registries
                        row("Education") += oOutreach.Hours
                    Case Constants.CommunityServices.Outreach
                        row("Outreach") += oOutreach.Hours
                    Case Constants.CommunityServices.Collaboration
                        row("Collaboration") += oOutreach.Hours
                    Case Constants.CommunityServices.Other
                        row("Other") += oOutreach.Hours
                End Select
            End If

            Me.RaiseEventStatusBarIncreaseProgress()
        Next

        ' The row is attached once both sources have been summed.
        m_dsCILRDataSet.Tables("CommunityServices").Rows.Add(row)

    End Sub


    ''' <summary>
    ''' Sums AT outreach hours from outreaches and the work log into the ATOutReach columns. It
    ''' writes one row.
    ''' </summary>
    Public Sub CalculateOutreach()

        Dim WorkLog As New cColWorkLog(m_oApp.DataClient, False)
        Dim row As DataRow = m_dsCILRDataSet.Tables("ATOutReach").NewRow()

        RaiseEventStatusBarText("Calculating Outreach Statistics")

        RaiseEventStatusBarInitProgress(0)
        ' Passes True as the third argument where CalculateCommunityServices passes False, so the
        ' two methods collect their work logs differently.
        WorkLog.CollectByDateRange(Me.m_dThisStartDate, Me.m_dThisStopDate, True, 0)
        RaiseEventStatusBarInitProgress(WorkLog.Count + Me.Outreaches.Count)


        Dim oOutreach As cOutreach

        For Each oOutreach In Me.Outreaches

            ' Only AT outreaches add to any column. Non-AT ones still advance the progress bar,
            ' which was sized on the full count.
            If oOutreach.AT Then

                If oOutreach.CommunityServiceID = Constants.CommunityServices.Collaboration Then
                    row("NetworkingHours") += oOutreach.Hours
                End If

                ' A single outreach can feed several columns. For example, a 2-hour AT outreach
                ' with service Collaboration, ActType1 set and targeted group Youth adds 2 each to
                ' NetworkingHours, WorkshopHours and TargetedYouth.
                If oOutreach.ActType1 Or oOutreach.ActType2 Then
                    row("WorkshopHours") += oOutreach.Hours
                End If

                ' The handout count is added only when it is numeric. It is the only count summed
                ' into an Int32 column here.
                If IsNumeric(oOutreach.NumberofHandouts) Then
                    row("PublicationsNumberOfContacts") += oOutreach.NumberofHandouts
                End If

                If oOutreach.CommunityServiceID = Constants.CommunityServices.Outreach Then
                    row("GeneralHours") += oOutreach.Hours
                End If

                ' An ATOutreachID outside the listed cases adds to no targeted column. The hours
                ' still count toward Networking, Workshop or General if those tests passed above.
                Select Case oOutreach.ATOutreachID
                    Case Constants.ATTargetedOutreach.Psychiatric
                        row("TargetedMentalHealth") += oOutreach.Hours
                    Case Constants.ATTargetedOutreach.TBI
                        row("TargetedTBI") += oOutreach.Hours
                    Case Constants.ATTargetedOutreach.Multicultural
                        row("TargetedMultiCultural") += oOutreach.Hours
                    Case Constants.ATTargetedOutreach.Seniors
                        row("TargetedSeniors") += oOutreach.Hours
                    Case Constants.ATTargetedOutreach.Youth
                        row("TargetedYouth") += oOutreach.Hours
                    Case Constants.ATTargetedOutreach.Rural
                        row("TargetedRural") += oOutreach.Hours
                    Case Constants.ATTargetedOutreach.Vendors
                        row("TargetedVendors") += oOutreach.Hours
                    Case Constants.ATTargetedOutreach.Other
                        row("TargetedOther") += oOutreach.Hours
                End Select

            End If


            Me.RaiseEventStatusBarIncreaseProgress()
        Next

        Dim w As cWorkLog
        ' Work-log entries have no AT test and no IsNumeric check here, and they feed only the
        ' Networking, General and targeted columns, never Workshop or Publications.
        For Each w In WorkLog

            If w.CommunityServiceID = Constants.CommunityServices.Collaboration Then
                row("NetworkingHours") += w.Hours
            End If

            If w.CommunityServiceID = Constants.CommunityServices.Outreach Then
                row("GeneralHours") += w.Hours
            End If

            Select Case w.ATOutreachID
                Case Constants.ATTargetedOutreach.Psychiatric
                    row("TargetedMentalHealth") += w.Hours
                Case Constants.ATTargetedOutreach.TBI
                    row("TargetedTBI") += w.Hours
                Case Constants.ATTargetedOutreach.Multicultural
                    row("TargetedMultiCultural") += w.Hours
                Case Constants.ATTargetedOutreach.Seniors
                    row("TargetedSeniors") += w.Hours
                Case Constants.ATTargetedOutreach.Youth
                    row("TargetedYouth") += w.Hours
                Case Constants.ATTargetedOutreach.Rural
                    row("TargetedRural") += w.Hours
                Case Constants.ATTargetedOutreach.Vendors
                    row("TargetedVendors") += w.Hours
                Case Constants.ATTargetedOutreach.Other
                    row("TargetedOther") += w.Hours
            End Select


            Me.RaiseEventStatusBarIncreaseProgress()
        Next

        ' Attaches the single row after both sources have been processed.
        m_dsCILRDataSet.Tables("ATOutReach").Rows.Add(row)

    End Sub


    ''' <summary>
    ''' Counts AT consumers and their AT goals from People, then spreads distinct I&amp;R counts
    ''' across contact-type columns. It writes one row to ATOtherStats.
    ''' </summary>
    Public Sub CalculateATData()

        Dim row As DataRow = m_dsCILRDataSet.Tables("ATOtherStats").NewRow()

        RaiseEventStatusBarInitProgress(1)
        RaiseEventStatusBarText("Calculating AT Statistics")
        Dim oPerson As cPerson
        Dim irRow As DataRow
        Dim dtConsumersIR As DataTable
        Dim i As Integer
        Dim j As Integer

        ' Returns one row per contact type, with ContactID and IRCount columns, for the window. It
        ' receives the anonymous ID along with the dates.
        dtConsumersIR = New cColPerson(m_oApp.DataClient, False).DistinctIRCountByContactType(m_dThisStartDate, m_dThisStopDate, m_iAnonymousID)

        ' Progress covers both loops: People first, then the I&R rows.
        RaiseEventStatusBarInitProgress(Me.People.Count + dtConsumersIR.Rows.Count)

        i = 0
        j = 0

        For Each reportConsumer As cReportBase.Consumer In Me.People

            oPerson = reportConsumer.Person

            ' AT consumers who received only AT I&R in the window are left out of
            ' TotalATConsumers, so that column counts people who got other AT services.
            If oPerson.IsAT(Me.m_dThisStartDate, Me.m_dThisStopDate) Then
                'so count is same as verify sheet
                i += 1
                If Not oPerson.IsATIROnly(m_dThisStartDate, m_dThisStopDate) Then
                    row("TotalATConsumers") += 1
                    j += 1
                End If

            End If

            ' Reuses the goal cache filled by CalculateConsumerAchievements. Unlike that step,
            ' every AT goal counts here, not once per person, so a person with two AT goals adds 2
            ' to ATGoalsSet.
            Dim oConsumerGoals As cColConsumerGoalHistory = Me.ConsumerGoals(oPerson.PersonID)
            Dim ConsumerGoal As cConsumerGoalHistory
            For Each ConsumerGoal In oConsumerGoals
                If ConsumerGoal.AT Then
                    row("ATGoalsSet") += 1

                    ' An AT goal counts as met when it was finished inside the window. Unlike the
                    ' achievement counts, no outcome score is required.
                    If ConsumerGoal.GoalFinishDate >= Me.m_dThisStartDate Then
                        If ConsumerGoal.GoalFinishDate < Me.m_dThisStopDate Then
                            row("ATGoalsMet") += 1
                        End If
                    End If
                End If

            Next

            Me.RaiseEventStatusBarIncreaseProgress()

        Next

        For Each irRow In dtConsumersIR.Rows

            If IsNumeric(irRow("ContactID")) Then
                Select Case CType(irRow("ContactID"), Constants.ContactTypes)
                    ' AT consumers, consumers and inactive contacts all count as consumers for I&R
                    ' purposes.
                    Case Constants.ContactTypes.ATConsumer, Constants.ContactTypes.Consumer, Constants.ContactTypes.Inactive
                        row("ATIR_Consumers") += irRow("IRCount")
                    Case Constants.ContactTypes.FamilyFriend, Constants.ContactTypes.FamilyFriend
                        row("ATIR_Family") += irRow("IRCount")
                    Case Constants.ContactTypes.ServiceProvider
                        row("ATIR_Providers") += irRow("IRCount")
                    Case Constants.ContactTypes.Educator
                        row("ATIR_Educators") += irRow("IRCount")
                    Case Constants.ContactTypes.Employer
                        row("ATIR_Employers") += irRow("IRCount")
                    Case Constants.ContactTypes.Vendor
                        row("ATIR_Vendors") += irRow("IRCount")
                    ' Any contact type not listed goes to ATIR_Other, as does a non-numeric
                    ' ContactID below.
                    Case Else
                        row("ATIR_Other") += irRow("IRCount")

                End Select
            Else
                row("ATIR_Other") += irRow("IRCount")
            End If

            Me.RaiseEventStatusBarIncreaseProgress()

        Next

        ' Attaches the single row after both loops.
        m_dsCILRDataSet.Tables("ATOtherStats").Rows.Add(row)

    End Sub
    '-------------------------------------------------------------

    Public Function CalculateZipCodeInformation() As Boolean

        ' Counts People per distinct numeric zip code and writes one ZipInfo row per zip. It
        ' returns True or throws.
        Dim funcStatus As Boolean = False

        RaiseEventStatusBarText("Calculating Zip Info")
        RaiseEventStatusBarInitProgress(Me.People.Count)

        Try
            Dim emp As cPerson

            Dim ALPTable As New DataTable
            ' This scratch column has no type, so it holds strings. Each person's zip is copied as
            ' text, duplicates included, so it can be counted below.
            ALPTable.Columns.Add("Zip")

            For Each reportConsumer As cReportBase.Consumer In Me.People

                emp = reportConsumer.Person

                Dim NewALPRow As DataRow = ALPTable.NewRow
                NewALPRow("Zip") = emp.ZipCode
                ALPTable.Rows.Add(NewALPRow)

                Me.RaiseEventStatusBarIncreaseProgress()
            Next

            ' SelectDTDistinct reduces the scratch table to one row per distinct zip value. The
            ' loop below then counts each zip against the full table.
            Dim ALPTable2 As DataTable = CDataClientBase.SelectDTDistinct(ALPTable, "Zip")
            RaiseEventStatusBarInitProgress(ALPTable2.Rows.Count)
            For Each NewComRow As DataRow In ALPTable2.Rows
                ' Non-numeric zips, for example "12345-6789" with its hyphen, are skipped and
                ' appear in no ZipInfo row.
                If IsNumeric(NewComRow("Zip")) Then
                    Dim NewALPRow As DataRow = m_dsCILRDataSet.Tables("ZipInfo").NewRow
                    ' DataTable.Compute counts the scratch rows matching this zip. For example,
                    ' People with zips 11111, 11111 and 22222 give rows (11111, 2) and (22222, 1).
                    NewALPRow("NumberServed") = ALPTable.Compute("Count(Zip)", "Zip = ('" & NewComRow("Zip").ToString & "')")
                    NewALPRow("Zip") = NewComRow("Zip")
                    m_dsCILRDataSet.Tables("ZipInfo").Rows.Add(NewALPRow)
                    Me.RaiseEventStatusBarIncreaseProgress()
                End If
            Next

            funcStatus = True

        Catch ex As Exception
            Throw ex
        End Try

        Return (funcStatus)

    End Function
    '-------------------------------------------------------------

    Public Sub CalculateOptionalAT()

        ' Computes hours, distinct people served and service counts for five grant IDs. The
        ' progress bar is sized at 5 to match the loop.
        RaiseEventStatusBarText("Calculating Optional AT Statistics")
        RaiseEventStatusBarInitProgress(5)

        Dim strEntryExitDate As String
        Dim row As DataRow = m_dsCILRDataSet.Tables("ATOptionalServices").NewRow()

        ' Each grant ID from 300 to 304 fills one column triple in the Select below: 300 Training,
        ' 301 Funding, 302 Recycling, 303 Repair, 304 Other.
        For i As Integer = 300 To 304

            Dim intHours As Integer = 0
            Dim intConsumersServed As Integer = 0
            Dim intServiceCount As Integer = 0
            Dim objData As Object

            ' Hours are summed from consumer history, referrals ending in the window and the work
            ' log. SUM returns NULL when no rows match, which the IsDBNull test turns into adding
            ' nothing.
            strEntryExitDate = "SELECT SUM(Hours) FROM [Consumer History] WHERE GrantID=" & i & " AND Date>=" & m_oApp.DataClient.FormatDate(Me.m_dThisStartDate, False) & " AND Date<" & m_oApp.DataClient.FormatDate(Me.m_dThisStopDate, False)
            objData = m_oApp.DataClient.ExecuteScalar(strEntryExitDate)
            If Not IsDBNull(objData) Then
                ' CInt rounds fractional sums to the nearest even integer on ties. For example,
                ' 2.5 hours becomes 2 and 3.5 becomes 4.
                intHours += CInt(objData)
            End If
            strEntryExitDate = "SELECT SUM(Hours) FROM [People-Services-Referrals Junction] WHERE GrantID=" & i & " AND EndDate>=" & m_oApp.DataClient.FormatDate(Me.m_dThisStartDate, False) & " AND EndDate<" & m_oApp.DataClient.FormatDate(Me.m_dThisStopDate, False)
            objData = m_oApp.DataClient.ExecuteScalar(strEntryExitDate)
            If Not IsDBNull(objData) Then
                intHours += CInt(objData)
            End If
            strEntryExitDate = "SELECT SUM(Hours) FROM [Work Log] WHERE GrantID=" & i & " AND Date>=" & m_oApp.DataClient.FormatDate(Me.m_dThisStartDate, False) & " AND Date<" & m_oApp.DataClient.FormatDate(Me.m_dThisStopDate, False)
            objData = m_oApp.DataClient.ExecuteScalar(strEntryExitDate)
            If Not IsDBNull(objData) Then
                intHours += CInt(objData)
            End If

            ' Counts the distinct people with consumer history under this grant in the window.
            strEntryExitDate = "SELECT Count(PersonID) FROM (SELECT DISTINCT PersonID FROM [Consumer History] WHERE GrantID=" & i & " AND Date>=" & m_oApp.DataClient.FormatDate(Me.m_dThisStartDate, False) & " AND Date<" & m_oApp.DataClient.FormatDate(Me.m_dThisStopDate, False) & ")"
            objData = m_oApp.DataClient.ExecuteScalar(strEntryExitDate)
            If Not IsDBNull(objData) Then
                intConsumersServed += CInt(objData)
            End If

            ' Adds referral-only people. The NOT IN excludes anyone already counted from consumer
            ' history, so a person in both tables counts once. For example, 4 history people plus
            ' 3 referral people, 1 of them shared, give 6.
            strEntryExitDate = "SELECT Count(PersonID) FROM (SELECT DISTINCT PersonID FROM [People-Services-Referrals Junction] WHERE GrantID=" & i & " AND EndDate>=" & m_oApp.DataClient.FormatDate(Me.m_dThisStartDate, False) & " AND EndDate<" & m_oApp.DataClient.FormatDate(Me.m_dThisStopDate, False) & " AND PersonID NOT IN (SELECT DISTINCT PersonID FROM [Consumer History] WHERE GrantID=" & i & " AND Date>=" & m_oApp.DataClient.FormatDate(Me.m_dThisStartDate, False) & " AND Date<" & m_oApp.DataClient.FormatDate(Me.m_dThisStopDate, False) & "))"
            objData = m_oApp.DataClient.ExecuteScalar(strEntryExitDate)
            If Not IsDBNull(objData) Then
                intConsumersServed += CInt(objData)
            End If

            ' Service count is a row count across the three tables, not a distinct-person count.
            strEntryExitDate = "SELECT COUNT(HID) FROM [Consumer History] WHERE GrantID=" & i & " AND Date>=" & m_oApp.DataClient.FormatDate(Me.m_dThisStartDate, False) & " AND Date<" & m_oApp.DataClient.FormatDate(Me.m_dThisStopDate, False)
            objData = m_oApp.DataClient.ExecuteScalar(strEntryExitDate)
            If Not IsDBNull(objData) Then intServiceCount += CInt(objData)

            strEntryExitDate = "SELECT COUNT(HID) FROM [People-Services-Referrals Junction] WHERE GrantID=" & i & " AND EndDate>=" & m_oApp.DataClient.FormatDate(Me.m_dThisStartDate, False) & " AND EndDate<" & m_oApp.DataClient.FormatDate(Me.m_dThisStopDate, False)
            objData = m_oApp.DataClient.ExecuteScalar(strEntryExitDate)
            If Not IsDBNull(objData) Then intServiceCount += CInt(objData)


            strEntryExitDate = "SELECT COUNT(HID) FROM [Work Log] WHERE GrantID=" & i & " AND Date>=" & m_oApp.DataClient.FormatDate(Me.m_dThisStartDate, False) & " AND Date<" & m_oApp.DataClient.FormatDate(Me.m_dThisStopDate, False)
            objData = m_oApp.DataClient.ExecuteScalar(strEntryExitDate)
            If Not IsDBNull(objData) Then intServiceCount += CInt(objData)

            ' Writes the three totals for this grant into its column triple. The row is added to
            ' the table only after all five grants are done.
            Select Case i
                Case 300
                    row("TrainingHours") = intHours
                    row("TrainingConsumersServed") = intConsumersServed
                    row("TrainingServiceCount") = intServiceCount
                Case 301
                    row("FundingHours") = intHours
                    row("FundingConsumersServed") = intConsumersServed
                    row("FundingServiceCount") = intServiceCount
                Case 302
                    row("RecyclingHours") = intHours
                    row("RecyclingConsumersServed") = intConsumersServed
                    row("RecyclingServiceCount") = intServiceCount
                Case 303
                    row("RepairHours") = intHours
                    row("RepairConsumersServed") = intConsumersServed
                    row("RepairServiceCount") = intServiceCount
                Case 304
                    row("OtherHours") = intHours
                    row("OtherConsumersServed") = intConsumersServed
                    row("OtherServiceCount") = intServiceCount
            End Select

            Me.RaiseEventStatusBarIncreaseProgress()

        Next

        m_dsCILRDataSet.Tables("ATOptionalServices").Rows.Add(row)

    End Sub

    '-------------------------------------------------------------
    Protected Overrides Sub DoReport()

        ' Runs the steps in a fixed order. CollectStatisticData must come first because it fills
        ' People. ExcelDump must come last because it reads row 0 of every table. The Boolean
        ' results are ignored, since failures surface as exceptions.
        RaiseEventReportStatusMessage("CILR Report Started")

        RaiseEventReportStatusMessage("Step 1 of 9:  Collecting Statistical Data")
        Me.CollectStatisticData()

        RaiseEventReportStatusMessage("Step 2 of 9:  Calculating Individual Services")
        Me.CalculateIndividualServices()

        RaiseEventReportStatusMessage("Step 3 of 9:  Calculating Consumer Achievements")
        ' Runs before CalculateATData, so the goal cache is already populated when the AT step
        ' needs it.
        Me.CalculateConsumerAchievements()

        RaiseEventReportStatusMessage("Step 4 of 9:  Calculating Community Services")
        Me.CalculateCommunityServices()

        RaiseEventReportStatusMessage("Step 5 of 9:  Calculating Outreach")
        Me.CalculateOutreach()

        RaiseEventReportStatusMessage("Step 6 of 9:  Calculating AT Statistics")
        Me.CalculateATData()

        RaiseEventReportStatusMessage("Step 7 of 9:  Calculating Optional AT Services")
        Me.CalculateOptionalAT()

        RaiseEventReportStatusMessage("Step 8 of 9:  Calculating Zip Code Info")
        Me.CalculateZipCodeInformation()

        RaiseEventReportStatusMessage("Step 9 of 9:  Creating Report")
        ' Opens the filled template in a visible Excel window and returns.
        Me.ExcelDump()

        RaiseEventReportStatusMessage("CILR Report Finished")

    End Sub

    ''' <summary>
    ''' Copies the single summary row of each table into the matching sheet of a CILR.xls template
    ''' copy. It writes header text on the Summary and Consumers Served sheets, then leaves Excel
    ''' open and visible.
    ''' </summary>
    Public Sub ExcelDump()

        ' Index of the row read from every table. Each table holds one summary row, so 0 is the
        ' only row used.
        Dim intYear As Integer = 0
        ' Row 9 is the data row on every per-statistic sheet. Rows 10 and 11 of the Consumers
        ' Served sheet take the user's contact details.
        Dim intRowConsumersServed As Integer = 9
        Dim decExcelVersion As Decimal
        Dim vAccessVersion As Object
        Dim strPeriod As String

        Try

            ' CreateTemplateCopy returns the path of the copied template, and the workbook opened
            ' below is that copy.
            Dim Path As String = Me.CreateTemplateCopy("CILR.xls", Nothing, True)
            Dim sSiteCSZ As String

            ' Despite its name, ExcelApp holds the Excel application object. Workbooks,
            ' Sheets, ScreenUpdating and Visible are all reached through it late bound.
            ExcelApp = CreateObject("Excel.Application")

            ExcelApp.Workbooks.Open(Path)
            decExcelVersion = 0
            vAccessVersion = Nothing

            Try
                ' Probes the installed version. Any failure is swallowed, and the value falls back
                ' to 0 below.
                vAccessVersion = AccessInterop.GetAccessVersionNumber(AccessInterop.GetAccessClassName())
            Catch ex As Exception

            End Try

            ' A missing or DBNull version becomes 0, so the ScreenUpdating toggle below is skipped
            ' rather than failing.
            If IsNothing(vAccessVersion) OrElse IsDBNull(vAccessVersion) Then vAccessVersion = 0

            If IsNumeric(vAccessVersion) Then
                decExcelVersion = CDec(vAccessVersion)
            End If

            ' Screen updating is turned off only when the detected version is 14 or higher, and it
            ' is turned back on under the same test at the end.
            If decExcelVersion >= 14 Then
                ExcelApp.Screenupdating = False
            End If


            ' Every later write goes through ActiveSheet, so each block selects its sheet first.
            ' Reordering the Select calls would send values to the wrong sheet.
            ExcelApp.Sheets("Summary").Select()

            'NOTE DON'T change this identifier anymore.
            ExcelApp.ActiveSheet.Cells(6, 1) = "Report Period: " & Me.m_dThisStartDate.ToString("MMMM d yyyy") & " to " & Me.m_dThisStopDate.AddDays(-1).ToString("MMMM d yyyy")
            Dim oSiteProfile As New cSiteProfile(m_oApp.DataClient)
            oSiteProfile.Load()
            ' The center name and address come from the loaded site profile. The Consumers Served
            ' sheet later reads the center name again by direct query.
            ExcelApp.ActiveSheet.Cells(8, 1) = oSiteProfile.CenterName
            ExcelApp.ActiveSheet.Cells(9, 1) = oSiteProfile.Address
            sSiteCSZ = ""
            ' Builds the city, state and zip line. For example, city X with zip 12345 and
            ' extension 6789 gives "X, CA 12345-6789". With no city the line starts with "CA".
            If oSiteProfile.City <> Nothing Then sSiteCSZ = oSiteProfile.City.Trim
            If sSiteCSZ.Length > 0 Then sSiteCSZ &= ", "
            sSiteCSZ &= "CA"
            If oSiteProfile.ZipCode <> Nothing Then
                sSiteCSZ &= " " & oSiteProfile.ZipCode.Trim
                If oSiteProfile.Zip9 <> Nothing Then sSiteCSZ &= "-" & oSiteProfile.Zip9

            End If
            ExcelApp.ActiveSheet.Cells(10, 1) = sSiteCSZ


            ExcelApp.ActiveSheet.Cells(16, 1) = "Created: " & DateTime.Now.ToString("MMMM d yyyy h:mm tt")
            ExcelApp.ActiveSheet.Cells(16, 4) = "By: " & Me.m_oApp.User.Initials
            ExcelApp.ActiveSheet.Cells(16, 6) = "Software Version: " & Me.m_oApp.DisplayVersion
            ' Shows either the Access file path or the server and database name, depending on
            ' which database type the application is using.
            If Me.m_oApp.ServerType = DatabaseType.Access Then
                ExcelApp.ActiveSheet.Cells(18, 1) = "Database File: " & Me.m_oApp.AccessPath
            Else
                ExcelApp.ActiveSheet.Cells(18, 1) = "Database: " & Me.m_oApp.SQLServer & ", " & Me.m_oApp.SQLDb
            End If


            ExcelApp.Sheets("Consumers Served").Select()
            strPeriod = ""
            ' The quarter is taken from the inclusive last day, stop minus one. Months 10–12 give
            ' 1st, 1–3 give 2nd, 4–6 give 3rd and 7–9 give 4th. For example, a last day in
            ' February gives "2nd".
            If Me.m_dThisStopDate.AddDays(-1).Month >= 10 And Me.m_dThisStopDate.AddDays(-1).Month <= 12 Then
                strPeriod &= "1st"
            ElseIf Me.m_dThisStopDate.AddDays(-1).Month >= 1 And Me.m_dThisStopDate.AddDays(-1).Month <= 3 Then
                strPeriod &= "2nd"
            ElseIf Me.m_dThisStopDate.AddDays(-1).Month >= 4 And Me.m_dThisStopDate.AddDays(-1).Month <= 6 Then
                strPeriod &= "3rd"
            ElseIf Me.m_dThisStopDate.AddDays(-1).Month >= 7 And Me.m_dThisStopDate.AddDays(-1).Month <= 9 Then
                strPeriod &= "4th"
            End If
            strPeriod &= " Quarter C.I.L.R. Spreadsheet" & vbCrLf & Format(m_dThisStartDate, "MMMM d, yyyy") & " through " & Format(m_dThisStopDate.AddDays(-1), "MMMM d, yyyy")
            ExcelApp.ActiveSheet.Cells(3, 1) = strPeriod

            ' The reporting year runs from the start date to one day before the same date a year
            ' later, regardless of the requested stop date.
            strPeriod = "For Reporting Year (" & m_dThisStartDate.Date & " To " & m_dThisStartDate.AddYears(1).AddDays(-1) & ")"
            ExcelApp.ActiveSheet.Cells(4, 1) = strPeriod
            ' The fiscal-year label pairs the start date's year with the following year. For
            ' example, a start in year N gives "FY N-N+1".
            strPeriod = "FY " & m_dThisStartDate.Year & "-" & m_dThisStartDate.AddYears(1).Year
            ExcelApp.ActiveSheet.Cells(5, 1) = strPeriod
            ' The day before the start is the last day of the previous window, which is the date
            ' the carried-over count describes.
            strPeriod = "(B)    Consumers Active on " & _
                m_dThisStartDate.AddDays(-1) & ", and Carried Over on " & m_dThisStartDate
            'consumers active on a quarter's last day are carried over on the next quarter's first day

            ExcelApp.ActiveSheet.Cells(6, 2) = strPeriod

            ' Loads the user captured in the constructor, so the contact line names whoever ran
            ' the report.
            Dim u As cDatabaseUser = New cDatabaseUser(m_oApp.DataClient)
            u.Load(Me.m_iUserID)

            With ExcelApp

                ExcelApp.ActiveSheet.Cells(intRowConsumersServed + 1, 1) = u.FirstName & " " & u.LastName & ": " & u.Email
                ExcelApp.ActiveSheet.Cells(intRowConsumersServed + 2, 1) = u.OfficePhone
                u = Nothing

                ' The center name is read again by query from [Site Profile] and written beside
                ' the served counts.
                ExcelApp.ActiveSheet.Cells(intRowConsumersServed, 1) = m_oApp.DataClient.ExecuteScalar("SELECT CenterName FROM [Site Profile]")
                ExcelApp.ActiveSheet.Cells(intRowConsumersServed, 2) = m_dsCILRDataSet.Tables("ConsumersServed").Rows(intYear).Item("CarriedOver")
                ExcelApp.ActiveSheet.Cells(intRowConsumersServed, 3) = m_dsCILRDataSet.Tables("ConsumersServed").Rows(intYear).Item("CarriedOverServed")
                ExcelApp.ActiveSheet.Cells(intRowConsumersServed, 4) = m_dsCILRDataSet.Tables("ConsumersServed").Rows(intYear).Item("NewThisPeriod")

                ' Exit reasons use the same data row 9 on the Inactive sheet.
                .Sheets("Inactive").Select()
                ExcelApp.ActiveSheet.Cells(intRowConsumersServed, 2) = m_dsCILRDataSet.Tables("ConsumersServed").Rows(intYear).Item("Inactive_Moved")
                ExcelApp.ActiveSheet.Cells(intRowConsumersServed, 3) = m_dsCILRDataSet.Tables("ConsumersServed").Rows(intYear).Item("Inactive_Withdrew")
                ExcelApp.ActiveSheet.Cells(intRowConsumersServed, 4) = m_dsCILRDataSet.Tables("ConsumersServed").Rows(intYear).Item("Inactive_Died")
                ExcelApp.ActiveSheet.Cells(intRowConsumersServed, 5) = m_dsCILRDataSet.Tables("ConsumersServed").Rows(intYear).Item("Inactive_MetGoals")
                ExcelApp.ActiveSheet.Cells(intRowConsumersServed, 6) = m_dsCILRDataSet.Tables("ConsumersServed").Rows(intYear).Item("Inactive_Other")
                ' Column 9 holds the consumers still active at period end. For example, 40
                ' carried-over served plus 10 new, minus exits of 3, 2, 1, 4 and 0, gives 40.
                ExcelApp.ActiveSheet.Cells(intRowConsumersServed, 9) = (m_dsCILRDataSet.Tables("ConsumersServed").Rows(intYear).Item("CarriedOverServed") + m_dsCILRDataSet.Tables("ConsumersServed").Rows(intYear).Item("NewThisPeriod")) - (m_dsCILRDataSet.Tables("ConsumersServed").Rows(intYear).Item("Inactive_Moved") + m_dsCILRDataSet.Tables("ConsumersServed").Rows(intYear).Item("Inactive_Withdrew") + m_dsCILRDataSet.Tables("ConsumersServed").Rows(intYear).Item("Inactive_Died") + m_dsCILRDataSet.Tables("ConsumersServed").Rows(intYear).Item("Inactive_MetGoals") + m_dsCILRDataSet.Tables("ConsumersServed").Rows(intYear).Item("Inactive_Other"))

                ' ILP developed and waived go to columns 2 and 3. A person can appear in both.
                .Sheets("Plans or Waivers").Select()
                ExcelApp.ActiveSheet.Cells(intRowConsumersServed, 2) = m_dsCILRDataSet.Tables("ConsumersServed").Rows(intYear).Item("ILP_Developed")
                ExcelApp.ActiveSheet.Cells(intRowConsumersServed, 3) = m_dsCILRDataSet.Tables("ConsumersServed").Rows(intYear).Item("ILP_Waived")

                .Sheets("Age").Select()
                ExcelApp.ActiveSheet.Cells(intRowConsumersServed, 2) = m_dsCILRDataSet.Tables("Demographics").Rows(intYear).Item("Age_Under14")
                ExcelApp.ActiveSheet.Cells(intRowConsumersServed, 3) = m_dsCILRDataSet.Tables("Demographics").Rows(intYear).Item("Age_14to24")
                ExcelApp.ActiveSheet.Cells(intRowConsumersServed, 4) = m_dsCILRDataSet.Tables("Demographics").Rows(intYear).Item("Age_25to59")
                ExcelApp.ActiveSheet.Cells(intRowConsumersServed, 5) = m_dsCILRDataSet.Tables("Demographics").Rows(intYear).Item("Age_60andUp")
                ExcelApp.ActiveSheet.Cells(intRowConsumersServed, 6) = m_dsCILRDataSet.Tables("Demographics").Rows(intYear).Item("Age_NotReported")

                .Sheets("Gender").Select()
                ExcelApp.ActiveSheet.Cells(intRowConsumersServed, 2) = m_dsCILRDataSet.Tables("Demographics").Rows(intYear).Item("Gender_Female")
                ExcelApp.ActiveSheet.Cells(intRowConsumersServed, 3) = m_dsCILRDataSet.Tables("Demographics").Rows(intYear).Item("Gender_Male")
                ExcelApp.ActiveSheet.Cells(intRowConsumersServed, 4) = m_dsCILRDataSet.Tables("Demographics").Rows(intYear).Item("Gender_Unknown")

                ' The race columns follow the template order, which differs from the table's
                ' column order. Race_Hispanic sits in column 7.
                .Sheets("Race Ethnicity").Select()
                ExcelApp.ActiveSheet.Cells(intRowConsumersServed, 2) = m_dsCILRDataSet.Tables("Demographics").Rows(intYear).Item("Race_Indian")
                ExcelApp.ActiveSheet.Cells(intRowConsumersServed, 3) = m_dsCILRDataSet.Tables("Demographics").Rows(intYear).Item("Race_Asian")
                ExcelApp.ActiveSheet.Cells(intRowConsumersServed, 4) = m_dsCILRDataSet.Tables("Demographics").Rows(intYear).Item("Race_Black")
                ExcelApp.ActiveSheet.Cells(intRowConsumersServed, 5) = m_dsCILRDataSet.Tables("Demographics").Rows(intYear).Item("Race_Pacific")
                ExcelApp.ActiveSheet.Cells(intRowConsumersServed, 6) = m_dsCILRDataSet.Tables("Demographics").Rows(intYear).Item("Race_White")
                ExcelApp.ActiveSheet.Cells(intRowConsumersServed, 7) = m_dsCILRDataSet.Tables("Demographics").Rows(intYear).Item("Race_Hispanic")
                ExcelApp.ActiveSheet.Cells(intRowConsumersServed, 8) = m_dsCILRDataSet.Tables("Demographics").Rows(intYear).Item("Race_TwoOrMore")
                ExcelApp.ActiveSheet.Cells(intRowConsumersServed, 9) = m_dsCILRDataSet.Tables("Demographics").Rows(intYear).Item("Race_Unknown")

                ' Columns 9 and 10 are not written. The three state disability counts go to
                ' columns 11 to 13.
                .Sheets("Disability").Select()
                ExcelApp.ActiveSheet.Cells(intRowConsumersServed, 2) = m_dsCILRDataSet.Tables("Demographics").Rows(intYear).Item("Disability_Cognitive")
                ExcelApp.ActiveSheet.Cells(intRowConsumersServed, 3) = m_dsCILRDataSet.Tables("Demographics").Rows(intYear).Item("Disability_Mental")
                ExcelApp.ActiveSheet.Cells(intRowConsumersServed, 4) = m_dsCILRDataSet.Tables("Demographics").Rows(intYear).Item("Disability_Physical")
                ExcelApp.ActiveSheet.Cells(intRowConsumersServed, 5) = m_dsCILRDataSet.Tables("Demographics").Rows(intYear).Item("Disability_Hearing")
                ExcelApp.ActiveSheet.Cells(intRowConsumersServed, 6) = m_dsCILRDataSet.Tables("Demographics").Rows(intYear).Item("Disability_Vision")
                ExcelApp.ActiveSheet.Cells(intRowConsumersServed, 7) = m_dsCILRDataSet.Tables("Demographics").Rows(intYear).Item("Disability_Multiple")
                ExcelApp.ActiveSheet.Cells(intRowConsumersServed, 8) = m_dsCILRDataSet.Tables("Demographics").Rows(intYear).Item("Disability_Other")

                ExcelApp.ActiveSheet.Cells(intRowConsumersServed, 11) = m_dsCILRDataSet.Tables("Demographics").Rows(intYear).Item("Disability_TBI")
                ExcelApp.ActiveSheet.Cells(intRowConsumersServed, 12) = m_dsCILRDataSet.Tables("Demographics").Rows(intYear).Item("Disability_LD")
                ExcelApp.ActiveSheet.Cells(intRowConsumersServed, 13) = m_dsCILRDataSet.Tables("Demographics").Rows(intYear).Item("Disability_DD")

                ' Each column is read by enum member name. A name missing from ISServiceCodes
                ' makes DataRow.Item throw an ArgumentException and aborts the dump.
                .Sheets("Individual Services").Select()
                ExcelApp.ActiveSheet.Cells(intRowConsumersServed, 2) = m_dsCILRDataSet.Tables("IndividualServices").Rows(intYear).Item("Advocacy")
                ExcelApp.ActiveSheet.Cells(intRowConsumersServed, 3) = m_dsCILRDataSet.Tables("IndividualServices").Rows(intYear).Item("AssistiveDevices")
                ExcelApp.ActiveSheet.Cells(intRowConsumersServed, 4) = m_dsCILRDataSet.Tables("IndividualServices").Rows(intYear).Item("Children")
                ExcelApp.ActiveSheet.Cells(intRowConsumersServed, 5) = m_dsCILRDataSet.Tables("IndividualServices").Rows(intYear).Item("Communication")
                ExcelApp.ActiveSheet.Cells(intRowConsumersServed, 6) = m_dsCILRDataSet.Tables("IndividualServices").Rows(intYear).Item("Counseling")
                ExcelApp.ActiveSheet.Cells(intRowConsumersServed, 7) = m_dsCILRDataSet.Tables("IndividualServices").Rows(intYear).Item("Family")
                ExcelApp.ActiveSheet.Cells(intRowConsumersServed, 8) = m_dsCILRDataSet.Tables("IndividualServices").Rows(intYear).Item("Housing")
                ExcelApp.ActiveSheet.Cells(intRowConsumersServed, 9) = m_dsCILRDataSet.Tables("IndividualServices").Rows(intYear).Item("SkillsTraining")
                ExcelApp.ActiveSheet.Cells(intRowConsumersServed, 10) = m_dsCILRDataSet.Tables("IndividualServices").Rows(intYear).Item("IandR")
                ExcelApp.ActiveSheet.Cells(intRowConsumersServed, 11) = m_dsCILRDataSet.Tables("IndividualServices").Rows(intYear).Item("MentalRestoration")
                ExcelApp.ActiveSheet.Cells(intRowConsumersServed, 12) = m_dsCILRDataSet.Tables("IndividualServices").Rows(intYear).Item("MobilityTraining")
                ExcelApp.ActiveSheet.Cells(intRowConsumersServed, 13) = m_dsCILRDataSet.Tables("IndividualServices").Rows(intYear).Item("PeerCounseling")
                ExcelApp.ActiveSheet.Cells(intRowConsumersServed, 14) = m_dsCILRDataSet.Tables("IndividualServices").Rows(intYear).Item("PersonalAssistance")
                ExcelApp.ActiveSheet.Cells(intRowConsumersServed, 15) = m_dsCILRDataSet.Tables("IndividualServices").Rows(intYear).Item("PhysicalRehabilitation")
                ExcelApp.ActiveSheet.Cells(intRowConsumersServed, 16) = m_dsCILRDataSet.Tables("IndividualServices").Rows(intYear).Item("Preventative")
                ExcelApp.ActiveSheet.Cells(intRowConsumersServed, 17) = m_dsCILRDataSet.Tables("IndividualServices").Rows(intYear).Item("Prostheses")
                ExcelApp.ActiveSheet.Cells(intRowConsumersServed, 18) = m_dsCILRDataSet.Tables("IndividualServices").Rows(intYear).Item("Recreational")
                ExcelApp.ActiveSheet.Cells(intRowConsumersServed, 19) = m_dsCILRDataSet.Tables("IndividualServices").Rows(intYear).Item("RehabilitationTechnology")
                ExcelApp.ActiveSheet.Cells(intRowConsumersServed, 20) = m_dsCILRDataSet.Tables("IndividualServices").Rows(intYear).Item("TherapeuticTreatment")
                ExcelApp.ActiveSheet.Cells(intRowConsumersServed, 21) = m_dsCILRDataSet.Tables("IndividualServices").Rows(intYear).Item("Transportation")
                ExcelApp.ActiveSheet.Cells(intRowConsumersServed, 22) = m_dsCILRDataSet.Tables("IndividualServices").Rows(intYear).Item("Youth")
                ExcelApp.ActiveSheet.Cells(intRowConsumersServed, 23) = m_dsCILRDataSet.Tables("IndividualServices").Rows(intYear).Item("Vocational")
                ExcelApp.ActiveSheet.Cells(intRowConsumersServed, 24) = m_dsCILRDataSet.Tables("IndividualServices").Rows(intYear).Item("Other")

                ' Life areas go in Set/Met pairs across columns 2 to 29, following the template's
                ' order rather than the achievement IDs.
                .Sheets("Significant Life Area").Select()
                ExcelApp.ActiveSheet.Cells(intRowConsumersServed, 2) = m_dsCILRDataSet.Tables("ConsumerAchievements").Rows(intYear).Item("SelfAdvocacySet")
                ExcelApp.ActiveSheet.Cells(intRowConsumersServed, 3) = m_dsCILRDataSet.Tables("ConsumerAchievements").Rows(intYear).Item("SelfAdvocacyMet")
                ExcelApp.ActiveSheet.Cells(intRowConsumersServed, 4) = m_dsCILRDataSet.Tables("ConsumerAchievements").Rows(intYear).Item("CommunicationSet")
                ExcelApp.ActiveSheet.Cells(intRowConsumersServed, 5) = m_dsCILRDataSet.Tables("ConsumerAchievements").Rows(intYear).Item("CommunicationMet")
                ExcelApp.ActiveSheet.Cells(intRowConsumersServed, 6) = m_dsCILRDataSet.Tables("ConsumerAchievements").Rows(intYear).Item("MobilitySet")
                ExcelApp.ActiveSheet.Cells(intRowConsumersServed, 7) = m_dsCILRDataSet.Tables("ConsumerAchievements").Rows(intYear).Item("MobilityMet")
                ExcelApp.ActiveSheet.Cells(intRowConsumersServed, 8) = m_dsCILRDataSet.Tables("ConsumerAchievements").Rows(intYear).Item("CommunityServicesSet")
                ExcelApp.ActiveSheet.Cells(intRowConsumersServed, 9) = m_dsCILRDataSet.Tables("ConsumerAchievements").Rows(intYear).Item("CommunityServicesMet")
                ExcelApp.ActiveSheet.Cells(intRowConsumersServed, 10) = m_dsCILRDataSet.Tables("ConsumerAchievements").Rows(intYear).Item("EducationalSet")
                ExcelApp.ActiveSheet.Cells(intRowConsumersServed, 11) = m_dsCILRDataSet.Tables("ConsumerAchievements").Rows(intYear).Item("EducationalMet")
                ExcelApp.ActiveSheet.Cells(intRowConsumersServed, 12) = m_dsCILRDataSet.Tables("ConsumerAchievements").Rows(intYear).Item("VocationalSet")
                ExcelApp.ActiveSheet.Cells(intRowConsumersServed, 13) = m_dsCILRDataSet.Tables("ConsumerAchievements").Rows(intYear).Item("VocationalMet")
                ExcelApp.ActiveSheet.Cells(intRowConsumersServed, 14) = m_dsCILRDataSet.Tables("ConsumerAchievements").Rows(intYear).Item("SelfCareSet")
                ExcelApp.ActiveSheet.Cells(intRowConsumersServed, 15) = m_dsCILRDataSet.Tables("ConsumerAchievements").Rows(intYear).Item("SelfCareMet")
                ExcelApp.ActiveSheet.Cells(intRowConsumersServed, 16) = m_dsCILRDataSet.Tables("ConsumerAchievements").Rows(intYear).Item("InformationAccessSet")
                ExcelApp.ActiveSheet.Cells(intRowConsumersServed, 17) = m_dsCILRDataSet.Tables("ConsumerAchievements").Rows(intYear).Item("InformationAccessMet")
                ExcelApp.ActiveSheet.Cells(intRowConsumersServed, 18) = m_dsCILRDataSet.Tables("ConsumerAchievements").Rows(intYear).Item("PersonalResourceManagementSet")
                ExcelApp.ActiveSheet.Cells(intRowConsumersServed, 19) = m_dsCILRDataSet.Tables("ConsumerAchievements").Rows(intYear).Item("PersonalResourceManagementMet")
                ExcelApp.ActiveSheet.Cells(intRowConsumersServed, 20) = m_dsCILRDataSet.Tables("ConsumerAchievements").Rows(intYear).Item("RelocationtoCommunityLivingSet")
                ExcelApp.ActiveSheet.Cells(intRowConsumersServed, 21) = m_dsCILRDataSet.Tables("ConsumerAchievements").Rows(intYear).Item("RelocationtoCommunityLivingMet")
                ExcelApp.ActiveSheet.Cells(intRowConsumersServed, 22) = m_dsCILRDataSet.Tables("ConsumerAchievements").Rows(intYear).Item("CommunityParticipationSet")
                ExcelApp.ActiveSheet.Cells(intRowConsumersServed, 23) = m_dsCILRDataSet.Tables("ConsumerAchievements").Rows(intYear).Item("CommunityParticipationMet")
                ExcelApp.ActiveSheet.Cells(intRowConsumersServed, 24) = m_dsCILRDataSet.Tables("ConsumerAchievements").Rows(intYear).Item("OtherSet")
                ExcelApp.ActiveSheet.Cells(intRowConsumersServed, 25) = m_dsCILRDataSet.Tables("ConsumerAchievements").Rows(intYear).Item("OtherMet")
                ExcelApp.ActiveSheet.Cells(intRowConsumersServed, 26) = m_dsCILRDataSet.Tables("ConsumerAchievements").Rows(intYear).Item("DiversionSet")
                ExcelApp.ActiveSheet.Cells(intRowConsumersServed, 27) = m_dsCILRDataSet.Tables("ConsumerAchievements").Rows(intYear).Item("DiversionMet")
                ExcelApp.ActiveSheet.Cells(intRowConsumersServed, 28) = m_dsCILRDataSet.Tables("ConsumerAchievements").Rows(intYear).Item("YouthSet")
                ExcelApp.ActiveSheet.Cells(intRowConsumersServed, 29) = m_dsCILRDataSet.Tables("ConsumerAchievements").Rows(intYear).Item("YouthMet")

                ' Hours are written as Decimal values, so fractional hours reach the sheet
                ' unrounded.
                .Sheets("Community Services").Select()

                ExcelApp.ActiveSheet.Cells(intRowConsumersServed, 2) = m_dsCILRDataSet.Tables("CommunityServices").Rows(intYear).Item("Advocacy")
                ExcelApp.ActiveSheet.Cells(intRowConsumersServed, 3) = m_dsCILRDataSet.Tables("CommunityServices").Rows(intYear).Item("Technical")
                ExcelApp.ActiveSheet.Cells(intRowConsumersServed, 4) = m_dsCILRDataSet.Tables("CommunityServices").Rows(intYear).Item("Education")
                ExcelApp.ActiveSheet.Cells(intRowConsumersServed, 5) = m_dsCILRDataSet.Tables("CommunityServices").Rows(intYear).Item("Outreach")
                ExcelApp.ActiveSheet.Cells(intRowConsumersServed, 6) = m_dsCILRDataSet.Tables("CommunityServices").Rows(intYear).Item("Collaboration")
                ExcelApp.ActiveSheet.Cells(intRowConsumersServed, 7) = m_dsCILRDataSet.Tables("CommunityServices").Rows(intYear).Item("Other")

                ' Three outreach totals spread across three AT sheets: public education, general
                ' outreach and targeted outreach.
                .Sheets("AT Public Ed.").Select()
                ExcelApp.ActiveSheet.Cells(intRowConsumersServed, 2) = m_dsCILRDataSet.Tables("ATOutReach").Rows(intYear).Item("NetworkingHours")
                ExcelApp.ActiveSheet.Cells(intRowConsumersServed, 3) = m_dsCILRDataSet.Tables("ATOutReach").Rows(intYear).Item("WorkshopHours")
                ExcelApp.ActiveSheet.Cells(intRowConsumersServed, 4) = m_dsCILRDataSet.Tables("ATOutReach").Rows(intYear).Item("PublicationsNumberOfContacts")


                .Sheets("AT Outreach General").Select()
                ExcelApp.ActiveSheet.Cells(intRowConsumersServed, 2) = m_dsCILRDataSet.Tables("ATOutReach").Rows(intYear).Item("GeneralHours")

                .Sheets("AT Targeted Outreach").Select()
                ExcelApp.ActiveSheet.Cells(intRowConsumersServed, 2) = m_dsCILRDataSet.Tables("ATOutReach").Rows(intYear).Item("TargetedMentalHealth")
                ExcelApp.ActiveSheet.Cells(intRowConsumersServed, 3) = m_dsCILRDataSet.Tables("ATOutReach").Rows(intYear).Item("TargetedTBI")
                ExcelApp.ActiveSheet.Cells(intRowConsumersServed, 4) = m_dsCILRDataSet.Tables("ATOutReach").Rows(intYear).Item("TargetedMultiCultural")
                ExcelApp.ActiveSheet.Cells(intRowConsumersServed, 5) = m_dsCILRDataSet.Tables("ATOutReach").Rows(intYear).Item("TargetedSeniors")
                ExcelApp.ActiveSheet.Cells(intRowConsumersServed, 6) = m_dsCILRDataSet.Tables("ATOutReach").Rows(intYear).Item("TargetedYouth")
                ExcelApp.ActiveSheet.Cells(intRowConsumersServed, 7) = m_dsCILRDataSet.Tables("ATOutReach").Rows(intYear).Item("TargetedRural")
                ExcelApp.ActiveSheet.Cells(intRowConsumersServed, 8) = m_dsCILRDataSet.Tables("ATOutReach").Rows(intYear).Item("TargetedVendors")
                ExcelApp.ActiveSheet.Cells(intRowConsumersServed, 9) = m_dsCILRDataSet.Tables("ATOutReach").Rows(intYear).Item("TargetedOther")

                ' Total AT consumers excludes I&R-only people, while goals are counted per goal
                ' rather than per person.
                .Sheets("AT Service Coordination").Select()
                ExcelApp.ActiveSheet.Cells(intRowConsumersServed, 2) = m_dsCILRDataSet.Tables("ATOtherStats").Rows(intYear).Item("TotalATConsumers")
                ExcelApp.ActiveSheet.Cells(intRowConsumersServed, 3) = m_dsCILRDataSet.Tables("ATOtherStats").Rows(intYear).Item("ATGoalsSet")
                ExcelApp.ActiveSheet.Cells(intRowConsumersServed, 4) = m_dsCILRDataSet.Tables("ATOtherStats").Rows(intYear).Item("ATGoalsMet")

                .Sheets("AT I&R").Select()
                ExcelApp.ActiveSheet.Cells(intRowConsumersServed, 2) = m_dsCILRDataSet.Tables("ATOtherStats").Rows(intYear).Item("ATIR_Consumers")
                ExcelApp.ActiveSheet.Cells(intRowConsumersServed, 3) = m_dsCILRDataSet.Tables("ATOtherStats").Rows(intYear).Item("ATIR_Family")
                ExcelApp.ActiveSheet.Cells(intRowConsumersServed, 4) = m_dsCILRDataSet.Tables("ATOtherStats").Rows(intYear).Item("ATIR_Providers")
                ExcelApp.ActiveSheet.Cells(intRowConsumersServed, 5) = m_dsCILRDataSet.Tables("ATOtherStats").Rows(intYear).Item("ATIR_Educators")
                ExcelApp.ActiveSheet.Cells(intRowConsumersServed, 6) = m_dsCILRDataSet.Tables("ATOtherStats").Rows(intYear).Item("ATIR_Employers")
                ExcelApp.ActiveSheet.Cells(intRowConsumersServed, 7) = m_dsCILRDataSet.Tables("ATOtherStats").Rows(intYear).Item("ATIR_Vendors")
                ExcelApp.ActiveSheet.Cells(intRowConsumersServed, 8) = m_dsCILRDataSet.Tables("ATOtherStats").Rows(intYear).Item("ATIR_Other")

                ' Columns 5, 9, 13 and 17 are left untouched between the five grant triples.
                .Sheets("AT Optional Services").Select()
                ExcelApp.ActiveSheet.Cells(intRowConsumersServed, 2) = m_dsCILRDataSet.Tables("ATOptionalServices").Rows(intYear).Item("TrainingHours")
                ExcelApp.ActiveSheet.Cells(intRowConsumersServed, 3) = m_dsCILRDataSet.Tables("ATOptionalServices").Rows(intYear).Item("TrainingConsumersServed")
                ExcelApp.ActiveSheet.Cells(intRowConsumersServed, 4) = m_dsCILRDataSet.Tables("ATOptionalServices").Rows(intYear).Item("TrainingServiceCount")
                ExcelApp.ActiveSheet.Cells(intRowConsumersServed, 6) = m_dsCILRDataSet.Tables("ATOptionalServices").Rows(intYear).Item("FundingHours")
                ExcelApp.ActiveSheet.Cells(intRowConsumersServed, 7) = m_dsCILRDataSet.Tables("ATOptionalServices").Rows(intYear).Item("FundingConsumersServed")
                ExcelApp.ActiveSheet.Cells(intRowConsumersServed, 8) = m_dsCILRDataSet.Tables("ATOptionalServices").Rows(intYear).Item("FundingServiceCount")
                ExcelApp.ActiveSheet.Cells(intRowConsumersServed, 10) = m_dsCILRDataSet.Tables("ATOptionalServices").Rows(intYear).Item("RecyclingHours")
                ExcelApp.ActiveSheet.Cells(intRowConsumersServed, 11) = m_dsCILRDataSet.Tables("ATOptionalServices").Rows(intYear).Item("RecyclingConsumersServed")
                ExcelApp.ActiveSheet.Cells(intRowConsumersServed, 12) = m_dsCILRDataSet.Tables("ATOptionalServices").Rows(intYear).Item("RecyclingServiceCount")
                ExcelApp.ActiveSheet.Cells(intRowConsumersServed, 14) = m_dsCILRDataSet.Tables("ATOptionalServices").Rows(intYear).Item("RepairHours")
                ExcelApp.ActiveSheet.Cells(intRowConsumersServed, 15) = m_dsCILRDataSet.Tables("ATOptionalServices").Rows(intYear).Item("RepairConsumersServed")
                ExcelApp.ActiveSheet.Cells(intRowConsumersServed, 16) = m_dsCILRDataSet.Tables("ATOptionalServices").Rows(intYear).Item("RepairServiceCount")
                ExcelApp.ActiveSheet.Cells(intRowConsumersServed, 18) = m_dsCILRDataSet.Tables("ATOptionalServices").Rows(intYear).Item("OtherHours")
                ExcelApp.ActiveSheet.Cells(intRowConsumersServed, 19) = m_dsCILRDataSet.Tables("ATOptionalServices").Rows(intYear).Item("OtherConsumersServed")
                ExcelApp.ActiveSheet.Cells(intRowConsumersServed, 20) = m_dsCILRDataSet.Tables("ATOptionalServices").Rows(intYear).Item("OtherServiceCount")


                ' The Verify Data sheet receives diagnostic counts and labels in fixed cells at
                ' rows 24 to 31, not the row-9 layout.
                .Sheets("Verify Data").Select()

                ExcelApp.ActiveSheet.Cells(24, 2) = "Consumers with Ethnicity:Other and not flagged as Hispanic"
                ExcelApp.ActiveSheet.Cells(24, 3) = m_dsCILRDataSet.Tables("Demographics").Rows(intYear).Item("Race_Other&NotHispanic")
                ExcelApp.ActiveSheet.Cells(25, 2) = "Consumers with Ethnicity:Hispanic and not flagged as Hispanic"
                ExcelApp.ActiveSheet.Cells(25, 3) = m_dsCILRDataSet.Tables("Demographics").Rows(intYear).Item("Race_Latino&NotHispanic")
                ExcelApp.ActiveSheet.Cells(26, 2) = "Consumers with a valid Ethnicity and flagged as Hispanic"
                ExcelApp.ActiveSheet.Cells(26, 3) = m_dsCILRDataSet.Tables("Demographics").Rows(intYear).Item("Race_Valid&Hispanic")
                ' The adjusted total is served minus (Ethnicity_Hispanic plus five races) plus
                ' Valid&Hispanic minus the two NotHispanic counts. For example, 50 - (0 + 40) + 3
                ' - 1 - 2 = 10.
                ExcelApp.ActiveSheet.Cells(27, 2) = "Adjusted Race Total"
                'below is adjusted race total
                ExcelApp.ActiveSheet.Cells(27, 3) = (m_dsCILRDataSet.Tables("ConsumersServed").Rows(intYear).Item("CarriedOverServed") + m_dsCILRDataSet.Tables("ConsumersServed").Rows(intYear).Item("NewThisPeriod")) - (m_dsCILRDataSet.Tables("Demographics").Rows(intYear).Item("Ethnicity_Hispanic") + m_dsCILRDataSet.Tables("Demographics").Rows(intYear).Item("Race_Indian") + m_dsCILRDataSet.Tables("Demographics").Rows(intYear).Item("Race_Asian") + m_dsCILRDataSet.Tables("Demographics").Rows(intYear).Item("Race_Black") + m_dsCILRDataSet.Tables("Demographics").Rows(intYear).Item("Race_Pacific") + m_dsCILRDataSet.Tables("Demographics").Rows(intYear).Item("Race_White")) + m_dsCILRDataSet.Tables("Demographics").Rows(intYear).Item("Race_Valid&Hispanic") - m_dsCILRDataSet.Tables("Demographics").Rows(intYear).Item("Race_Latino&NotHispanic") - m_dsCILRDataSet.Tables("Demographics").Rows(intYear).Item("Race_Other&NotHispanic")


                ExcelApp.ActiveSheet.Cells(30, 2) = "This report generated by ZenviNix Manager (www.reportingsoftware.example)"
                ' The date range is shown with the inclusive last day, stop minus one.
                ExcelApp.ActiveSheet.Cells(31, 2) = "For dates: " & Me.m_dThisStartDate & "-" & Me.m_dThisStopDate.AddDays(-1)

                ' Re-selects the Consumers Served sheet so the workbook opens there.
                .Sheets("Consumers Served").Select()

                If decExcelVersion >= 14 Then
                    ExcelApp.Screenupdating = True
                End If
                ' Makes Excel visible and hands the workbook to the user. It is not saved or
                ' closed here.
                ExcelApp.Visible = True


            End With

        Catch ex As Exception
            ' Re-throws to DoReport's caller, so the final status message is not raised when the
            ' dump fails.
            Throw (ex)
        End Try

    End Sub
#End Region
End Class
