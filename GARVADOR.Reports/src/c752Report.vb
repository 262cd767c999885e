' Builds a DataSet of consumer, service and outcome counts for one grant over a report period,
' then types those counts into bookmarks of a Word template. The constructor reads StartDate,
' StopDate and CountyID from the report arguments, turns the stop date into an exclusive bound one
' day later, looks up the grant and creates three empty tables. DoReport runs two steps in order.
' First, CollectStatisticData sorts people into carried-over and new, tallies demographics into
' one Demographics row, and queries service and outcome counts into one TypesofServices row and
' one ProgramOutcomes row. Then WordDump reads row 0 of each table into bookmarks and shows Word,
' so it depends on those rows having been added first.
Imports fenvibex.DataTools
Imports GARVADOR.Core
<CLSCompliant(False)> _
Public Class c752Report
    Inherits cReportBase

#Region " Member Declarations "
    ''' <summary>
    ''' m_dThisStartDate is used as an inclusive lower bound (Date &gt;= start) and m_dThisStopDate
    ''' as an exclusive upper bound (Date &lt; stop). The constructor stores the stop argument plus
    ''' one day, so every record dated on the stop day itself still falls inside the period.
    ''' </summary>
    Protected m_dThisStartDate, m_dThisStopDate As Date
    ''' <summary>
    ''' Holds the three tables created by BuildDataSet. After CollectStatisticData has run, each
    ''' table has exactly one row, and WordDump reads that row at index 0.
    ''' </summary>
    Protected m_dsReport As DataSet
    ''' <summary>
    ''' All four are set once in the constructor. m_iGrantID is the value concatenated into every
    ''' grant-filtered history and work log query below.
    ''' </summary>
    Protected m_iUserID, m_iAnonymousID, m_iCountyID, m_iGrantID As Integer

#End Region

    Public Overrides ReadOnly Property MailingListSupported() As Boolean
        Get
            Return False
        End Get
    End Property

#Region " Properties "

    Public ReadOnly Property ReportDataSet() As DataSet
        Get
            Return Me.m_dsReport
        End Get
    End Property
    Protected ReadOnly Property StopDate() As Date
        Get
            Return Me.m_dThisStopDate
        End Get
    End Property
    Protected ReadOnly Property StartDate() As Date
        Get
            Return Me.m_dThisStartDate
        End Get
    End Property
    ''' <summary>
    ''' Returns the current StartDate, so the previous window ends exactly where the report period
    ''' begins. With PreviousStartDate it defines the year before the period, which the carried-over
    ''' test in CollectStatisticData checks.
    ''' </summary>
    Protected Overridable ReadOnly Property PreviousStopDate() As Date
        Get
            Return Me.m_dThisStartDate
        End Get
    End Property
    ''' <summary>
    ''' Overridable, so a derived report can supply another grant. CollectByConsumerHistory receives
    ''' this property, while the SQL strings below read m_iGrantID directly.
    ''' </summary>
    Protected Overridable ReadOnly Property GrantID() As Integer
        Get
            Return Me.m_iGrantID
        End Get
    End Property
    ''' <summary>
    ''' Steps back one year from PreviousStopDate. For example, a StartDate at the start of a year
    ''' yields a previous window that opens on the same day one year earlier and ends at StartDate.
    ''' An override of PreviousStopDate shifts both ends of this window.
    ''' </summary>
    Protected Overridable ReadOnly Property PreviousStartDate() As Date
        Get
            Return Me.PreviousStopDate.AddYears(-1)
        End Get
    End Property
#End Region


#Region " Sub New() "
    ''' <summary>
    ''' The form the Manager calls with the path chosen for the document. The report leaves
    ''' the filled document open in Word for the user to save, so the path is not used.
    ''' </summary>
    Public Sub New(ByVal _oApp As IApplication, ByVal _sDocPath As String, ByVal _oReportArgs As System.Collections.Specialized.NameValueCollection)
        ' Forwards to the other constructor, and the path argument goes no further.
        Me.New(_oApp, _oReportArgs)
    End Sub

    Public Sub New(ByVal _oApp As IApplication, ByRef _oReportArgs As System.Collections.Specialized.NameValueCollection)
        ' The base constructor must run first, because the following lines read the arguments
        ' through m_oReportArgs rather than through the parameter.
        MyBase.New(_oApp, _oReportArgs)
        Me.m_dThisStartDate = CType(Me.m_oReportArgs.Get("StartDate"), Date)
        ' Adding one day makes the bound exclusive. A stop argument of midnight on some day
        ' becomes midnight on the following day, so an entry at any time on the stop day satisfies
        ' Date < m_dThisStopDate.
        Me.m_dThisStopDate = CType(Me.m_oReportArgs.Get("StopDate"), Date).AddDays(1)
        Me.m_iCountyID = CType(Me.m_oReportArgs.Get("CountyID"), Integer)
        With Me
            ' The grant ID comes from the data client once, and every service, work log and
            ' history query for this report filters on it.
            .m_iGrantID = ReportingFunctions.getBFSGrantID(m_oApp.DataClient)
            .m_iUserID = _oApp.User.UserID
            .m_iAnonymousID = _oApp.AnonPersonID
            .m_dsReport = New DataSet
            ' Must follow the creation of m_dsReport, because BuildDataSet adds its tables to that
            ' DataSet. BuildDataSet is Overridable and is called from a constructor, so a derived
            ' class's override runs before that derived class's own constructor body.
            .BuildDataSet()
        End With
    End Sub

    ''' <summary>
    ''' Creates three tables whose column names are the keys CollectStatisticData writes and
    ''' WordDump reads. A renamed column must change in all three places. Every column is Int32, so
    ''' typed and concatenated values come out as plain integers.
    ''' </summary>
    Protected Overridable Sub BuildDataSet()
        Dim dt As DataTable
        Dim dc As DataColumnCollection

        dt = New DataTable("Demographics")
        dc = dt.Columns
        ' A DefaultValue of 0 on every column lets NewRow start each cell at 0.
        ' CollectStatisticData can then apply += to any cell without first checking for DBNull.
        dc.Add("CarriedOver", Type.GetType("System.Int32")).DefaultValue = 0
        dc.Add("NewThisPeriod", Type.GetType("System.Int32")).DefaultValue = 0
        dc.Add("TotalServed", Type.GetType("System.Int32")).DefaultValue = 0
        dc.Add("Age_55to59", Type.GetType("System.Int32")).DefaultValue = 0
        dc.Add("Age_60to64", Type.GetType("System.Int32")).DefaultValue = 0
        dc.Add("Age_65to69", Type.GetType("System.Int32")).DefaultValue = 0
        dc.Add("Age_70to74", Type.GetType("System.Int32")).DefaultValue = 0
        dc.Add("Age_75to79", Type.GetType("System.Int32")).DefaultValue = 0
        dc.Add("Age_80to84", Type.GetType("System.Int32")).DefaultValue = 0
        dc.Add("Age_85to89", Type.GetType("System.Int32")).DefaultValue = 0
        dc.Add("Age_90to94", Type.GetType("System.Int32")).DefaultValue = 0
        dc.Add("Age_95to99", Type.GetType("System.Int32")).DefaultValue = 0
        dc.Add("Age_Over100", Type.GetType("System.Int32")).DefaultValue = 0
        dc.Add("Age_Total", Type.GetType("System.Int32")).DefaultValue = 0
        dc.Add("Gender_Male", Type.GetType("System.Int32")).DefaultValue = 0
        dc.Add("Gender_Female", Type.GetType("System.Int32")).DefaultValue = 0
        dc.Add("Gender_Total", Type.GetType("System.Int32")).DefaultValue = 0
        dc.Add("Race_Indian", Type.GetType("System.Int32")).DefaultValue = 0
        dc.Add("Race_Asian", Type.GetType("System.Int32")).DefaultValue = 0
        dc.Add("Race_Black", Type.GetType("System.Int32")).DefaultValue = 0
        dc.Add("Race_Pacific", Type.GetType("System.Int32")).DefaultValue = 0
        dc.Add("Race_White", Type.GetType("System.Int32")).DefaultValue = 0
        dc.Add("Race_Other", Type.GetType("System.Int32")).DefaultValue = 0
        dc.Add("Race_Hispanic", Type.GetType("System.Int32")).DefaultValue = 0
        dc.Add("Race_TwoOrMore", Type.GetType("System.Int32")).DefaultValue = 0
        dc.Add("Race_Total", Type.GetType("System.Int32")).DefaultValue = 0
        dc.Add("Degree_TotallyBlind", Type.GetType("System.Int32")).DefaultValue = 0
        dc.Add("Degree_LegallyBlind", Type.GetType("System.Int32")).DefaultValue = 0
        dc.Add("Degree_SevereVisual", Type.GetType("System.Int32")).DefaultValue = 0
        dc.Add("Degree_Total", Type.GetType("System.Int32")).DefaultValue = 0
        dc.Add("MajorCause_Macular", Type.GetType("System.Int32")).DefaultValue = 0
        dc.Add("MajorCause_Diabetes", Type.GetType("System.Int32")).DefaultValue = 0
        dc.Add("MajorCause_Glaucoma", Type.GetType("System.Int32")).DefaultValue = 0
        dc.Add("MajorCause_Cataracts", Type.GetType("System.Int32")).DefaultValue = 0
        dc.Add("MajorCause_Other", Type.GetType("System.Int32")).DefaultValue = 0
        dc.Add("MajorCause_Total", Type.GetType("System.Int32")).DefaultValue = 0
        dc.Add("OtherImpairments_Hearing", Type.GetType("System.Int32")).DefaultValue = 0
        dc.Add("OtherImpairments_Diabetes", Type.GetType("System.Int32")).DefaultValue = 0
        dc.Add("OtherImpairments_Cardiovascular", Type.GetType("System.Int32")).DefaultValue = 0
        dc.Add("OtherImpairments_Cancer", Type.GetType("System.Int32")).DefaultValue = 0
        dc.Add("OtherImpairments_Bone", Type.GetType("System.Int32")).DefaultValue = 0
        dc.Add("OtherImpairments_Alzheimers", Type.GetType("System.Int32")).DefaultValue = 0
        dc.Add("OtherImpairments_Depression", Type.GetType("System.Int32")).DefaultValue = 0
        dc.Add("OtherImpairments_OtherGeriatric", Type.GetType("System.Int32")).DefaultValue = 0
        dc.Add("Setting_Private", Type.GetType("System.Int32")).DefaultValue = 0
        dc.Add("Setting_Community", Type.GetType("System.Int32")).DefaultValue = 0
        dc.Add("Setting_Assisted", Type.GetType("System.Int32")).DefaultValue = 0
        dc.Add("Setting_NursingHome", Type.GetType("System.Int32")).DefaultValue = 0
        dc.Add("Setting_Other", Type.GetType("System.Int32")).DefaultValue = 0
        dc.Add("Setting_Homeless", Type.GetType("System.Int32")).DefaultValue = 0
        dc.Add("Setting_Total", Type.GetType("System.Int32")).DefaultValue = 0
        dc.Add("Referral_EyeCare", Type.GetType("System.Int32")).DefaultValue = 0
        dc.Add("Referral_Physician", Type.GetType("System.Int32")).DefaultValue = 0
        dc.Add("Referral_StateVR", Type.GetType("System.Int32")).DefaultValue = 0
        dc.Add("Referral_Government", Type.GetType("System.Int32")).DefaultValue = 0
        dc.Add("Referral_Senior", Type.GetType("System.Int32")).DefaultValue = 0
        dc.Add("Referral_FaithBased", Type.GetType("System.Int32")).DefaultValue = 0
        dc.Add("Referral_IndependentLiving", Type.GetType("System.Int32")).DefaultValue = 0
        dc.Add("Referral_Family", Type.GetType("System.Int32")).DefaultValue = 0
        dc.Add("Referral_Self", Type.GetType("System.Int32")).DefaultValue = 0
        dc.Add("Referral_VA", Type.GetType("System.Int32")).DefaultValue = 0
        dc.Add("Referral_AssistedLiving", Type.GetType("System.Int32")).DefaultValue = 0
        dc.Add("Referral_NursingHome", Type.GetType("System.Int32")).DefaultValue = 0
        dc.Add("Referral_Other", Type.GetType("System.Int32")).DefaultValue = 0
        dc.Add("Referral_Total", Type.GetType("System.Int32")).DefaultValue = 0
        ' Demographics is added first. Its row counts people that pass the carried-over filter,
        ' with one running tally per category.
        Me.m_dsReport.Tables.Add(dt)


        ' Filled from one distinct-person count per service ID plus three work log and history
        ' counts. Only columns whose count is above zero are assigned, and the rest keep their
        ' default 0.
        dt = New DataTable("TypesofServices")
        dc = dt.Columns
        dc.Add("A2", Type.GetType("System.Int32")).DefaultValue = 0
        dc.Add("A3", Type.GetType("System.Int32")).DefaultValue = 0
        dc.Add("B2", Type.GetType("System.Int32")).DefaultValue = 0
        dc.Add("B3", Type.GetType("System.Int32")).DefaultValue = 0
        dc.Add("C2", Type.GetType("System.Int32")).DefaultValue = 0
        dc.Add("C3", Type.GetType("System.Int32")).DefaultValue = 0
        dc.Add("C4", Type.GetType("System.Int32")).DefaultValue = 0
        dc.Add("C5", Type.GetType("System.Int32")).DefaultValue = 0
        dc.Add("C6", Type.GetType("System.Int32")).DefaultValue = 0
        dc.Add("C7", Type.GetType("System.Int32")).DefaultValue = 0
        dc.Add("C8", Type.GetType("System.Int32")).DefaultValue = 0
        dc.Add("C9", Type.GetType("System.Int32")).DefaultValue = 0
        dc.Add("C10", Type.GetType("System.Int32")).DefaultValue = 0
        dc.Add("D2", Type.GetType("System.Int32")).DefaultValue = 0
        dc.Add("D3a", Type.GetType("System.Int32")).DefaultValue = 0
        dc.Add("D3b", Type.GetType("System.Int32")).DefaultValue = 0
        Me.m_dsReport.Tables.Add(dt)

        ' A2 through D3 receive the outcome splits queried for service IDs 4 to 7, and E1 through
        ' E5 receive the tallies of each person's latest LSOutcome.
        dt = New DataTable("ProgramOutcomes")
        dc = dt.Columns
        dc.Add("A2", Type.GetType("System.Int32")).DefaultValue = 0
        dc.Add("A3", Type.GetType("System.Int32")).DefaultValue = 0
        dc.Add("B2", Type.GetType("System.Int32")).DefaultValue = 0
        dc.Add("B3", Type.GetType("System.Int32")).DefaultValue = 0
        dc.Add("C2", Type.GetType("System.Int32")).DefaultValue = 0
        dc.Add("C3", Type.GetType("System.Int32")).DefaultValue = 0
        dc.Add("D2", Type.GetType("System.Int32")).DefaultValue = 0
        dc.Add("D3", Type.GetType("System.Int32")).DefaultValue = 0
        dc.Add("E1", Type.GetType("System.Int32")).DefaultValue = 0
        dc.Add("E2", Type.GetType("System.Int32")).DefaultValue = 0
        dc.Add("E3", Type.GetType("System.Int32")).DefaultValue = 0
        dc.Add("E4", Type.GetType("System.Int32")).DefaultValue = 0
        dc.Add("E5", Type.GetType("System.Int32")).DefaultValue = 0
        Me.m_dsReport.Tables.Add(dt)
    End Sub
#End Region

#Region " Report Stuff "
    ''' <summary>
    ''' Returns True after filling all three tables, and any exception reaches the caller through
    ''' the rethrow in the Catch block. includeCarriedOver only gates the per-person demographic
    ''' tallies. CarriedOver and NewThisPeriod still count everyone, and the service queries do not
    ''' depend on the People list at all. The Demographics row is added only after the people loop
    ''' finishes, so a failure partway through leaves that table empty.
    ''' </summary>
    Public Function CollectStatisticData(Optional ByVal includeCarriedOver As Boolean = True) As Boolean
        Dim dtBFSInfo As DataTable
        Dim colActive As cColPerson
        Dim p As cPerson
        Dim dr, dtHistory, dtLS As DataRow
        Dim i, iCountActive As Integer
        Dim iInstability, iBFSServiceID As Integer
        Dim iCountImpaired, iCountImpairment As Integer
        Dim da As IDbDataAdapter
        Dim ds As DataSet
        Dim sql, sqlAdd As String
        Dim sVal As Object

        Try
            '********************************
            'Collect into collection each BFS Active Consumer during report period
            '********************************
            colActive = New cColPerson(Me.m_oApp.DataClient, False)
            Me.RaiseEventStatusBarText("Loading Consumers...")
            ' Progress starts with a single step while the collection loads, then is reset to the
            ' number of loaded people once that count is known.
            Me.RaiseEventStatusBarInitProgress(1)
            ' Loads the candidate people for the current window and grant. The loop below decides
            ' which of them are carried over, which are new, and which are dropped.
            colActive.CollectByConsumerHistory(Me.StartDate, Me.StopDate, Me.GrantID, True)
            Me.RaiseEventStatusBarInitProgress(colActive.Count)
            ' A single row per table is created up front and shared by every person and query.
            ' Counters accumulate in these rows, and the rows are added to their tables only at
            ' the end.
            dr = Me.ReportDataSet.Tables("Demographics").NewRow
            dtHistory = Me.ReportDataSet.Tables("TypesofServices").NewRow
            dtLS = Me.ReportDataSet.Tables("ProgramOutcomes").NewRow
            '******
            'Populate Active BFS Consumers into "master list" (inherited member from cReportBase)
            'Count each "category" of BFS consumers within master list which reflect old or new consumer
            '******
            Me.RaiseEventStatusBarText("Calculating Consumer Statistics...")
            For Each p In colActive
                ' A person counts as carried over when three things hold: they were active in the
                ' year before StartDate, they had not become inactive by PreviousStopDate, and
                ' they did not become a consumer within the current period. Anyone failing this
                ' test is considered for the new branch, and only if they were active in the
                ' current period.
                If p.ActiveDuringPeriod(Me.PreviousStartDate, Me.PreviousStopDate, False) AndAlso _
                    Not p.BecameInactiveDuringPeriod(Date.MinValue, Me.PreviousStopDate) AndAlso _
                    Not p.BecameConsumerDuringPeriod(Me.StartDate, Me.StopDate) Then
                    dr("CarriedOver") += 1
                    'Create Consumer object
                    Me.People.Add(New Consumer(p, True, False))
                ElseIf p.ActiveDuringPeriod(Me.StartDate, Me.StopDate, False) Then
                    'add consumer if ActiveDateDuringPeriod
                    'And also ensure consumer has not become inactive during this report period,
                    'or consumer has become active AND inactive during this report period.
                    If Not (p.ContactID = Constants.ContactTypes.Inactive And Not p.BecameInactiveDuringPeriod(Me.m_dThisStartDate, Date.MaxValue) Or _
                            p.BecameConsumerDuringPeriod(Me.m_dThisStopDate, Date.MaxValue)) Then
                        ' VB's And binds tighter than Or, so the test above excludes two cases.
                        ' The first is a person whose ContactID is Inactive and who did not become
                        ' inactive on or after the start date. The second is a person recorded as
                        ' becoming a consumer from the exclusive stop bound onward. Everyone else
                        ' in this branch is counted as new.
                        dr("NewThisPeriod") += 1
                        Me.People.Add(New Consumer(p, False, True))
                    End If
                End If
                Me.RaiseEventStatusBarIncreaseProgress()
            Next
            ' The collection is released once each person has been copied into a Consumer in the
            ' People list.
            colActive = Nothing

            '********************************
            'Produce statistical data on master list 
            '********************************
            Me.RaiseEventStatusBarText("Calculating Demographics...")
            Me.RaiseEventStatusBarInitProgress(Me.People.Count)
            ' Each running count below feeds a Total column: i feeds Gender_Total, iCountActive
            ' feeds Age_Total, iCountImpairment feeds Race_Total and iCountImpaired feeds
            ' Degree_Total. After each update, the counter is written over its Total cell.
            i = 0
            iCountActive = 0
            iCountImpaired = 0
            iCountImpairment = 0
            iInstability = Nothing
            sql = ""
            sVal = Nothing
            ' The disability code mapping is loaded once before the loop. Each lookup per
            ' disability then runs in memory through DataTable.Select instead of sending a query
            ' per disability.
            sql = "Select DisabilityID,BFSDisabilityID from [Disability Codes]"
            da = Me.m_oApp.DataClient.DataAdapter(sql)
            ds = New DataSet
            da.Fill(ds)
            dtBFSInfo = ds.Tables(0)
            '** Loop thru each consumer in master list
            For Each c As cReportBase.Consumer In Me.People
                p = c.Person
                '* Ensure Consumer is not "carried over"
                If Not (Not c.NewThisPeriod And Not includeCarriedOver) Then
                    '* Demographics
                    If Not p.DOB = Nothing Then
                        ' Age is measured at StopDate, which is the exclusive bound one day after
                        ' the stop argument. For example, an age of 67 lands in Age_65to69. An age
                        ' under 55 matches no bucket and does not raise Age_Total, so Age_Total
                        ' can be smaller than the number of people tallied.
                        iInstability = ReportingFunctions.PersonsAgebyReportDate(Me.m_oApp.DataClient, p.DOB, Me.StopDate)
                        If iInstability >= 55 And iInstability < 60 Then
                            dr("Age_55to59") += 1
                            iCountActive += 1
                        ElseIf iInstability >= 60 And iInstability < 65 Then
                            dr("Age_60to64") += 1
                            iCountActive += 1
                        ElseIf iInstability >= 65 And iInstability < 70 Then
                            dr("Age_65to69") += 1
                            iCountActive += 1
                        ElseIf iInstability >= 70 And iInstability < 75 Then
                            dr("Age_70to74") += 1
                            iCountActive += 1
                        ElseIf iInstability >= 75 And iInstability < 80 Then
                            dr("Age_75to79") += 1
                            iCountActive += 1
                        ElseIf iInstability >= 80 And iInstability < 85 Then
                            dr("Age_80to84") += 1
                            iCountActive += 1
                        ElseIf iInstability >= 85 And iInstability < 90 Then
                            dr("Age_85to89") += 1
                            iCountActive += 1
                        ElseIf iInstability >= 90 And iInstability < 95 Then
                            dr("Age_90to94") += 1
                            iCountActive += 1
                        ElseIf iInstability >= 95 And iInstability < 100 Then
                            dr("Age_95to99") += 1
                            iCountActive += 1
                        ElseIf iInstability >= 100 Then
                            dr("Age_Over100") += 1
                            iCountActive += 1
                        End If
                        ' Written only for people with a DOB. If nobody has a DOB, Age_Total keeps
                        ' its default 0.
                        dr("Age_Total") = iCountActive
                    End If
                    ' Only the Female and Male values add to Gender_Total. Any other gender value
                    ' leaves both the buckets and the total unchanged.
                    Select Case p.Gender
                        Case Constants.Gender.Female
                            dr("Gender_Female") += 1
                            i += 1
                        Case Constants.Gender.Male
                            dr("Gender_Male") += 1
                            i += 1
                        Case Else
                    End Select
                    dr("Gender_Total") = i
                    ' The Hispanic flag overrides EthnicID unless EthnicID is TwoOrMore. For
                    ' example, the flag with White counts as Race_Hispanic, while the flag with
                    ' TwoOrMore counts as Race_TwoOrMore. Without the flag, the EthnicID decides
                    ' the bucket.
                    If p.Hispanic AndAlso Not p.EthnicID = Constants.EthnicCodes.TwoOrMore Then
                        dr("Race_Hispanic") += 1
                        iCountImpairment += 1
                    Else
                        Select Case p.EthnicID
                            Case Constants.EthnicCodes.Asian
                                dr("Race_Asian") += 1
                                iCountImpairment += 1
                            Case Constants.EthnicCodes.Black
                                dr("Race_Black") += 1
                                iCountImpairment += 1
                            Case Constants.EthnicCodes.White
                                dr("Race_White") += 1
                                iCountImpairment += 1
                            Case Constants.EthnicCodes.Hispanic
                                dr("Race_Hispanic") += 1
                                iCountImpairment += 1
                            Case Constants.EthnicCodes.IndianOrAlaskan
                                dr("Race_Indian") += 1
                                iCountImpairment += 1
                            Case Constants.EthnicCodes.HawaiiOrPacific
                                dr("Race_Pacific") += 1
                                iCountImpairment += 1
                            Case Constants.EthnicCodes.TwoOrMore
                                dr("Race_TwoOrMore") += 1
                                iCountImpairment += 1
                            Case Else
                                dr("Race_Other") += 1
                                iCountImpairment += 1
                        End Select
                    End If
                    ' Every branch above adds one, including Case Else, so Race_Total equals the
                    ' number of people tallied.
                    dr("Race_Total") = iCountImpairment

                    '*** Disabilities
                    Dim _colBFSInfo As cColDisabilities
                    ' Loads this person's disability records so that each one can be mapped
                    ' through the lookup table loaded before the loop.
                    _colBFSInfo = New cColDisabilities(Me.m_oApp.DataClient, False)
                    _colBFSInfo.CollectByPersonID(p.PersonID)
                    For Each _BFSInfo As cDisability In _colBFSInfo
                        ' Records whose DisabilityID is Int32.MinValue are skipped and never
                        ' looked up.
                        If Not _BFSInfo.DisabilityID = Int32.MinValue Then
                            ' Select returns the lookup rows with this DisabilityID, and the first
                            ' row's BFSDisabilityID is read. If no row matches, indexing the empty
                            ' array throws, and the rethrow ends the whole collection.
                            sVal = dtBFSInfo.Select("DisabilityID = " & CStr(_BFSInfo.DisabilityID))(0)("BFSDisabilityID")
                            If IsDBNull(sVal) Then sVal = 0
                            ' A null mapping becomes 0 and is not counted. Mapped value 1 counts
                            ' as LegallyBlind, 2 as SevereVisual and 3 as TotallyBlind, and any
                            ' other positive value counts nowhere.
                            If CInt(sVal) > 0 Then
                                Select Case CInt(sVal)
                                    Case 1
                                        dr("Degree_LegallyBlind") += 1
                                        iCountImpaired += 1
                                    Case 2
                                        dr("Degree_SevereVisual") += 1
                                        iCountImpaired += 1
                                    Case 3
                                        dr("Degree_TotallyBlind") += 1
                                        iCountImpaired += 1
                                    Case Else
                                End Select
                            End If
                        End If
                    Next
                    ' Counts matched disability records, not people. A person with two records
                    ' that map to values 1 to 3 raises Degree_Total by two.
                    dr("Degree_Total") = iCountImpaired

                    '*** Major Cause of Vision Impairment
                    sql = ""
                    sVal = Nothing
                    ' The person's CauseID is read from BFS Info. A null value is treated as 0 and
                    ' skipped.
                    sql = "Select CauseID from [BFS Info] where personID = " & CStr(p.PersonID)
                    sVal = Me.m_oApp.DataClient.ExecuteScalar(sql)
                    If IsDBNull(sVal) Then sVal = 0
                    If CInt(sVal) > 0 Then
                        Select Case CInt(sVal)
                            Case 1
                                dr("MajorCause_Macular") += 1
                            Case 2
                                dr("MajorCause_Diabetes") += 1
                            Case 3
                                dr("MajorCause_Glaucoma") += 1
                            Case 4
                                dr("MajorCause_Cataracts") += 1
                            Case 5
                                dr("MajorCause_Other") += 1
                            Case Else
                        End Select
                        ' Added for any positive CauseID, including values above 5 that have no
                        ' bucket. MajorCause_Total can therefore exceed the sum of the five
                        ' buckets.
                        dr("MajorCause_Total") += 1
                    End If

                    '*** Other Impairments
                    sql = ""
                    sVal = Nothing
                    sql = "Select ImpairmentID from [BFS Info] where personID = " & CStr(p.PersonID)
                    sVal = Me.m_oApp.DataClient.ExecuteScalar(sql)
                    If IsDBNull(sVal) Then sVal = 0
                    ' Values 1 to 7 have their own columns, and any other positive value goes to
                    ' OtherImpairments_OtherGeriatric. A null or 0 ImpairmentID counts nowhere,
                    ' and this section has no total column.
                    If CInt(sVal) > 0 Then
                        Select Case CInt(sVal)
                            Case 1
                                dr("OtherImpairments_Hearing") += 1
                            Case 2
                                dr("OtherImpairments_Diabetes") += 1
                            Case 3
                                dr("OtherImpairments_Cardiovascular") += 1
                            Case 4
                                dr("OtherImpairments_Cancer") += 1
                            Case 5
                                dr("OtherImpairments_Bone") += 1
                            Case 6
                                dr("OtherImpairments_Alzheimers") += 1
                            Case 7
                                dr("OtherImpairments_Depression") += 1
                            Case Else
                                dr("OtherImpairments_OtherGeriatric") += 1
                        End Select
                    End If

                    '*** Settings
                    sql = ""
                    sVal = Nothing
                    sql = "Select SettingID from [BFS Info] where personID = " & CStr(p.PersonID)
                    sVal = Me.m_oApp.DataClient.ExecuteScalar(sql)
                    If IsDBNull(sVal) Then sVal = 0
                    ' Only SettingID values 1 to 4 and 6 are counted, and each of them adds to
                    ' Setting_Total as well. Value 5, or any value above 6, adds to no column,
                    ' including the total.
                    If CInt(sVal) > 0 Then
                        Select Case CInt(sVal)
                            Case 1
                                dr("Setting_Private") += 1
                                dr("Setting_Total") += 1
                            Case 2
                                dr("Setting_Community") += 1
                                dr("Setting_Total") += 1
                            Case 3
                                dr("Setting_Assisted") += 1
                                dr("Setting_Total") += 1
                            Case 4
                                dr("Setting_NursingHome") += 1
                                dr("Setting_Total") += 1
                            Case 6
                                dr("Setting_Homeless") += 1
                                dr("Setting_Total") += 1
                            Case Else
                        End Select
                    End If

                    '*** Referrals
                    sql = ""
                    sVal = Nothing
                    sql = "Select ReferralID from [BFS Info] where personID = " & CStr(p.PersonID)
                    sVal = Me.m_oApp.DataClient.ExecuteScalar(sql)
                    If IsDBNull(sVal) Then sVal = 0
                    ' Values 1 to 10, 12 and 13 map to named columns, and every other positive
                    ' value, such as 11, goes to Referral_Other. Referral_Total is raised for
                    ' every positive ReferralID.
                    If CInt(sVal) > 0 Then
                        Select Case CInt(sVal)
                            Case 1
                                dr("Referral_EyeCare") += 1
                            Case 2
                                dr("Referral_Physician") += 1
                            Case 3
                                dr("Referral_StateVR") += 1
                            Case 4
                                dr("Referral_Government") += 1
                            Case 5
                                dr("Referral_Self") += 1
                            Case 6
                                dr("Referral_Family") += 1
                            Case 7
                                dr("Referral_VA") += 1
                            Case 8
                                dr("Referral_Senior") += 1
                            Case 9
                                dr("Referral_FaithBased") += 1
                            Case 10
                                dr("Referral_IndependentLiving") += 1
                            Case 12
                                dr("Referral_AssistedLiving") += 1
                            Case 13
                                dr("Referral_NursingHome") += 1

                            Case Else
                                dr("Referral_Other") += 1
                        End Select
                        dr("Referral_Total") += 1
                    End If

                    '***Exit Interiew
                    sql = ""
                    sVal = Nothing
                    ' Takes the LSOutcome of the person's most recent history entry dated before
                    ' the exclusive stop bound. There is no lower date bound, so an outcome
                    ' recorded before the period can still be picked.
                    sql = "Select top 1 LSOutcome From [Consumer History] where personID = " & CStr(p.PersonID) & " AND Date < #" & CStr(Me.m_dThisStopDate) & "# Order by Date Desc"
                    sVal = Me.m_oApp.DataClient.ExecuteScalar(sql)
                    ' DBNull becomes -1 so that it fails the test below. Outcomes 0 to 4 are
                    ' tallied into E1 to E5, and DataRow finds those columns despite the lowercase
                    ' names because column lookup falls back to case-insensitive matching. Any
                    ' other value is ignored.
                    If IsDBNull(sVal) Then sVal = -1
                    If CInt(sVal) > -1 Then
                        Select Case CInt(sVal)
                            Case 0
                                dtLS("e1") += 1
                            Case 1
                                dtLS("e2") += 1
                            Case 2
                                dtLS("e3") += 1
                            Case 3
                                dtLS("e4") += 1
                            Case 4
                                dtLS("e5") += 1
                        End Select
                    End If
                End If
                Me.RaiseEventStatusBarIncreaseProgress()
            Next
            ' The Demographics row is added only now, after every person has been tallied into it.
            Me.ReportDataSet.Tables("Demographics").Rows.Add(dr)

            '* Services
            Me.RaiseEventStatusBarText("Calculating Services...")
            ' Progress is set to twenty steps, while the loop below advances it once per service
            ' ID, thirteen times in all.
            Me.RaiseEventStatusBarInitProgress(20)
            sqlAdd = ""
            sVal = Nothing
            ' One query per BFSServiceID, except that 12 and 13 share one. Each counts distinct people in this grant with a
            ' matching history entry in the period and a HistoryCodeID other than 4. A zero count
            ' writes nothing and leaves the column at its default 0.
            For iBFSServiceID = 1 To 13
                ' Services 12 and 13 are counted together under 12, so sqlAdd is empty for 13 and
                ' the length test below skips it.
                sqlAdd = "(" & iBFSServiceID & ") "
                If iBFSServiceID = 12 Then sqlAdd = "(12, 13) "
                If iBFSServiceID = 13 Then sqlAdd = ""
                If sqlAdd.Length > 0 Then
                    ' Counts distinct people with at least one matching history entry in the
                    ' period, so a person seen several times for the same service counts once. For
                    ' service 12 the IN list holds both 12 and 13.
                    sql = "SELECT Count(PersonID) from (Select DISTINCT PersonID FROM [Consumer History] WHERE HistoryCodeID <> 4 AND GrantID=" & CStr(Me.m_iGrantID) & " AND BFSServiceID in " & sqlAdd & " AND Date >= #" & CStr(Me.m_dThisStartDate) & "# And Date < #" & CStr(Me.m_dThisStopDate) & "#)"
                    sVal = Me.m_oApp.DataClient.ExecuteScalar(sql)
                    If IsDBNull(sVal) Then sVal = 0
                    ' When the count is zero, neither the service column nor, for IDs 4 to 7, the
                    ' outcome columns are written, and all of them stay 0.
                    If sVal > 0 Then
                        Select Case iBFSServiceID
                            Case 1
                                dtHistory("A2") = CInt(sVal)
                            Case 2
                                dtHistory("A3") = CInt(sVal)
                            Case 3
                                dtHistory("B2") = CInt(sVal)
                            Case 4
                                dtHistory("B3") = CInt(sVal)
                                ' Service IDs 4 to 7 each run two further counts over the same
                                ' people, split by an outcome field equal to 0 or 1. They use
                                ' ATOutcome for 4, OMOutcome for 5, CSOutcome for 6 and DLOutcome
                                ' for 7, and write the results to A2/A3, B2/B3, C2/C3 and D2/D3 of
                                ' ProgramOutcomes.
                                sql = "SELECT Count(PersonID) from (Select DISTINCT PersonID FROM [Consumer History] WHERE ATOutcome = 0 AND HistoryCodeID <> 4 AND GrantID=" & CStr(Me.m_iGrantID) & " AND BFSServiceID in " & sqlAdd & " AND Date >= #" & CStr(Me.m_dThisStartDate) & "# And Date < #" & CStr(Me.m_dThisStopDate) & "#)"
                                sVal = Me.m_oApp.DataClient.ExecuteScalar(sql)
                                dtLS("A2") = CInt(sVal)
                                sql = "SELECT Count(PersonID) from (Select DISTINCT PersonID FROM [Consumer History] WHERE ATOutcome = 1 and HistoryCodeID <> 4 AND GrantID=" & CStr(Me.m_iGrantID) & " AND BFSServiceID in " & sqlAdd & " AND Date >= #" & CStr(Me.m_dThisStartDate) & "# And Date < #" & CStr(Me.m_dThisStopDate) & "#)"
                                sVal = Me.m_oApp.DataClient.ExecuteScalar(sql)
                                dtLS("A3") = CInt(sVal)
                            Case 5
                                dtHistory("C3") = CInt(sVal)
                                sql = "SELECT Count(PersonID) from (Select DISTINCT PersonID FROM [Consumer History] WHERE OMOutcome = 0 and HistoryCodeID <> 4 AND GrantID=" & CStr(Me.m_iGrantID) & " AND BFSServiceID in " & sqlAdd & " AND Date >= #" & CStr(Me.m_dThisStartDate) & "# And Date < #" & CStr(Me.m_dThisStopDate) & "#)"
                                sVal = Me.m_oApp.DataClient.ExecuteScalar(sql)
                                dtLS("B2") = CInt(sVal)
                                sql = "SELECT Count(PersonID) from (Select DISTINCT PersonID FROM [Consumer History] WHERE OMOutcome = 1 and HistoryCodeID <> 4 AND GrantID=" & CStr(Me.m_iGrantID) & " AND BFSServiceID in " & sqlAdd & " AND Date >= #" & CStr(Me.m_dThisStartDate) & "# And Date < #" & CStr(Me.m_dThisStopDate) & "#)"
                                sVal = Me.m_oApp.DataClient.ExecuteScalar(sql)
                                dtLS("B3") = CInt(sVal)
                            Case 6
                                dtHistory("C4") = CInt(sVal)
                                sql = "SELECT Count(PersonID) from (Select DISTINCT PersonID FROM [Consumer History] WHERE CSOutcome = 0 and HistoryCodeID <> 4 AND GrantID=" & CStr(Me.m_iGrantID) & " AND BFSServiceID in " & sqlAdd & " AND Date >= #" & CStr(Me.m_dThisStartDate) & "# And Date < #" & CStr(Me.m_dThisStopDate) & "#)"
                                sVal = Me.m_oApp.DataClient.ExecuteScalar(sql)
                                dtLS("C2") = CInt(sVal)
                                sql = "SELECT Count(PersonID) from (Select DISTINCT PersonID FROM [Consumer History] WHERE CSOutcome = 1 And HistoryCodeID <> 4 AND GrantID=" & CStr(Me.m_iGrantID) & " AND BFSServiceID in " & sqlAdd & " AND Date >= #" & CStr(Me.m_dThisStartDate) & "# And Date < #" & CStr(Me.m_dThisStopDate) & "#)"
                                sVal = Me.m_oApp.DataClient.ExecuteScalar(sql)
                                dtLS("C3") = CInt(sVal)
                            Case 7
                                dtHistory("C5") = CInt(sVal)
                                sql = "SELECT Count(PersonID) from (Select DISTINCT PersonID FROM [Consumer History] WHERE DLOutcome = 0 AND HistoryCodeID <> 4 AND GrantID=" & CStr(Me.m_iGrantID) & " AND BFSServiceID in " & sqlAdd & " AND Date >= #" & CStr(Me.m_dThisStartDate) & "# And Date < #" & CStr(Me.m_dThisStopDate) & "#)"
                                sVal = Me.m_oApp.DataClient.ExecuteScalar(sql)
                                dtLS("D2") = CInt(sVal)
                                sql = "SELECT Count(PersonID) from (Select DISTINCT PersonID FROM [Consumer History] WHERE DLOutcome = 1 and HistoryCodeID <> 4 AND GrantID=" & CStr(Me.m_iGrantID) & " AND BFSServiceID in " & sqlAdd & " AND Date >= #" & CStr(Me.m_dThisStartDate) & "# And Date < #" & CStr(Me.m_dThisStopDate) & "#)"
                                sVal = Me.m_oApp.DataClient.ExecuteScalar(sql)
                                dtLS("D3") = CInt(sVal)
                            Case 8
                                dtHistory("C6") = CInt(sVal)
                            Case 9
                                dtHistory("C7") = CInt(sVal)
                            Case 10
                                dtHistory("C8") = CInt(sVal)
                            Case 11
                                dtHistory("C9") = CInt(sVal)
                            ' Case Else takes 12, whose count covers the distinct people served
                            ' by 12 or 13.
                            Case Else
                                dtHistory("C10") = CInt(sVal)
                        End Select
                    End If
                End If
                Me.RaiseEventStatusBarIncreaseProgress()
            Next
            ' D3a counts work log entries for the grant in the period whose Attendees value is
            ' above zero.
            sql = "Select Count(HID) from [Work Log] where date >=#" & CStr(Me.m_dThisStartDate) & "# and date < #" & CStr(Me.m_dThisStopDate) & "# and GrantID = " & CStr(Me.m_iGrantID) & " and Attendees is not null and Attendees > 0"
            sVal = Me.m_oApp.DataClient.ExecuteScalar(sql)
            If IsDBNull(sVal) Then sVal = 0
            If sVal > 0 Then
                dtHistory("D3a") = CInt(sVal)
            End If
            ' D3b sums Attendees over work log entries with a keyword. Its filter differs from
            ' D3a's, which looks at Attendees rather than keywordid.
            sql = "Select Sum(Attendees) from [Work Log] where date >= #" & CStr(Me.m_dThisStartDate) & "# and date <# " & CStr(Me.m_dThisStopDate) & "# and GrantID = " & CStr(Me.m_iGrantID) & " and keywordid is not null"
            sVal = Me.m_oApp.DataClient.ExecuteScalar(sql)
            If IsDBNull(sVal) Then sVal = 0
            If sVal > 0 Then
                dtHistory("D3b") = CInt(sVal)
            End If
            ' D2 counts distinct people with ServiceID 500 in the period. Unlike the service
            ' counts above, this query has no GrantID filter.
            sql = "SELECT Count(PersonID) from (Select DISTINCT PersonID FROM [Consumer History] WHERE HistoryCodeID <> 4 AND ServiceID = 500 " & " AND Date >= #" & CStr(Me.m_dThisStartDate) & "# And Date < #" & CStr(Me.m_dThisStopDate) & "#)"
            sVal = Me.m_oApp.DataClient.ExecuteScalar(sql)
            If IsDBNull(sVal) Then sVal = 0
            If sVal > 0 Then
                dtHistory("D2") = CInt(sVal)
            End If
            ' Both rows are added last. WordDump reads index 0 of each table, so it must run after
            ' this point.
            Me.ReportDataSet.Tables("TypesofServices").Rows.Add(dtHistory)
            Me.ReportDataSet.Tables("ProgramOutcomes").Rows.Add(dtLS)
            ' DoReport ignores this value. A failure surfaces as the exception rethrown below
            ' rather than as a False result.
            Return True
        Catch ex As Exception
            Throw ex
        End Try
    End Function


    ''' <summary>
    ''' Runs the two steps in a fixed order, because WordDump reads the rows that
    ''' CollectStatisticData adds. Calling with no argument leaves includeCarriedOver True.
    ''' </summary>
    Protected Overrides Sub DoReport()
        Me.RaiseEventReportStatusMessage("RSA Title VII Chapter 2 Report Started")
        '* NOTE: As per above process, the Dataset property ReportDataSet contains the information necessary to
        'populate any format required for exporting data
        Me.RaiseEventReportStatusMessage("Step 1 of 2:  Collecting Statistical Data")
        Me.CollectStatisticData()
        Me.RaiseEventReportStatusMessage("Step 2 of 2:  Creating Report")
        Me.WordDump()
        Me.RaiseEventReportStatusMessage("RSA Title VII Chapter 2 Report Finished")
    End Sub

    ''' <summary>
    ''' Copies the template, starts Word by late binding, and moves to each named bookmark in turn
    ''' to type one count at each. Each value comes from row 0 of a table, so calling this before
    ''' CollectStatisticData fails at the first Rows(0) read. Word is made visible at the end, and
    ''' the document is left open and unsaved.
    ''' </summary>
    Public Overridable Sub WordDump()
        Dim iCurPos As Integer = 0

        ' The path of the template copy returned here is the file Word opens below.
        Dim _sFile As String = Me.CreateTemplateCopy("752.doc", Nothing, True)
        Me.WordApp = CreateObject("Word.Application")

        Dim useReadingMode As Decimal = 0
        ' The installed Access version number decides whether Word's reading mode is switched off.
        ' If the number is missing, null or not numeric, useReadingMode stays 0 and the option is
        ' left unchanged.
        Dim accessVersion As Object = AccessInterop.GetAccessVersionNumber(AccessInterop.GetAccessClassName)
        If Not IsNothing(accessVersion) AndAlso Not IsDBNull(accessVersion) AndAlso IsNumeric(accessVersion) Then
            useReadingMode = CType(accessVersion, Decimal)
        End If
        If (useReadingMode > 14) Then
            'For Office2013
            Me.WordApp.Application.Options.AllowReadingMode = False
        End If

        Me.WordApp.Documents.Open(_sFile)

        ' GoTo with -1 and a name moves the selection to the bookmark of that name, and TypeText
        ' inserts the value there.
        Me.WordApp.Selection.GoTo(-1, , , "PartIIIA1")
        Me.WordApp.Selection.TypeText(CStr(Me.ReportDataSet.Tables("Demographics").Rows(iCurPos)("CarriedOver")))
        Me.WordApp.Selection.GoTo(-1, , , "PartIIIA2")
        Me.WordApp.Selection.TypeText(CStr(Me.ReportDataSet.Tables("Demographics").Rows(iCurPos)("NewThisPeriod")))
        Me.WordApp.Selection.GoTo(-1, , , "PartIIIA3")
        Dim iTotalCA As Integer = 0
        ' Computed from the two cells rather than stored in the row. For example, 12 carried over
        ' plus 30 new types 42 at PartIIIA3.
        iTotalCA = CStr(Me.ReportDataSet.Tables("Demographics").Rows(iCurPos)("CarriedOver") + Me.ReportDataSet.Tables("Demographics").Rows(iCurPos)("NewThisPeriod"))
        Me.WordApp.Selection.TypeText(CStr(iTotalCA))
        Me.WordApp.Selection.GoTo(-1, , , "PartIIIB1")
        Me.WordApp.Selection.TypeText(CStr(Me.ReportDataSet.Tables("Demographics").Rows(iCurPos)("Age_55to59")))
        Me.WordApp.Selection.GoTo(-1, , , "PartIIIB2")
        Me.WordApp.Selection.TypeText(CStr(Me.ReportDataSet.Tables("Demographics").Rows(iCurPos)("Age_60to64")))
        Me.WordApp.Selection.GoTo(-1, , , "PartIIIB3")
        Me.WordApp.Selection.TypeText(CStr(Me.ReportDataSet.Tables("Demographics").Rows(iCurPos)("Age_65to69")))
        Me.WordApp.Selection.GoTo(-1, , , "PartIIIB4")
        Me.WordApp.Selection.TypeText(CStr(Me.ReportDataSet.Tables("Demographics").Rows(iCurPos)("Age_70to74")))
        Me.WordApp.Selection.GoTo(-1, , , "PartIIIB5")
        Me.WordApp.Selection.TypeText(CStr(Me.ReportDataSet.Tables("Demographics").Rows(iCurPos)("Age_75to79")))
        Me.WordApp.Selection.GoTo(-1, , , "PartIIIB6")
        Me.WordApp.Selection.TypeText(CStr(Me.ReportDataSet.Tables("Demographics").Rows(iCurPos)("Age_80to84")))
        Me.WordApp.Selection.GoTo(-1, , , "PartIIIB7")
        Me.WordApp.Selection.TypeText(CStr(Me.ReportDataSet.Tables("Demographics").Rows(iCurPos)("Age_85to89")))
        Me.WordApp.Selection.GoTo(-1, , , "PartIIIB8")
        Me.WordApp.Selection.TypeText(CStr(Me.ReportDataSet.Tables("Demographics").Rows(iCurPos)("Age_90to94")))
        Me.WordApp.Selection.GoTo(-1, , , "PartIIIB9")
        Me.WordApp.Selection.TypeText(CStr(Me.ReportDataSet.Tables("Demographics").Rows(iCurPos)("Age_95to99")))
        Me.WordApp.Selection.GoTo(-1, , , "PartIIIB10")
        Me.WordApp.Selection.TypeText(CStr(Me.ReportDataSet.Tables("Demographics").Rows(iCurPos)("Age_Over100")))
        Me.WordApp.Selection.GoTo(-1, , , "PartIIIB11")
        Me.WordApp.Selection.TypeText(CStr(Me.ReportDataSet.Tables("Demographics").Rows(iCurPos)("Age_Total")))
        Me.WordApp.Selection.GoTo(-1, , , "PartIIIC1")
        Me.WordApp.Selection.TypeText(CStr(Me.ReportDataSet.Tables("Demographics").Rows(iCurPos)("Gender_Female")))
        Me.WordApp.Selection.GoTo(-1, , , "PartIIIC2")
        Me.WordApp.Selection.TypeText(CStr(Me.ReportDataSet.Tables("Demographics").Rows(iCurPos)("Gender_Male")))
        Me.WordApp.Selection.GoTo(-1, , , "PartIIIC3")
        Me.WordApp.Selection.TypeText(CStr(Me.ReportDataSet.Tables("Demographics").Rows(iCurPos)("Gender_Total")))
        Me.WordApp.Selection.GoTo(-1, , , "PartIIID1")
        Me.WordApp.Selection.TypeText(CStr(Me.ReportDataSet.Tables("Demographics").Rows(iCurPos)("Race_Hispanic")))
        Me.WordApp.Selection.GoTo(-1, , , "PartIIID2")
        Me.WordApp.Selection.TypeText(CStr(Me.ReportDataSet.Tables("Demographics").Rows(iCurPos)("Race_Indian")))
        Me.WordApp.Selection.GoTo(-1, , , "PartIIID3")
        Me.WordApp.Selection.TypeText(CStr(Me.ReportDataSet.Tables("Demographics").Rows(iCurPos)("Race_Asian")))
        Me.WordApp.Selection.GoTo(-1, , , "PartIIID4")
        Me.WordApp.Selection.TypeText(CStr(Me.ReportDataSet.Tables("Demographics").Rows(iCurPos)("Race_Black")))
        Me.WordApp.Selection.GoTo(-1, , , "PartIIID5")
        Me.WordApp.Selection.TypeText(CStr(Me.ReportDataSet.Tables("Demographics").Rows(iCurPos)("Race_Pacific")))
        Me.WordApp.Selection.GoTo(-1, , , "PartIIID6")
        Me.WordApp.Selection.TypeText(CStr(Me.ReportDataSet.Tables("Demographics").Rows(iCurPos)("Race_White")))
        Me.WordApp.Selection.GoTo(-1, , , "PartIIID7")
        Me.WordApp.Selection.TypeText(CStr(Me.ReportDataSet.Tables("Demographics").Rows(iCurPos)("Race_TwoOrMore")))
        Me.WordApp.Selection.GoTo(-1, , , "PartIIID8")
        Me.WordApp.Selection.TypeText(CStr(Me.ReportDataSet.Tables("Demographics").Rows(iCurPos)("Race_Other")))
        Me.WordApp.Selection.GoTo(-1, , , "PartIIID9")
        Me.WordApp.Selection.TypeText(CStr(Me.ReportDataSet.Tables("Demographics").Rows(iCurPos)("Race_Total")))
        Me.WordApp.Selection.GoTo(-1, , , "PartIIIE1")
        ' The bookmark order differs from the column order. E1 receives TotallyBlind (mapped value
        ' 3), E2 LegallyBlind (value 1) and E3 SevereVisual (value 2).
        Me.WordApp.Selection.TypeText(CStr(Me.ReportDataSet.Tables("Demographics").Rows(iCurPos)("Degree_TotallyBlind")))
        Me.WordApp.Selection.GoTo(-1, , , "PartIIIE2")
        Me.WordApp.Selection.TypeText(CStr(Me.ReportDataSet.Tables("Demographics").Rows(iCurPos)("Degree_LegallyBlind")))
        Me.WordApp.Selection.GoTo(-1, , , "PartIIIE3")
        Me.WordApp.Selection.TypeText(CStr(Me.ReportDataSet.Tables("Demographics").Rows(iCurPos)("Degree_SevereVisual")))
        Me.WordApp.Selection.GoTo(-1, , , "PartIIIE4")
        Me.WordApp.Selection.TypeText(CStr(Me.ReportDataSet.Tables("Demographics").Rows(iCurPos)("Degree_Total")))
        Me.WordApp.Selection.GoTo(-1, , , "PartIIIF1")
        Me.WordApp.Selection.TypeText(CStr(Me.ReportDataSet.Tables("Demographics").Rows(iCurPos)("MajorCause_Macular")))
        Me.WordApp.Selection.GoTo(-1, , , "PartIIIF2")
        Me.WordApp.Selection.TypeText(CStr(Me.ReportDataSet.Tables("Demographics").Rows(iCurPos)("MajorCause_Diabetes")))
        Me.WordApp.Selection.GoTo(-1, , , "PartIIIF3")
        Me.WordApp.Selection.TypeText(CStr(Me.ReportDataSet.Tables("Demographics").Rows(iCurPos)("MajorCause_Glaucoma")))
        Me.WordApp.Selection.GoTo(-1, , , "PartIIIF4")
        Me.WordApp.Selection.TypeText(CStr(Me.ReportDataSet.Tables("Demographics").Rows(iCurPos)("MajorCause_Cataracts")))
        Me.WordApp.Selection.GoTo(-1, , , "PartIIIF5")
        Me.WordApp.Selection.TypeText(CStr(Me.ReportDataSet.Tables("Demographics").Rows(iCurPos)("MajorCause_Other")))
        Me.WordApp.Selection.GoTo(-1, , , "PartIIIF6")
        Me.WordApp.Selection.TypeText(CStr(Me.ReportDataSet.Tables("Demographics").Rows(iCurPos)("MajorCause_Total")))
        Me.WordApp.Selection.GoTo(-1, , , "PartIIIG1")
        Me.WordApp.Selection.TypeText(CStr(Me.ReportDataSet.Tables("Demographics").Rows(iCurPos)("OtherImpairments_Hearing")))
        Me.WordApp.Selection.GoTo(-1, , , "PartIIIG2")
        Me.WordApp.Selection.TypeText(CStr(Me.ReportDataSet.Tables("Demographics").Rows(iCurPos)("OtherImpairments_Diabetes")))
        Me.WordApp.Selection.GoTo(-1, , , "PartIIIG3")
        Me.WordApp.Selection.TypeText(CStr(Me.ReportDataSet.Tables("Demographics").Rows(iCurPos)("OtherImpairments_Cardiovascular")))
        Me.WordApp.Selection.GoTo(-1, , , "PartIIIG4")
        Me.WordApp.Selection.TypeText(CStr(Me.ReportDataSet.Tables("Demographics").Rows(iCurPos)("OtherImpairments_Cancer")))
        Me.WordApp.Selection.GoTo(-1, , , "PartIIIG5")
        Me.WordApp.Selection.TypeText(CStr(Me.ReportDataSet.Tables("Demographics").Rows(iCurPos)("OtherImpairments_Bone")))
        Me.WordApp.Selection.GoTo(-1, , , "PartIIIG6")
        Me.WordApp.Selection.TypeText(CStr(Me.ReportDataSet.Tables("Demographics").Rows(iCurPos)("OtherImpairments_Alzheimers")))
        Me.WordApp.Selection.GoTo(-1, , , "PartIIIG7")
        Me.WordApp.Selection.TypeText(CStr(Me.ReportDataSet.Tables("Demographics").Rows(iCurPos)("OtherImpairments_Depression")))
        Me.WordApp.Selection.GoTo(-1, , , "PartIIIG8")
        Me.WordApp.Selection.TypeText(CStr(Me.ReportDataSet.Tables("Demographics").Rows(iCurPos)("OtherImpairments_OtherGeriatric")))
        Me.WordApp.Selection.GoTo(-1, , , "PartIIIH1")
        Me.WordApp.Selection.TypeText(CStr(Me.ReportDataSet.Tables("Demographics").Rows(iCurPos)("Setting_Private")))
        Me.WordApp.Selection.GoTo(-1, , , "PartIIIH2")
        Me.WordApp.Selection.TypeText(CStr(Me.ReportDataSet.Tables("Demographics").Rows(iCurPos)("Setting_Community")))
        Me.WordApp.Selection.GoTo(-1, , , "PartIIIH3")
        Me.WordApp.Selection.TypeText(CStr(Me.ReportDataSet.Tables("Demographics").Rows(iCurPos)("Setting_Assisted")))
        Me.WordApp.Selection.GoTo(-1, , , "PartIIIH4")
        Me.WordApp.Selection.TypeText(CStr(Me.ReportDataSet.Tables("Demographics").Rows(iCurPos)("Setting_NursingHome")))
        Me.WordApp.Selection.GoTo(-1, , , "PartIIIH5")
        Me.WordApp.Selection.TypeText(CStr(Me.ReportDataSet.Tables("Demographics").Rows(iCurPos)("Setting_Homeless")))
        Me.WordApp.Selection.GoTo(-1, , , "PartIIIH6")
        Me.WordApp.Selection.TypeText(CStr(Me.ReportDataSet.Tables("Demographics").Rows(iCurPos)("Setting_Total")))
        ' The referral bookmarks follow their own order, not the ReferralID numbering. For
        ' example, PartIIII5 receives the VA count (ID 7) and PartIIII12 receives Self (ID 5).
        Me.WordApp.Selection.GoTo(-1, , , "PartIIII1")
        Me.WordApp.Selection.TypeText(CStr(Me.ReportDataSet.Tables("Demographics").Rows(iCurPos)("Referral_EyeCare")))
        Me.WordApp.Selection.GoTo(-1, , , "PartIIII2")
        Me.WordApp.Selection.TypeText(CStr(Me.ReportDataSet.Tables("Demographics").Rows(iCurPos)("Referral_Physician")))
        Me.WordApp.Selection.GoTo(-1, , , "PartIIII3")
        Me.WordApp.Selection.TypeText(CStr(Me.ReportDataSet.Tables("Demographics").Rows(iCurPos)("Referral_StateVR")))
        Me.WordApp.Selection.GoTo(-1, , , "PartIIII4")
        Me.WordApp.Selection.TypeText(CStr(Me.ReportDataSet.Tables("Demographics").Rows(iCurPos)("Referral_Government")))
        Me.WordApp.Selection.GoTo(-1, , , "PartIIII5")
        Me.WordApp.Selection.TypeText(CStr(Me.ReportDataSet.Tables("Demographics").Rows(iCurPos)("Referral_VA")))
        Me.WordApp.Selection.GoTo(-1, , , "PartIIII6")
        Me.WordApp.Selection.TypeText(CStr(Me.ReportDataSet.Tables("Demographics").Rows(iCurPos)("Referral_Senior")))
        Me.WordApp.Selection.GoTo(-1, , , "PartIIII7")
        Me.WordApp.Selection.TypeText(CStr(Me.ReportDataSet.Tables("Demographics").Rows(iCurPos)("Referral_AssistedLiving")))
        Me.WordApp.Selection.GoTo(-1, , , "PartIIII8")
        Me.WordApp.Selection.TypeText(CStr(Me.ReportDataSet.Tables("Demographics").Rows(iCurPos)("Referral_NursingHome")))
        Me.WordApp.Selection.GoTo(-1, , , "PartIIII9")
        Me.WordApp.Selection.TypeText(CStr(Me.ReportDataSet.Tables("Demographics").Rows(iCurPos)("Referral_FaithBased")))
        Me.WordApp.Selection.GoTo(-1, , , "PartIIII10")
        Me.WordApp.Selection.TypeText(CStr(Me.ReportDataSet.Tables("Demographics").Rows(iCurPos)("Referral_IndependentLiving")))
        Me.WordApp.Selection.GoTo(-1, , , "PartIIII11")
        Me.WordApp.Selection.TypeText(CStr(Me.ReportDataSet.Tables("Demographics").Rows(iCurPos)("Referral_Family")))
        Me.WordApp.Selection.GoTo(-1, , , "PartIIII12")
        Me.WordApp.Selection.TypeText(CStr(Me.ReportDataSet.Tables("Demographics").Rows(iCurPos)("Referral_Self")))
        Me.WordApp.Selection.GoTo(-1, , , "PartIIII13")
        Me.WordApp.Selection.TypeText(CStr(Me.ReportDataSet.Tables("Demographics").Rows(iCurPos)("Referral_Other")))
        Me.WordApp.Selection.GoTo(-1, , , "PartIIII14")
        Me.WordApp.Selection.TypeText(CStr(Me.ReportDataSet.Tables("Demographics").Rows(iCurPos)("Referral_Total")))

        ' Part IV bookmark names are offset from the column names. PartIVB1 receives column B2,
        ' PartIVB2 receives B3, and PartIVC10 receives C10, which holds the combined count for
        ' service IDs 12 and 13.
        Me.WordApp.Selection.GoTo(-1, , , "PartIVA2")
        Me.WordApp.Selection.TypeText(CStr(Me.ReportDataSet.Tables("TypesofServices").Rows(iCurPos)("A2")))
        Me.WordApp.Selection.GoTo(-1, , , "PartIVA3")
        Me.WordApp.Selection.TypeText(CStr(Me.ReportDataSet.Tables("TypesofServices").Rows(iCurPos)("A3")))
        Me.WordApp.Selection.GoTo(-1, , , "PartIVB1")
        Me.WordApp.Selection.TypeText(CStr(Me.ReportDataSet.Tables("TypesofServices").Rows(iCurPos)("B2")))
        Me.WordApp.Selection.GoTo(-1, , , "PartIVB2")
        Me.WordApp.Selection.TypeText(CStr(Me.ReportDataSet.Tables("TypesofServices").Rows(iCurPos)("B3")))
        Me.WordApp.Selection.GoTo(-1, , , "PartIVC3")
        Me.WordApp.Selection.TypeText(CStr(Me.ReportDataSet.Tables("TypesofServices").Rows(iCurPos)("C3")))
        Me.WordApp.Selection.GoTo(-1, , , "PartIVC4")
        Me.WordApp.Selection.TypeText(CStr(Me.ReportDataSet.Tables("TypesofServices").Rows(iCurPos)("C4")))
        Me.WordApp.Selection.GoTo(-1, , , "PartIVC5")
        Me.WordApp.Selection.TypeText(CStr(Me.ReportDataSet.Tables("TypesofServices").Rows(iCurPos)("C5")))
        Me.WordApp.Selection.GoTo(-1, , , "PartIVC6")
        Me.WordApp.Selection.TypeText(CStr(Me.ReportDataSet.Tables("TypesofServices").Rows(iCurPos)("C6")))
        Me.WordApp.Selection.GoTo(-1, , , "PartIVC7")
        Me.WordApp.Selection.TypeText(CStr(Me.ReportDataSet.Tables("TypesofServices").Rows(iCurPos)("C7")))
        Me.WordApp.Selection.GoTo(-1, , , "PartIVC8")
        Me.WordApp.Selection.TypeText(CStr(Me.ReportDataSet.Tables("TypesofServices").Rows(iCurPos)("C8")))
        Me.WordApp.Selection.GoTo(-1, , , "PartIVC9")
        Me.WordApp.Selection.TypeText(CStr(Me.ReportDataSet.Tables("TypesofServices").Rows(iCurPos)("C9")))
        Me.WordApp.Selection.GoTo(-1, , , "PartIVC10")
        Me.WordApp.Selection.TypeText(CStr(Me.ReportDataSet.Tables("TypesofServices").Rows(iCurPos)("C10")))
        Me.WordApp.Selection.GoTo(-1, , , "PartIVD2")
        Me.WordApp.Selection.TypeText(CStr(Me.ReportDataSet.Tables("TypesofServices").Rows(iCurPos)("D2")))
        Me.WordApp.Selection.GoTo(-1, , , "PartIVD3a")
        Me.WordApp.Selection.TypeText(CStr(Me.ReportDataSet.Tables("TypesofServices").Rows(iCurPos)("D3a")))
        Me.WordApp.Selection.GoTo(-1, , , "PartIVD3b")
        Me.WordApp.Selection.TypeText(CStr(Me.ReportDataSet.Tables("TypesofServices").Rows(iCurPos)("D3b")))

        ' Each Part VI group pairs one service count from TypesofServices with that service's two
        ' outcome counts. Group A uses B3 (service 4), group B uses C3 (service 5), group C uses
        ' C4 (service 6) and group D uses C5 (service 7).
        Me.WordApp.Selection.GoTo(-1, , , "PartVIA1")
        Me.WordApp.Selection.TypeText(CStr(Me.ReportDataSet.Tables("TypesofServices").Rows(iCurPos)("B3")))
        Me.WordApp.Selection.GoTo(-1, , , "PartVIA2")
        Me.WordApp.Selection.TypeText(CStr(Me.ReportDataSet.Tables("ProgramOutcomes").Rows(iCurPos)("A2")))
        Me.WordApp.Selection.GoTo(-1, , , "PartVIA3")
        Me.WordApp.Selection.TypeText(CStr(Me.ReportDataSet.Tables("ProgramOutcomes").Rows(iCurPos)("A3")))
        Me.WordApp.Selection.GoTo(-1, , , "PartVIB1")
        Me.WordApp.Selection.TypeText(CStr(Me.ReportDataSet.Tables("TypesofServices").Rows(iCurPos)("C3")))
        Me.WordApp.Selection.GoTo(-1, , , "PartVIB2")
        Me.WordApp.Selection.TypeText(CStr(Me.ReportDataSet.Tables("ProgramOutcomes").Rows(iCurPos)("B2")))
        Me.WordApp.Selection.GoTo(-1, , , "PartVIB3")
        Me.WordApp.Selection.TypeText(CStr(Me.ReportDataSet.Tables("ProgramOutcomes").Rows(iCurPos)("B3")))
        Me.WordApp.Selection.GoTo(-1, , , "PartVIC1")
        Me.WordApp.Selection.TypeText(CStr(Me.ReportDataSet.Tables("TypesofServices").Rows(iCurPos)("C4")))
        Me.WordApp.Selection.GoTo(-1, , , "PartVIC2")
        Me.WordApp.Selection.TypeText(CStr(Me.ReportDataSet.Tables("ProgramOutcomes").Rows(iCurPos)("C2")))
        Me.WordApp.Selection.GoTo(-1, , , "PartVIC3")
        Me.WordApp.Selection.TypeText(CStr(Me.ReportDataSet.Tables("ProgramOutcomes").Rows(iCurPos)("C3")))
        Me.WordApp.Selection.GoTo(-1, , , "PartVID1")
        Me.WordApp.Selection.TypeText(CStr(Me.ReportDataSet.Tables("TypesofServices").Rows(iCurPos)("C5")))
        Me.WordApp.Selection.GoTo(-1, , , "PartVID2")
        Me.WordApp.Selection.TypeText(CStr(Me.ReportDataSet.Tables("ProgramOutcomes").Rows(iCurPos)("D2")))
        Me.WordApp.Selection.GoTo(-1, , , "PartVID3")
        Me.WordApp.Selection.TypeText(CStr(Me.ReportDataSet.Tables("ProgramOutcomes").Rows(iCurPos)("D3")))

        ' E1 to E5 hold the tallies of each tallied person's latest LSOutcome values 0 to 4.
        Me.WordApp.Selection.GoTo(-1, , , "PartVIE1")
        Me.WordApp.Selection.TypeText(CStr(Me.ReportDataSet.Tables("ProgramOutcomes").Rows(iCurPos)("E1")))
        Me.WordApp.Selection.GoTo(-1, , , "PartVIE2")
        Me.WordApp.Selection.TypeText(CStr(Me.ReportDataSet.Tables("ProgramOutcomes").Rows(iCurPos)("E2")))
        Me.WordApp.Selection.GoTo(-1, , , "PartVIE3")
        Me.WordApp.Selection.TypeText(CStr(Me.ReportDataSet.Tables("ProgramOutcomes").Rows(iCurPos)("E3")))
        Me.WordApp.Selection.GoTo(-1, , , "PartVIE4")
        Me.WordApp.Selection.TypeText(CStr(Me.ReportDataSet.Tables("ProgramOutcomes").Rows(iCurPos)("E4")))
        Me.WordApp.Selection.GoTo(-1, , , "PartVIE5")
        Me.WordApp.Selection.TypeText(CStr(Me.ReportDataSet.Tables("ProgramOutcomes").Rows(iCurPos)("E5")))

        ' Word becomes visible only after every bookmark has been filled.
        Me.WordApp.Visible = True
        Try
            ' When SplitSpecial is 0, the view type is set on the active pane; otherwise it is set
            ' on the window's view. Any failure here is swallowed, so the document stays filled
            ' and visible either way.
            If WordApp.ActiveWindow.View.SplitSpecial = 0 Then
                WordApp.ActiveWindow.ActivePane.View.Type = 3
            Else
                WordApp.ActiveWindow.View.Type = 3
            End If
        Catch ex As Exception
            'Don't know why this occasionally fails, but its only a silly view.
        End Try
    End Sub

#End Region
End Class
