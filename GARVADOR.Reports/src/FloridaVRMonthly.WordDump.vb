' Fills a copy of a Word template for the monthly report by typing values at named bookmarks,
' driving Word through late-bound automation. The header comes from the report dates and from
' direct database queries: the center name always, and the grant name and active grant staff when
' a grant is selected. Every later section reads tables already loaded into ReportDataSet:
' five-column hour grids, single-row count tables, a county table and a community activity list.
' Most values are typed right after GoTo moves the shared Word selection to a bookmark, so each
' TypeText depends on the GoTo before it. The two variable-length tables instead insert rows below
' a template row, which is deleted afterwards.
Imports fenvibex.DataTools
Imports System.Data.SqlClient
Imports GARVADOR.Core.GARVADORDataSet

Partial Public Class FloridaVRMonthly
	Inherits c704Report

#Region " WordDump Method "
	'*****************************************************************************************************
	'*	WordDump method for FloridaVRMonthly																*
	'*****************************************************************************************************
	Public Overrides Sub WordDump()
		' oRow is reused for every section; it is either a loop variable or is reassigned to row 0
		' of the next single-row table before its fields are read.
		Dim oRow As DataRow

		' Status text is raised before Word starts, because opening Word and filling several
		' hundred bookmarks can take a noticeable time.
		RaiseEventStatusBarText("Creating report...")

		'Open template document
		'*************************************************************
		Dim sTemplatePath As String = CreateTemplateCopy("Florida VR Monthly Report.doc", , True)

		' Word is created late bound, so every WordApp member below is resolved at run time and a
		' misspelled member or bookmark fails only when that line runs.
		WordApp = CreateObject("Word.Application")

		'fix for office 2010 - open with specific compatibility mode set
		Dim sAccessVersion As Object = GetAccessVersionNumber(GetAccessClassName)
		' The version starts at 0, so a missing or non-numeric version leaves Word's reading-mode
		' option untouched.
		Dim dAccessVersion As Decimal : dAccessVersion = 0
		' A Nothing or DBNull version is replaced by 0, so the IsNumeric test and the CDec
		' conversion below always get a usable value.
		If IsNothing(sAccessVersion) OrElse IsDBNull(sAccessVersion) Then sAccessVersion = 0
		If IsNumeric(sAccessVersion) Then dAccessVersion = CDec(sAccessVersion)
		' Reading mode is switched off only when the returned version is numeric and above 14; it
		' is changed before the template opens, so the document opens in an editable view.
		If dAccessVersion > 14 Then WordApp.Application.Options.AllowReadingMode = False

		' The template copy made above is opened, not the template itself, so typing into
		' bookmarks never changes the shared template.
		WordApp.Documents.Open(sTemplatePath)

		'Add Dates of Report
		'*************************************************************
		Dim sFiscalYear As String = StartDate.Year.ToString
		' The fiscal year is chosen from the start month: a start in month 7 or later of year Y
		' prints "Y / Y+1", and a start in months 1 to 6 of year Y prints "Y-1 / Y".
		If StartDate.Month >= 7 Then
			sFiscalYear &= " / " & StartDate.Year + 1
		Else
			sFiscalYear = (StartDate.Year - 1).ToString & " / " & sFiscalYear
		End If
		' Bookmarks().Select moves the selection to the bookmark, and TypeText on the next line
		' writes at that point.
		WordApp.ActiveDocument.Bookmarks("FiscalYear").Select()
		WordApp.Selection.TypeText(sFiscalYear)


		Dim sTemp As String
		' StopDate is treated as exclusive, so one day is taken off before comparing and printing.
		' A start on the 1st with a stop on the 1st of the next month falls in one month, so it
		' prints the full month name, "1-30" or "1-31", and the year once. Periods that cross a
		' month or year print both dates in full.
		If StartDate.Month = StopDate.AddDays(-1).Month AndAlso StartDate.Year = StopDate.AddDays(-1).Year Then
			sTemp = String.Format("{0:MMMM d}-{1:d, yyyy}", StartDate, StopDate.AddDays(-1))
		Else
			sTemp = String.Format("{0:MMM d, yyyy}-{1:MMM d, yyyy}", StartDate, StopDate.AddDays(-1))
		End If
		WordApp.ActiveDocument.Bookmarks("ReportingPeriod").Select()
		WordApp.Selection.TypeText(sTemp)

		'Add Agency Info
		'*************************************************************

		'Center name
		WordApp.ActiveDocument.Bookmarks("CenterName").Select()
		' Only the first row of [Site Profile] is read.
		WordApp.Selection.TypeText(m_oApp.DataClient.ExecuteScalar("SELECT TOP 1 CenterName FROM [Site Profile]").ToString)
		'Grant Info
		If m_iGrantID > 0 Then
			' The grant bookmarks are filled only when m_iGrantID is positive; otherwise they stay
			' as they are in the template.
			WordApp.ActiveDocument.Bookmarks("GrantName").Select()
			' The grant ID is a number and is concatenated straight into the SQL. IsNullCheck
			' wraps GrantName with an empty-string fallback.
			sTemp = CStr(m_oApp.DataClient.ExecuteScalar("SELECT TOP 1 " & m_oApp.DataClient.IsNullCheck("GrantName", "''") & " FROM [Grant Codes] where GrantID = " & m_iGrantID.ToString))
			WordApp.Selection.TypeText("Grant:  " & sTemp)

			Dim sSQL As String
			sTemp = ""
			' The query builds each staff name as first name, a space and last name, each wrapped
			' in IsNullCheck and trimmed. It keeps only active users joined to this grant through
			' the junction table and sorts by last name, with IsNullCheck falling back to first
			' name.
			sSQL = "SELECT " & _
					"LTrim(RTrim(" & m_oApp.DataClient.IsNullCheck("[FirstName] + "" """, """""") & " + " & m_oApp.DataClient.IsNullCheck("[LastName]", """""") & ")) AS StaffName " & _
					"From [Database Users] du " & _
					"inner join [Staff-Grant Codes Junction] sgc ON (du.UserID = sgc.UserID) " & _
					"Where du.Active = True and sgc.GrantID = " & m_iGrantID.ToString & " " & _
					"ORDER BY " & m_oApp.DataClient.IsNullCheck("LastName", "FirstName")
			' sTemp was cleared above so it can gather the comma-separated staff list from this
			' reader.
			Dim oReader As IDataReader = m_oApp.DataClient.ExecuteReader(sSQL)
			Do While oReader.Read
				' Blank names are skipped, and a comma is added only before the second and later
				' names. For example, names "A", "" and "B" produce "A, B".
				If oReader("StaffName").ToString.Trim.Length > 0 Then
					If sTemp.Length > 0 Then sTemp &= ", "
					sTemp &= oReader("StaffName").ToString.Trim
				End If
			Loop
			' The reader is closed and disposed before any further database or Word work.
			oReader.Close()
			oReader.Dispose()
			' The GrantStaff bookmark is filled only when at least one non-blank name was found.
			If sTemp.Length > 0 Then
				WordApp.ActiveDocument.Bookmarks("GrantStaff").Select()
				WordApp.Selection.TypeText("Grant Staff:  " & sTemp)
			End If
		End If

		'Services Section
		'*************************************************************
		Dim sBookmarkPrefix As String
		' Each row's ReportOrder picks its bookmark group: ReportOrder 3 writes to Services31
		' through Services35. Columns 1 to 5 take TotalHours, SSA, PartB, GenRev and Other.
		For Each oRow In ReportDataSet.Tables("IndividualServiceHours").Rows
			sBookmarkPrefix = "Services" & oRow.Item("ReportOrder").ToString

			' GoTo is given only the bookmark name in its fourth argument, and the selection moves
			' there before the value is typed.
			WordApp.Selection.GoTo(-1, , , sBookmarkPrefix & "1")
			' Zero hours print as "-". Other values use "#0.00", so 3.5 prints "3.50" and 0.25
			' prints "0.25". The comparison with 0 is made on the late-bound cell value.
			If oRow.Item("TotalHours") = 0 Then
				WordApp.Selection.TypeText("-")
			Else
				WordApp.Selection.TypeText(String.Format("{0:#0.00}", oRow.Item("TotalHours")))
			End If

			WordApp.Selection.GoTo(-1, , , sBookmarkPrefix & "2")
			If oRow.Item("SSA") = 0 Then
				WordApp.Selection.TypeText("-")
			Else
				WordApp.Selection.TypeText(String.Format("{0:#0.00}", oRow.Item("SSA")))
			End If

			WordApp.Selection.GoTo(-1, , , sBookmarkPrefix & "3")
			If oRow.Item("PartB") = 0 Then
				WordApp.Selection.TypeText("-")
			Else
				WordApp.Selection.TypeText(String.Format("{0:#0.00}", oRow.Item("PartB")))
			End If

			WordApp.Selection.GoTo(-1, , , sBookmarkPrefix & "4")
			If oRow.Item("GenRev") = 0 Then
				WordApp.Selection.TypeText("-")
			Else
				WordApp.Selection.TypeText(String.Format("{0:#0.00}", oRow.Item("GenRev")))
			End If

			WordApp.Selection.GoTo(-1, , , sBookmarkPrefix & "5")
			If oRow.Item("Other") = 0 Then
				WordApp.Selection.TypeText("-")
			Else
				WordApp.Selection.TypeText(String.Format("{0:#0.00}", oRow.Item("Other")))
			End If
		Next
		WordApp.Selection.GoTo(-1, , , "ServicesTotal1")
		' The footer totals are sums over every row of the table, made with DataTable.Compute, and
		' they use the same "-" for zero and the same two-decimal format as the rows.
		Dim dFooterTotal As Decimal = ReportDataSet.Tables("IndividualServiceHours").Compute("Sum(TotalHours)", "")
		If dFooterTotal = 0 Then
			WordApp.Selection.TypeText("-")
		Else
			WordApp.Selection.TypeText(String.Format("{0:#0.00}", dFooterTotal))
		End If
		WordApp.Selection.GoTo(-1, , , "ServicesTotal2")
		dFooterTotal = ReportDataSet.Tables("IndividualServiceHours").Compute("Sum(SSA)", "")
		If dFooterTotal = 0 Then
			WordApp.Selection.TypeText("-")
		Else
			WordApp.Selection.TypeText(String.Format("{0:#0.00}", dFooterTotal))
		End If
		WordApp.Selection.GoTo(-1, , , "ServicesTotal3")
		dFooterTotal = ReportDataSet.Tables("IndividualServiceHours").Compute("Sum(PartB)", "")
		If dFooterTotal = 0 Then
			WordApp.Selection.TypeText("-")
		Else
			WordApp.Selection.TypeText(String.Format("{0:#0.00}", dFooterTotal))
		End If
		WordApp.Selection.GoTo(-1, , , "ServicesTotal4")
		dFooterTotal = ReportDataSet.Tables("IndividualServiceHours").Compute("Sum(GenRev)", "")
		If dFooterTotal = 0 Then
			WordApp.Selection.TypeText("-")
		Else
			WordApp.Selection.TypeText(String.Format("{0:#0.00}", dFooterTotal))
		End If
		WordApp.Selection.GoTo(-1, , , "ServicesTotal5")
		dFooterTotal = ReportDataSet.Tables("IndividualServiceHours").Compute("Sum(Other)", "")
		If dFooterTotal = 0 Then
			WordApp.Selection.TypeText("-")
		Else
			WordApp.Selection.TypeText(String.Format("{0:#0.00}", dFooterTotal))
		End If



		'Community Activities Section
		'*************************************************************
		For Each oRow In ReportDataSet.Tables("CommunityActivitiesHours").Rows
			' Works like the services grid, using Activities{ReportOrder}1 to 5 for the rows and
			' ActivitiesTotal1 to 5 for the footer sums.
			sBookmarkPrefix = "Activities" & oRow.Item("ReportOrder").ToString

			WordApp.Selection.GoTo(-1, , , sBookmarkPrefix & "1")
			If oRow.Item("TotalHours") = 0 Then
				WordApp.Selection.TypeText("-")
			Else
				WordApp.Selection.TypeText(String.Format("{0:#0.00}", oRow.Item("TotalHours")))
			End If

			WordApp.Selection.GoTo(-1, , , sBookmarkPrefix & "2")
			If oRow.Item("SSA") = 0 Then
				WordApp.Selection.TypeText("-")
			Else
				WordApp.Selection.TypeText(String.Format("{0:#0.00}", oRow.Item("SSA")))
			End If

			WordApp.Selection.GoTo(-1, , , sBookmarkPrefix & "3")
			If oRow.Item("PartB") = 0 Then
				WordApp.Selection.TypeText("-")
			Else
				WordApp.Selection.TypeText(String.Format("{0:#0.00}", oRow.Item("PartB")))
			End If

			WordApp.Selection.GoTo(-1, , , sBookmarkPrefix & "4")
			If oRow.Item("GenRev") = 0 Then
				WordApp.Selection.TypeText("-")
			Else
				WordApp.Selection.TypeText(String.Format("{0:#0.00}", oRow.Item("GenRev")))
			End If

			WordApp.Selection.GoTo(-1, , , sBookmarkPrefix & "5")
			If oRow.Item("Other") = 0 Then
				WordApp.Selection.TypeText("-")
			Else
				WordApp.Selection.TypeText(String.Format("{0:#0.00}", oRow.Item("Other")))
			End If
		Next
		WordApp.Selection.GoTo(-1, , , "ActivitiesTotal1")
		' dFooterTotal is reused from the services footer; each Compute result replaces the
		' earlier value before it is printed.
		dFooterTotal = ReportDataSet.Tables("CommunityActivitiesHours").Compute("Sum(TotalHours)", "")
		If dFooterTotal = 0 Then
			WordApp.Selection.TypeText("-")
		Else
			WordApp.Selection.TypeText(String.Format("{0:#0.00}", dFooterTotal))
		End If
		WordApp.Selection.GoTo(-1, , , "ActivitiesTotal2")
		dFooterTotal = ReportDataSet.Tables("CommunityActivitiesHours").Compute("Sum(SSA)", "")
		If dFooterTotal = 0 Then
			WordApp.Selection.TypeText("-")
		Else
			WordApp.Selection.TypeText(String.Format("{0:#0.00}", dFooterTotal))
		End If
		WordApp.Selection.GoTo(-1, , , "ActivitiesTotal3")
		dFooterTotal = ReportDataSet.Tables("CommunityActivitiesHours").Compute("Sum(PartB)", "")
		If dFooterTotal = 0 Then
			WordApp.Selection.TypeText("-")
		Else
			WordApp.Selection.TypeText(String.Format("{0:#0.00}", dFooterTotal))
		End If
		WordApp.Selection.GoTo(-1, , , "ActivitiesTotal4")
		dFooterTotal = ReportDataSet.Tables("CommunityActivitiesHours").Compute("Sum(GenRev)", "")
		If dFooterTotal = 0 Then
			WordApp.Selection.TypeText("-")
		Else
			WordApp.Selection.TypeText(String.Format("{0:#0.00}", dFooterTotal))
		End If
		WordApp.Selection.GoTo(-1, , , "ActivitiesTotal5")
		dFooterTotal = ReportDataSet.Tables("CommunityActivitiesHours").Compute("Sum(Other)", "")
		If dFooterTotal = 0 Then
			WordApp.Selection.TypeText("-")
		Else
			WordApp.Selection.TypeText(String.Format("{0:#0.00}", dFooterTotal))
		End If

		'Part 2a - Consumers Served During the Report Period***
		'*************************************************************
		oRow = ReportDataSet.Tables("ConsumersServed").Rows(0)

		' Part 2 reads only row 0 of ConsumersServed and types each count as it is, with no
		' zero-to-dash rule.
		WordApp.Selection.GoTo(-1, , , "Part2A1")
		WordApp.Selection.TypeText(Convert.ToString(oRow.Item("CarriedOver")))
		WordApp.Selection.GoTo(-1, , , "Part2A2")
		WordApp.Selection.TypeText(Convert.ToString(oRow.Item("NewThisPeriod")))
		WordApp.Selection.GoTo(-1, , , "Part2A3")
		' The total served, carried over plus new, is kept in iFooterTotal because Part2C1 needs
		' it again below.
		Dim iFooterTotal As Integer = Convert.ToInt32(oRow.Item("CarriedOver")) + Convert.ToInt32(oRow.Item("NewThisPeriod"))
		WordApp.Selection.TypeText(Convert.ToString(iFooterTotal))
		WordApp.Selection.GoTo(-1, , , "Part2B1")
		WordApp.Selection.TypeText(Convert.ToString(oRow.Item("Inactive_Moved")))
		WordApp.Selection.GoTo(-1, , , "Part2B2")
		WordApp.Selection.TypeText(Convert.ToString(oRow.Item("Inactive_Withdrew")))
		WordApp.Selection.GoTo(-1, , , "Part2B3")
		WordApp.Selection.TypeText(Convert.ToString(oRow.Item("Inactive_Died")))
		WordApp.Selection.GoTo(-1, , , "Part2B4")
		WordApp.Selection.TypeText(Convert.ToString(oRow.Item("Inactive_MetGoals")))
		WordApp.Selection.GoTo(-1, , , "Part2B5")
		WordApp.Selection.TypeText(Convert.ToString(oRow.Item("Inactive_Other")))
		WordApp.Selection.GoTo(-1, , , "Part2B6")
		' The inactive subtotal adds the five closure reasons and is printed at Part2B6.
		Dim iFooterSubTotal As Integer = Convert.ToInt32(oRow.Item("Inactive_Moved")) + Convert.ToInt32(oRow.Item("Inactive_Withdrew")) + Convert.ToInt32(oRow.Item("Inactive_Died")) + Convert.ToInt32(oRow.Item("Inactive_MetGoals")) + Convert.ToInt32(oRow.Item("Inactive_Other"))
		WordApp.Selection.TypeText(Convert.ToString(iFooterSubTotal))
		WordApp.Selection.GoTo(-1, , , "Part2C1")
		' Part2C1 is total served minus those made inactive. For example, 40 carried over plus 10
		' new gives 50; with 12 inactive, 38 is printed.
		WordApp.Selection.TypeText(Convert.ToString(iFooterTotal - iFooterSubTotal))
		WordApp.Selection.GoTo(-1, , , "Part2D1")
		WordApp.Selection.TypeText(Convert.ToString(oRow.Item("ILP_Waived")))
		WordApp.Selection.GoTo(-1, , , "Part2D2")
		WordApp.Selection.TypeText(Convert.ToString(oRow.Item("ILP_Developed")))
		WordApp.Selection.GoTo(-1, , , "Part2D3")
		' Part2D3 is the sum of waived and developed plans, computed here and not read from the
		' table.
		WordApp.Selection.TypeText(Convert.ToString(Convert.ToInt32(oRow.Item("ILP_Waived")) + Convert.ToInt32(oRow.Item("ILP_Developed"))))
		' The demographic bookmarks take row 0 of Demographics, one column per bookmark: age
		' groups at Part2E, gender at Part2F, race at Part2G and disability at Part2H.
		oRow = ReportDataSet.Tables("Demographics").Rows(0)

		WordApp.Selection.GoTo(-1, , , "Part2E1")
		WordApp.Selection.TypeText(Convert.ToString(oRow.Item("Age_Under5")))
		WordApp.Selection.GoTo(-1, , , "Part2E2")
		WordApp.Selection.TypeText(Convert.ToString(oRow.Item("Age_5To19")))
		WordApp.Selection.GoTo(-1, , , "Part2E3")
		WordApp.Selection.TypeText(Convert.ToString(oRow.Item("Age_20To24")))
		WordApp.Selection.GoTo(-1, , , "Part2E4")
		WordApp.Selection.TypeText(Convert.ToString(oRow.Item("Age_25To59")))
		WordApp.Selection.GoTo(-1, , , "Part2E5")
		WordApp.Selection.TypeText(Convert.ToString(oRow.Item("Age_60AndUP")))
		WordApp.Selection.GoTo(-1, , , "Part2E6")
		WordApp.Selection.TypeText(Convert.ToString(oRow.Item("Age_NotReported")))
		WordApp.Selection.GoTo(-1, , , "Part2F1")
		WordApp.Selection.TypeText(Convert.ToString(oRow.Item("Gender_Female")))
		WordApp.Selection.GoTo(-1, , , "Part2F2")
		WordApp.Selection.TypeText(Convert.ToString(oRow.Item("Gender_Male")))
		WordApp.Selection.GoTo(-1, , , "Part2G1")
		WordApp.Selection.TypeText(Convert.ToString(oRow.Item("Race_Indian")))
		WordApp.Selection.GoTo(-1, , , "Part2G2")
		WordApp.Selection.TypeText(Convert.ToString(oRow.Item("Race_Asian")))
		WordApp.Selection.GoTo(-1, , , "Part2G3")
		WordApp.Selection.TypeText(Convert.ToString(oRow.Item("Race_Black")))
		WordApp.Selection.GoTo(-1, , , "Part2G4")
		WordApp.Selection.TypeText(Convert.ToString(oRow.Item("Race_Pacific")))
		WordApp.Selection.GoTo(-1, , , "Part2G5")
		WordApp.Selection.TypeText(Convert.ToString(oRow.Item("Race_White")))
		WordApp.Selection.GoTo(-1, , , "Part2G6")
		WordApp.Selection.TypeText(Convert.ToString(oRow.Item("Race_Hispanic")))
		WordApp.Selection.GoTo(-1, , , "Part2G7")
		WordApp.Selection.TypeText(Convert.ToString(oRow.Item("Race_TwoOrMore")))
		WordApp.Selection.GoTo(-1, , , "Part2G8")
		WordApp.Selection.TypeText(Convert.ToString(oRow.Item("Race_Other")))
		WordApp.Selection.GoTo(-1, , , "Part2H1")
		WordApp.Selection.TypeText(Convert.ToString(oRow.Item("Disability_Cognitive")))
		WordApp.Selection.GoTo(-1, , , "Part2H2")
		WordApp.Selection.TypeText(Convert.ToString(oRow.Item("Disability_Mental")))
		WordApp.Selection.GoTo(-1, , , "Part2H3")
		WordApp.Selection.TypeText(Convert.ToString(oRow.Item("Disability_Physical")))
		WordApp.Selection.GoTo(-1, , , "Part2H4")
		WordApp.Selection.TypeText(Convert.ToString(oRow.Item("Disability_Hearing")))
		WordApp.Selection.GoTo(-1, , , "Part2H5")
		WordApp.Selection.TypeText(Convert.ToString(oRow.Item("Disability_Vision")))
		WordApp.Selection.GoTo(-1, , , "Part2H6")
		WordApp.Selection.TypeText(Convert.ToString(oRow.Item("Disability_Multiple")))
		WordApp.Selection.GoTo(-1, , , "Part2H7")
		WordApp.Selection.TypeText(Convert.ToString(oRow.Item("Disability_Other")))

		'Table of Counties Served
		'*************************************************************

		Dim oTable As DataTable = ReportDataSet.Tables("CountiesServed")

		' Compute returns DBNull when no row matches the filter, so the result is held as Object
		' and replaced by 0 before it is added or printed.
		Dim oFooterTotal As Object = oTable.Compute("Sum(NumServed)", "County = 'Baker'")
		' oTotal adds up only the five named counties; the grand total below is compared with it
		' to find everyone else.
		Dim oTotal As Decimal
		oTotal = 0
		If IsDBNull(oFooterTotal) Then oFooterTotal = 0
		oTotal += Convert.ToInt32(oFooterTotal)
		' The Counties1 bookmark marks a template row. Each county gets a new row inserted below
		' the current selection, so the five rows appear in the order written here. The name goes
		' in the first cell, and the count is typed after MoveRight.
		WordApp.Selection.GoTo(-1, , , "Counties1")
		WordApp.Selection.InsertRowsBelow(1)
		WordApp.Selection.TypeText("Baker")
		WordApp.Selection.MoveRight(Unit:=1, Count:=1)
		WordApp.Selection.TypeText(Convert.ToString(oFooterTotal))
		' Each following county repeats the same steps: filtered sum, DBNull to 0, add to oTotal,
		' insert a row below the previous one, then type the name and the count.
		oFooterTotal = oTable.Compute("Sum(NumServed)", "County = 'Clay'")
		If IsDBNull(oFooterTotal) Then oFooterTotal = 0
		oTotal += Convert.ToInt32(oFooterTotal)
		WordApp.Selection.InsertRowsBelow(1)
		WordApp.Selection.TypeText("Clay")
		WordApp.Selection.MoveRight(Unit:=1, Count:=1)
		WordApp.Selection.TypeText(Convert.ToString(oFooterTotal))
		oFooterTotal = oTable.Compute("Sum(NumServed)", "County = 'Duval'")
		If IsDBNull(oFooterTotal) Then oFooterTotal = 0
		oTotal += Convert.ToInt32(oFooterTotal)
		WordApp.Selection.InsertRowsBelow(1)
		WordApp.Selection.TypeText("Duval")
		WordApp.Selection.MoveRight(Unit:=1, Count:=1)
		WordApp.Selection.TypeText(Convert.ToString(oFooterTotal))
		oFooterTotal = oTable.Compute("Sum(NumServed)", "County = 'Nassau'")
		If IsDBNull(oFooterTotal) Then oFooterTotal = 0
		oTotal += Convert.ToInt32(oFooterTotal)
		WordApp.Selection.InsertRowsBelow(1)
		WordApp.Selection.TypeText("Nassau")
		WordApp.Selection.MoveRight(Unit:=1, Count:=1)
		WordApp.Selection.TypeText(Convert.ToString(oFooterTotal))
		oFooterTotal = oTable.Compute("Sum(NumServed)", "County = 'St. Johns'")
		If IsDBNull(oFooterTotal) Then oFooterTotal = 0
		oTotal += Convert.ToInt32(oFooterTotal)
		WordApp.Selection.InsertRowsBelow(1)
		WordApp.Selection.TypeText("St. Johns")
		WordApp.Selection.MoveRight(Unit:=1, Count:=1)
		WordApp.Selection.TypeText(Convert.ToString(oFooterTotal))

		' The bookmark still sits in the original template row, so going back to it and deleting
		' its row removes the placeholder and leaves only the five inserted rows.
		WordApp.Selection.GoTo(-1, , , "Counties1")
		WordApp.Selection.Rows.Delete()

		' The grand total is taken over all rows without a filter, and DBNull is again treated as
		' 0 for an empty table.
		oFooterTotal = oTable.Compute("Sum(NumServed)", "")
		If IsDBNull(oFooterTotal) Then oFooterTotal = 0

		WordApp.Selection.GoTo(-1, , , "Counties2")
		' Counties2 shows the people served outside the five named counties. For example, a grand
		' total of 100 with 85 in the named counties prints 15.
		WordApp.Selection.TypeText(Convert.ToString(Convert.ToInt32(oFooterTotal) - oTotal))

		'******************************************************************

		For i As Int32 = 1 To 2 Step 1
			' Pass 1 fills the bookmarks ending in 1 from IndividualServicesReq, and pass 2 fills
			' those ending in 2 from IndividualServicesRec. Both tables must have the same service
			' columns and at least one row.
			If i = 1 Then
				oRow = ReportDataSet.Tables("IndividualServicesReq").Rows(0)
			Else
				oRow = ReportDataSet.Tables("IndividualServicesRec").Rows(0)
			End If

			' The letters A to W after Part3A each stand for one service column, and i picks the
			' column of the template table, so "Part3AC2" gets the Children value from the second
			' table.
			WordApp.Selection.GoTo(-1, , , "Part3AA" & i)
			WordApp.Selection.TypeText(Convert.ToString(oRow.Item("Advocacy")))
			WordApp.Selection.GoTo(-1, , , "Part3AB" & i)
			WordApp.Selection.TypeText(Convert.ToString(oRow.Item("AssistiveDevices")))
			WordApp.Selection.GoTo(-1, , , "Part3AC" & i)
			WordApp.Selection.TypeText(Convert.ToString(oRow.Item("Children")))
			WordApp.Selection.GoTo(-1, , , "Part3AD" & i)
			WordApp.Selection.TypeText(Convert.ToString(oRow.Item("Communication")))
			WordApp.Selection.GoTo(-1, , , "Part3AE" & i)
			WordApp.Selection.TypeText(Convert.ToString(oRow.Item("Counseling")))
			WordApp.Selection.GoTo(-1, , , "Part3AF" & i)
			WordApp.Selection.TypeText(Convert.ToString(oRow.Item("Family")))
			WordApp.Selection.GoTo(-1, , , "Part3AG" & i)
			WordApp.Selection.TypeText(Convert.ToString(oRow.Item("Housing")))
			WordApp.Selection.GoTo(-1, , , "Part3AH" & i)
			WordApp.Selection.TypeText(Convert.ToString(oRow.Item("SkillsTraining")))
			WordApp.Selection.GoTo(-1, , , "Part3AI" & i)
			WordApp.Selection.TypeText(Convert.ToString(oRow.Item("IandR")))
			WordApp.Selection.GoTo(-1, , , "Part3AJ" & i)
			WordApp.Selection.TypeText(Convert.ToString(oRow.Item("MentalRestoration")))
			WordApp.Selection.GoTo(-1, , , "Part3AK" & i)
			WordApp.Selection.TypeText(Convert.ToString(oRow.Item("MobilityTraining")))
			WordApp.Selection.GoTo(-1, , , "Part3AL" & i)
			WordApp.Selection.TypeText(Convert.ToString(oRow.Item("PeerCounseling")))
			WordApp.Selection.GoTo(-1, , , "Part3AM" & i)
			WordApp.Selection.TypeText(Convert.ToString(oRow.Item("PersonalAssistance")))
			WordApp.Selection.GoTo(-1, , , "Part3AN" & i)
			WordApp.Selection.TypeText(Convert.ToString(oRow.Item("PhysicalRehabilitation")))
			WordApp.Selection.GoTo(-1, , , "Part3AO" & i)
			WordApp.Selection.TypeText(Convert.ToString(oRow.Item("Preventative")))
			WordApp.Selection.GoTo(-1, , , "Part3AP" & i)
			WordApp.Selection.TypeText(Convert.ToString(oRow.Item("Prostheses")))
			WordApp.Selection.GoTo(-1, , , "Part3AQ" & i)
			WordApp.Selection.TypeText(Convert.ToString(oRow.Item("Recreational")))
			WordApp.Selection.GoTo(-1, , , "Part3AR" & i)
			WordApp.Selection.TypeText(Convert.ToString(oRow.Item("RehabilitationTechnology")))
			WordApp.Selection.GoTo(-1, , , "Part3AS" & i)
			WordApp.Selection.TypeText(Convert.ToString(oRow.Item("TherapeuticTreatment")))
			WordApp.Selection.GoTo(-1, , , "Part3AT" & i)
			WordApp.Selection.TypeText(Convert.ToString(oRow.Item("Transportation")))
			WordApp.Selection.GoTo(-1, , , "Part3AU" & i)
			WordApp.Selection.TypeText(Convert.ToString(oRow.Item("Youth")))
			WordApp.Selection.GoTo(-1, , , "Part3AV" & i)
			WordApp.Selection.TypeText(Convert.ToString(oRow.Item("Vocational")))
			WordApp.Selection.GoTo(-1, , , "Part3AW" & i)
			WordApp.Selection.TypeText(Convert.ToString(oRow.Item("Other")))
		Next
		'******************************************************************

		oRow = ReportDataSet.Tables("ConsumerAchievements").Rows(0)

		' Each goal area writes three bookmarks from row 0 of ConsumerAchievements: suffix 1 is
		' goals set, 2 is goals met and 3 is goals in progress. The areas run from letter A to L.
		WordApp.Selection.GoTo(-1, , , "SectionB1A1")
		WordApp.Selection.TypeText(Convert.ToString(oRow.Item("SelfAdvocacySet")))
		WordApp.Selection.GoTo(-1, , , "SectionB1A2")
		WordApp.Selection.TypeText(Convert.ToString(oRow.Item("SelfAdvocacyMet")))
		WordApp.Selection.GoTo(-1, , , "SectionB1A3")
		WordApp.Selection.TypeText(Convert.ToString(oRow.Item("SelfAdvocacyInProg")))
		WordApp.Selection.GoTo(-1, , , "SectionB1B1")
		WordApp.Selection.TypeText(Convert.ToString(oRow.Item("CommunicationSet")))
		WordApp.Selection.GoTo(-1, , , "SectionB1B2")
		WordApp.Selection.TypeText(Convert.ToString(oRow.Item("CommunicationMet")))
		WordApp.Selection.GoTo(-1, , , "SectionB1B3")
		WordApp.Selection.TypeText(Convert.ToString(oRow.Item("CommunicationInProg")))
		WordApp.Selection.GoTo(-1, , , "SectionB1C1")
		WordApp.Selection.TypeText(Convert.ToString(oRow.Item("MobilitySet")))
		WordApp.Selection.GoTo(-1, , , "SectionB1C2")
		WordApp.Selection.TypeText(Convert.ToString(oRow.Item("MobilityMet")))
		WordApp.Selection.GoTo(-1, , , "SectionB1C3")
		WordApp.Selection.TypeText(Convert.ToString(oRow.Item("MobilityInProg")))
		WordApp.Selection.GoTo(-1, , , "SectionB1D1")
		WordApp.Selection.TypeText(Convert.ToString(oRow.Item("CommunityBasedLivingSet")))
		WordApp.Selection.GoTo(-1, , , "SectionB1D2")
		WordApp.Selection.TypeText(Convert.ToString(oRow.Item("CommunityBasedLivingMet")))
		WordApp.Selection.GoTo(-1, , , "SectionB1D3")
		WordApp.Selection.TypeText(Convert.ToString(oRow.Item("CommunityBasedLivingInProg")))
		WordApp.Selection.GoTo(-1, , , "SectionB1E1")
		WordApp.Selection.TypeText(Convert.ToString(oRow.Item("EducationalSet")))
		WordApp.Selection.GoTo(-1, , , "SectionB1E2")
		WordApp.Selection.TypeText(Convert.ToString(oRow.Item("EducationalMet")))
		WordApp.Selection.GoTo(-1, , , "SectionB1E3")
		WordApp.Selection.TypeText(Convert.ToString(oRow.Item("EducationalInProg")))
		WordApp.Selection.GoTo(-1, , , "SectionB1F1")
		WordApp.Selection.TypeText(Convert.ToString(oRow.Item("VocationalSet")))
		WordApp.Selection.GoTo(-1, , , "SectionB1F2")
		WordApp.Selection.TypeText(Convert.ToString(oRow.Item("VocationalMet")))
		WordApp.Selection.GoTo(-1, , , "SectionB1F3")
		WordApp.Selection.TypeText(Convert.ToString(oRow.Item("VocationalInProg")))
		WordApp.Selection.GoTo(-1, , , "SectionB1G1")
		WordApp.Selection.TypeText(Convert.ToString(oRow.Item("SelfCareSet")))
		WordApp.Selection.GoTo(-1, , , "SectionB1G2")
		WordApp.Selection.TypeText(Convert.ToString(oRow.Item("SelfCareMet")))
		WordApp.Selection.GoTo(-1, , , "SectionB1G3")
		WordApp.Selection.TypeText(Convert.ToString(oRow.Item("SelfCareInProg")))
		WordApp.Selection.GoTo(-1, , , "SectionB1H1")
		WordApp.Selection.TypeText(Convert.ToString(oRow.Item("InformationAccessSet")))
		WordApp.Selection.GoTo(-1, , , "SectionB1H2")
		WordApp.Selection.TypeText(Convert.ToString(oRow.Item("InformationAccessMet")))
		WordApp.Selection.GoTo(-1, , , "SectionB1H3")
		WordApp.Selection.TypeText(Convert.ToString(oRow.Item("InformationAccessInProg")))
		WordApp.Selection.GoTo(-1, , , "SectionB1I1")
		WordApp.Selection.TypeText(Convert.ToString(oRow.Item("PersonalResourceManagementSet")))
		WordApp.Selection.GoTo(-1, , , "SectionB1I2")
		WordApp.Selection.TypeText(Convert.ToString(oRow.Item("PersonalResourceManagementMet")))
		WordApp.Selection.GoTo(-1, , , "SectionB1I3")
		WordApp.Selection.TypeText(Convert.ToString(oRow.Item("PersonalResourceManagementInProg")))
		WordApp.Selection.GoTo(-1, , , "SectionB1J1")
		WordApp.Selection.TypeText(Convert.ToString(oRow.Item("RelocationtoCommunityLivingSet")))
		WordApp.Selection.GoTo(-1, , , "SectionB1J2")
		WordApp.Selection.TypeText(Convert.ToString(oRow.Item("RelocationtoCommunityLivingMet")))
		WordApp.Selection.GoTo(-1, , , "SectionB1J3")
		WordApp.Selection.TypeText(Convert.ToString(oRow.Item("RelocationtoCommunityLivingInProg")))
		WordApp.Selection.GoTo(-1, , , "SectionB1K1")
		WordApp.Selection.TypeText(Convert.ToString(oRow.Item("CommunityParticipationSet")))
		WordApp.Selection.GoTo(-1, , , "SectionB1K2")
		WordApp.Selection.TypeText(Convert.ToString(oRow.Item("CommunityParticipationMet")))
		WordApp.Selection.GoTo(-1, , , "SectionB1K3")
		WordApp.Selection.TypeText(Convert.ToString(oRow.Item("CommunityParticipationInProg")))
		WordApp.Selection.GoTo(-1, , , "SectionB1L1")
		WordApp.Selection.TypeText(Convert.ToString(oRow.Item("OtherSet")))
		WordApp.Selection.GoTo(-1, , , "SectionB1L2")
		WordApp.Selection.TypeText(Convert.ToString(oRow.Item("OtherMet")))
		WordApp.Selection.GoTo(-1, , , "SectionB1L3")
		WordApp.Selection.TypeText(Convert.ToString(oRow.Item("OtherInProg")))

		' ImprovedAccess follows the same three-column pattern, with suffixes 1, 2 and 3 taking
		' the Req, Ach and Prog columns for transportation, health care and assistive technology.
		oRow = ReportDataSet.Tables("ImprovedAccess").Rows(0)

		WordApp.Selection.GoTo(-1, , , "SectionB2A1")
		WordApp.Selection.TypeText(Convert.ToString(oRow.Item("TransReq")))
		WordApp.Selection.GoTo(-1, , , "SectionB2A2")
		WordApp.Selection.TypeText(Convert.ToString(oRow.Item("TransAch")))
		WordApp.Selection.GoTo(-1, , , "SectionB2A3")
		WordApp.Selection.TypeText(Convert.ToString(oRow.Item("TransProg")))
		WordApp.Selection.GoTo(-1, , , "SectionB2B1")
		WordApp.Selection.TypeText(Convert.ToString(oRow.Item("HealthcareReq")))
		WordApp.Selection.GoTo(-1, , , "SectionB2B2")
		WordApp.Selection.TypeText(Convert.ToString(oRow.Item("HealthcareAch")))
		WordApp.Selection.GoTo(-1, , , "SectionB2B3")
		WordApp.Selection.TypeText(Convert.ToString(oRow.Item("HealthcareProg")))
		WordApp.Selection.GoTo(-1, , , "SectionB2C1")
		WordApp.Selection.TypeText(Convert.ToString(oRow.Item("AssTechReq")))
		WordApp.Selection.GoTo(-1, , , "SectionB2C2")
		WordApp.Selection.TypeText(Convert.ToString(oRow.Item("AssTechAch")))
		WordApp.Selection.GoTo(-1, , , "SectionB2C3")
		WordApp.Selection.TypeText(Convert.ToString(oRow.Item("AssTechProg")))

		'Community Activities
		'*************************************************************
		WordApp.Selection.GoTo(-1, , , "CommunityActivities")

		' iFooterSubTotal is reused here as a count of inserted activity rows. It decides below
		' whether the template row is removed.
		iFooterSubTotal = 0
		' Only activities with recorded hours are listed. Each gets a new row below the current
		' one, with five cells filled in order: issue area, activity type, hours, objectives and
		' outcomes.
		For Each oRow In ReportDataSet.Tables("CommunityActivities").Select("Hours is not Null")
			iFooterSubTotal += 1
			WordApp.Selection.InsertRowsBelow(1)
			WordApp.Selection.TypeText(Convert.ToString(oRow.Item("IssueArea")))
			WordApp.Selection.MoveRight(Unit:=1, Count:=1)
			WordApp.Selection.TypeText(Convert.ToString(oRow.Item("ActivityType")))
			WordApp.Selection.MoveRight(Unit:=1, Count:=1)
			WordApp.Selection.TypeText(Convert.ToString(oRow.Item("Hours")))
			WordApp.Selection.MoveRight(Unit:=1, Count:=1)
			' A null Objectives or Outcomes leaves that cell empty, but MoveRight still runs, so
			' later cells stay in their own columns.
			If Not IsDBNull(oRow.Item("Objectives")) Then
				WordApp.Selection.TypeText(Convert.ToString(oRow.Item("Objectives")))
			End If
			WordApp.Selection.MoveRight(Unit:=1, Count:=1)
			If Not IsDBNull(oRow.Item("Outcomes")) Then
				WordApp.Selection.TypeText(Convert.ToString(oRow.Item("Outcomes")))
			End If
		Next

		' The template row is deleted only when at least one activity was inserted, so an empty
		' list still leaves one row in the table.
		If iFooterSubTotal > 0 Then
			WordApp.Selection.GoTo(-1, , , "CommunityActivities")
			WordApp.Selection.Rows.Delete()
		End If

		'Reset beginning of document
		'*************************************************************
		WordApp.Selection.GoTo(-1, , , "Title")

		'Show document
		'*************************************************************
		WordApp.Visible = True
		' The view switch to print layout is wrapped in a Try whose Catch does nothing, so a
		' failure here does not stop the visible, already filled document from being shown. The
		' pane view is set when the window is not split, and the window view otherwise.
		Try
			If WordApp.ActiveWindow.View.SplitSpecial = 0 Then 'wdPaneNone
				WordApp.ActiveWindow.ActivePane.View.Type = 3 'wdPrintView
			Else
				WordApp.ActiveWindow.View.Type = 3 'wdPrintView
			End If
		Catch
		End Try
	End Sub
#End Region

End Class
