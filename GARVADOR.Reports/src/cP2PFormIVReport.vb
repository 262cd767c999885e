' Builds a one-row summary of service counts and hours for a chosen period and types it into a
' Word copy of the "Form IV.dot" template at named bookmarks. The constructor reads the start and
' stop dates from the report arguments, makes the stop date exclusive and creates the empty
' FormIVData table. DoReport then runs three steps in a fixed order. ClearBadData deletes junction
' rows that have a null PersonID. CalculateServices queries the Work Log, Consumer History and
' People-Services-Referrals Junction tables and adds one row. WordDump reads row 0 of that table,
' so it needs CalculateServices to have succeeded first.
#Region " Using "

Imports System.Data.SqlClient
Imports GARVADOR.Core

#End Region

<System.CLSCompliant(False)> _
Public Class cP2PFormIVReport
	Inherits cReportBase

#Region " Class Member Declarations "

    ''' <summary>
    ''' Inclusive lower bound of the reporting period; every query compares dates with "&gt;="
    ''' against this value.
    ''' </summary>
    Protected m_dThisStartDate As Date
	''' <summary>
	''' Exclusive upper bound: the user's StopDate plus one day, so queries use "&lt;" and still
	''' take in the whole last day.
	''' </summary>
	Protected m_dThisStopDate As Date
    ''' <summary>
    ''' Start of the year before the current period, one year before m_dLastStopDate.
    ''' </summary>
    Protected m_dLastStartDate As Date
    Protected m_dLastStopDate As Date
    Protected m_dsFormIV As DataSet
    Protected m_oPeople As cColPerson
    Protected m_iUserID As Integer
    Protected m_iAnonymousID As Integer

#End Region

#Region " Class Property Declarations "

    ''' <summary>
    ''' Tells the report framework this report produces no mailing list.
    ''' </summary>
    Public Overrides ReadOnly Property MailingListSupported() As Boolean
        Get
            Return False
        End Get
    End Property


    ''' <summary>
    ''' Exposes the table after DoReport has run; before CalculateServices it holds an empty
    ''' FormIVData table with no rows.
    ''' </summary>
    Public ReadOnly Property dsFormIV() As DataSet
        Get
            Return m_dsFormIV
        End Get
    End Property

#End Region

#Region " Public Methods "

	''' <summary>
	''' The form the Manager calls with the path chosen for the document. The report leaves
	''' the filled document open in Word for the user to save, so the path is not used.
	''' </summary>
	Public Sub New(ByVal _oApp As IApplication, ByVal _sDocPath As String, ByVal _oReportArgs As System.Collections.Specialized.NameValueCollection)
		Me.New(_oApp, _oReportArgs)
	End Sub

	Public Sub New( _
	  ByVal _oApp As IApplication, _
	  ByRef _oReportArgs As Specialized.NameValueCollection)

		' The base constructor is expected to store the arguments in m_oReportArgs, which the next
		' lines read.
		MyBase.New(_oApp, _oReportArgs)

		' CDate parses the argument text with the current culture; a value it cannot convert
		' throws here and the report is never built.
		m_dThisStartDate = CDate(m_oReportArgs.Get("StartDate"))
		' Adding a day turns an inclusive end date into an exclusive bound. A StopDate of day D
		' becomes midnight of D+1, so a Work Log row dated late on D still passes "Date < stop".
		' WordDump subtracts the day again for display.
		m_dThisStopDate = CDate(m_oReportArgs.Get("StopDate")).AddDays(1)

		m_iUserID = _oApp.User.UserID
        m_iAnonymousID = m_oApp.AnonPersonID

        ' The previous period is the year that ends where this one starts. A start of day S gives
        ' a previous stop of S and a previous start of S minus one year.
        m_dLastStopDate = m_dThisStartDate
        m_dLastStartDate = m_dLastStopDate.AddYears(-1)

        With Me
            .m_oPeople = New cColPerson(_oApp.DataClient, False)

            ' The DataSet must exist before BuildDataSet, which adds its table straight into
            ' m_dsFormIV.
            m_dsFormIV = New DataSet()
            BuildDataSet()
        End With

	End Sub


    ''' <summary>
    ''' Creates the FormIVData schema only; rows are added by CalculateServices. The column names
    ''' must match both the keys CalculateServices writes and the bookmark names WordDump reads.
    ''' </summary>
    Private Sub BuildDataSet()

        Dim dt As New DataTable

        dt.TableName = "FormIVData"
        With dt.Columns
            ' Defaults matter because CalculateServices fills the row piecemeal. Any column it
            ' never sets keeps "" or 0, so WordDump prints "0" rather than failing on DBNull.
            .Add("DateRange", System.Type.GetType("System.String")).DefaultValue = ""
            .Add("ContactPerson", System.Type.GetType("System.String")).DefaultValue = ""
            .Add("CenterName", System.Type.GetType("System.String")).DefaultValue = ""
            .Add("ContactPhone", System.Type.GetType("System.String")).DefaultValue = ""
            ' Headcount columns are Int32, while unit columns are Decimal because they hold summed
            ' or multiplied hours that can be fractional.
            .Add("EdUnits", System.Type.GetType("System.Int32")).DefaultValue = 0
            .Add("EdPeople", System.Type.GetType("System.Int32")).DefaultValue = 0
            .Add("IRUnitsP2P", System.Type.GetType("System.Decimal")).DefaultValue = 0
            .Add("IRUnitsMSC", System.Type.GetType("System.Decimal")).DefaultValue = 0
            .Add("IRUnitsNYSCares", System.Type.GetType("System.Decimal")).DefaultValue = 0
            .Add("TrainingUnitsP2P", System.Type.GetType("System.Decimal")).DefaultValue = 0
            .Add("TrainingUnitsMSC", System.Type.GetType("System.Decimal")).DefaultValue = 0
            .Add("TrainingUnitsHealthCareNotebook", System.Type.GetType("System.Decimal")).DefaultValue = 0
            .Add("TrainingUnitsCommunityBuilding", System.Type.GetType("System.Decimal")).DefaultValue = 0
            .Add("TrainingUnitsNYSCares", System.Type.GetType("System.Decimal")).DefaultValue = 0
            .Add("OtherUnits", System.Type.GetType("System.Decimal")).DefaultValue = 0
            .Add("IRPeopleP2P", System.Type.GetType("System.Int32")).DefaultValue = 0
            .Add("IRPeopleMSC", System.Type.GetType("System.Int32")).DefaultValue = 0
            .Add("IRPeopleNYSCares", System.Type.GetType("System.Int32")).DefaultValue = 0
            .Add("TrainingPeopleP2P", System.Type.GetType("System.Int32")).DefaultValue = 0
            .Add("TrainingPeopleMSC", System.Type.GetType("System.Int32")).DefaultValue = 0
            .Add("TrainingPeopleHealthCareNotebook", System.Type.GetType("System.Int32")).DefaultValue = 0
            .Add("TrainingPeopleCommunityBuilding", System.Type.GetType("System.Int32")).DefaultValue = 0
            .Add("TrainingPeopleNYSCares", System.Type.GetType("System.Int32")).DefaultValue = 0
            .Add("OtherPeople", System.Type.GetType("System.Int32")).DefaultValue = 0

        End With
        ' Adding the table to the shared DataSet is what lets CalculateServices and WordDump find
        ' it by the name "FormIVData".
        m_dsFormIV.Tables.Add(dt)


    End Sub

    ''' <summary>
    ''' Fills the Word document in two parts. Header values come from their own queries inside a
    ''' Try. Each count comes from row 0 of FormIVData and is typed at the bookmark with the same
    ''' name as the column.
    ''' </summary>
    Public Sub WordDump()
        ' Word's WdGoToItem value for bookmarks, declared locally so Selection.GoTo can be called
        ' without a Word interop reference.
        Const wdGoToBookmark As Integer = -1
        ' Only one row is ever added, so index 0 is the single result row; an empty table makes
        ' the first Rows(grantnum) lookup throw.
        Dim grantnum As Integer = 0
		' The template is copied first and the copy is opened, so typed values go into the copy's
		' path returned here.
		Dim TempFileName As String = MyBase.CreateTemplateCopy("Form IV.dot", Nothing, True)

		' Word is started through COM by its ProgID; WordDump does not close it, which leaves the
		' filled document open for the user.
		WordApp = CreateObject("Word.Application")

		Dim accessVersion As Decimal
		' The installed Access version is used as a proxy for the Office version; a null, DBNull
		' or non-numeric result leaves accessVersion at 0.
		Dim accessVersionNum As Object = AccessInterop.GetAccessVersionNumber(AccessInterop.GetAccessClassName())
		If IsNothing(accessVersionNum) OrElse IsDBNull(accessVersionNum) Then
			accessVersionNum = 0
		End If
		If IsNumeric(accessVersionNum) Then
			accessVersion = accessVersionNum
		End If

		' For versions above 14 the reading-mode option is turned off before opening, so the
		' document opens in a layout where the user can edit it.
		If accessVersion > 14 Then
			WordApp.Application.Options.AllowReadingMode = False
		End If
		WordApp.Documents.Open(TempFileName)

		' The window is hidden while text is typed and shown again only after the last bookmark.
		With WordApp

			' Main Page

			.activewindow.visible = False

			'this goes at the top and bottom
			'of every 2000 form.
			Try
				' Only this header block is inside Try. A missing header bookmark or a failed
				' lookup skips the rest of the header silently, while the counts below still run.
				.ActiveDocument.Bookmarks("CenterName").Select()
				Dim CenterName As Object
				Dim sSQL As String

				' Takes the first CenterName from Site Profile with no ordering, so one row is
				' assumed.
				sSQL = "SELECT Top 1 [Site Profile].CenterName " & _
				  "FROM [Site Profile]"

				CenterName = m_oApp.DataClient.ExecuteScalar(sSQL)

				' DBNull is replaced by a single space so TypeText always receives a string.
				If IsDBNull(CenterName) Then
					CenterName = " "
				End If

				.selection.Typetext(CenterName)


				.ActiveDocument.Bookmarks("DateRange").Select()
				' The range is shown with the user's original stop date (exclusive bound minus one
				' day), formatted by CStr with current culture settings.
				.selection.Typetext((CStr(m_dThisStartDate) & "-" & CStr(m_dThisStopDate.AddDays(-1))))


				.ActiveDocument.Bookmarks("ContactPerson").Select()
				' The contact person is the logged-in user's name, looked up by UserID.
				.selection.Typetext(cDatabaseUser.GetName(m_oApp.DataClient, m_oApp.User.UserID, False))

			Catch
			End Try

			'individual services section -----------------------

			.Selection.GoTo(wdGoToBookmark, , , "IRPeopleP2P")
			' GoTo is called positionally, skipping the Which and Count arguments, with the
			' bookmark name as the fourth argument. CStr formats Int32 and Decimal values with the
			' current culture.
			.Selection.TypeText(CStr(dsFormIV.Tables("FormIVData").Rows(grantnum)("IRPeopleP2P")))

			.Selection.GoTo(wdGoToBookmark, , , "IRUnitsP2P")
			.Selection.TypeText(CStr(dsFormIV.Tables("FormIVData").Rows(grantnum)("IRUnitsP2P")))

			.Selection.GoTo(wdGoToBookmark, , , "IRPeopleMSC")
			.Selection.TypeText(CStr(dsFormIV.Tables("FormIVData").Rows(grantnum)("IRPeopleMSC")))

			.Selection.GoTo(wdGoToBookmark, , , "IRUnitsMSC")
			.Selection.TypeText(CStr(dsFormIV.Tables("FormIVData").Rows(grantnum)("IRUnitsMSC")))

			.Selection.GoTo(wdGoToBookmark, , , "IRPeopleNYSCares")
			.Selection.TypeText(CStr(dsFormIV.Tables("FormIVData").Rows(grantnum)("IRPeopleNYSCares")))

			.Selection.GoTo(wdGoToBookmark, , , "IRUnitsNYSCares")
			.Selection.TypeText(CStr(dsFormIV.Tables("FormIVData").Rows(grantnum)("IRUnitsNYSCares")))

			.Selection.GoTo(wdGoToBookmark, , , "TrainingPeopleP2P")
			.Selection.TypeText(CStr(dsFormIV.Tables("FormIVData").Rows(grantnum)("TrainingPeopleP2P")))

			.Selection.GoTo(wdGoToBookmark, , , "TrainingUnitsP2P")
			.Selection.TypeText(CStr(dsFormIV.Tables("FormIVData").Rows(grantnum)("TrainingUnitsP2P")))

			.Selection.GoTo(wdGoToBookmark, , , "TrainingPeopleMSC")
			.Selection.TypeText(CStr(dsFormIV.Tables("FormIVData").Rows(grantnum)("TrainingPeopleMSC")))

			.Selection.GoTo(wdGoToBookmark, , , "TrainingUnitsMSC")
			.Selection.TypeText(CStr(dsFormIV.Tables("FormIVData").Rows(grantnum)("TrainingUnitsMSC")))

			.Selection.GoTo(wdGoToBookmark, , , "TrainingPeopleNYSCares")
			.Selection.TypeText(CStr(dsFormIV.Tables("FormIVData").Rows(grantnum)("TrainingPeopleNYSCares")))

			.Selection.GoTo(wdGoToBookmark, , , "TrainingUnitsNYSCares")
			.Selection.TypeText(CStr(dsFormIV.Tables("FormIVData").Rows(grantnum)("TrainingUnitsNYSCares")))

			.Selection.GoTo(wdGoToBookmark, , , "OtherPeople")
			.Selection.TypeText(CStr(dsFormIV.Tables("FormIVData").Rows(grantnum)("OtherPeople")))

			.Selection.GoTo(wdGoToBookmark, , , "OtherUnits")
			.Selection.TypeText(CStr(dsFormIV.Tables("FormIVData").Rows(grantnum)("OtherUnits")))

			' Fields are filled by bookmark name, so the order of these calls does not have to
			' match the column order.
			.Selection.GoTo(wdGoToBookmark, , , "TrainingPeopleHealthCareNotebook")
			.Selection.TypeText(CStr(dsFormIV.Tables("FormIVData").Rows(grantnum)("TrainingPeopleHealthCareNotebook")))

			.Selection.GoTo(wdGoToBookmark, , , "TrainingUnitsHealthCareNotebook")
			.Selection.TypeText(CStr(dsFormIV.Tables("FormIVData").Rows(grantnum)("TrainingUnitsHealthCareNotebook")))

			.Selection.GoTo(wdGoToBookmark, , , "TrainingPeopleCommunityBuilding")
			.Selection.TypeText(CStr(dsFormIV.Tables("FormIVData").Rows(grantnum)("TrainingPeopleCommunityBuilding")))

			.Selection.GoTo(wdGoToBookmark, , , "TrainingUnitsCommunityBuilding")
			.Selection.TypeText(CStr(dsFormIV.Tables("FormIVData").Rows(grantnum)("TrainingUnitsCommunityBuilding")))

			' Showing the window here is the signal that filling is complete.
			.activewindow.visible = True

		End With

	End Sub

	''' <summary>
	''' Builds one DataRow by looping over ids 0 to 4 and adds it to FormIVData only after every
	''' pass succeeds. Any exception is rethrown, so no partial row is stored. Each query adds the
	''' date window as literals through FormatDate.
	''' </summary>
	Private Function CalculateServices() As Boolean

		Dim Success As Boolean = False

		Try

			Me.RaiseEventStatusBarText("Calculating Individual Services")

			' The progress maximum of 5 matches the five loop passes, each ending with one
			' increment.
			Me.RaiseEventStatusBarInitProgress(5)

			Dim iGrantID As Integer
			Dim sql As String
			Dim oReturn As Object
			' One row collects values from all passes; columns are written as each query returns,
			' and NewRow starts every column at its DefaultValue.
			Dim oDR As DataRow = m_dsFormIV.Tables("FormIVData").NewRow
			' These accumulators are shared across every section and pass, so each section resets
			' them before use.
			Dim iNumberOfPeople As Integer = 1
			Dim dHours As Decimal = 0
			Dim dUnits As Decimal = 0
			Dim dr As IDataReader

			' Pass 0 is the Training block based on project codes. Passes 1 to 4 use the Else
			' branch keyed on Consumer History GrantID. Only ids 1, 2 and 3 have Case arms, so
			' values for id 4 are queried but not stored.
			For iGrantID = 0 To 4

				If iGrantID = 0 Then 'Get \ Calculate Training

					iNumberOfPeople = 1
					dHours = 0
					' Health Care Notebook training: headcount is the summed Attendees on Work Log
					' rows with ATOutreachID 2 and project codes 2, 13, 14, 15 or 16.
					dUnits = 0
                    'Training People Health Care
                    sql = "SELECT Sum(Attendees) FROM [Work Log] INNER JOIN Projects ON [Work Log].ProjectID = Projects.ProjectID WHERE ((([Work Log].[ATOutreachID])=2) AND (([Work Log].[Date])>=" & m_oApp.DataClient.FormatDate(m_dThisStartDate, False) & " And ([Work Log].[Date])<" & m_oApp.DataClient.FormatDate(m_dThisStopDate, False) & ") AND (Projects.ProjectCodeID in (2,13,14,15,16)));"

                    oReturn = m_oApp.DataClient.ExecuteScalar(sql)
                    ' An empty match makes Sum return NULL, which becomes 0 before the Int32
                    ' conversion.
                    If IsDBNull(oReturn) Then
                        oReturn = 0
                    End If
                    oDR("TrainingPeopleHealthCareNotebook") = CInt(oReturn)


                    ' Units are read row by row only when the attendee sum is positive; otherwise
                    ' dUnits stays at the 0 set above.
                    If oReturn > 0 Then
                        ' TrainingUnits
                        sql = "SELECT Hours, Attendees FROM [Work Log] INNER JOIN Projects ON [Work Log].ProjectID = Projects.ProjectID WHERE ((([Work Log].[ATOutreachID])=2) AND (([Work Log].[Date])>=" & m_oApp.DataClient.FormatDate(m_dThisStartDate, False) & " And ([Work Log].[Date])<" & m_oApp.DataClient.FormatDate(m_dThisStopDate, False) & ") AND (Projects.ProjectCodeID in (2,13,14,15,16)));"

                        ' Units are the sum of Attendees times Hours per row. A null Attendees
                        ' counts as 1 person and a null Hours as 0. Rows (2 h, 5 people) and (1.5
                        ' h, null) give 2*5 + 1.5*1 = 11.5.
                        dr = m_oApp.DataClient.ExecuteReader(sql)
                        While dr.Read()
                            iNumberOfPeople = 1
                            dHours = 0
                            If Not IsDBNull(dr("Attendees")) Then iNumberOfPeople = CInt(dr("Attendees"))
                            If Not IsDBNull(dr("Hours")) Then dHours = CDec(dr("Hours"))
                            dUnits = dUnits + (iNumberOfPeople * dHours)

                        End While
                        ' The reader is closed before the next query on the same DataClient.
                        dr.Close()
                        dr.Dispose()
                    End If

                    oDR("TrainingUnitsHealthCareNotebook") = dUnits

                    'Training People Community Building
                    iNumberOfPeople = 1
                    ' Community Building uses the same ATOutreachID 2 filter restricted to project
                    ' code 12.
                    sql = "SELECT Sum(Attendees) FROM [Work Log] INNER JOIN Projects ON [Work Log].ProjectID = Projects.ProjectID WHERE ((([Work Log].[ATOutreachID])=2) AND (([Work Log].[Date])>=" & m_oApp.DataClient.FormatDate(m_dThisStartDate, False) & " And ([Work Log].[Date])<" & m_oApp.DataClient.FormatDate(m_dThisStopDate, False) & ") AND ((Projects.ProjectCodeID)=12));"

                    oReturn = m_oApp.DataClient.ExecuteScalar(sql)
                    If IsDBNull(oReturn) Then
                        oReturn = 0
                    End If
                    oDR("TrainingPeopleCommunityBuilding") = CInt(oReturn)

                    ' Reset so the Health Care Notebook total computed above is not carried into
                    ' this sum.
                    dUnits = 0

                    If oReturn > 0 Then
                        ' TrainingUnits
                        sql = "SELECT Hours, Attendees FROM [Work Log] INNER JOIN Projects ON [Work Log].ProjectID = Projects.ProjectID WHERE ((([Work Log].[ATOutreachID])=2) AND (([Work Log].[Date])>=" & m_oApp.DataClient.FormatDate(m_dThisStartDate, False) & " And ([Work Log].[Date])<" & m_oApp.DataClient.FormatDate(m_dThisStopDate, False) & ") AND ((Projects.ProjectCodeID)=12));"

                        dr = m_oApp.DataClient.ExecuteReader(sql)
                        While dr.Read()
                            iNumberOfPeople = 1
                            dHours = 0
                            If Not IsDBNull(dr("Attendees")) Then iNumberOfPeople = CInt(dr("Attendees"))
                            If Not IsDBNull(dr("Hours")) Then dHours = CDec(dr("Hours"))
                            dUnits = dUnits + (iNumberOfPeople * dHours)

                        End While
                        dr.Close()
                        dr.Dispose()
                    End If

                    oDR("TrainingUnitsCommunityBuilding") = dUnits

                Else

                    ' Only pass 1 fills the Other and P2P training columns.
                    If iGrantID = 1 Then

                        'This is for Other P2P Services sold or traded outside of our tracking mechanisms
                        sql = "Select Count(personID) from [People-Services-Referrals Junction] Where  EndDate >=" & m_oApp.DataClient.FormatDate(m_dThisStartDate, False) & " And EndDate < " & m_oApp.DataClient.FormatDate(m_dThisStopDate, False) & " And ServiceID in (1) And (OutcomeScore <> -1 or OutcomeScore is Null)"
                        oReturn = m_oApp.DataClient.ExecuteScalar(sql)

                        If IsDBNull(oReturn) Then
                            oReturn = 0
                        End If

                        If IsNumeric(oReturn) Then oDR("OtherPeople") = CInt(oReturn)

                        'This is for Other P2P Services sold or traded outside of our tracking mechanisms
                        sql = "SELECT Sum(Hours) as H FROM [Consumer History]  WHERE Hours > 0 And (serviceid = " & 1 & ") AND Date>=" & m_oApp.DataClient.FormatDate(m_dThisStartDate, False) & " AND Date<" & m_oApp.DataClient.FormatDate(m_dThisStopDate, False)
                        oReturn = m_oApp.DataClient.ExecuteScalar(sql)
                        If IsDBNull(oReturn) Then
                            oReturn = 0
                        End If

                        If IsNumeric(oReturn) Then oDR("OtherUnits") = CDec(oReturn)

                        'Training People

                        sql = "Select Count(personID) from [People-Services-Referrals Junction] Where  EndDate >=" & m_oApp.DataClient.FormatDate(m_dThisStartDate, False) & " And EndDate < " & m_oApp.DataClient.FormatDate(m_dThisStopDate, False) & " And ServiceID in (18,20) And (OutcomeScore <> -1 or OutcomeScore is Null)"

                        oReturn = m_oApp.DataClient.ExecuteScalar(sql)

                        If IsDBNull(oReturn) Then
                            oReturn = 0
                        End If

                        If IsNumeric(oReturn) Then oDR("TrainingPeopleP2P") = CInt(oReturn)

                        'Training Units (Family Development Credential)

                        sql = "SELECT Sum(Hours) as H FROM [Consumer History] " & _
                          "WHERE Hours > 0 And " & _
                          "ServiceID in (18,20) " & _
                          "AND [Consumer History].GrantID = " & CStr(iGrantID) & " " & _
                          "AND [Consumer History].Date>=" & m_oApp.DataClient.FormatDate(m_dThisStartDate, False) & " " & _
                          "AND [Consumer History].Date<" & m_oApp.DataClient.FormatDate(m_dThisStopDate, False)

                        oReturn = m_oApp.DataClient.ExecuteScalar(sql)
                        If IsDBNull(oReturn) Then
                            oReturn = 0
                        End If

                        If IsNumeric(oReturn) Then oDR("TrainingUnitsP2P") = CDec(oReturn)
                    End If

                    'Individual Services (Number)

                    If iGrantID = 1 Then
                        ' The inner DISTINCT makes the count per person: one PersonID with three
                        ' qualifying visits counts once. Grant 1 takes services 2, 6, 19 and 21;
                        ' the other grants take service 2 only.
                        sql = "SELECT COUNT(PersonID) FROM " & _
                          "(SELECT Distinct PersonID FROM [Consumer History] " & _
                          "WHERE Hours > 0 And ServiceID in (2,6,19,21) AND GrantID = " & CStr(iGrantID) & " " & _
                          "AND Date>=" & m_oApp.DataClient.FormatDate(m_dThisStartDate, False) & " AND Date<" & m_oApp.DataClient.FormatDate(m_dThisStopDate, False) & ")"

                    Else
                        sql = "SELECT COUNT(PersonID) FROM " & _
                          "(SELECT Distinct PersonID FROM [Consumer History] " & _
                          "WHERE Hours > 0 And ServiceID =" & 2 & " AND GrantID = " & CStr(iGrantID) & " " & _
                          "AND Date>=" & m_oApp.DataClient.FormatDate(m_dThisStartDate, False) & " AND Date <" & m_oApp.DataClient.FormatDate(m_dThisStopDate, False) & ")"

                    End If

                    oReturn = m_oApp.DataClient.ExecuteScalar(sql)

                    If IsDBNull(oReturn) Then
                        oReturn = 0
                    End If

                    If IsNumeric(oReturn) Then
                        ' The grant id picks the target column; pass 4 matches no arm, so its
                        ' count is dropped.
                        Select Case iGrantID
                            Case 1
                                oDR("IRPeopleP2P") = CInt(oReturn)
                            Case 2
                                oDR("IRPeopleMSC") = CInt(oReturn)
                            Case 3
                                oDR("IRPeopleNYSCares") = CInt(oReturn)
                        End Select
                    End If

                    'Individual Services (Units)
                    If iGrantID = 1 Then

                        ' Units use the same service and grant filters as the headcount above, but
                        ' sum every qualifying Hours row instead of counting people.
                        sql = "SELECT Sum(Hours) as H FROM [Consumer History] " & _
                          " WHERE Hours > 0 And ServiceID in (2,6,19,21) AND GrantID = " & CStr(iGrantID) & " " & _
                          "AND Date>=" & m_oApp.DataClient.FormatDate(m_dThisStartDate, False) & " " & _
                          "AND Date <" & m_oApp.DataClient.FormatDate(m_dThisStopDate, False)

                    Else
                        sql = "SELECT Sum(Hours) as H FROM [Consumer History] " & _
                          " WHERE Hours > 0 And ServiceID =" & 2 & " AND GrantID = " & CStr(iGrantID) & " " & _
                          "AND Date>=" & m_oApp.DataClient.FormatDate(m_dThisStartDate, False) & " " & _
                          "AND Date <" & m_oApp.DataClient.FormatDate(m_dThisStopDate, False)

                    End If

                    oReturn = m_oApp.DataClient.ExecuteScalar(sql)

                    If IsDBNull(oReturn) Then
                        oReturn = 0
                    End If

                    If IsNumeric(oReturn) Then
                        Select Case iGrantID
                            Case 1
                                oDR("IRUnitsP2P") = CDec(oReturn)
                            Case 2
                                oDR("IRUnitsMSC") = CDec(oReturn)
                            Case 3
                                oDR("IRUnitsNYSCares") = CDec(oReturn)
                        End Select
                    End If

                    'Training People
                    sql = "Select Sum(Attendees) from [Work Log] Where ATOutreachID = 2 and Date >= " & m_oApp.DataClient.FormatDate(m_dThisStartDate, False) & " And Date < " & m_oApp.DataClient.FormatDate(m_dThisStopDate, False)

                    oReturn = m_oApp.DataClient.ExecuteScalar(sql)

                    If IsDBNull(oReturn) Then
                        oReturn = 0
                    End If

                    iNumberOfPeople = 1

                    If IsNumeric(oReturn) Then
                        Select Case iGrantID

                            Case 2 'MSC

                                iNumberOfPeople = 1

                                'Training People MSC
                                sql = "SELECT Sum(Attendees) FROM [Work Log] INNER JOIN Projects ON [Work Log].ProjectID = Projects.ProjectID WHERE ((([Work Log].[ATOutreachID])=2) AND (([Work Log].[Date])>=" & m_oApp.DataClient.FormatDate(m_dThisStartDate, False) & " And ([Work Log].[Date])<" & m_oApp.DataClient.FormatDate(m_dThisStopDate, False) & ") AND (Projects.ProjectCodeID in (7,9,11)));"

                                oReturn = m_oApp.DataClient.ExecuteScalar(sql)
                                If IsDBNull(oReturn) Then
                                    oReturn = 0
                                End If
                                oDR("TrainingPeopleMSC") = CInt(oReturn)

                                ' Cleared because dUnits still holds whatever an earlier section
                                ' left in it.
                                dUnits = 0

                                If oReturn > 0 Then
                                    ' TrainingUnits
                                    sql = "SELECT Hours,Attendees FROM [Work Log] INNER JOIN Projects ON [Work Log].ProjectID = Projects.ProjectID WHERE ((([Work Log].[ATOutreachID])=2) AND (([Work Log].[Date])>=" & m_oApp.DataClient.FormatDate(m_dThisStartDate, False) & " And ([Work Log].[Date])<" & m_oApp.DataClient.FormatDate(m_dThisStopDate, False) & ") AND (Projects.ProjectCodeID in (7,9,11)));"

                                    dr = m_oApp.DataClient.ExecuteReader(sql)
                                    While dr.Read()
                                        iNumberOfPeople = 1
                                        dHours = 0
                                        If Not IsDBNull(dr("Attendees")) Then iNumberOfPeople = CInt(dr("Attendees"))
                                        If Not IsDBNull(dr("Hours")) Then dHours = CDec(dr("Hours"))
                                        dUnits = dUnits + (iNumberOfPeople * dHours)

                                    End While
                                    dr.Close()
                                    dr.Dispose()
                                End If

                                oDR("TrainingUnitsMSC") = dUnits

                            Case 3 'NYSCares

                                iNumberOfPeople = 1
                                'Training People NYS
                                sql = "SELECT Sum(Attendees) FROM [Work Log] INNER JOIN Projects ON [Work Log].ProjectID = Projects.ProjectID WHERE ((([Work Log].[ATOutreachID])=2) AND (([Work Log].[Date])>=" & m_oApp.DataClient.FormatDate(m_dThisStartDate, False) & " And ([Work Log].[Date])<" & m_oApp.DataClient.FormatDate(m_dThisStopDate, False) & ") AND ((Projects.ProjectCodeID)=6));"

                                oReturn = m_oApp.DataClient.ExecuteScalar(sql)
                                If IsDBNull(oReturn) Then
                                    oReturn = 0
                                End If
                                oDR("TrainingPeopleNYSCares") = CInt(oReturn)

                                ' Cleared for the same reason as in the MSC arm, so the MSC units
                                ' are not added into NYSCares.
                                dUnits = 0
                                If oReturn > 0 Then
                                    ' Training Units

                                    sql = "SELECT Hours, Attendees FROM [Work Log] INNER JOIN Projects ON [Work Log].ProjectID = Projects.ProjectID WHERE ((([Work Log].[ATOutreachID])=2) AND (([Work Log].[Date])>=" & m_oApp.DataClient.FormatDate(m_dThisStartDate, False) & " And ([Work Log].[Date])<" & m_oApp.DataClient.FormatDate(m_dThisStopDate, False) & ") AND ((Projects.ProjectCodeID)=6));"

                                    dr = m_oApp.DataClient.ExecuteReader(sql)
                                    While dr.Read()
                                        iNumberOfPeople = 1
                                        dHours = 0
                                        If Not IsDBNull(dr("Attendees")) Then iNumberOfPeople = CInt(dr("Attendees"))
                                        If Not IsDBNull(dr("Hours")) Then dHours = CDec(dr("Hours"))
                                        dUnits = dUnits + (iNumberOfPeople * dHours)

                                    End While
                                    dr.Close()
                                    dr.Dispose()
                                End If

                                oDR("TrainingUnitsNYSCares") = dUnits

                        End Select
                    End If

                End If
                ' Runs once per pass, including passes 0 and 4, so progress reaches the maximum of
                ' 5.
                Me.RaiseEventStatusBarIncreaseProgress()

            Next

            dr = Nothing

            ' The row is added only after all five passes finish; this is the row WordDump reads
            ' at index 0.
            m_dsFormIV.Tables("FormIVData").Rows.Add(oDR)
            Success = True

        Catch ex As Exception

            ' Rethrowing means a failed calculation stops DoReport before WordDump runs, so
            ' Success is never returned as False to a caller.
            Throw ex

        End Try

        Return Success

    End Function

    ''' <summary>
    ''' The order is required: bad junction rows are removed before they can be counted, and the
    ''' data row must exist before WordDump reads Rows(0). The Boolean from CalculateServices is not
    ''' checked because failures arrive as exceptions.
    ''' </summary>
    Protected Overrides Sub DoReport()

		Me.RaiseEventReportStatusMessage("Form IV Report Started")

		Me.ClearBadData()
		Me.RaiseEventReportStatusMessage("Step 1 of 2:  Calculating Individual Services")
		CalculateServices()
		Me.RaiseEventReportStatusMessage("Step 2 of 2:  Creating Report")

		WordDump()
		Me.RaiseEventReportStatusMessage("Form IV Report Finished")

	End Sub
    ''' <summary>
    ''' Permanently deletes junction rows whose PersonID is null from the database, not just from
    ''' this report's data, every time the report runs.
    ''' </summary>
    Private Sub ClearBadData()

        Dim sSQL As String = ""

        sSQL = "Delete from [People-Services-Referrals Junction] where PersonID is null"

		m_oApp.DataClient.ExecuteNonQuery(sSQL)

	End Sub

#End Region

End Class
