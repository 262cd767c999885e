' Builds an Excel workbook of South Dakota specialist service hours for a date range taken from
' the report arguments. DoReport runs CollectData first, which merges history and referral rows
' that carry a state service code into one table. It then runs ExcelDump, which reads that table
' to fill a summary sheet and one copied sheet per staff member, with daily and grand totals. The
' stop date is kept one day past the requested end, so queries use it as an exclusive bound and
' displays subtract the day back. ExcelDump reads the table that CollectData fills, and DoReport
' releases it when it ends.
Option Explicit On
Option Strict Off

Imports GARVADOR.Core
Imports fenvibex.DataTools

<System.CLSCompliant(False)>
Public Class clsSouthDakotaSpecialist
	Inherits cReportBase

	Protected m_dThisStartDate As Date
	''' <summary>
	''' Holds the day after the requested stop date, so range queries can use "&lt;" and still
	''' include the whole last day.
	''' </summary>
	Protected m_dThisStopDate As Date
	Protected m_dsSDDataSet As DataSet
	Protected m_dtSDData As DataTable
	Protected m_iUserID As Integer
	''' <summary>
	''' Rows for this person are never treated as same-day repeats, so each of their entries is
	''' billed.
	''' </summary>
	Protected m_iAnonymousID As Integer

	Public Overrides ReadOnly Property MailingListSupported( ) As Boolean
		Get
			Return False
		End Get
	End Property
	Public ReadOnly Property DataSet( ) As DataSet
		Get
			Return m_dsSDDataSet
		End Get
	End Property
	''' <summary>
	''' Set by CollectData and cleared at the end of DoReport, so it returns data only during a
	''' report run.
	''' </summary>
	Public ReadOnly Property DataTable( ) As DataTable
		Get
			Return m_dtSDData
		End Get
	End Property

	''' <summary>
	''' For example, StartDate 3/1 and StopDate 3/31 give the query window 3/1 &lt;= Date &lt; 4/1.
	''' </summary>
	Public Sub New(ByVal _oApp As IApplication, ByVal _oReportArgs As System.Collections.Specialized.NameValueCollection, Optional ByVal _Chapter2 As Boolean = False)
		MyBase.New(_oApp, _oReportArgs)

		m_dThisStartDate = CType(m_oReportArgs.Get("StartDate"), Date)
		m_dThisStopDate = CType(m_oReportArgs.Get("StopDate"), Date)
		m_dThisStopDate = m_dThisStopDate.AddDays(1)

		m_iAnonymousID = m_oApp.AnonPersonID
	End Sub

	''' <summary>
	''' Runs two selects with matching column lists, the second aliasing RequestDate as Date, and
	''' fills both into the same DataSet so the referral rows join the history rows in its first
	''' table. Each query is date-ordered on its own, so the merged table is not; ExcelDump sorts
	''' when it selects rows.
	''' </summary>
	Private Sub CollectData()
		Dim sSelect As String = ""
		'======================= For the initial billing period
		sSelect = "SELECT People.FirstName as PFName, People.LastName as PLName, People.PersonID, People.ContactID, [Consumer History].Hours, [Consumer History].Date, [Consumer History].UserID, Services.StateServiceCode, Services.Service, [Database Users].FirstName as UFName, [Database Users].LastName as ULName, [Database Users].Initials FROM [Database Users] RIGHT JOIN ((People INNER JOIN [Consumer History] ON People.PersonID = [Consumer History].PersonID) INNER JOIN Services ON [Consumer History].ServiceID = Services.ServiceID) ON [Database Users].UserID = [Consumer History].UserID Where Services.StateServiceCode is not null and [Consumer History].Date >=" & m_oApp.DataClient.FormatDate(m_dThisStartDate, False) & " And [Consumer History].Date < " & m_oApp.DataClient.FormatDate(m_dThisStopDate, False) & " Order by [Consumer History].Date"
		Dim odata As System.Data.IDbDataAdapter = m_oApp.DataClient.DataAdapter(sSelect)
		Dim dsService As New System.Data.DataSet
		odata.Fill(dsService)
		sSelect = "SELECT People.FirstName as PFName, People.LastName as PLName, People.PersonID, People.ContactID, [People-Services-Referrals Junction].Hours, [People-Services-Referrals Junction].RequestDate as [Date], [People-Services-Referrals Junction].UserID, Services.StateServiceCode, Services.Service, [Database Users].FirstName as UFName, [Database Users].LastName as ULName, [Database Users].Initials FROM [Database Users] RIGHT JOIN ((People INNER JOIN [People-Services-Referrals Junction] ON People.PersonID = [People-Services-Referrals Junction].PersonID) INNER JOIN Services ON [People-Services-Referrals Junction].ServiceID = Services.ServiceID) ON [Database Users].UserID = [People-Services-Referrals Junction].UserID Where Services.StateServiceCode is not null and [People-Services-Referrals Junction].RequestDate >=" & m_oApp.DataClient.FormatDate(m_dThisStartDate, False) & " And [People-Services-Referrals Junction].RequestDate < " & m_oApp.DataClient.FormatDate(m_dThisStopDate, False) & " Order by [People-Services-Referrals Junction].RequestDate"
		odata = m_oApp.DataClient.DataAdapter(sSelect)
		odata.Fill(dsService)

		' The copy outlives the DataSet disposed just below.
		m_dtSDData = dsService.Tables(0).Copy

		dsService.Dispose()
	End Sub

	''' <summary>
	''' CollectData must run before ExcelDump, which reads the table it fills.
	''' </summary>
	Protected Overrides Sub DoReport( )
		RaiseEventReportStatusMessage("Consumer Summary Report Started")

		RaiseEventStatusBarInitProgress(1)
		RaiseEventReportStatusMessage("Step 1 of 2:  Collecting Data")
		RaiseEventStatusBarText("Finding Consumers")
		CollectData()

		RaiseEventStatusBarInitProgress(1)
		RaiseEventReportStatusMessage("Step 2 of 2:  Creating Report")
		RaiseEventStatusBarText("Creating Report")
		ExcelDump()
		RaiseEventReportStatusMessage("SD Billing Report Finished")
		' After this, DataTable returns Nothing.
		m_dtSDData.Dispose()
		m_dtSDData = Nothing
	End Sub


	Public Sub ExcelDump()
		Try
			Dim sXLTemplateCopy As String = CreateTemplateCopy("SD Specialist.xls", Nothing, True)

			ExcelApp = CreateObject("Excel.Application")
			ExcelApp.Workbooks.Open(sXLTemplateCopy)

			' Screen updating is switched off only for an Access version number of 14 or more; a
			' missing or non-numeric version leaves nVer at 0.
			Dim vAccessVersion As Object = AccessInterop.GetAccessVersionNumber(AccessInterop.GetAccessClassName())
			Dim nVer As Decimal
			If IsNothing(vAccessVersion) OrElse IsDBNull(vAccessVersion) Then vAccessVersion = 0
			If IsNumeric(vAccessVersion) Then nVer = CType(vAccessVersion, Decimal)

			'Speed up
			If nVer >= 14 Then
				ExcelApp.Screenupdating = False
			End If
			ExcelApp.Sheets("Summary").Select()
			ExcelApp.ActiveSheet.Cells(1, 1) = "South Dakota Specialist Service Report"
			' Subtracting the extra day shows the inclusive end date the user asked for.
			ExcelApp.ActiveSheet.Cells(3, 1) = "Report Period: " & m_dThisStartDate.ToString("MMMM d yyyy") & " to " & m_dThisStopDate.AddDays(-1).ToString("MMMM d yyyy")

			Dim oSiteProfile As New cSiteProfile(m_oApp.DataClient)
			oSiteProfile.Load()
			ExcelApp.ActiveSheet.Cells(2, 1) = oSiteProfile.CenterName
			ExcelApp.ActiveSheet.Cells(4, 1) = "Created: " & System.DateTime.Now.ToString("MMMM d yyyy h:mm tt")

			ExcelApp.ActiveSheet.Cells(5, 1) = "By: " & m_oApp.User.Initials
			ExcelApp.ActiveSheet.Cells(6, 1) = "Software Version: " & m_oApp.DisplayVersion
			If m_oApp.ServerType = DatabaseType.Access Then
				ExcelApp.ActiveSheet.Cells(7, 1) = "Database File: " & m_oApp.AccessPath
			Else
				ExcelApp.ActiveSheet.Cells(7, 1) = "Database: " & m_oApp.SQLServer & ", " & m_oApp.SQLDb
			End If

			' Each distinct UserID and Initials pair gets its own sheet.
			Dim tblStaff As DataTable = CDataClientBase.SelectDTDistinct(Me.DataTable, "UserID", "Initials")

			' Progress counts data rows and advances once per row across all staff sheets.
			RaiseEventStatusBarInitProgress(Me.DataTable.Rows.Count)

			For Each row As DataRow In tblStaff.Rows
				ExcelApp.Sheets("Staff Initials").Select()
				' The copy placed before sheet 2 becomes the active sheet, which every following
				' ActiveSheet write targets.
				ExcelApp.ActiveSheet.Copy(Before:=ExcelApp.Sheets(2))

				' Sheet names must differ, so staff who share initials add their UserID to them.
				If Not IsDBNull(row("Initials")) AndAlso tblStaff.Select("Initials = '" & Replace(row("Initials"), "'", "''") & "'").Length > 1 Then
					' For example, two users with initials AB and IDs 7 and 12 get sheets AB7 and
					' AB12; quotes in initials are doubled for the filter.
					ExcelApp.ActiveSheet.Name = row("Initials") & row("UserID")
				ElseIf Not IsDBNull(row("Initials")) Then
					ExcelApp.ActiveSheet.Name = row("Initials")
				ElseIf Not IsDBNull(row("UserID")) Then
					ExcelApp.ActiveSheet.Name = "No Staff" & row("UserID")
				Else
					ExcelApp.ActiveSheet.Name = "No Staff ID"
				End If

				If Not IsDBNull(row("UserID")) Then
					ExcelApp.ActiveSheet.Cells(1, 1) = m_oApp.DataClient.ExecuteScalar("Select FirstName + ' ' + LastName from [Database Users] where UserID = " & row("UserID"))
				Else
					ExcelApp.ActiveSheet.Cells(1, 1) = m_oApp.DataClient.ExecuteScalar("Select FirstName + ' ' + LastName from [Database Users] where UserID is null")
				End If
				ExcelApp.ActiveSheet.Cells(2, 1) = "Report Period: " & m_dThisStartDate.ToString("MMMM d yyyy") & " to " & m_dThisStopDate.AddDays(-1).ToString("MMMM d yyyy")

				Dim rows() As DataRow

				If Not IsDBNull(row("UserID")) Then
					' Sorting by Date keeps each day's rows together, which the subtotal logic
					' below relies on.
					rows = Me.DataTable.Select("UserID =" & row("UserID"), "Date")
				Else
					rows = Me.DataTable.Select("UserID is null", "Date")
				End If


				' Data starts at row 4; iTopOfGroup marks the first row for the grand total and
				' iTopOfCurGroup the first row of the current day.
				Dim i As Integer = 4
				Dim iTopOfGroup As Integer = i
				Dim iTopOfCurGroup As Integer = i
				Dim nTTLHours As Decimal = 0
				Dim PreviousPersonID As Integer = 0
				Dim sPreviousService As String = ""
				Dim dPreviousDate As Date
				Dim dDate As Date
				Dim dTopOfGroupDate As Date

				For Each dr As DataRow In rows
					dDate = CType(dr("Date"), Date)
					' When the day changes, a bold total row is written first; with day rows 4 to
					' 6 and i = 7, the formula is SUM(R[-3]C[-1]:R[-1]C[-1]), summing E4:E6 into
					' F7. The i <> 4 test skips the first row, when no day has started.
					If dTopOfGroupDate.Date <> dDate.Date AndAlso i <> 4 Then
						ExcelApp.ActiveSheet.Rows(i).Font.Bold = True

						ExcelApp.ActiveSheet.Cells(i, 3) = "TOTAL for " & dTopOfGroupDate.Date
						ExcelApp.ActiveSheet.Cells(i, 6) = "=SUM(R[-" & i - iTopOfCurGroup & "]C[-1]:R[-1]C[-1])"
						i += 1
						iTopOfCurGroup = i
					End If

					ExcelApp.ActiveSheet.Cells(i, 1) = dr("PFname") & " " & dr("PLname")
					ExcelApp.ActiveSheet.Cells(i, 2) = dr("PersonID")
					ExcelApp.ActiveSheet.Cells(i, 3) = dr("Service").ToString()

					ExcelApp.ActiveSheet.Cells(i, 4) = dr("Date")

					' Consumers get full hours from the day they became consumers; before that,
					' only code 3 services count, capped at 0.25 hours.
					If dr("ContactID") = Constants.ContactTypes.Consumer Then
						Dim oPerson As New cPerson(m_oApp.DataClient, False)
						oPerson.Load(CType(dr("PersonID"), Integer))
						Dim dConsumer As Date = oPerson.BecameConsumerDate()
						If dConsumer.Date <= dr("Date") Then
							ExcelApp.ActiveSheet.Cells(i, 5) = dr("Hours")
							If IsNumeric(dr("Hours")) Then nTTLHours += dr("Hours")
						ElseIf dr("StateServiceCode") = 3 Then
							' For example, 1.5 hours on a code 3 service is entered as 0.25, while
							' 0.1 hours stays 0.1.
							If Not IsDBNull(dr("Hours")) AndAlso dr("Hours") > 0.25 Then
								ExcelApp.ActiveSheet.Cells(i, 5) = 0.25
								nTTLHours += 0.25
							ElseIf Not IsDBNull(dr("Hours")) Then
								ExcelApp.ActiveSheet.Cells(i, 5) = dr("Hours")
								nTTLHours += dr("Hours")
							End If
						Else
							ExcelApp.ActiveSheet.Cells(i, 5) = 0
							ExcelApp.ActiveSheet.Cells(i, 6) = "Person's time does not count for this service"
						End If
					ElseIf dr("ContactID") = Constants.ContactTypes.Inactive Then
						Dim oPerson As New cPerson(m_oApp.DataClient, False)
						oPerson.Load(CType(dr("PersonID"), Integer))
						If oPerson.BecameInactiveDuringPeriod(m_dThisStartDate, Date.MaxValue) Then
							Dim InactDate As Date = oPerson.InactiveDate(Date.MaxValue)
							InactDate = InactDate.Date
							' Hours count in full through the day after the inactive date.
							If InactDate.AddDays(1) >= dr("Date") Then
								ExcelApp.ActiveSheet.Cells(i, 5) = dr("Hours")
								If IsNumeric(dr("Hours")) Then nTTLHours += dr("Hours")
							ElseIf PreviousPersonID <> dr("PersonID") OrElse sPreviousService <> dr("Service").ToString() OrElse dPreviousDate.ToShortDateString <> Format(dr("Date"), "d") Then
								If dr("StateServiceCode") = 3 Then
									If Not IsDBNull(dr("Hours")) AndAlso dr("Hours") > 0.25 Then
										ExcelApp.ActiveSheet.Cells(i, 5) = 0.25
										nTTLHours += 0.25
									ElseIf Not IsDBNull(dr("Hours")) Then
										ExcelApp.ActiveSheet.Cells(i, 5) = dr("Hours")
										nTTLHours += dr("Hours")
									End If
								Else
									ExcelApp.ActiveSheet.Cells(i, 5) = 0
									ExcelApp.ActiveSheet.Cells(i, 6) = "Person's time does not count for this service"
								End If
							Else
								ExcelApp.ActiveSheet.Cells(i, 5) = 0
								ExcelApp.ActiveSheet.Cells(i, 6) = "Person's time does not count for this service"
							End If
						End If
					ElseIf dr("PersonID") = m_iAnonymousID OrElse (PreviousPersonID <> dr("PersonID") OrElse sPreviousService <> dr("Service").ToString() OrElse dPreviousDate.ToShortDateString <> Format(dr("Date"), "d")) Then
						If dr("StateServiceCode") = 3 Then
							If Not IsDBNull(dr("Hours")) AndAlso dr("Hours") > 0.25 Then
								ExcelApp.ActiveSheet.Cells(i, 5) = 0.25
								nTTLHours += 0.25
							ElseIf Not IsDBNull(dr("Hours")) Then
								ExcelApp.ActiveSheet.Cells(i, 5) = dr("Hours")
								nTTLHours += dr("Hours")
							End If
						Else
							ExcelApp.ActiveSheet.Cells(i, 5) = 0
							ExcelApp.ActiveSheet.Cells(i, 6) = "Person's time does not count for this service"
						End If
					Else
						ExcelApp.ActiveSheet.Cells(i, 5) = 0
						ExcelApp.ActiveSheet.Cells(i, 6) = "Person's time does not count for this service"
					End If
					' These values feed the repeat check and day grouping for the next row.
					PreviousPersonID = CType(dr("PersonID"), Integer)
					sPreviousService = CType(dr("Service"), String)
					dPreviousDate = CType(dr("Date"), Date)
					dr("Service").ToString()
					dTopOfGroupDate = CType(dr("Date"), Date)
					i += 1
					RaiseEventStatusBarIncreaseProgress()
				Next
				' Writes the last day's total, which the loop cannot reach; skipped when the staff
				' member had no rows.
				If i <> 4 Then
					ExcelApp.ActiveSheet.Rows(i).Font.Bold = True

					ExcelApp.ActiveSheet.Cells(i, 3) = "TOTAL for " & dTopOfGroupDate.Date
					ExcelApp.ActiveSheet.Cells(i, 6) = "=SUM(R[-" & i - iTopOfCurGroup & "]C[-1]:R[-1]C[-1])"
					i += 1
				End If


				ExcelApp.ActiveSheet.Rows(i).Font.Bold = True

				ExcelApp.ActiveSheet.Cells(i, 1) = "GRAND TOTAL"
				' Column F from row 4 holds only day totals and text notes, which SUM ignores. For
				' example, with totals in F7 and F10 and the grand total at row 11, the formula
				' covers F4:F10.
				ExcelApp.ActiveSheet.Cells(i, 6) = "=SUM(R[-" & i - iTopOfGroup & "]C:R[-1]C)"

			Next


			ExcelApp.Sheets("Staff Initials").Select()
			' Hiding the template leaves only the summary and staff sheets visible.
			ExcelApp.ActiveWindow.SelectedSheets.Visible = False

			If nVer >= 14 Then
				ExcelApp.Screenupdating = True
			End If

			ExcelApp.Visible = True

			RaiseEventStatusBarInitProgress(0)
		Catch ex As Exception
			' Rethrows to the caller, leaving Excel open in whatever state it reached.
			Throw ex
		End Try

	End Sub
End Class
