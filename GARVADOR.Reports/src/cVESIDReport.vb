' Prepares a statistics report that counts people, disabilities and services over a chosen date
' range and over the year before it, holding the results in an in-memory DataSet. The constructor
' reads the start and stop dates, the current user, the anonymous person ID and the county list.
' It then derives the prior-year window from the start date, creates the DataSet, and calls
' BuildDataSet before caching the two grant lists. BuildDataSet defines five empty tables whose
' integer columns all default to zero, so new rows start with zero counts rather than nulls. The
' dsVesid property hands that same DataSet to callers.
Imports GARVADOR.Core
Imports System.Collections.Specialized
Imports GARVADOR.Core.cUtil
Imports GARVADOR.Core.CFALDBConnection
Imports fenvibex.DataTools

<CLSCompliant(False)>
Partial Public Class cVESIDReport
    Inherits cReportBase

#Region " Member Variables "

    ''' <summary>
    ''' Start of the reporting window, taken unchanged from the StartDate argument. It is also the
    ''' end of the prior-year window, so the two windows meet at this instant with no gap between
    ''' them.
    ''' </summary>
    Protected m_dThisStartDate As Date
    ''' <summary>
    ''' Holds one day past the StopDate argument. A stop date of day N with no time part is stored
    ''' as midnight at the start of day N+1, so a less-than comparison against it covers the whole
    ''' chosen stop day.
    ''' </summary>
    Protected m_dThisStopDate As Date
    ''' <summary>
    ''' Start of the prior-year window, set in the constructor to exactly one calendar year before
    ''' m_dLastStopDate.
    ''' </summary>
    Protected m_dLastStartDate As Date
    ''' <summary>
    ''' End of the prior-year window, set in the constructor equal to m_dThisStartDate.
    ''' </summary>
    Protected m_dLastStopDate As Date
    ''' <summary>
    ''' Holds the five count tables that BuildDataSet creates. The constructor creates it empty, and
    ''' it must exist before BuildDataSet runs because every table is added to it.
    ''' </summary>
    Protected m_dsVESIDDataSet As DataSet
    ''' <summary>
    ''' ID of the current user, read once at construction. It is an Integer copy, so later changes
    ''' to the application's user do not reach this report.
    ''' </summary>
    Protected m_iUserID As Integer
    ''' <summary>
    ''' Anonymous person ID supplied by the application, captured once at construction.
    ''' </summary>
    Protected m_iAnonymousID As Integer
    ''' <summary>
    ''' County ID list exactly as passed in the CountyIDs argument, not parsed here.
    ''' NameValueCollection.Get returns Nothing for an absent key, so this field can be Nothing.
    ''' </summary>
    Protected m_sCountyIDs As String

    ''' <summary>
    ''' Grant lists returned by VRGrants and OtherGrants, called once at the end of the constructor.
    ''' They keep those values for the life of the report object.
    ''' </summary>
    Private m_sVRGrants As String
    Private m_sOtherGrants As String

    Protected m_AllPeople As cColPerson

#End Region

#Region " Properties "

    ''' <summary>
    ''' Declares mailing-list support to the base report by always returning True.
    ''' </summary>
    Public Overrides ReadOnly Property MailingListSupported() As Boolean
        Get
            Return True
        End Get

    End Property

    ''' <summary>
    ''' Returns the reference stored in m_dsVESIDDataSet, so callers reading or filling its tables
    ''' work on the same instance the report holds.
    ''' </summary>
    Public ReadOnly Property dsVesid() As DataSet
        Get
            Return m_dsVESIDDataSet
        End Get
    End Property

#End Region

#Region " Constructor/Initializer/Destructor "

    ''' <summary>
    ''' The form the Manager calls with the path chosen for the document. The report leaves
    ''' the filled document open in Word for the user to save, so the path is not used.
    ''' </summary>
    Public Sub New(ByVal _oApp As IApplication, ByVal _sDocPath As String, ByVal _oReportArgs As NameValueCollection)
        ' Delegates to the two-argument constructor, so both entry points share one set-up
        ' sequence.
        Me.New(_oApp, _oReportArgs)
    End Sub

    ''' <summary>
    ''' Order matters here: the dates and IDs are read first, then the prior-year window is derived
    ''' from the parsed start date, then the DataSet is built, and only then are the grant lists
    ''' fetched.
    ''' </summary>
    Public Sub New(ByVal _oApp As IApplication, ByRef _oReportArgs As NameValueCollection)
        ' The lines below read m_oApp and m_oReportArgs rather than the parameters, so they depend
        ' on this base call having already run.
        MyBase.New(_oApp, _oReportArgs)

        ' CDate raises InvalidCastException when the StartDate text cannot be read as a date. In
        ' that case construction stops before any table is built.
        m_dThisStartDate = CDate(m_oReportArgs.Get("StartDate"))
        ' Adding one day moves the inclusive stop date to the midnight that follows it. For
        ' example, a stop date of day N is stored as day N+1 at 00:00.
        m_dThisStopDate = CDate(m_oReportArgs.Get("StopDate")).AddDays(1)

        m_iUserID = _oApp.User.UserID()
        ' Read through m_oApp, not through the _oApp parameter used on the previous statement.
        m_iAnonymousID = m_oApp.AnonPersonID
        m_sCountyIDs = m_oReportArgs.Get("CountyIDs")

        ' The prior-year window ends where this window starts. For example, a start on day D of
        ' year Y gives a prior window running from day D of year Y-1 up to day D of year Y.
        m_dLastStopDate = m_dThisStartDate
        ' AddYears(-1) keeps the month and day. A start on 29 February becomes 28 February of the
        ' year before.
        m_dLastStartDate = m_dLastStopDate.AddYears(-1)

        ' A fresh DataSet is created for each report instance. Adding the same table name twice to
        ' one DataSet raises DuplicateNameException, so BuildDataSet runs only once, here.
        m_dsVESIDDataSet = New DataSet
        BuildDataSet()

        ' Runs after the DataSet exists. The results are cached in private fields and are not
        ' fetched again.
        m_sVRGrants = VRGrants()
        m_sOtherGrants = OtherGrants()

    End Sub


#End Region

#Region " Supporting Methods "

    ''' <summary>
    ''' Lays out the report's tables DemographicData, DisabilityData, PeopleServed,
    ''' IndividualServices and CountiesServed, and adds them to m_dsVESIDDataSet in that order, at
    ''' indexes 0 through 4. It creates columns and defaults only, not rows.
    ''' </summary>
    Private Sub BuildDataSet()

        ' Demographic counters, grouped by name prefix: Age, Gender, Race, Employment and
        ' Education, followed by separate Veterans and NonVeterans counts.
        Dim dtbldemographicsdata As New DataTable
        dtbldemographicsdata.TableName = "DemographicData"

        ' These locals exist only to set DefaultValue after each Add. Nothing in this method keeps
        ' them once it returns.
        Dim colAge_Under6 As DataColumn
        Dim colAge_6to17 As DataColumn
        Dim colAge_18to22 As DataColumn
        Dim colAge_23to54 As DataColumn
        Dim colAge_55andUp As DataColumn
        Dim colAge_Unknown As DataColumn
        Dim colGender_Female As DataColumn
        Dim colGender_Male As DataColumn
        Dim colGender_Unknown As DataColumn
        Dim colRace_White As DataColumn
        Dim colRace_Black As DataColumn
        Dim colRace_AmerIndian As DataColumn
        Dim colRace_Asian As DataColumn
        Dim colRace_Hispanic As DataColumn
        Dim colRace_Other As DataColumn
        Dim colRace_Pacific As DataColumn
        Dim colRace_TwoOrMore As DataColumn
        Dim colEmployment_FullTime As DataColumn
        Dim colEmployment_PartTime As DataColumn
        Dim colEmployment_LookingForJob As DataColumn
        Dim colEmployment_UnemployedNotLooking As DataColumn
        Dim colEmployment_Student As DataColumn
        Dim colEmployment_Retired As DataColumn
        Dim colEmployment_SegregatedProgram As DataColumn
        Dim colEmployment_Other As DataColumn
        Dim colEmployment_Unknown As DataColumn
        Dim colEducation_NotEnrolled As DataColumn
        Dim colEducation_PreK As DataColumn
        Dim colEducation_K8 As DataColumn
        Dim colEducation_SomeHighSchool As DataColumn
        Dim colEducation_CompletedHighSchool As DataColumn
        Dim colEducation_SomeCollege As DataColumn
        Dim colEducation_BusinessTrade As DataColumn
        Dim colEducation_AssocDegree As DataColumn
        Dim colEducation_BachDegree As DataColumn
        Dim colEducation_MastersDegree As DataColumn
        Dim colEducation_Unknown As DataColumn
        Dim colVeterans As DataColumn
        Dim colNonVeterans As DataColumn

        ' With targets the Columns collection, so each .Add creates a column on this table and
        ' returns it for the default to be set.
        With dtbldemographicsdata.Columns

            ' Type.GetType("System.Int32") resolves to Integer, so every counter column in this
            ' table is a 32-bit integer.
            colAge_Under6 = .Add("Age_Under6", Type.GetType("System.Int32"))
            ' With a DefaultValue of 0, a row made by NewRow starts this counter at zero instead
            ' of DBNull, so the count can be added to directly.
            colAge_Under6.DefaultValue = 0
            colAge_6to17 = .Add("Age_6to17", Type.GetType("System.Int32"))
            colAge_6to17.DefaultValue = 0
            colAge_18to22 = .Add("Age_18to22", Type.GetType("System.Int32"))
            colAge_18to22.DefaultValue = 0
            colAge_23to54 = .Add("Age_23to54", Type.GetType("System.Int32"))
            colAge_23to54.DefaultValue = 0
            colAge_55andUp = .Add("Age_55andUp", Type.GetType("System.Int32"))
            colAge_55andUp.DefaultValue = 0
            colAge_Unknown = .Add("Age_Unknown", Type.GetType("System.Int32"))
            colAge_Unknown.DefaultValue = 0

            colGender_Female = .Add("Gender_Female", Type.GetType("System.Int32"))
            colGender_Female.DefaultValue = 0
            colGender_Male = .Add("Gender_Male", Type.GetType("System.Int32"))
            colGender_Male.DefaultValue = 0
            colGender_Unknown = .Add("Gender_Unknown", Type.GetType("System.Int32"))
            colGender_Unknown.DefaultValue = 0

            colRace_White = .Add("Race_White", Type.GetType("System.Int32"))
            colRace_White.DefaultValue = 0
            colRace_Black = .Add("Race_Black", Type.GetType("System.Int32"))
            colRace_Black.DefaultValue = 0
            colRace_AmerIndian = .Add("Race_AmerIndian", Type.GetType("System.Int32"))
            colRace_AmerIndian.DefaultValue = 0
            colRace_Asian = .Add("Race_Asian", Type.GetType("System.Int32"))
            colRace_Asian.DefaultValue = 0
            colRace_Hispanic = .Add("Race_Hispanic", Type.GetType("System.Int32"))
            colRace_Hispanic.DefaultValue = 0
            colRace_Other = .Add("Race_Other", Type.GetType("System.Int32"))
            colRace_Other.DefaultValue = 0
            colRace_Pacific = .Add("Race_Pacific", Type.GetType("System.Int32"))
            colRace_Pacific.DefaultValue = 0
            colRace_TwoOrMore = .Add("Race_TwoOrMore", Type.GetType("System.Int32"))
            colRace_TwoOrMore.DefaultValue = 0

            colEmployment_FullTime = .Add("Employment_FullTime", Type.GetType("System.Int32"))
            colEmployment_FullTime.DefaultValue = 0
            colEmployment_PartTime = .Add("Employment_PartTime", Type.GetType("System.Int32"))
            colEmployment_PartTime.DefaultValue = 0
            colEmployment_LookingForJob = .Add("Employment_LookingForJob", Type.GetType("System.Int32"))
            colEmployment_LookingForJob.DefaultValue = 0
            colEmployment_UnemployedNotLooking = .Add("Employment_UnemployedNotLooking", Type.GetType("System.Int32"))
            colEmployment_UnemployedNotLooking.DefaultValue = 0
            colEmployment_Student = .Add("Employment_Student", Type.GetType("System.Int32"))
            colEmployment_Student.DefaultValue = 0
            colEmployment_Retired = .Add("Employment_Retired", Type.GetType("System.Int32"))
            colEmployment_Retired.DefaultValue = 0
            colEmployment_SegregatedProgram = .Add("Employment_SegregatedProgram", Type.GetType("System.Int32"))
            colEmployment_SegregatedProgram.DefaultValue = 0
            colEmployment_Other = .Add("Employment_Other", Type.GetType("System.Int32"))
            colEmployment_Other.DefaultValue = 0
            colEmployment_Unknown = .Add("Employment_Unknown", Type.GetType("System.Int32"))
            colEmployment_Unknown.DefaultValue = 0

            colEducation_NotEnrolled = .Add("Education_NotEnrolled", Type.GetType("System.Int32"))
            colEducation_NotEnrolled.DefaultValue = 0
            colEducation_PreK = .Add("Education_PreK", Type.GetType("System.Int32"))
            colEducation_PreK.DefaultValue = 0
            colEducation_K8 = .Add("Education_K8", Type.GetType("System.Int32"))
            colEducation_K8.DefaultValue = 0
            colEducation_SomeHighSchool = .Add("Education_SomeHighSchool", Type.GetType("System.Int32"))
            colEducation_SomeHighSchool.DefaultValue = 0
            colEducation_CompletedHighSchool = .Add("Education_CompletedHighSchool", Type.GetType("System.Int32"))
            colEducation_CompletedHighSchool.DefaultValue = 0
            colEducation_SomeCollege = .Add("Education_SomeCollege", Type.GetType("System.Int32"))
            colEducation_SomeCollege.DefaultValue = 0
            colEducation_BusinessTrade = .Add("Education_BusinessTrade", Type.GetType("System.Int32"))
            colEducation_BusinessTrade.DefaultValue = 0
            colEducation_AssocDegree = .Add("Education_AssocDegree", Type.GetType("System.Int32"))
            colEducation_AssocDegree.DefaultValue = 0
            colEducation_BachDegree = .Add("Education_BachDegree", Type.GetType("System.Int32"))
            colEducation_BachDegree.DefaultValue = 0
            colEducation_MastersDegree = .Add("Education_MastersDegree", Type.GetType("System.Int32"))
            colEducation_MastersDegree.DefaultValue = 0
            colEducation_Unknown = .Add("Education_Unknown", Type.GetType("System.Int32"))
            colEducation_Unknown.DefaultValue = 0

            ' Veterans and NonVeterans are independent columns; no expression ties them to each
            ' other or to a total.
            colVeterans = .Add("Veterans", Type.GetType("System.Int32"))
            colVeterans.DefaultValue = 0
            colNonVeterans = .Add("NonVeterans", Type.GetType("System.Int32"))
            colNonVeterans.DefaultValue = 0

            ' Runs after the last column is added, so the table is complete when it joins the
            ' DataSet at index 0.
            m_dsVESIDDataSet.Tables.Add(dtbldemographicsdata)
        End With

        ' Disability counters grouped under the Cognitive, Physical, Mental and Sensory prefixes,
        ' each group ending in its own Other column. A single Multiple_Disabilities column comes
        ' last.
        Dim dtblDisabilityData As New DataTable
        dtblDisabilityData.TableName = "DisabilityData"

        Dim colCognitive_MentalRetardation As DataColumn
        Dim colCognitive_TBI As DataColumn
        Dim colCognitive_LearningDisability As DataColumn
        Dim colCognitive_Autism As DataColumn
        Dim colCognitive_Other As DataColumn
        Dim colPhysical_SpinalCordInjury As DataColumn
        Dim colPhysical_Neuromuscular As DataColumn
        Dim colPhysical_Orthopedic As DataColumn
        Dim colPhysical_CerebralPalsy As DataColumn
        Dim colPhysical_SpinaBifida As DataColumn
        Dim colPhysical_OtherBirthAnom As DataColumn
        Dim colPhysical_Epilepsy As DataColumn
        Dim colPhysical_MuscularDystrophy As DataColumn
        Dim colPhysical_Amputation As DataColumn
        Dim colPhysical_BackInjury As DataColumn
        Dim colPhysical_HIVAIDS As DataColumn
        Dim colPhysical_Environmental As DataColumn
        Dim colPhysical_Other As DataColumn
        Dim colMental_MentalIllness As DataColumn
        Dim colMental_EmotionalBehavioral As DataColumn
        Dim colMental_SubstanceAbuse As DataColumn
        Dim colMental_Other As DataColumn
        Dim colSensory_Blindness As DataColumn
        Dim colSensory_LowVision As DataColumn
        Dim colSensory_Deafness As DataColumn
        Dim colSensory_HardofHearing As DataColumn
        Dim colSensory_DeafBlind As DataColumn
        Dim colSensory_Other As DataColumn
        Dim colMultiple_Disabilities As DataColumn

        With dtblDisabilityData.Columns

            ' Follows the same pattern as the demographic table: each column is an Int32 with a
            ' default of 0.
            colCognitive_MentalRetardation = .Add("Cognitive_MentalRetardation", Type.GetType("System.Int32"))
            colCognitive_MentalRetardation.DefaultValue = 0
            colCognitive_TBI = .Add("Cognitive_TBI", Type.GetType("System.Int32"))
            colCognitive_TBI.DefaultValue = 0
            colCognitive_LearningDisability = .Add("Cognitive_LearningDisability", Type.GetType("System.Int32"))
            colCognitive_LearningDisability.DefaultValue = 0
            colCognitive_Autism = .Add("Cognitive_Autism", Type.GetType("System.Int32"))
            colCognitive_Autism.DefaultValue = 0
            colCognitive_Other = .Add("Cognitive_Other", Type.GetType("System.Int32"))
            colCognitive_Other.DefaultValue = 0

            colPhysical_SpinalCordInjury = .Add("Physical_SpinalCordInjury", Type.GetType("System.Int32"))
            colPhysical_SpinalCordInjury.DefaultValue = 0
            colPhysical_Neuromuscular = .Add("Physical_Neuromuscular", Type.GetType("System.Int32"))
            colPhysical_Neuromuscular.DefaultValue = 0
            colPhysical_Orthopedic = .Add("Physical_Orthopedic", Type.GetType("System.Int32"))
            colPhysical_Orthopedic.DefaultValue = 0
            colPhysical_CerebralPalsy = .Add("Physical_CerebralPalsy", Type.GetType("System.Int32"))
            colPhysical_CerebralPalsy.DefaultValue = 0
            colPhysical_SpinaBifida = .Add("Physical_SpinaBifida", Type.GetType("System.Int32"))
            colPhysical_SpinaBifida.DefaultValue = 0
            colPhysical_OtherBirthAnom = .Add("Physical_OtherBirthAnom", Type.GetType("System.Int32"))
            colPhysical_OtherBirthAnom.DefaultValue = 0
            colPhysical_Epilepsy = .Add("Physical_Epilepsy", Type.GetType("System.Int32"))
            colPhysical_Epilepsy.DefaultValue = 0
            colPhysical_MuscularDystrophy = .Add("Physical_MuscularDystrophy", Type.GetType("System.Int32"))
            colPhysical_MuscularDystrophy.DefaultValue = 0
            colPhysical_Amputation = .Add("Physical_Amputation", Type.GetType("System.Int32"))
            colPhysical_Amputation.DefaultValue = 0
            colPhysical_BackInjury = .Add("Physical_BackInjury", Type.GetType("System.Int32"))
            colPhysical_BackInjury.DefaultValue = 0
            colPhysical_HIVAIDS = .Add("Physical_HIVAIDS", Type.GetType("System.Int32"))
            colPhysical_HIVAIDS.DefaultValue = 0
            colPhysical_Environmental = .Add("Physical_Environmental", Type.GetType("System.Int32"))
            colPhysical_Environmental.DefaultValue = 0
            colPhysical_Other = .Add("Physical_Other", Type.GetType("System.Int32"))
            colPhysical_Other.DefaultValue = 0

            colMental_MentalIllness = .Add("Mental_MentalIllness", Type.GetType("System.Int32"))
            colMental_MentalIllness.DefaultValue = 0
            colMental_EmotionalBehavioral = .Add("Mental_EmotionalBehavioral", Type.GetType("System.Int32"))
            colMental_EmotionalBehavioral.DefaultValue = 0
            colMental_SubstanceAbuse = .Add("Mental_SubstanceAbuse", Type.GetType("System.Int32"))
            colMental_SubstanceAbuse.DefaultValue = 0
            colMental_Other = .Add("Mental_Other", Type.GetType("System.Int32"))
            colMental_Other.DefaultValue = 0

            colSensory_Blindness = .Add("Sensory_Blindness", Type.GetType("System.Int32"))
            colSensory_Blindness.DefaultValue = 0
            colSensory_LowVision = .Add("Sensory_LowVision", Type.GetType("System.Int32"))
            colSensory_LowVision.DefaultValue = 0
            colSensory_Deafness = .Add("Sensory_Deafness", Type.GetType("System.Int32"))
            colSensory_Deafness.DefaultValue = 0
            colSensory_HardofHearing = .Add("Sensory_HardofHearing", Type.GetType("System.Int32"))
            colSensory_HardofHearing.DefaultValue = 0
            colSensory_DeafBlind = .Add("Sensory_DeafBlind", Type.GetType("System.Int32"))
            colSensory_DeafBlind.DefaultValue = 0
            colSensory_Other = .Add("Sensory_Other", Type.GetType("System.Int32"))
            colSensory_Other.DefaultValue = 0

            colMultiple_Disabilities = .Add("Multiple_Disabilities", Type.GetType("System.Int32"))
            colMultiple_Disabilities.DefaultValue = 0

            ' Second table in the DataSet, at index 1.
            m_dsVESIDDataSet.Tables.Add(dtblDisabilityData)
        End With

        ' Most groups here come in VR, Other and Mult variants, alongside a Tot or unsuffixed
        ' column. The table does not compute any total from its parts.
        Dim dtblpeopleservedData As New DataTable
        dtblpeopleservedData.TableName = "PeopleServed"

        Dim colPeopleServed_WDisabilitiesCSRVR As DataColumn
        Dim colPeopleServed_WDisabilitiesCSROther As DataColumn
        Dim colPeopleServed_WDisabilitiesCSRMult As DataColumn
        Dim colPeopleServed_WDisabilitiesCSRTot As DataColumn
        Dim colPeopleServed_WDisabilitiesIRVR As DataColumn
        Dim colPeopleServed_WDisabilitiesIROther As DataColumn
        Dim colPeopleServed_WDisabilitiesIRMult As DataColumn
        Dim colPeopleServed_WDisabilitiesIRTot As DataColumn
        Dim colPeopleServed_WDisabilitiesTotVR As DataColumn
        Dim colPeopleServed_WDisabilitiesTotOther As DataColumn
        Dim colPeopleServed_WDisabilitiesTotMult As DataColumn
        Dim colPeopleServed_WDisabilities As DataColumn
        Dim colPeopleServed_FamilyMembers As DataColumn
        Dim colPeopleServed_FamilyMembersVR As DataColumn
        Dim colPeopleServed_FamilyMembersOther As DataColumn
        Dim colPeopleServed_FamilyMembersMult As DataColumn
        Dim colPeopleServed_NonDisBusiness As DataColumn
        Dim colPeopleServed_NonDisBusinessVR As DataColumn
        Dim colPeopleServed_NonDisBusinessOther As DataColumn
        Dim colPeopleServed_NonDisBusinessMult As DataColumn
        Dim colPeopleServed_TotalProjected As DataColumn
        Dim colPeopleServed_TotalReceiving As DataColumn
        Dim colPeopleServed_TotalReceivingVR As DataColumn
        Dim colPeopleServed_TotalReceivingOther As DataColumn
        Dim colPeopleServed_TotalReceivingMult As DataColumn
        Dim colPeopleServed_ComEdRecip As DataColumn
        Dim colPeopleServed_CSRsStartedSince As DataColumn
        Dim colPeopleServed_BusinessesAgencies As DataColumn
        Dim colPeopleServed_CSRReturningPriorYear As DataColumn

        With dtblpeopleservedData.Columns

            colPeopleServed_WDisabilitiesCSRVR = .Add("PeopleServed_WDisabilitiesCSRVR", Type.GetType("System.Int32"))
            colPeopleServed_WDisabilitiesCSRVR.DefaultValue = 0
            colPeopleServed_WDisabilitiesCSROther = .Add("PeopleServed_WDisabilitiesCSROther", Type.GetType("System.Int32"))
            colPeopleServed_WDisabilitiesCSROther.DefaultValue = 0
            colPeopleServed_WDisabilitiesCSRMult = .Add("PeopleServed_WDisabilitiesCSRMult", Type.GetType("System.Int32"))
            colPeopleServed_WDisabilitiesCSRMult.DefaultValue = 0
            ' The CSR, IR and Tot groups of with-disability counts each carry VR, Other and Mult
            ' columns. CSRTot and IRTot are plain columns with no Expression set.
            colPeopleServed_WDisabilitiesCSRTot = .Add("PeopleServed_WDisabilitiesCSRTot", Type.GetType("System.Int32"))
            colPeopleServed_WDisabilitiesCSRTot.DefaultValue = 0

            colPeopleServed_WDisabilitiesIRVR = .Add("PeopleServed_WDisabilitiesIRVR", Type.GetType("System.Int32"))
            colPeopleServed_WDisabilitiesIRVR.DefaultValue = 0
            colPeopleServed_WDisabilitiesIROther = .Add("PeopleServed_WDisabilitiesIROther", Type.GetType("System.Int32"))
            colPeopleServed_WDisabilitiesIROther.DefaultValue = 0
            colPeopleServed_WDisabilitiesIRMult = .Add("PeopleServed_WDisabilitiesIRMult", Type.GetType("System.Int32"))
            colPeopleServed_WDisabilitiesIRMult.DefaultValue = 0
            colPeopleServed_WDisabilitiesIRTot = .Add("PeopleServed_WDisabilitiesIRTot", Type.GetType("System.Int32"))
            colPeopleServed_WDisabilitiesIRTot.DefaultValue = 0

            colPeopleServed_WDisabilitiesTotVR = .Add("PeopleServed_WDisabilitiesTotVR", Type.GetType("System.Int32"))
            colPeopleServed_WDisabilitiesTotVR.DefaultValue = 0
            colPeopleServed_WDisabilitiesTotOther = .Add("PeopleServed_WDisabilitiesTotOther", Type.GetType("System.Int32"))
            colPeopleServed_WDisabilitiesTotOther.DefaultValue = 0
            colPeopleServed_WDisabilitiesTotMult = .Add("PeopleServed_WDisabilitiesTotMult", Type.GetType("System.Int32"))
            colPeopleServed_WDisabilitiesTotMult.DefaultValue = 0
            colPeopleServed_WDisabilities = .Add("PeopleServed_WDisabilities", Type.GetType("System.Int32"))
            colPeopleServed_WDisabilities.DefaultValue = 0

            colPeopleServed_FamilyMembers = .Add("PeopleServed_FamilyMembers", Type.GetType("System.Int32"))
            colPeopleServed_FamilyMembers.DefaultValue = 0
            colPeopleServed_FamilyMembersVR = .Add("PeopleServed_FamilyMembersVR", Type.GetType("System.Int32"))
            colPeopleServed_FamilyMembersVR.DefaultValue = 0
            colPeopleServed_FamilyMembersOther = .Add("PeopleServed_FamilyMembersOther", Type.GetType("System.Int32"))
            colPeopleServed_FamilyMembersOther.DefaultValue = 0
            colPeopleServed_FamilyMembersMult = .Add("PeopleServed_FamilyMembersMult", Type.GetType("System.Int32"))
            colPeopleServed_FamilyMembersMult.DefaultValue = 0

            colPeopleServed_NonDisBusiness = .Add("PeopleServed_NonDisBusiness", Type.GetType("System.Int32"))
            colPeopleServed_NonDisBusiness.DefaultValue = 0
            colPeopleServed_NonDisBusinessVR = .Add("PeopleServed_NonDisBusinessVR", Type.GetType("System.Int32"))
            colPeopleServed_NonDisBusinessVR.DefaultValue = 0
            colPeopleServed_NonDisBusinessOther = .Add("PeopleServed_NonDisBusinessOther", Type.GetType("System.Int32"))
            colPeopleServed_NonDisBusinessOther.DefaultValue = 0
            colPeopleServed_NonDisBusinessMult = .Add("PeopleServed_NonDisBusinessMult", Type.GetType("System.Int32"))
            colPeopleServed_NonDisBusinessMult.DefaultValue = 0

            ' TotalProjected has no VR, Other or Mult split, unlike the TotalReceiving group that
            ' follows.
            colPeopleServed_TotalProjected = .Add("PeopleServed_TotalProjected", Type.GetType("System.Int32"))
            colPeopleServed_TotalProjected.DefaultValue = 0

            colPeopleServed_TotalReceiving = .Add("PeopleServed_TotalReceiving", Type.GetType("System.Int32"))
            colPeopleServed_TotalReceiving.DefaultValue = 0
            colPeopleServed_TotalReceivingVR = .Add("PeopleServed_TotalReceivingVR", Type.GetType("System.Int32"))
            colPeopleServed_TotalReceivingVR.DefaultValue = 0
            colPeopleServed_TotalReceivingOther = .Add("PeopleServed_TotalReceivingOther", Type.GetType("System.Int32"))
            colPeopleServed_TotalReceivingOther.DefaultValue = 0
            colPeopleServed_TotalReceivingMult = .Add("PeopleServed_TotalReceivingMult", Type.GetType("System.Int32"))
            colPeopleServed_TotalReceivingMult.DefaultValue = 0
            colPeopleServed_ComEdRecip = .Add("PeopleServed_ComEdRecip", Type.GetType("System.Int32"))
            colPeopleServed_ComEdRecip.DefaultValue = 0
            colPeopleServed_CSRsStartedSince = .Add("PeopleServed_CSRsStartedSince", Type.GetType("System.Int32"))
            colPeopleServed_CSRsStartedSince.DefaultValue = 0
            colPeopleServed_BusinessesAgencies = .Add("PeopleServed_BusinessesAgencies", Type.GetType("System.Int32"))
            colPeopleServed_BusinessesAgencies.DefaultValue = 0
            ' The column is named PeopleServed_CSRReturningServerPriorYear, not the variable's
            ' name. Any code reading or writing it by name must use this string exactly.
            colPeopleServed_CSRReturningPriorYear = .Add("PeopleServed_CSRReturningServerPriorYear", Type.GetType("System.Int32"))
            colPeopleServed_CSRReturningPriorYear.DefaultValue = 0

            ' Third table in the DataSet, at index 2.
            m_dsVESIDDataSet.Tables.Add(dtblpeopleservedData)
        End With


        ' Holds one Int32 counter per service type, with no grant split and no totals column.
        ' Other is the last column.
        Dim dtblISData As New DataTable
        dtblISData.TableName = "IndividualServices"

        Dim colAdvocacyLegal As DataColumn
        Dim colArchitectural As DataColumn
        Dim colAssistiveDevices As DataColumn
        Dim colChildren As DataColumn
        Dim colCommunication As DataColumn
        Dim colCounseling As DataColumn
        Dim colFamily As DataColumn
        Dim colHousing As DataColumn
        Dim colIandR As DataColumn
        Dim colILSkills As DataColumn
        Dim colMobility As DataColumn
        Dim colPeerCounseling As DataColumn
        Dim colPersonalAssistance As DataColumn
        Dim colRecreational As DataColumn
        Dim colTransportation As DataColumn
        Dim colYouth As DataColumn
        Dim colVocational As DataColumn
        Dim colPlanforSelfSupport As DataColumn
        Dim colBusiness As DataColumn
        Dim colBenefitsAdvisement As DataColumn
        Dim colVoterReg As DataColumn
        Dim colOther As DataColumn

        With dtblISData.Columns
            colAdvocacyLegal = .Add("AdvocacyLegal", Type.GetType("System.Int32"))
            colAdvocacyLegal.DefaultValue = 0
            colArchitectural = .Add("Architectural", Type.GetType("System.Int32"))
            colArchitectural.DefaultValue = 0
            colAssistiveDevices = .Add("AssistiveDevices", Type.GetType("System.Int32"))
            colAssistiveDevices.DefaultValue = 0
            colChildren = .Add("Children", Type.GetType("System.Int32"))
            colChildren.DefaultValue = 0
            colCommunication = .Add("Communication", Type.GetType("System.Int32"))
            colCommunication.DefaultValue = 0
            colCounseling = .Add("Counseling", Type.GetType("System.Int32"))
            colCounseling.DefaultValue = 0
            colFamily = .Add("Family", Type.GetType("System.Int32"))
            colFamily.DefaultValue = 0
            colHousing = .Add("Housing", Type.GetType("System.Int32"))
            colHousing.DefaultValue = 0
            colIandR = .Add("IandR", Type.GetType("System.Int32"))
            colIandR.DefaultValue = 0
            colILSkills = .Add("ILSkills", Type.GetType("System.Int32"))
            colILSkills.DefaultValue = 0
            colMobility = .Add("Mobility", Type.GetType("System.Int32"))
            colMobility.DefaultValue = 0
            colPeerCounseling = .Add("PeerCounseling", Type.GetType("System.Int32"))
            colPeerCounseling.DefaultValue = 0
            colPersonalAssistance = .Add("PersonalAssistance", Type.GetType("System.Int32"))
            colPersonalAssistance.DefaultValue = 0
            colRecreational = .Add("Recreational", Type.GetType("System.Int32"))
            colRecreational.DefaultValue = 0
            colTransportation = .Add("Transportation", Type.GetType("System.Int32"))
            colTransportation.DefaultValue = 0
            colYouth = .Add("Youth", Type.GetType("System.Int32"))
            colYouth.DefaultValue = 0
            colVocational = .Add("Vocational", Type.GetType("System.Int32"))
            colVocational.DefaultValue = 0
            colPlanforSelfSupport = .Add("PlanforSelfSupport", Type.GetType("System.Int32"))
            colPlanforSelfSupport.DefaultValue = 0
            colBusiness = .Add("Business", Type.GetType("System.Int32"))
            colBusiness.DefaultValue = 0
            colBenefitsAdvisement = .Add("BenefitsAdvisement", Type.GetType("System.Int32"))
            colBenefitsAdvisement.DefaultValue = 0
            colVoterReg = .Add("VoterReg", Type.GetType("System.Int32"))
            colVoterReg.DefaultValue = 0
            colOther = .Add("Other", Type.GetType("System.Int32"))
            colOther.DefaultValue = 0

            ' Fourth table in the DataSet, at index 3.
            m_dsVESIDDataSet.Tables.Add(dtblISData)
        End With

        ' The only table with a text column. It pairs a county ID and name with CountyVR,
        ' CountyOther, CountyMult and NumServed counts.
        Dim dtblCountyData As New DataTable
        dtblCountyData.TableName = "CountiesServed"

        Dim colCountyID As DataColumn
        Dim colCounty As DataColumn
        Dim colCountyVR As DataColumn
        Dim colCountyOther As DataColumn
        Dim colCountyMult As DataColumn
        Dim colNumServed As DataColumn

        With dtblCountyData.Columns
            ' CountyID defaults to 0 like the counters, so a new row that is never given an ID
            ' holds 0 rather than DBNull.
            colCountyID = .Add("CountyID", Type.GetType("System.Int32"))
            colCountyID.DefaultValue = 0
            ' County is the one String column in the DataSet; its default keeps a new row's name
            ' from being DBNull.
            colCounty = .Add("County", Type.GetType("System.String"))
            colCounty.DefaultValue = ""
            colCountyVR = .Add("CountyVR", Type.GetType("System.Int32"))
            colCountyVR.DefaultValue = 0
            colCountyOther = .Add("CountyOther", Type.GetType("System.Int32"))
            colCountyOther.DefaultValue = 0
            colCountyMult = .Add("CountyMult", Type.GetType("System.Int32"))
            colCountyMult.DefaultValue = 0
            ' NumServed is an ordinary column; no expression links it to CountyVR, CountyOther or
            ' CountyMult.
            colNumServed = .Add("NumServed", Type.GetType("System.Int32"))
            colNumServed.DefaultValue = 0

            ' Last table added, at index 4. The method adds no rows, so every table is empty when
            ' the constructor goes on to fetch the grant lists.
            m_dsVESIDDataSet.Tables.Add(dtblCountyData)
        End With
        Return
    End Sub

#End Region

End Class
