''' <summary>
''' Groups the program's fixed code lists as nested enumerations, so callers can use named members
''' instead of bare numbers. The class holds no state and no methods, and each enum stands alone. A
''' member without an explicit value takes the previous member's value plus one. A first member
''' without one takes zero. So an implicitly numbered code's number depends on its position and on
''' any explicit value before it.
''' </summary>
Public Class Constants

    ''' <summary>
    ''' No member is 0, so an unassigned AccessCodes variable holds 0, which matches none of the
    ''' three names.
    ''' </summary>
    Public Enum AccessCodes
        AssistiveTechnology = 1
        HealthCareServices = 2
        Transportation = 3
    End Enum

    ''' <summary>
    ''' No member has an initializer, so numbering starts at zero: Other is 0, SelfAdvocacy is 1,
    ''' and so on to Youth at 17. Other is also the value of an unassigned variable.
    ''' </summary>
    Public Enum AchievementCodes
        Other
        SelfAdvocacy
        Communication
        Mobility
        CommunityServices
        Educational
        Vocational
        SelfCare
        InformationAccess
        PersonalResourceManagement
        RelocationtoCommunityLiving
        Transportation
        HealthCare
        AssistiveTechnology
        CommunityBasedLiving
        CommunityParticipation
        CommunityBLDiversion
        Youth
    End Enum

    Public Enum ATTargetedOutreach
        ''' <summary>
        ''' Every member has an explicit value, so reordering these lines leaves each code's number
        ''' unchanged.
        ''' </summary>
        Psychiatric = 1
        TBI = 2
        Multicultural = 3
        Seniors = 4
        Youth = 5
        Rural = 6
        Vendors = 7
        Other = 8
    End Enum

    Public Enum BFSCauses
        MacularDegeneration = 1
        DiabeticRetinopathy = 2
        Glaucoma = 3
        Cataracts = 4
        Other = 5
    End Enum

    Public Enum BFSImpairments
        Hearing = 1
        Diabetes = 2
        Cardiovascular = 3
        Cancer = 4
        Bone = 5
        Alzheimers = 6
        Depression = 7
        Other = 8
    End Enum

    Public Enum MICommunityActivities
        SystemsAdvocacy = 1
        TechAssistance = 2
        CommunityEducation = 3
        OutreachEfforts = 4
        Collaboration = 5
        Other = 6
    End Enum

    ''' <summary>
    ''' Declared As Long, so its members are 64-bit values, while the other enums here use the
    ''' default Integer type.
    ''' </summary>
    Public Enum GARVADORFormIDs As Long
        CommunityActivities = 1
        Events = 2
        Inventory = 3
        Organizations = 4
        People = 5
        Projects = 6
        WorkLog = 7
    End Enum

    Public Enum CommunityActivityCodes
        Advocacy = 1
        ''' <summary>
        ''' Takes 2 from Advocacy = 1, and the chain runs on to JobAnalysis at 10.
        ''' </summary>
        Technical
        Education
        Outreach
        Collaboration
        Training
        AssessmentVisits
        Employer
        Placements
        JobAnalysis
    End Enum

    Public Enum CommunityGoalCodes
        Collaboration = 1
        CommunityIntegration
        Educational
        HousingOpportunities
        InformationAccess
        MobilityTransportation
        ''' <summary>
        ''' Other sits mid-list at 7, so the three members after it are 8 to 10.
        ''' </summary>
        Other
        PersonalAssistantServices
        PhysicalBarrierRemoval
        Vocational
    End Enum

    Public Enum CommunityIssueCodes
        Transportation = 1
        HealthCare
        AssistiveTechnology
        AffordableHousing
    End Enum

    Public Enum CommunityServices
        Technical = 1
        Advocacy
        Outreach
        Publications
        Education
        Registries
        Other
        ''' <summary>
        ''' Collaboration follows Other, at 7, which gives it 8.
        ''' </summary>
        Collaboration
    End Enum

    Public Enum ContactTypes
        ''' <summary>
        ''' The brackets only escape the identifier, so the name is still ATConsumer. As value 0 it
        ''' is also what an unassigned ContactTypes variable holds.
        ''' </summary>
        [ATConsumer] = 0
        Consumer = 1
        FamilyFriend = 2
        ProfessionalRep = 3
        AgencyOrgContact = 4
        Leaver = 5
        Referral = 6
        Inactive = 7
        StaffMember = 8
        ''' <summary>
        ''' The numbering skips 9 and then 12 to 15, so those values name no member.
        ''' </summary>
        IandR = 10
        OtherStaff = 11
        ServiceProvider = 16
        Educator = 17
        Employer = 18
        Vendor = 19
    End Enum

    Public Enum DomesticStatusID
        SinglePerson = 1
        MarriedPartner = 2
        Separated = 3
        Divorced = 4
        Widowed = 5
    End Enum

    Public Enum DOLDisabilityCodes
        ''' <summary>
        ''' Other = 0 makes it the value of an unassigned DOLDisabilityCodes variable.
        ''' </summary>
        Other = 0
        Cognitive = 1
        Mental = 2
        Physical = 3
        Hearing = 4
        Vision = 5
        Multiple = 6
    End Enum

    ''' <summary>
    ''' The state disability codes ([State Disability Codes]) that the CILR report counts apart.
    ''' </summary>
    Public Enum StateDisabilityCodes
        TBI = 1
        LD = 2
        DD = 3
    End Enum

    Public Enum EducationLevels
        BelowEighthGrade = 1
        NinthtoEleventhGrade
        HighSchoolDiplomaGed
        TradeVocationalSchool
        SpecialEd
        SomeCollege
        BachelorsDegree
        SomeGraduate
        MastersDegree
        Doctorate
        LicenseOrCert
        OutsideUS
        ''' <summary>
        ''' Takes 13 from its position after OutsideUS at 12.
        ''' </summary>
        PreKindergarten
    End Enum

    Public Enum EmploymentCodes
        Unemployed = 1
        Sheltered
        Supported
        Transitional
        InternshipUnpaid
        InternshipPaid
        PartTime
        FullTime
        Retired
        ''' <summary>
        ''' NotUpdated is 10, and the two NotEmployed codes after it are 11 and 12.
        ''' </summary>
        NotUpdated
        NotEmployedSeeking
        NotEmployedNotSeeking
    End Enum

    Public Enum EthnicCodes
        Other = 0
        Asian = 1
        Black = 2
        White = 3
        Hispanic = 4
        IndianOrAlaskan = 5
        HawaiiOrPacific = 6
        TwoOrMore = 7
    End Enum

    Public Enum Gender
        Female = 1
        Male = 2
        Other = 3
        TransMTF = 4
        TransFTM = 5
    End Enum

    Public Enum Grants
        ''' <summary>
        ''' This is the only member, and 101 is set explicitly rather than counted.
        ''' </summary>
        Employment = 101
    End Enum

    Public Enum HistoryCodes
        InitialEntry = 1
        InformationRequest
        ConsumerProfileChange
        CorrespondenceSent
        GeneralCaseNote
        ConsumerBecomesInactive
        ConsumerReactivates
        RelocationToCommunityBasedLiving
        PreventedRelocationToInstitution
        ILPDeveloped
        ILPDeclined
        JobDevelopment
        ''' <summary>
        ''' Implicit numbering from InitialEntry = 1 gives EligibilityEstablished 13. The explicit
        ''' values after it leave 14 to 20, 22 to 99 and 101 to 399 unnamed.
        ''' </summary>
        EligibilityEstablished
        ConsumerFileUpdated = 21
        VoterRegistration = 100
        PersonBecomesConsumer = 400
    End Enum

    Public Enum HousingCodes
        ''' <summary>
        ''' Other is 6 here, between IndependentOwn at 5 and RentSubsidized at 7.
        ''' </summary>
        Homeless = 1
        Institution
        DependentFamilyFriends
        AssistedLiving
        IndependentOwn
        Other
        RentSubsidized
        RentUnsubsidized
        Transitional
    End Enum

    Public Enum InactiveCodes
        Moved = 1
        Withdrew
        Died
        GoalsMet
        Other
    End Enum

    Public Enum ISServiceCodes
        Advocacy = 1
        AssistiveDevices
        Children
        Communication
        Counseling
        Family
        Housing
        IandR
        SkillsTraining
        MentalRestoration
        MobilityTraining
        PeerCounseling
        PersonalAssistance
        PhysicalRehabilitation
        Preventative
        Prostheses
        Recreational
        RehabilitationTechnology
        TherapeuticTreatment
        Transportation
        Youth
        Vocational
        Other
        ComprehensiveAssessment
        UniqueVocationalAssessment
        IndependentLivingAssessment
        Case_Management_Services
        BusinessServices
        ADconstructionOrRehabilitation
        ADjobDevelopment
        ADsupportedEmployment
        ADplacement
        ADreinstatement
        HRtraining
        HRgenericTraining
        HRjobReadiness
        HRrehabilitationTechnology
        HRhealthCounsellingAndGuidance
        HRadjustmentToDisabilityAndWorkhab
        HRoccupationalOrVocamentalTraining
        HRhomeModifications
        HRinitialProsthetics
        Ombudsman_Services
        Goodwill_Entrepreneururship
        AttendantCare
        ''' <summary>
        ''' Counting from Advocacy = 1 puts Other at 23 and this last member at 46. Adding a member
        ''' anywhere but the end renumbers every member after it.
        ''' </summary>
        OVRTuitionAndFees
    End Enum

    Public Enum MIConsumerServiceCodes
        Advocacy = 1
        AT
        Childrens
        Communication
        Counseling
        Employment
        Family
        Healthcare
        Housing
        ILSkills
        IandR
        JobDevelopment
        JobPlacement
        Mobility
        Other
        PAS
        Peer
        PersonalAssistance
        Preventative
        ProfessionalCounseling
        Prostheses
        Recreational
        Rehabilitation
        Therapeutic
        Transportation
        ''' <summary>
        ''' Youth ends the list at 26, with Other at 15 mid-list.
        ''' </summary>
        Youth
    End Enum

    Public Enum MIPriorityServiceAreas
        Accessibility = 1
        AT
        Education
        Employment
        HealthCare
        Housing
        OngoingCommunitySupports
        Recreation
        Relocation
        Transportation
        Other
    End Enum

    Public Enum NYServiceCodes
        AdvocacyLegal = 1
        Architectural
        AssistiveDevices
        Children
        Communication
        Counseling
        Family
        Housing
        IandR
        ILSkills
        Mobility
        PeerCounseling
        PersonalAssistance
        Recreational
        Transportation
        Youth
        Vocational
        PlanforSelfSupport
        Business
        BenefitsAdvisement
        VoterReg
        ''' <summary>
        ''' Other closes the list at 22.
        ''' </summary>
        Other
    End Enum

    Public Enum OutcomeScores
        ''' <summary>
        ''' Dropped is -1 and the scores count up from Unsatisfactory at 1 to Excellent at 4. So 0
        ''' names no member, yet it is what an unassigned variable holds.
        ''' </summary>
        Dropped = -1
        Unsatisfactory = 1
        Fair
        Good
        Excellent
    End Enum

    Public Enum P2PServices
        ParentMatching = 1
        ''' <summary>
        ''' Each unassigned member follows the one before it: IandR is 2, TrainingLayAdvocacy is 14
        ''' and FollowUpParentMatch is 19.
        ''' </summary>
        IandR
        EducationalAdvocacy = 6
        TrainingHomeMedCare = 13
        TrainingLayAdvocacy
        TrainingSupportParent = 18
        FollowUpParentMatch
    End Enum

    Public Enum Race
        Other = 0
        Asian = 1
        AficanAmerican = 2
        ''' <summary>
        ''' Counts on from AficanAmerican = 2, so Caucasian is 3 and PacificIslander is 6.
        ''' </summary>
        Caucasian
        Hispanic
        AmericanIndian
        PacificIslander
    End Enum

    Public Enum States
        ''' <summary>
        ''' Values run by position from 1 to Wyoming at 50. Moving or inserting a name changes the
        ''' number of every state after it.
        ''' </summary>
        Alaska = 1
        Alabama
        Arkansas
        Arizona
        California
        Colorado
        Conneticutt
        Delaware
        Florida
        Georgia
        Hawaii
        Iowa
        Illinois
        Indiana
        Idaho
        Kansas
        Kentucky
        Louisiana
        Massachusetts
        Maryland
        Maine
        Michigan
        Montana
        Missouri
        Mississippi
        Minnesota
        Nebraska
        NorthCarolina
        NorthDakota
        Nevada
        NewHampshire
        NewJersey
        NewMexico
        NewYork
        Ohio
        Oklahoma
        Oregon
        Pennsylvania
        RhodeIsland
        SouthCarolina
        SouthDakota
        Tennessee
        Texas
        Utah
        Virginia
        Vermont
        Washington
        Wisconsin
        WestVirginia
        Wyoming
    End Enum

    Public Enum Titles
        Dr = 1
        Hon
        Mr
        Mrs
        Ms
        Sir
        Madame
    End Enum

    Public Enum TransportationCodes
        ''' <summary>
        ''' None is 1 rather than 0, so an unassigned variable holds a value that has no name.
        ''' </summary>
        None = 1
        FamilyFriends
        Taxi
        PublicParatransit
        PublicFixedRoute
        DrivesOwnVehicle
    End Enum

End Class
