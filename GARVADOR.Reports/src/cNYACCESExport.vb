' Builds the reporting context for an export: it reads a date window and a county filter from the
' report arguments and derives a prior-year window that ends where the current one starts. It then
' creates an in-memory DataSet of five tables: demographics, disabilities, people served,
' individual services and counties served. Every count column is an Int32 that defaults to zero.
' The constructor must run its steps in order: dates and IDs first, then the DataSet and
' BuildDataSet, then the two grant strings from VRGrants and OtherGrants. Tables get columns only
' and no rows, and the DataSet is exposed read-only through dsVesid.
Imports fenvibex.DataTools
Imports GARVADOR.Core
Imports System.Data.SqlClient
Imports System.Data.Common

<CLSCompliant(False)> _
Partial Public Class cNYACCESExport
    Inherits GARVADOR.Reports.cReportBase
    ''' <summary>
    ''' Inclusive start of the current window, taken directly from the StartDate argument.
    ''' </summary>
    Protected m_dThisStartDate As Date
    ''' <summary>
    ''' Exclusive end of the current window, set to StopDate plus one day, so the whole stop day
    ''' falls inside a "less than" comparison.
    ''' </summary>
    Protected m_dThisStopDate As Date
    ''' <summary>
    ''' The prior-year window is exactly one year long and ends at the current start, so the two
    ''' windows never overlap.
    ''' </summary>
    Protected m_dLastStartDate As Date
    Protected m_dLastStopDate As Date
    ''' <summary>
    ''' Created in the constructor before BuildDataSet runs, because BuildDataSet adds its tables to
    ''' this instance.
    ''' </summary>
    Protected m_dsVESIDDataSet As DataSet
    Protected m_iUserID As Integer
    Protected m_iAnonymousID As Integer
    ''' <summary>
    ''' Raw CountyIDs argument string. NameValueCollection.Get returns Nothing when the key is
    ''' absent, so this field can be Nothing.
    ''' </summary>
    Protected m_sCountyIDs As String
    ''' <summary>
    ''' Filled only after BuildDataSet has run, from VRGrants and OtherGrants.
    ''' </summary>
    Private m_sVRGrants As String
    Private m_sOtherGrants As String
    'These are used to track the current group report information
    Protected m_AllPeople As GARVADOR.Core.cColPerson
    ''' <summary>
    ''' Unconditionally reports that this export supports mailing lists.
    ''' </summary>
    Public Overrides ReadOnly Property MailingListSupported() As Boolean
        Get
            Return True
        End Get
    End Property
    Private m_dtExportTable As DataTable
    ''' <summary>
    ''' Returns the same DataSet instance the class fills, so changes a caller makes to its tables
    ''' or rows are seen by this object too.
    ''' </summary>
    Public ReadOnly Property dsVesid() As DataSet
        Get
            Return m_dsVESIDDataSet
        End Get
    End Property

    ''' <summary>
    ''' The base constructor runs first, and only afterwards are the arguments read through
    ''' m_oReportArgs. A StartDate or StopDate that cannot be converted to Date makes CType throw
    ''' InvalidCastException, so construction fails.
    ''' </summary>
    Public Sub New(ByVal _oApp As GARVADOR.Core.IApplication, ByRef _oReportArgs As System.Collections.Specialized.NameValueCollection)
        MyBase.New(_oApp, _oReportArgs)
        '* Convert daily dates to spans
        m_dThisStartDate = CType(m_oReportArgs.Get("StartDate"), Date)
        ' Example: StopDate 3/31 becomes 4/1 00:00. Times on 3/31 still fall before the exclusive
        ' stop.
        m_dThisStopDate = CType(m_oReportArgs.Get("StopDate"), Date).AddDays(1)
        ' The user ID is read from the _oApp parameter, while the anonymous-person ID just below
        ' is read through the m_oApp field.
        m_iUserID = _oApp.User.UserID
        m_iAnonymousID = m_oApp.AnonPersonID
        m_sCountyIDs = m_oReportArgs.Get("CountyIDs")

        ''Compute last year start/stop
        m_dLastStopDate = m_dThisStartDate
        ' Example: a current start of 7/1 gives a prior window from the previous 7/1 up to, but
        ' not including, this 7/1.
        m_dLastStartDate = m_dLastStopDate.AddYears(-1)

        '* Now go on and rock and roll: create the dataset, populate it, create
        '* report tables out of the datasets.  That last step may have to be done
        '* by the derived class, though
        m_dsVESIDDataSet = New DataSet
        ' The DataSet must already exist here, otherwise the Tables.Add calls inside BuildDataSet
        ' would fail on Nothing.
        BuildDataSet()

        ' Runs after the dates, the county IDs and the DataSet are all set, so VRGrants and
        ' OtherGrants see a fully initialised object.
        m_sVRGrants = VRGrants()
        m_sOtherGrants = OtherGrants()

    End Sub
    ''' <summary>
    ''' Adds five named tables to m_dsVESIDDataSet and defines only their schemas. A second call on
    ''' the same DataSet would throw DuplicateNameException, because table names must be unique
    ''' within a DataSet.
    ''' </summary>
    Private Sub BuildDataSet()
        Dim dt As DataTable

        '*Building tbl: DemographicData
        dt = New DataTable
        ' Each table is added under a fixed name, so any lookup by name must use exactly these
        ' strings.
        dt.TableName = "DemographicData"
        With dt.Columns
            ' DefaultValue only takes effect when a row is created with NewRow. Then every counter
            ' starts at 0 instead of DBNull, and adding to a counter works without a null check.
            .Add("Age_Under6", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("Age_6to17", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("Age_18to22", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("Age_23to54", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("Age_55andUp", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("Age_Unknown", Type.GetType("System.Int32")).DefaultValue = 0

            ' Gender has three buckets, with Unknown as the catch-all.
            .Add("Gender_Female", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("Gender_Male", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("Gender_Unknown", Type.GetType("System.Int32")).DefaultValue = 0

            ' Race has eight mutually named buckets, including TwoOrMore. Nothing in the schema
            ' stops one person from being counted in more than one bucket.
            .Add("Race_White", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("Race_Black", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("Race_AmerIndian", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("Race_Asian", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("Race_Hispanic", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("Race_Other", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("Race_Pacific", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("Race_TwoOrMore", Type.GetType("System.Int32")).DefaultValue = 0

            ' Employment buckets end with Other and Unknown. Filling code needs a rule for which
            ' bucket a person with no status lands in.
            .Add("Employment_FullTime", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("Employment_PartTime", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("Employment_LookingForJob", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("Employment_UnemployedNotLooking", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("Employment_Student", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("Employment_Retired", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("Employment_SegregatedProgram", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("Employment_Other", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("Employment_Unknown", Type.GetType("System.Int32")).DefaultValue = 0

            ' Education runs from NotEnrolled through MastersDegree, plus Unknown.
            .Add("Education_NotEnrolled", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("Education_PreK", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("Education_K8", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("Education_SomeHighSchool", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("Education_CompletedHighSchool", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("Education_SomeCollege", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("Education_BusinessTrade", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("Education_AssocDegree", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("Education_BachDegree", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("Education_MastersDegree", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("Education_Unknown", Type.GetType("System.Int32")).DefaultValue = 0

            ' A two-way split with no Unknown column, unlike the other demographic groups.
            .Add("Veterans", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("NonVeterans", Type.GetType("System.Int32")).DefaultValue = 0

        End With
        m_dsVESIDDataSet.Tables.Add(dt)

        '*Building tbl: DisabilityData
        dt = New DataTable
        ' Disability counters are grouped by prefix: Cognitive, Physical, Mental, Sensory, plus a
        ' single Multiple column.
        dt.TableName = "DisabilityData"
        With dt.Columns
            .Add("Cognitive_MentalRetardation", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("Cognitive_TBI", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("Cognitive_LearningDisability", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("Cognitive_Autism", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("Cognitive_Other", Type.GetType("System.Int32")).DefaultValue = 0

            .Add("Physical_SpinalCordInjury", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("Physical_Neuromuscular", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("Physical_Orthopedic", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("Physical_CerebralPalsy", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("Physical_SpinaBifida", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("Physical_OtherBirthAnom", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("Physical_Epilepsy", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("Physical_MuscularDystrophy", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("Physical_Amputation", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("Physical_BackInjury", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("Physical_HIVAIDS", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("Physical_Environmental", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("Physical_Other", Type.GetType("System.Int32")).DefaultValue = 0

            .Add("Mental_MentalIllness", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("Mental_EmotionalBehavioral", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("Mental_SubstanceAbuse", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("Mental_Other", Type.GetType("System.Int32")).DefaultValue = 0

            .Add("Sensory_Blindness", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("Sensory_LowVision", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("Sensory_Deafness", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("Sensory_HardofHearing", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("Sensory_DeafBlind", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("Sensory_Other", Type.GetType("System.Int32")).DefaultValue = 0

            ' A lone column outside the prefix groups.
            .Add("Multiple_Disabilities", Type.GetType("System.Int32")).DefaultValue = 0
        End With
        m_dsVESIDDataSet.Tables.Add(dt)

        '*Building tbl: PeopleServed
        dt = New DataTable
        ' People-served counters are mostly laid out in blocks of VR, Other and Mult columns plus
        ' a total.
        dt.TableName = "PeopleServed"
        With dt.Columns
            ' The CSR and IR blocks each end in a Tot column, and the combined block ends in
            ' PeopleServed_WDisabilities rather than a Tot-suffixed name. The schema does not link
            ' totals to their parts, so the code that fills them must keep the sums consistent.
            .Add("PeopleServed_WDisabilitiesCSRVR", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("PeopleServed_WDisabilitiesCSROther", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("PeopleServed_WDisabilitiesCSRMult", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("PeopleServed_WDisabilitiesCSRTot", Type.GetType("System.Int32")).DefaultValue = 0

            .Add("PeopleServed_WDisabilitiesIRVR", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("PeopleServed_WDisabilitiesIROther", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("PeopleServed_WDisabilitiesIRMult", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("PeopleServed_WDisabilitiesIRTot", Type.GetType("System.Int32")).DefaultValue = 0

            .Add("PeopleServed_WDisabilitiesTotVR", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("PeopleServed_WDisabilitiesTotOther", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("PeopleServed_WDisabilitiesTotMult", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("PeopleServed_WDisabilities", Type.GetType("System.Int32")).DefaultValue = 0

            ' The FamilyMembers and NonDisBusiness blocks put the un-suffixed total first,
            ' followed by the VR, Other and Mult parts.
            .Add("PeopleServed_FamilyMembers", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("PeopleServed_FamilyMembersVR", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("PeopleServed_FamilyMembersOther", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("PeopleServed_FamilyMembersMult", Type.GetType("System.Int32")).DefaultValue = 0

            .Add("PeopleServed_NonDisBusiness", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("PeopleServed_NonDisBusinessVR", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("PeopleServed_NonDisBusinessOther", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("PeopleServed_NonDisBusinessMult", Type.GetType("System.Int32")).DefaultValue = 0

            ' Standalone counters such as TotalProjected, ComEdRecip and the others below have no
            ' VR, Other or Mult breakdown.
            .Add("PeopleServed_TotalProjected", Type.GetType("System.Int32")).DefaultValue = 0

            ' Same total-then-parts layout as the FamilyMembers block.
            .Add("PeopleServed_TotalReceiving", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("PeopleServed_TotalReceivingVR", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("PeopleServed_TotalReceivingOther", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("PeopleServed_TotalReceivingMult", Type.GetType("System.Int32")).DefaultValue = 0

            .Add("PeopleServed_ComEdRecip", Type.GetType("System.Int32")).DefaultValue = 0

            .Add("PeopleServed_CSRsStartedSince", Type.GetType("System.Int32")).DefaultValue = 0

            .Add("PeopleServed_BusinessesAgencies", Type.GetType("System.Int32")).DefaultValue = 0

            .Add("PeopleServed_CSRReturningServerPriorYear", Type.GetType("System.Int32")).DefaultValue = 0

        End With
        m_dsVESIDDataSet.Tables.Add(dt)

        '*Building tbl: IndividualServices
        dt = New DataTable
        ' One Int32 counter per service type, every one defaulting to 0.
        dt.TableName = "IndividualServices"
        With dt.Columns
            .Add("AdvocacyLegal", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("Architectural", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("AssistiveDevices", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("Children", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("Communication", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("Counseling", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("Family", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("Housing", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("IandR", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("ILSkills", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("Mobility", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("PeerCounseling", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("PersonalAssistance", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("Recreational", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("Transportation", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("Youth", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("Vocational", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("PlanforSelfSupport", Type.GetType("System.Int32")).DefaultValue = 0

            ' Further service counters, up to a catch-all Other.
            .Add("Business", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("BenefitsAdvisement", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("VoterReg", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("Other", Type.GetType("System.Int32")).DefaultValue = 0
        End With
        m_dsVESIDDataSet.Tables.Add(dt)

        '*Building tbl: CountiesServed
        dt = New DataTable
        ' This is the only table with an identifying key and a text column. County defaults to an
        ' empty string rather than 0, so a new row is valid before the name is set.
        dt.TableName = "CountiesServed"
        With dt.Columns
            .Add("CountyID", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("County", Type.GetType("System.String")).DefaultValue = ""
            ' The same VR, Other and Mult split as in PeopleServed, with NumServed as the
            ' county-level count.
            .Add("CountyVR", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("CountyOther", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("CountyMult", Type.GetType("System.Int32")).DefaultValue = 0
            .Add("NumServed", Type.GetType("System.Int32")).DefaultValue = 0
        End With
        ' After this call all five tables exist with their columns but hold no rows, so any code
        ' reading a row must add one first.
        m_dsVESIDDataSet.Tables.Add(dt)

    End Sub


End Class
