' Builds an in-memory DataSet of count tables for a consumer report and fills it from person
' records in two passes. The constructor reads the report arguments, creates the DataSet and calls
' BuildDataSet to define empty tables whose columns all default to zero. CollectActiveConsumers
' must run first: it picks the consumers active in the period, counts them as carried over or new
' in the single ConsumersServed row, and adds each counted person to People. CollectStatisticData
' then walks People to tally inactive reasons, ILP status, demographics and counties, and throws
' if the ConsumersServed row does not exist yet.
Imports GARVADOR.Core

<CLSCompliant(False)>
Partial Public Class c704Report
	Inherits cReportBase


#Region " Fields "
	Protected m_dThisStartDate As DateTime
	''' <summary>
	''' Holds the day after the chosen stop date, set in the constructor, so it works as an upper
	''' bound that still covers all of the last chosen day.
	''' </summary>
	Protected m_dThisStopDate As DateTime
	Protected m_dsReport As DataSet
	Protected m_iUserID As Integer
	Protected m_iAnonymousID As Integer
	Protected m_sCountyIDs As String
	Protected m_iGrantID As Integer
	Protected m_iLetterID As Integer
	''' <summary>
	''' Offers a mailing list for this report; CollectStatisticData clears IncludeInMailingList for
	''' consumers who moved or died.
	''' </summary>
	Public Overrides ReadOnly Property MailingListSupported As Boolean
		Get
			Return True
		End Get
	End Property
#End Region

#Region " Properties "

	''' <summary>
	''' Returns the DataSet created in the constructor, so callers read the tables built by
	''' BuildDataSet and filled by the Collect methods by table name.
	''' </summary>
	Public ReadOnly Property ReportDataSet() As DataSet
		Get
			Return m_dsReport
		End Get
	End Property

	''' <summary>
	''' Returns the stored stop bound, which is one day past the requested stop date. A stop day D
	''' gives midnight at the start of D+1, so events at any time on day D fall before it.
	''' </summary>
	Protected ReadOnly Property StopDate As DateTime
		Get
			Return m_dThisStopDate
		End Get
	End Property

	Protected ReadOnly Property StartDate As DateTime
		Get
			Return m_dThisStartDate
		End Get
	End Property

	''' <summary>
	''' The previous period ends exactly where the current one starts. Derived classes can override
	''' this to move the comparison window.
	''' </summary>
	Protected Overridable ReadOnly Property PreviousStopDate As DateTime
		Get
			Return m_dThisStartDate
		End Get
	End Property

	''' <summary>
	''' The previous period is the year before PreviousStopDate. For a start date X, it runs from X
	''' minus one year to X.
	''' </summary>
	Protected Overridable ReadOnly Property PreviousStartDate As DateTime
		Get
			Return PreviousStopDate.AddYears(-1)
		End Get
	End Property
#End Region

#Region " Constructors "
	''' <summary>
	''' The form the Manager calls with the path chosen for the document. The report leaves
	''' the filled document open in Word for the user to save, so the path is not used.
	''' </summary>
	Public Sub New(ByVal _oApp As IApplication, ByVal _sDocPath As String, ByVal _oReportArgs As Collections.Specialized.NameValueCollection)
		Me.New(_oApp, _oReportArgs)
	End Sub

	''' <summary>
	''' MyBase.New must run first because the argument reads below go through m_oReportArgs, not
	''' through the parameter.
	''' </summary>
	Public Sub New(ByVal _oApp As IApplication, ByRef _oReportArgs As Collections.Specialized.NameValueCollection)

		MyBase.New(_oApp, _oReportArgs)

		' Converts the argument string to a date implicitly. Unlike the stop date, no day is
		' added, so the start is midnight of the chosen day.
		m_dThisStartDate = m_oReportArgs.Get("StartDate")
		' Adds one day so the whole chosen last day lies inside the period when this value is used
		' as an upper bound.
		m_dThisStopDate = CDate(m_oReportArgs.Get("StopDate")).AddDays(1)
		m_sCountyIDs = m_oReportArgs.Get("CountyIDs")
		' A GrantID of 0 selects consumers by contact type instead of by grant. The first of the
		' selected GrantIDs is used; none gives 0.
		m_iGrantID = CInt(Val(m_oReportArgs.Get("GrantIDs")))
		m_iUserID = _oApp.User.UserID
		m_iAnonymousID = _oApp.AnonPersonID
		m_iLetterID = m_oReportArgs.Get("LetterID")


		' The DataSet must exist before BuildDataSet, because BuildDataSet adds its tables to it.
		m_dsReport = New DataSet

		' BuildDataSet is Overridable and is called from the constructor. A derived override
		' therefore runs before the derived class's own constructor body and field initializers.
		BuildDataSet()

	End Sub
	''' <summary>
	''' Defines the table schemas and creates no rows. Every counter column defaults to 0, so a row
	''' from NewRow starts at zero and the += increments in the Collect methods work without checks
	''' for DBNull.
	''' </summary>
	Protected Overridable Sub BuildDataSet()


		' Required sections of Tables  in a GARVADOR 704 report
		' ConsumerHeader: carried over, new, inactive/reason
		' Demographics: Age, Gender, Race, Disability
		' Individual Services
		' Community Activities
		' Other (Board and Staff, Improved Access)

		Dim dt As New DataTable("ConsumersServed")
		' Columns are added inside nested With blocks to set DefaultValue. This has the same
		' effect as the one-line Add(...).DefaultValue form used for the later tables.
		With dt.Columns
			With .Add("CarriedOver", Type.GetType("System.Int32"))
				.DefaultValue = 0
			End With
			With .Add("NewThisPeriod", Type.GetType("System.Int32"))
				.DefaultValue = 0
			End With
			With .Add("Inactive_Moved", Type.GetType("System.Int32"))
				.DefaultValue = 0
			End With
			With .Add("Inactive_Withdrew", Type.GetType("System.Int32"))
				.DefaultValue = 0
			End With
			With .Add("Inactive_Died", Type.GetType("System.Int32"))
				.DefaultValue = 0
			End With
			With .Add("Inactive_MetGoals", Type.GetType("System.Int32"))
				.DefaultValue = 0
			End With
			With .Add("Inactive_Other", Type.GetType("System.Int32"))
				.DefaultValue = 0
			End With

			With .Add("ILP_Waived", Type.GetType("System.Int32"))
				.DefaultValue = 0
			End With
			With .Add("ILP_Developed", Type.GetType("System.Int32"))
				.DefaultValue = 0
			End With
		End With
		m_dsReport.Tables.Add(dt)


		dt = New DataTable("Demographics")
		With dt.Columns
			.Add("Age_Under5", Type.GetType("System.Int32")).DefaultValue = 0
			.Add("Age_5to19", Type.GetType("System.Int32")).DefaultValue = 0
			.Add("Age_20to24", Type.GetType("System.Int32")).DefaultValue = 0
			.Add("Age_25to59", Type.GetType("System.Int32")).DefaultValue = 0
			.Add("Age_60andUp", Type.GetType("System.Int32")).DefaultValue = 0
			.Add("Age_NotReported", Type.GetType("System.Int32")).DefaultValue = 0
			.Add("Gender_Male", Type.GetType("System.Int32")).DefaultValue = 0
			.Add("Gender_Female", Type.GetType("System.Int32")).DefaultValue = 0
			.Add("Gender_Unknown", Type.GetType("System.Int32")).DefaultValue = 0
			.Add("Race_Indian", Type.GetType("System.Int32")).DefaultValue = 0
			.Add("Race_Asian", Type.GetType("System.Int32")).DefaultValue = 0
			.Add("Race_Black", Type.GetType("System.Int32")).DefaultValue = 0
			.Add("Race_Pacific", Type.GetType("System.Int32")).DefaultValue = 0
			.Add("Race_White", Type.GetType("System.Int32")).DefaultValue = 0
			.Add("Race_Other", Type.GetType("System.Int32")).DefaultValue = 0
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
		End With
		m_dsReport.Tables.Add(dt)


		' Gets one row per county. CollectStatisticData adds a row the first time a county appears
		' and increments NumServed after that.
		dt = New DataTable("CountiesServed")
		With dt.Columns
			.Add("CountyID", Type.GetType("System.Int32")).DefaultValue = 0
			.Add("County", Type.GetType("System.String")).DefaultValue = ""
			.Add("NumServed", Type.GetType("System.Int32")).DefaultValue = 0
		End With
		m_dsReport.Tables.Add(dt)

		dt = New DataTable("IndividualServicesRec")
		Dim i As Integer
		Dim tmpName As String()
		' Column names come from the ISServiceCodes enum member names, so adding an enum member
		' adds a matching column to both service tables.
		tmpName = System.Enum.GetNames(GetType(Constants.ISServiceCodes))
		For i = 0 To tmpName.Length - 1
			dt.Columns.Add(tmpName(i), Type.GetType("System.Int32")).DefaultValue = 0
		Next
		m_dsReport.Tables.Add(dt)

		' Reuses the same name array, so IndividualServicesRec and IndividualServicesReq have
		' identical columns.
		dt = New DataTable("IndividualServicesReq")
		For i = 0 To tmpName.Length - 1
			dt.Columns.Add(tmpName(i), Type.GetType("System.Int32")).DefaultValue = 0
		Next
		m_dsReport.Tables.Add(dt)

		dt = New DataTable("ConsumerAchievements")
		With dt.Columns
			.Add("SelfAdvocacySet", Type.GetType("System.Int32")).DefaultValue = 0
			.Add("SelfAdvocacyMet", Type.GetType("System.Int32")).DefaultValue = 0
			.Add("SelfAdvocacyInProg", Type.GetType("System.Int32")).DefaultValue = 0
			.Add("CommunicationSet", Type.GetType("System.Int32")).DefaultValue = 0
			.Add("CommunicationMet", Type.GetType("System.Int32")).DefaultValue = 0
			.Add("CommunicationInProg", Type.GetType("System.Int32")).DefaultValue = 0
			.Add("MobilitySet", Type.GetType("System.Int32")).DefaultValue = 0
			.Add("MobilityMet", Type.GetType("System.Int32")).DefaultValue = 0
			.Add("MobilityInProg", Type.GetType("System.Int32")).DefaultValue = 0
			.Add("CommunityBasedLivingSet", Type.GetType("System.Int32")).DefaultValue = 0
			.Add("CommunityBasedLivingMet", Type.GetType("System.Int32")).DefaultValue = 0
			.Add("CommunityBasedLivingInProg", Type.GetType("System.Int32")).DefaultValue = 0
			.Add("EducationalSet", Type.GetType("System.Int32")).DefaultValue = 0
			.Add("EducationalMet", Type.GetType("System.Int32")).DefaultValue = 0
			.Add("EducationalInProg", Type.GetType("System.Int32")).DefaultValue = 0
			.Add("VocationalSet", Type.GetType("System.Int32")).DefaultValue = 0
			.Add("VocationalMet", Type.GetType("System.Int32")).DefaultValue = 0
			.Add("VocationalInProg", Type.GetType("System.Int32")).DefaultValue = 0
			.Add("SelfCareSet", Type.GetType("System.Int32")).DefaultValue = 0
			.Add("SelfCareMet", Type.GetType("System.Int32")).DefaultValue = 0
			.Add("SelfCareInProg", Type.GetType("System.Int32")).DefaultValue = 0
			.Add("InformationAccessSet", Type.GetType("System.Int32")).DefaultValue = 0
			.Add("InformationAccessMet", Type.GetType("System.Int32")).DefaultValue = 0
			.Add("InformationAccessInProg", Type.GetType("System.Int32")).DefaultValue = 0
			.Add("PersonalResourceManagementSet", Type.GetType("System.Int32")).DefaultValue = 0
			.Add("PersonalResourceManagementMet", Type.GetType("System.Int32")).DefaultValue = 0
			.Add("PersonalResourceManagementInProg", Type.GetType("System.Int32")).DefaultValue = 0
			.Add("RelocationtoCommunityLivingSet", Type.GetType("System.Int32")).DefaultValue = 0
			.Add("RelocationtoCommunityLivingMet", Type.GetType("System.Int32")).DefaultValue = 0
			.Add("RelocationtoCommunityLivingInProg", Type.GetType("System.Int32")).DefaultValue = 0
			.Add("CommunityParticipationSet", Type.GetType("System.Int32")).DefaultValue = 0
			.Add("CommunityParticipationMet", Type.GetType("System.Int32")).DefaultValue = 0
			.Add("CommunityParticipationInProg", Type.GetType("System.Int32")).DefaultValue = 0
			.Add("OtherSet", Type.GetType("System.Int32")).DefaultValue = 0
			.Add("OtherMet", Type.GetType("System.Int32")).DefaultValue = 0
			.Add("OtherInProg", Type.GetType("System.Int32")).DefaultValue = 0
		End With
		m_dsReport.Tables.Add(dt)

		dt = New DataTable("ImprovedAccess")
		With dt.Columns
			.Add("TransReq", Type.GetType("System.Int32")).DefaultValue = 0
			.Add("TransAch", Type.GetType("System.Int32")).DefaultValue = 0
			.Add("TransProg", Type.GetType("System.Int32")).DefaultValue = 0
			.Add("HealthCareReq", Type.GetType("System.Int32")).DefaultValue = 0
			.Add("HealthCareAch", Type.GetType("System.Int32")).DefaultValue = 0
			.Add("HealthCareProg", Type.GetType("System.Int32")).DefaultValue = 0
			.Add("AssTechReq", Type.GetType("System.Int32")).DefaultValue = 0
			.Add("AssTechAch", Type.GetType("System.Int32")).DefaultValue = 0
			.Add("AssTechProg", Type.GetType("System.Int32")).DefaultValue = 0
		End With
		m_dsReport.Tables.Add(dt)

		dt = New DataTable("BoardAndStaff")
		With dt.Columns
			.Add("TotalBoardMembers", Type.GetType("System.Int32")).DefaultValue = 0
			.Add("BoardWithDisabilities", Type.GetType("System.Int32")).DefaultValue = 0
			.Add("DecisionMakingTotal", Type.GetType("System.Int32")).DefaultValue = 0
			.Add("DecisionMakingWithDisabilities", Type.GetType("System.Int32")).DefaultValue = 0
			.Add("DecisionMakingMinorities", Type.GetType("System.Int32")).DefaultValue = 0
			.Add("OtherStaffTotal", Type.GetType("System.Int32")).DefaultValue = 0
			.Add("OtherStaffWithDisabilities", Type.GetType("System.Int32")).DefaultValue = 0
			.Add("OtherStaffMinorities", Type.GetType("System.Int32")).DefaultValue = 0
		End With
		m_dsReport.Tables.Add(dt)

		' Unlike the other tables, these columns hold text and decimal hours, one row per
		' activity, not a single row of counters.
		dt = New DataTable("CommunityActivities")
		With dt.Columns
			.Add("IssueArea", Type.GetType("System.String")).DefaultValue = ""
			.Add("ActivityType", Type.GetType("System.String")).DefaultValue = ""
			.Add("Hours", Type.GetType("System.Decimal")).DefaultValue = 0
			.Add("Objectives", Type.GetType("System.String")).DefaultValue = ""
			.Add("Outcomes", Type.GetType("System.String")).DefaultValue = ""
		End With
		m_dsReport.Tables.Add(dt)

	End Sub

#End Region

	''' <summary>
	''' Loads candidate consumers, sorts each one as carried over or new, adds it to People, and
	''' writes the counts into the single ConsumersServed row. It returns True whenever it
	''' completes.
	''' </summary>
	Public Overridable Function CollectActiveConsumers() As Boolean

		Dim oConsumers As New cColPerson(m_oApp.DataClient, False)
		Dim oPerson As cPerson
		Dim dr As DataRow

		RaiseEventStatusBarText("Loading Consumers...")
		' Progress starts with a single step while the collection loads and is reset to the real
		' count once the number of consumers is known.
		RaiseEventStatusBarInitProgress(1)
		' A grant ID of 0 selects by contact type, filtered by county and bounded only by the stop
		' date. Any other grant ID selects that grant's consumers within StartDate and StopDate.
		' Both paths use the same three contact types.
		If m_iGrantID = 0 Then
			oConsumers.CollectByContactTypes(New Constants.ContactTypes() {Constants.ContactTypes.ATConsumer, Constants.ContactTypes.Consumer, Constants.ContactTypes.Inactive}, m_sCountyIDs, 0, m_dThisStopDate)
		Else
			oConsumers.CollectByGrant(m_iGrantID, StartDate, StopDate, m_sCountyIDs, New Constants.ContactTypes() {Constants.ContactTypes.ATConsumer, Constants.ContactTypes.Consumer, Constants.ContactTypes.Inactive}, 0)
		End If
		RaiseEventStatusBarInitProgress(oConsumers.Count)

		Dim bAddRow As Boolean = False

		' Reuses an existing row so a repeated call adds to the same counts instead of creating a
		' second row. A new row is added to the table only after the loop.
		If ReportDataSet.Tables("ConsumersServed").Rows.Count = 1 Then
			dr = ReportDataSet.Tables("ConsumersServed").Rows(0)
		Else
			bAddRow = True
			dr = ReportDataSet.Tables("ConsumersServed").NewRow
		End If

		RaiseEventStatusBarText("Calculating Consumer Statistics...")
		For Each oPerson In oConsumers
			' A person counts only if active in the period and did not first become a consumer on
			' or after StopDate.
			If (oPerson.ActiveDuringPeriod(StartDate, StopDate, False) And Not oPerson.BecameConsumerDuringPeriod(StopDate, Date.MaxValue)) Then
				' A person is carried over when active in the previous period, not made inactive
				' by its end, and not made a consumer during the current period. Carried-over and
				' new people are added to People with opposite flag pairs.
				If (oPerson.ActiveDuringPeriod(PreviousStartDate, PreviousStopDate, False) AndAlso Not oPerson.BecameInactiveDuringPeriod(Date.MinValue, PreviousStopDate) AndAlso Not oPerson.BecameConsumerDuringPeriod(StartDate, StopDate)) Then
					dr("CarriedOver") += 1
					Me.People.Add(New Consumer(oPerson, True, False))

				ElseIf ((oPerson.ContactID = Constants.ContactTypes.Consumer Or oPerson.ContactID = Constants.ContactTypes.ATConsumer) AndAlso oPerson.ReactivatedConsumerDuringPeriod(StopDate, Date.MaxValue) AndAlso oPerson.BecameInactiveDuringPeriod(Date.MinValue, StartDate) AndAlso Not oPerson.BecameInactiveDuringPeriod(StartDate, StopDate)) Then
					' was inactive during last report period because of the reason given
					' then was reactivated during this report period
					' do nothing

				ElseIf ((oPerson.ContactID = Constants.ContactTypes.Inactive) And Not oPerson.BecameInactiveDuringPeriod(StartDate, Date.MaxValue)) Then
					' do nothing
				Else
					' Every active person not caught by the carried-over test or by the two
					' skipped cases is counted as new. For example, someone who first became a
					' consumer inside the period fails the carried-over test and lands here.
					dr("NewThisPeriod") += 1
					Me.People.Add(New Consumer(oPerson, False, True))
				End If

			End If

			RaiseEventStatusBarIncreaseProgress()
		Next


		oConsumers = Nothing
		' The row is added only if it was created in this call, which keeps ConsumersServed at
		' exactly one row.
		If bAddRow Then
			ReportDataSet.Tables("ConsumersServed").Rows.Add(dr)
		End If

		Return True

	End Function


	''' <summary>
	''' Tallies statistics over the People list. includeCarriedOver = False limits the ILP, age,
	''' gender, race and disability counts to people flagged NewThisPeriod. Inactive reasons and
	''' counties are always counted for every person in People.
	''' </summary>
	Public Function CollectStatisticData(ByVal Optional includeCarriedOver As Boolean = True) As Boolean

		Dim bReturn As Boolean = False

		Try
			Dim dr As DataRow
			' Requires the single ConsumersServed row that CollectActiveConsumers creates. Without
			' it the method throws instead of starting a new row, because the carried-over and new
			' counts would be missing.
			If ReportDataSet.Tables("ConsumersServed").Rows.Count = 1 Then
				dr = ReportDataSet.Tables("ConsumersServed").Rows(0)
			Else
				Throw New Exception("704Report.CollectStatisticData: CollectActiveConsumers must be called before CollectStatisticData.")
			End If

			Dim drDemo As DataRow
			Dim bAddRow = False
			' Same reuse rule as ConsumersServed: an existing Demographics row keeps accumulating,
			' and a new row is added only after the loop.
			If ReportDataSet.Tables("Demographics").Rows.Count = 1 Then
				drDemo = ReportDataSet.Tables("Demographics").Rows(0)
			Else
				bAddRow = True
				drDemo = ReportDataSet.Tables("Demographics").NewRow
			End If

			RaiseEventStatusBarText("Calculating Demographics...")
			RaiseEventStatusBarInitProgress(People.Count)

			For ioConsumer As Integer = 0 To People.Count - 1
				' Consumer is a Structure: the copy is put back at the end so that a cleared
				' mailing-list flag reaches CreateMailingList.
				Dim oConsumer As Consumer = People(ioConsumer)
				Dim oPerson As cPerson = oConsumer.Person

				' The inactive reason is looked up for the same window that was used to detect the
				' inactivation. Reasons outside the five listed codes are not counted.
				If oPerson.BecameInactiveDuringPeriod(StartDate, StopDate) Then
					Select Case oPerson.InactiveReason(StartDate, StopDate)
						Case Constants.InactiveCodes.Moved
							dr("Inactive_Moved") += 1
							' don't send them mail pieces if they moved.  It's not like they can respond to them
							oConsumer.IncludeInMailingList = False
						Case Constants.InactiveCodes.Withdrew
							dr("Inactive_WithDrew") += 1
						Case Constants.InactiveCodes.Died
							dr("Inactive_Died") += 1
							' don't send them mail pieces if they're dead.  It makes people feel bad
							oConsumer.IncludeInMailingList = False
						Case Constants.InactiveCodes.GoalsMet
							dr("Inactive_MetGoals") += 1
						Case Constants.InactiveCodes.Other
							dr("InActive_Other") += 1
						Case Else
							' do nothing
					End Select
				End If

				If (includeCarriedOver Or oConsumer.NewThisPeriod) Then
					If oPerson.ILPCheck Then dr("ILP_Developed") += 1
					If oPerson.ILPWaiver Then dr("ILP_Waived") += 1

					' An unset DOB equals the default date, Nothing, and counts as age not
					' reported.
					If oPerson.DOB <> Nothing Then
						Dim iAge As Integer = 0
						' Age is measured at StopDate, the day after the chosen end. The brackets
						' then map ages 4 to Under5, 19 to 5to19, 24 to 20to24, 59 to 25to59 and
						' 60 to 60andUp. A negative age goes to NotReported.
						iAge = ReportingFunctions.PersonsAgebyReportDate(m_oApp.DataClient, oPerson.DOB, StopDate)

						If iAge < 0 Then
							drDemo("Age_NotReported") += 1
						ElseIf iAge < 5 Then
							drDemo("Age_Under5") += 1
						ElseIf iAge < 20 Then
							drDemo("Age_5to19") += 1
						ElseIf iAge < 25 Then
							drDemo("Age_20to24") += 1
						ElseIf iAge < 60 Then
							drDemo("Age_25to59") += 1
						ElseIf iAge >= 60 Then
							drDemo("Age_60andUp") += 1
						End If
					Else
						drDemo("Age_NotReported") += 1
					End If

					Select Case oPerson.Gender
						Case Constants.Gender.Female
							drDemo("Gender_Female") += 1
						Case Constants.Gender.Male
							drDemo("Gender_Male") += 1
						Case Else
							drDemo("Gender_Unknown") += 1
					End Select

					' The Hispanic flag takes precedence over race unless the ethnic code is
					' TwoOrMore. For example, Hispanic with White counts as Race_Hispanic, while
					' Hispanic with TwoOrMore counts as Race_TwoOrMore.
					If oPerson.Hispanic And oPerson.EthnicID <> Constants.EthnicCodes.TwoOrMore Then
						drDemo("Race_Hispanic") += 1
					Else
						Select Case oPerson.EthnicID
							Case Constants.EthnicCodes.Asian
								drDemo("Race_Asian") += 1
							Case Constants.EthnicCodes.Black
								drDemo("Race_Black") += 1
							Case Constants.EthnicCodes.White
								drDemo("Race_White") += 1
							Case Constants.EthnicCodes.Hispanic
								drDemo("Race_Hispanic") += 1
							Case Constants.EthnicCodes.IndianOrAlaskan
								drDemo("Race_Indian") += 1
							Case Constants.EthnicCodes.HawaiiOrPacific
								drDemo("Race_Pacific") += 1
							Case Constants.EthnicCodes.TwoOrMore
								drDemo("Race_TwoOrMore") += 1
							Case Else
								drDemo("Race_Other") += 1
						End Select
					End If

					' Only six disability codes have their own column here. Any other code, or
					' none, goes to Disability_Other, so this method never increments the TBI, LD
					' and DD columns.
					Select Case oPerson.PrimaryDisabilityDOLCode()
						Case Constants.DOLDisabilityCodes.Cognitive
							drDemo("Disability_Cognitive") += 1
						Case Constants.DOLDisabilityCodes.Mental
							drDemo("Disability_Mental") += 1
						Case Constants.DOLDisabilityCodes.Physical
							drDemo("Disability_Physical") += 1
						Case Constants.DOLDisabilityCodes.Hearing
							drDemo("Disability_Hearing") += 1
						Case Constants.DOLDisabilityCodes.Vision
							drDemo("Disability_Vision") += 1
						Case Constants.DOLDisabilityCodes.Multiple
							drDemo("Disability_Multiple") += 1
						Case Else
							drDemo("Disability_Other") += 1
					End Select

				End If

				Dim iCountyID As Integer = 0
				' County is resolved as of the stop bound. A result of 0 or less means no county,
				' and the person is left out of CountiesServed.
				iCountyID = ReportingFunctions.CountyIDByReportDate(m_oApp.DataClient, oPerson.PersonID, m_dThisStopDate)
				If iCountyID > 0 Then
					Dim drArray As DataRow()
					' Finds the existing row for this county. Rows are added only when none is
					' found, so the array holds at most one row.
					drArray = ReportDataSet.Tables("CountiesServed").Select("CountyID = " & iCountyID)
					If drArray.Length = 0 Then
						Dim drCount As DataRow
						drCount = ReportDataSet.Tables("CountiesServed").NewRow

						drCount("CountyID") = iCountyID

						' An empty county name is stored as "Unknown", so the row always has a
						' readable label.
						Dim sCountyName As String = ReportingFunctions.CountyName(m_oApp.DataClient, iCountyID)
						If sCountyName = String.Empty Then
							sCountyName = "Unknown"
						End If
						drCount("County") = sCountyName
						drCount("NumServed") = 1

						ReportDataSet.Tables("CountiesServed").Rows.Add(drCount)
					Else
						drArray(0)("NumServed") += 1
					End If
				End If


				RaiseEventStatusBarIncreaseProgress()
				' Writes the Consumer copy back so a cleared IncludeInMailingList flag is kept in
				' People.
				People(ioConsumer) = oConsumer
			Next

			If bAddRow Then
				ReportDataSet.Tables("Demographics").Rows.Add(drDemo)
			End If

			bReturn = True

		Catch ex As Exception
			Throw ex

		End Try

		' Returns True once the loop completes, since any exception has already left the method.
		Return bReturn

	End Function

End Class ' c704Report
