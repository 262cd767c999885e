' Builds a per-staff billing workbook from an Excel template, covering service hours for a date
' range. CollectData combines two queries, visit history and service requests, into one table of
' hours. ExcelDump then adds one sheet per distinct staff UserID and Initials pair, and writes a
' line for each of that staff member's rows grouped by service, with a TOTAL line after each
' group. Each group's counted hours also go into that staff member's row on the TOTALS sheet, in
' the column chosen by the group's StateServiceCode. DoReport runs the two steps in order and then
' releases the table.
Option Explicit On
Imports System.Collections.Specialized
Imports fenvibex.DataTools
Imports GARVADOR.Core

#Region "GARVADOR"
#End Region

''' <summary>
''' Reports on hours whose service has a StateServiceCode, for the range given by the StartDate and
''' StopDate arguments.
''' </summary>
<CLSCompliant(False)> Public Class clsSouthDakotaBilling
    Inherits cReportBase

    ''' <summary>
    ''' The start bound is inclusive; the stop bound is exclusive and already moved one day past the
    ''' requested stop date.
    ''' </summary>
    Protected m_dThisStartDate As Date
    Protected m_dThisStopDate As Date

    Protected m_dsSDDataSet As DataSet
    ''' <summary>
    ''' Holds the combined query rows between CollectData and the end of DoReport. It is Nothing
    ''' before and after a run.
    ''' </summary>
    Protected m_dtSDData As DataTable
    Protected m_iUserID As Integer

    ''' <summary>
    ''' Rows for this person skip the repeat check that zeroes hours on some rows in ExcelDump.
    ''' </summary>
    Protected m_iAnonymousID As Integer

    ''' <summary>
    ''' This report writes only to Excel, so the base class is told it cannot produce a mailing
    ''' list.
    ''' </summary>
    Public Overrides ReadOnly Property MailingListSupported() As Boolean
        Get
            Return False
        End Get
    End Property

    Public ReadOnly Property DataSet As DataSet
        Get
            Return m_dsSDDataSet
        End Get
    End Property

    ''' <summary>
    ''' ExcelDump reads the rows through this property, so it returns Nothing outside DoReport.
    ''' </summary>
    Public ReadOnly Property DataTable As DataTable
        Get
            Return m_dtSDData
        End Get
    End Property

    Public Sub New(ByVal _oApp As IApplication, ByVal _oReportArgs As NameValueCollection, Optional ByVal _Chapter2 As Boolean = False)
        MyBase.New(_oApp, _oReportArgs)

        m_dThisStartDate = CType(m_oReportArgs.Get("StartDate"), Date)
        ' One day is added so the queries' "< stop" test still takes in the whole stop day. For
        ' example, a StopDate of the 31st gives a bound of midnight on the 1st of the next month.
        ' The report headings subtract that day again.
        m_dThisStopDate = CType(m_oReportArgs.Get("StopDate"), Date).AddDays(1)

        m_iAnonymousID = m_oApp.AnonPersonID

    End Sub

    ''' <summary>
    ''' Loads the rows for the period into m_dtSDData. Both queries return the same column list,
    ''' with RequestDate renamed to Date, so their rows can share one table.
    ''' </summary>
    Private Sub CollectData()
        Dim sSQL As String = ""

        ' Visit history rows. The RIGHT JOIN keeps rows whose UserID has no matching user, with
        ' blank staff name and initials. Only services with a StateServiceCode are included.
        sSQL = "SELECT People.FirstName as PFName, People.LastName as PLName, People.PersonID, People.ContactID, [Consumer History].Hours, [Consumer History].Date, [Consumer History].UserID, Services.StateServiceCode, Services.Service, [Database Users].FirstName as UFName, [Database Users].LastName as ULName, [Database Users].Initials FROM [Database Users] RIGHT JOIN ((People INNER JOIN [Consumer History] ON People.PersonID = [Consumer History].PersonID) INNER JOIN Services ON [Consumer History].ServiceID = Services.ServiceID) ON [Database Users].UserID = [Consumer History].UserID Where Services.StateServiceCode is not null and [Consumer History].Date >=" & m_oApp.DataClient.FormatDate(m_dThisStartDate, False) & " And [Consumer History].Date < " & m_oApp.DataClient.FormatDate(m_dThisStopDate, False) & " Order by Service, People.LastName, [Consumer History].Date"

        Dim da As IDbDataAdapter

        da = m_oApp.DataClient.DataAdapter(sSQL)

        Dim dsASF As New DataSet
        da.Fill(dsASF)

        ' Service request rows, selected by RequestDate with the same filters and the same
        ' ordering as the history query.
        sSQL = "SELECT People.FirstName as PFName, People.LastName as PLName, People.PersonID, People.ContactID, [People-Services-Referrals Junction].Hours, [People-Services-Referrals Junction].RequestDate as [Date], [People-Services-Referrals Junction].UserID, Services.StateServiceCode, Services.Service, [Database Users].FirstName as UFName, [Database Users].LastName as ULName, [Database Users].Initials FROM [Database Users] RIGHT JOIN ((People INNER JOIN [People-Services-Referrals Junction] ON People.PersonID = [People-Services-Referrals Junction].PersonID) INNER JOIN Services ON [People-Services-Referrals Junction].ServiceID = Services.ServiceID) ON [Database Users].UserID = [People-Services-Referrals Junction].UserID Where Services.StateServiceCode is not null and [People-Services-Referrals Junction].RequestDate >=" & m_oApp.DataClient.FormatDate(m_dThisStartDate, False) & " And [People-Services-Referrals Junction].RequestDate < " & m_oApp.DataClient.FormatDate(m_dThisStopDate, False) & " Order by Service, People.LastName, [People-Services-Referrals Junction].RequestDate"

        ' Filling the same DataSet again with default table naming adds these rows to the table
        ' the first Fill made. Tables(0) therefore holds both result sets, one after the other,
        ' with each keeping its own ordering.
        m_oApp.DataClient.DataAdapter(sSQL).Fill(dsASF)

        ' A copy is kept so that the table outlives the DataSet disposed on the next line.
        m_dtSDData = dsASF.Tables(0).Copy

        dsASF.Dispose()

    End Sub

    ''' <summary>
    ''' CollectData has to run before ExcelDump, because ExcelDump reads the table that CollectData
    ''' fills. The table is released only once the workbook has been written.
    ''' </summary>
    Protected Overrides Sub DoReport()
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
        ' The property returns Nothing after this point, so a second run needs CollectData again.
        m_dtSDData.Dispose()
        m_dtSDData = Nothing

    End Sub

    ''' <summary>
    ''' Writes the workbook from m_dtSDData. It works through the late-bound ActiveSheet, so every
    ''' cell write goes to whichever sheet was selected most recently. The order of the Select calls
    ''' therefore decides where each value lands.
    ''' </summary>
    Sub ExcelDump()
        Dim iRow2 As Integer = 0
        Dim sFileName As String
        Dim dVersion As Decimal
        Dim vVersion As Object
        Dim oSiteProfile As cSiteProfile
        Dim vHourlyRate As Object
        Dim dHourlyRate As Decimal
        Dim dtStaffInitials As DataTable

        Dim iCurrentStaff As Integer
        Dim iCounter As Integer

        Dim dtcurrent As Date
        Dim drStaff As DataRow
        Dim bSharedInitials As Boolean
        Dim drMatch() As DataRow
        Dim sService As String
        Dim vState As Object
        Dim iRowCounter As Integer
        Dim iCurrentRow As Integer
        Dim iCellRow As Integer
        Dim dCurrentTotal As Decimal
        Dim iPersonID As Integer
        Dim sServiceCheck As String
        Dim dtCompare As Date

        Try
            ' A copy of the template is opened, so the template file itself is not changed.
            sFileName = CreateTemplateCopy("SD Billing.xls", Nothing, True)
            ' ExcelApp holds the Excel Application object. Workbooks, Sheets, Selection
            ' and ActiveSheet are all late-bound through it.
            ExcelApp = CreateObject("Excel.Application")

            ExcelApp.Workbooks.Open(sFileName)

            ' A missing or DBNull version becomes 0. A value that is not numeric leaves dVersion
            ' at 0. Either way, screen updating is not switched off.
            vVersion = AccessInterop.GetAccessVersionNumber(AccessInterop.GetAccessClassName)

            If IsNothing(vVersion) OrElse IsDBNull(vVersion) Then
                vVersion = 0
            End If

            If IsNumeric(vVersion) Then
                dVersion = CType(vVersion, Decimal)
            End If

            ' Screen updating is turned off only when the version is 14 or more, and turned back
            ' on near the end under the same test.
            If dVersion >= 14 Then
                ExcelApp.Screenupdating = False
            End If

            ExcelApp.Sheets("TOTALS").Select()
            ' The period heading shows the inclusive stop date, taking back the day added in the
            ' constructor.
            ExcelApp.ActiveSheet.Cells(2, 1) = "Report Period: " & m_dThisStartDate.ToString("MMMM d yyyy") & " to " & m_dThisStopDate.AddDays(-1).ToString("MMMM d yyyy")

            oSiteProfile = New cSiteProfile(m_oApp.DataClient)
            oSiteProfile.Load()

            ExcelApp.ActiveSheet.Cells(1, 1) = oSiteProfile.CenterName

            ' 16.3 is used unless the BillRate of UserID 1 is above zero. A DBNull rate is set to
            ' 0, so it also keeps the default.
            dHourlyRate = 16.3D
            vHourlyRate = m_oApp.DataClient.ExecuteScalar("Select BillRate from [Database Users] where UserID = 1")
            If IsDBNull(vHourlyRate) Then vHourlyRate = 0

            If vHourlyRate > 0 Then
                dHourlyRate = CType(vHourlyRate, Decimal)
            End If

            ' This cell is written before the staff rows are inserted above it, so each insert
            ' moves it down one row.
            ExcelApp.ActiveSheet.Cells(12, 3) = dHourlyRate

            ' The Summary sheet records when, by whom and against which database the workbook was
            ' made.
            ExcelApp.Sheets("Summary").Select()

            ExcelApp.ActiveSheet.Cells(1, 1) = "Created: " & Date.Now().ToString("MMMM d yyyy h:mm tt")

            ExcelApp.ActiveSheet.Cells(2, 1) = "By: " & m_oApp.User.Initials
            ExcelApp.ActiveSheet.Cells(3, 1) = "Software Version: " & m_oApp.DisplayVersion
            If m_oApp.ServerType = DatabaseType.Access Then
                ExcelApp.ActiveSheet.Cells(4, 1) = "Database File: " & m_oApp.AccessPath
            Else
                ExcelApp.ActiveSheet.Cells(4, 1) = "Database: " & m_oApp.SQLServer & ", " & m_oApp.SQLDb
            End If

            'must do loop for everyone in term of Staff or person
            dtStaffInitials = CDataClientBase.SelectDTDistinct(DataTable, New String() {"UserID", "Initials"})
            ' Staff rows on TOTALS start at row 4. Each staff member inserts a row at this
            ' position and then moves it down by one.
            iCurrentStaff = 4
            ' The progress bar counts the rows in the table. It advances once for each row written
            ' to a staff sheet.
            RaiseEventStatusBarInitProgress(DataTable.Rows.Count)

            'must go through each staff...
            iCounter = 1
            ' There is one pass for each distinct UserID and Initials pair. A null UserID is its
            ' own pair, and its rows are collected with "UserID is null".
            For Each drStaff In dtStaffInitials.Rows
                'take the first row, go to the summary area to populate the rows in the totals area

                ExcelApp.Sheets("TOTALS").Select()
                ExcelApp.ActiveSheet.Rows(iCurrentStaff).Select()
                ' The new row pushes the existing rows at and below iCurrentStaff downward, so
                ' this staff member gets an empty row in the table.
                ExcelApp.Selection.Insert(Shift:=-4121)

                'Adding new Staff to each new sheet
                If Not IsDBNull(drStaff("UserID")) Then
                    ExcelApp.ActiveSheet.Cells(iCurrentStaff, 1) = drStaff("Initials")
                Else
                    ExcelApp.ActiveSheet.Cells(iCurrentStaff, 1) = ("No Staff ID")
                End If

                ExcelApp.Sheets("Staff Initials").Select()
                ' The hidden-to-be template sheet "Staff Initials" is copied in front of the
                ' second sheet. The copy becomes the active sheet, and that is the sheet renamed
                ' and filled below.
                ExcelApp.ActiveSheet.Copy(Before:=ExcelApp.Sheets(2))

                'new sheets have the Staff ID as title
                'rename Staff sheets here, based on column values
                bSharedInitials = Not IsDBNull(drStaff("Initials")) AndAlso dtStaffInitials.Select("Initials = '" & Replace(drStaff("Initials"), "'", "''") & "'").Length > 1
                If bSharedInitials Then
                    ' Sheet names must be unique in the workbook. Staff who share initials add
                    ' their UserID to them; staff without initials get "No Staff" plus their
                    ' UserID so their sheets do not collide.
                    ExcelApp.ActiveSheet.Name = drStaff("Initials") & drStaff("UserID")
                ElseIf Not IsDBNull(drStaff("Initials")) Then
                    ExcelApp.ActiveSheet.Name = drStaff("Initials")
                Else
                    'make sure name is unique...add id to it
                    If Not IsDBNull(drStaff("UserID")) Then
                        ExcelApp.ActiveSheet.Name = ("No Staff") & drStaff("UserID")
                    Else
                        ExcelApp.ActiveSheet.Name = "No Staff ID"
                    End If
                End If

                'placed the Staff ID on to the new sheet, here we need their name...which requires a query
                'get the Staff Name from Database using staff ID
                If Not IsDBNull(drStaff("UserID")) Then
                    ' Cell A1 of the staff sheet gets the user's first and last name, looked up
                    ' separately by UserID.
                    ExcelApp.ActiveSheet.Cells(1, 1) _
                        = m_oApp.DataClient.ExecuteScalar("Select FirstName + ' ' + LastName from [Database Users] where UserID = " & drStaff("UserID"))
                Else
                    ExcelApp.ActiveSheet.Cells(1, 1) _
                            = m_oApp.DataClient.ExecuteScalar("Select FirstName + ' ' + LastName from [Database Users] where UserID is null")
                End If

                ExcelApp.ActiveSheet.Cells(2, 1) = "Report Period: " & m_dThisStartDate.ToString("MMMM d yyyy") & " to " & m_dThisStopDate.AddDays(-1).ToString("MMMM d yyyy")

                If Not IsDBNull(drStaff("UserID")) Then
                    ' Rows for this staff member are sorted by service, then person last name,
                    ' then date. Grouping by service below relies on that sort.
                    drMatch = DataTable.Select("UserID =" & drStaff("UserID"), "Service,PLName,Date")
                Else
                    drMatch = DataTable.Select("UserID is null", "Service,PLName,Date")
                End If

                'EACH ROW, SPLIT TOTALS BELOW SERVICE TOGETHER AFTER NEW SERVICE
                sService = ""
                ' vState and sService always describe the previous row written. At a service break
                ' they say which group is being closed.
                vState = DBNull.Value
                iRowCounter = 1
                ' Data lines start at row 4. iCellRow marks the first line of the current service
                ' group.
                iCurrentRow = 4
                iCellRow = iCurrentRow
                dCurrentTotal = 0
                iPersonID = 0
                sServiceCheck = ""
                For Each drASF In drMatch
                    Dim iRowCheck As Integer = 0

                    ' A change of service closes the previous group, except before the first line.
                    ' The TOTAL line goes in the current row, and the new group starts on the row
                    ' after it.
                    If drASF("Service").ToString() <> sService AndAlso iCurrentRow <> 4 Then
                        ExcelApp.ActiveSheet.Rows(iCurrentRow).Font.Bold = True
                        ExcelApp.ActiveSheet.Cells(iCurrentRow, 1) = ("TOTAL")
                        ExcelApp.ActiveSheet.Cells(iCurrentRow, 2) = sService
                        ' This is a relative formula that sums column E of the group. For example,
                        ' with iCellRow 4 and iCurrentRow 7 it sums rows 4 to 6.
                        ExcelApp.ActiveSheet.Cells(iCurrentRow, 5) = ("=SUM(R[-" & CStr(iCurrentRow - iCellRow) & "]C:R[-1]C)")

                        ' The group's hours go to TOTALS only when the previous row's
                        ' StateServiceCode is a number above zero. Otherwise dCurrentTotal is not
                        ' reset here.
                        If Not IsDBNull(vState) AndAlso IsNumeric(vState) Then
                            If Convert.ToInt16(vState) > 0 Then
                                ExcelApp.Sheets("TOTALS").Select()
                                ' This table converts a StateServiceCode into a column of the
                                ' staff row on TOTALS. For example, code 5 goes to column 9 and
                                ' code 26 goes to column 6. Codes that are not listed leave
                                ' iRowCheck at 0.
                                Select Case Convert.ToInt16(vState)
                                    Case 1
                                        iRowCheck = 2
                                    Case 2
                                        iRowCheck = 3
                                    Case 3
                                        iRowCheck = 4
                                    Case 4
                                        iRowCheck = 5
                                    Case 5
                                        iRowCheck = 9
                                    Case 6
                                        iRowCheck = 10
                                    Case 8
                                        iRowCheck = 11
                                    Case 9
                                        iRowCheck = 12
                                    Case 10
                                        iRowCheck = 13
                                    Case 11
                                        iRowCheck = 14
                                    Case 13
                                        iRowCheck = 15
                                    Case 14
                                        iRowCheck = 16
                                    Case 15
                                        iRowCheck = 17
                                    Case 16
                                        iRowCheck = 18
                                    Case 17
                                        iRowCheck = 19
                                    Case 18
                                        iRowCheck = 20
                                    Case 19
                                        iRowCheck = 21
                                    Case 21
                                        iRowCheck = 23
                                    Case 23
                                        iRowCheck = 24
                                    Case 24
                                        iRowCheck = 22
                                    Case 26
                                        iRowCheck = 6
                                    Case 27
                                        iRowCheck = 7
                                    Case 28
                                        iRowCheck = 8
                                End Select
                                ' A positive value already in the cell is added to. This happens
                                ' when an earlier group of this staff member had the same code.
                                If ExcelApp.ActiveSheet.Cells(iCurrentStaff, iRowCheck).value > 0 Then
                                    ExcelApp.ActiveSheet.Cells(iCurrentStaff, iRowCheck) = _
                                        dCurrentTotal + ExcelApp.ActiveSheet.Cells(iCurrentStaff, iRowCheck).value
                                Else
                                    ExcelApp.ActiveSheet.Cells(iCurrentStaff, iRowCheck) = dCurrentTotal
                                End If
                                dCurrentTotal = 0
                                ' After writing to TOTALS, the staff sheet is selected again by
                                ' the name it was given above. The name logic must stay the same
                                ' as the renaming logic, or the wrong sheet, or none, is found.
                                If bSharedInitials Then
                                    ExcelApp.Sheets(drStaff("Initials") & drStaff("UserID")).Select()
                                ElseIf Not IsDBNull(drStaff("Initials")) Then
                                    ExcelApp.Sheets(drStaff("Initials")).Select()
                                Else
                                    If Not IsDBNull(drStaff("UserID")) Then
                                        ExcelApp.Sheets(("No Staff") & drStaff("UserID")).Select()
                                    Else
                                        ExcelApp.Sheets(("No Staff ID")).Select()
                                    End If
                                End If
                            End If
                        End If

                        ' One row is skipped past the TOTAL line, so the next group's data starts
                        ' below it.
                        iCurrentRow += 1
                        iCellRow = iCurrentRow
                        iRowCounter += 1
                    End If

                    ' Columns A to D get the person's name, PersonID, service and date. Column E
                    ' gets the hours counted, and column F gets a note when hours are zeroed.
                    ExcelApp.ActiveSheet.Cells(iCurrentRow, 1) = drASF.Item("PFname") & " " & drASF.Item("PLname") 'name
                    ExcelApp.ActiveSheet.Cells(iCurrentRow, 2) = drASF.Item("PersonID") 'PersonID
                    ExcelApp.ActiveSheet.Cells(iCurrentRow, 3) = drASF.Item("Service").ToString() 'Service
                    ExcelApp.ActiveSheet.Cells(iCurrentRow, 4) = drASF.Item("Date")

                    ' For a current consumer, the hours from the consumer date onward count in
                    ' full. For earlier rows, a service with code 3 counts at most 0.25 hours.
                    ' Other services count 0, with a note.
                    If drASF("ContactID") = Constants.ContactTypes.Consumer Then
                        Dim oPerson As New cPerson(m_oApp.DataClient, False)

                        oPerson.Load(CType(drASF("PersonID"), Integer))
                        dtcurrent = oPerson.BecameConsumerDate

                        If dtcurrent.Date <= drASF("Date") Then
                            ExcelApp.ActiveSheet.Cells(iCurrentRow, 5) = drASF("Hours")

                            If IsNumeric(drASF("Hours")) Then
                                dCurrentTotal = CType(dCurrentTotal + drASF("Hours"), Decimal)
                            End If
                        ElseIf drASF("StateServiceCode") = 3 Then 'only add hours if ones that count...statecode 3
                            ' Hours over 0.25 are capped. For example, 1.5 hours writes 0.25 and
                            ' adds 0.25, while 0.1 hours writes and adds 0.1. DBNull hours leave
                            ' column E empty.
                            If Not IsDBNull(drASF("Hours")) AndAlso drASF("Hours") > 0.25 Then
                                ExcelApp.ActiveSheet.Cells(iCurrentRow, 5) = 0.25
                                dCurrentTotal = CDbl(dCurrentTotal) + 0.25
                            Else
                                If Not IsDBNull(drASF("Hours")) Then
                                    ExcelApp.ActiveSheet.Cells(iCurrentRow, 5) = drASF("Hours")
                                    dCurrentTotal = CType(dCurrentTotal + drASF("Hours"), Decimal)
                                End If
                            End If
                        Else
                            'Person's time does not count for this service
                            ExcelApp.ActiveSheet.Cells(iCurrentRow, 5) = 0
                            ExcelApp.ActiveSheet.Cells(iCurrentRow, 6) = "Person's time does not count for this service"
                        End If

                        'inactive consumers
                    ElseIf drASF("ContactID") = Constants.ContactTypes.Inactive Then
                        ' For an inactive person, hours are counted only when
                        ' BecameInactiveDuringPeriod is true for the period from the start date
                        ' onward. When it is false, column E stays empty and nothing is added.
                        Dim oPerson As New cPerson(m_oApp.DataClient, False)
                        oPerson.Load(CType(drASF("PersonID"), Integer))

                        If oPerson.BecameInactiveDuringPeriod(m_dThisStartDate, Date.MaxValue) Then 'created to catch status changes OVER MONTH
                            dtcurrent = oPerson.InactiveDate(Date.MaxValue)
                            dtcurrent = dtcurrent.Date
                            ' Hours up to one day after the inactive date count in full. For
                            ' example, an inactive date of the 10th still counts a row dated the
                            ' 11th.
                            If dtcurrent.AddDays(1) >= drASF("Date") Then
                                ExcelApp.ActiveSheet.Cells(iCurrentRow, 5) = drASF("Hours")

                                If IsNumeric(drASF("Hours")) Then
                                    dCurrentTotal = CType(dCurrentTotal + drASF("Hours"), Decimal)
                                End If
                            ElseIf iPersonID <> drASF("PersonID") OrElse sServiceCheck <> drASF("Service").ToString() OrElse dtCompare.ToShortDateString <> Format(drASF("Date"), "d") Then
                                ' Later rows count, with the 0.25 cap for code 3, only when the
                                ' row differs from the previous row in person, service or day. A
                                ' repeat of the same person, service and day gets 0.
                                If drASF("StateServiceCode") = 3 Then 'only add hours if ones that count...statecode 3
                                    If Not IsDBNull(drASF("Hours")) AndAlso drASF("Hours") > 0.25 Then
                                        ExcelApp.ActiveSheet.Cells(iCurrentRow, 5) = 0.25
                                        dCurrentTotal = CDbl(dCurrentTotal) + 0.25
                                    Else
                                        If Not IsDBNull(drASF("Hours")) Then
                                            ExcelApp.ActiveSheet.Cells(iCurrentRow, 5) = drASF("Hours")
                                            dCurrentTotal = CType(dCurrentTotal + drASF("Hours"), Decimal)
                                        End If
                                    End If
                                Else
                                    'Person's time does not count for this service
                                    ExcelApp.ActiveSheet.Cells(iCurrentRow, 5) = 0
                                    ExcelApp.ActiveSheet.Cells(iCurrentRow, 6) = "Person's time does not count for this service"
                                End If
                            Else
                                ExcelApp.ActiveSheet.Cells(iCurrentRow, 5) = 0
                                ExcelApp.ActiveSheet.Cells(iCurrentRow, 6) = "Person's time does not count for this service"
                            End If
                        End If
                    ElseIf drASF("PersonID") = m_iAnonymousID OrElse (iPersonID <> drASF("PersonID") OrElse sServiceCheck <> drASF("Service").ToString() OrElse dtCompare.ToShortDateString <> Format(drASF("Date"), "d")) Then
                        ' For other contact types, the anonymous person always gets the code 3
                        ' rule. Anyone else gets it only when the row is not a repeat of the
                        ' previous row's person, service and day. Both short-date strings follow
                        ' the current culture, so the time of day is ignored.
                        If drASF("StateServiceCode") = 3 Then 'only add hours if ones that count...statecode 3
                            If Not IsDBNull(drASF("Hours")) AndAlso drASF("Hours") > 0.25 Then
                                ExcelApp.ActiveSheet.Cells(iCurrentRow, 5) = 0.25
                                dCurrentTotal = CDbl(dCurrentTotal) + 0.25
                            Else
                                If Not IsDBNull(drASF("Hours")) Then
                                    ExcelApp.ActiveSheet.Cells(iCurrentRow, 5) = drASF("Hours")
                                    dCurrentTotal = CType(dCurrentTotal + drASF("Hours"), Decimal)
                                End If
                            End If
                        Else
                            'Person's time does not count for this service
                            ExcelApp.ActiveSheet.Cells(iCurrentRow, 5) = 0
                            ExcelApp.ActiveSheet.Cells(iCurrentRow, 6) = "Person's time does not count for this service"
                        End If
                    Else
                        ' A repeated person, service and day for a person who is not anonymous is
                        ' written with 0 hours and a note.
                        ExcelApp.ActiveSheet.Cells(iCurrentRow, 5) = 0
                        ExcelApp.ActiveSheet.Cells(iCurrentRow, 6) = "Person's time does not count for this service"
                    End If

                    ' These values are remembered for the repeat check and the service-break check
                    ' on the next row.
                    iPersonID = CInt(drASF("PersonID"))
                    sServiceCheck = CStr(drASF("Service"))
                    dtCompare = CDate(drASF("Date"))
                    sService = drASF("Service").ToString() 'Service
                    vState = drASF("StateServiceCode")
                    iCurrentRow += 1
                    RaiseEventStatusBarIncreaseProgress()
                Next

                ' The last service group is closed the same way as a break inside the loop. With
                ' no rows for this staff member, this gives a TOTAL line at row 4 with a formula
                ' that spans no rows.
                ExcelApp.ActiveSheet.Rows(iCurrentRow).Font.Bold = True
                ExcelApp.ActiveSheet.Cells(iCurrentRow, 1) = ("TOTAL")
                ExcelApp.ActiveSheet.Cells(iCurrentRow, 2) = sService
                ExcelApp.ActiveSheet.Cells(iCurrentRow, 5) = ("=SUM(R[-" & CStr(iCurrentRow - iCellRow) & "]C:R[-1]C)")
                ' TOTALS is selected unconditionally, so the row-total formula below goes to
                ' TOTALS even when the last group is not posted.
                ExcelApp.Sheets("TOTALS").Select()
                Dim iReturnCell As Integer = 0
                ' The last group is posted with the same code-to-column table. Unlike a break
                ' inside the loop, it replaces the cell instead of adding to a positive value
                ' already there.
                If Not IsDBNull(vState) AndAlso IsNumeric(vState) Then
                    If Convert.ToInt16(vState) > 0 Then
                        ExcelApp.Sheets("TOTALS").Select()
                        Select Case Convert.ToInt16(vState)
                            Case 1
                                iReturnCell = 2
                            Case 2
                                iReturnCell = 3
                            Case 3
                                iReturnCell = 4
                            Case 4
                                iReturnCell = 5
                            Case 5
                                iReturnCell = 9
                            Case 6
                                iReturnCell = 10
                            Case 8
                                iReturnCell = 11
                            Case 9
                                iReturnCell = 12
                            Case 10
                                iReturnCell = 13
                            Case 11
                                iReturnCell = 14
                            Case 13
                                iReturnCell = 15
                            Case 14
                                iReturnCell = 16
                            Case 15
                                iReturnCell = 17
                            Case 16
                                iReturnCell = 18
                            Case 17
                                iReturnCell = 19
                            Case 18
                                iReturnCell = 20
                            Case 19
                                iReturnCell = 21
                            Case 21
                                iReturnCell = 23
                            Case 23
                                iReturnCell = 24
                            Case 24
                                iReturnCell = 22
                            Case 26
                                iReturnCell = 6
                            Case 27
                                iReturnCell = 7
                            Case 28
                                iReturnCell = 8
                        End Select
                        ExcelApp.ActiveSheet.Cells(iCurrentStaff, iReturnCell) = dCurrentTotal
                        dCurrentTotal = 0
                    End If
                End If
                ' Column Y gets a relative sum of columns B to X, the 23 cells to its left, in the
                ' staff member's own row.
                ExcelApp.ActiveSheet.Cells(iCurrentStaff, 25) = ("=SUM(RC[-23]:RC[-1])")
                iCurrentStaff += 1
                iCounter += 1
            Next

            iCounter += 1
            ' One blank row is left below the last staff row. Columns B to Y then get a sum from
            ' row 4 down to the row above. For example, three staff fill rows 4 to 6, the sum goes
            ' in row 8 and covers rows 4 to 7.
            iCurrentStaff += 1

            'BRACKETS FOR TOTALS PER SERVICE
            For iRow2 = 2 To 25
                'TOP ROW IS 4, THEN KEEPS GOING UP A ROW
                ExcelApp.ActiveSheet.Cells(iCurrentStaff, iRow2) = "=SUM(R[" & CStr(4 - iCurrentStaff) & "]C:R[-1]C)"
            Next

            ' The template sheet is hidden so that only the filled copies, TOTALS and the other
            ' sheets stay visible.
            ExcelApp.Sheets("Staff Initials").Select()
            ExcelApp.ActiveWindow.SelectedSheets.Visible = False
            ExcelApp.Sheets("TOTALS").Select()

            If dVersion >= 14 Then

                ExcelApp.Screenupdating = True
            End If

            ' Excel is shown with the workbook left open for the user. It is not saved or closed
            ' here.
            ExcelApp.Visible = True
            ' Resetting the progress to 0 clears the status bar once the report is finished.
            RaiseEventStatusBarInitProgress(0)

        Catch ex As Exception
            Throw ex
        End Try

    End Sub
End Class

#Region "GARVADOR"
#End Region
