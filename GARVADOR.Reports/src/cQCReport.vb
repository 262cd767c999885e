' Runs a data quality pass over the consumer database: once the user confirms, it corrects records
' in place by deleting orphan and duplicate rows, filling null ids and clamping out-of-range
' dates, and it lists questionable history dates in an in-memory table. The constructor builds
' that table's schema, so it exists before DoReport runs any check. DoReport then calls the check
' routines in a fixed order, each working directly through the inherited m_oApp.DataClient.
' ExcelDump runs last and copies the table, with a site header, into a spreadsheet opened through
' COM automation. Only CheckBadHistoryDates adds rows to the table; CheckMissingILP only warns
' through a message box.
Imports GARVADOR.Core
<System.CLSCompliant(False)> Public Class cQCReport
    Inherits cReportBase
    ''' <summary>
    ''' Holds the single table ConsumerHistoryErrors. CheckBadHistoryDates fills it, ExcelDump reads
    ''' it, and dsQCReport exposes it to callers.
    ''' </summary>
    Protected m_dsQCReport As New DataSet
    Protected m_o704People As cColPerson
    Protected m_iUserID As Integer
    Protected m_iAnonymousID As Integer
 
    Public Overrides ReadOnly Property MailingListSupported() As Boolean
        Get
            Return False
        End Get
    End Property
    Public ReadOnly Property dsQCReport() As DataSet
        Get
            Return m_dsQCReport
        End Get
    End Property
    ''' <summary>
    ''' The schema has to exist before any check runs, because the check and export routines look
    ''' the table up by name and would fail on a missing table.
    ''' </summary>
    Public Sub New(ByVal _oApp As IApplication, ByRef _oReportArgs As System.Collections.Specialized.NameValueCollection)
        MyBase.New(_oApp, _oReportArgs)

        BuildDataSet()

    End Sub

    ''' <summary>
    ''' Every column is a string with an empty default, so a row built with NewRow that only sets
    ''' some fields exports empty text in the others. The "No Erroneous Data found" placeholder row
    ''' relies on this.
    ''' </summary>
    Private Sub BuildDataSet()
        Dim _dt As DataTable = New DataTable
        Dim _dtc As DataColumnCollection

        _dt = New DataTable
        _dt.TableName = "ConsumerHistoryErrors"
        _dtc = _dt.Columns
        _dtc.Add("HID", System.Type.GetType("System.String")).DefaultValue = ""
        _dtc.Add("Name", System.Type.GetType("System.String")).DefaultValue = ""
        _dtc.Add("Date", System.Type.GetType("System.String")).DefaultValue = ""
        _dtc.Add("Staff", System.Type.GetType("System.String")).DefaultValue = ""
        _dtc.Add("Notes", System.Type.GetType("System.String")).DefaultValue = ""
        _dtc.Add("QCStatus", System.Type.GetType("System.String")).DefaultValue = ""
        ' The table name is the lookup key used in CheckBadHistoryDates and ExcelDump, so renaming
        ' it here means changing those string lookups too.
        m_dsQCReport.Tables.Add(_dt)

    End Sub

    ''' <summary>
    ''' Nothing is changed until the user answers Yes; answering No only updates the status text and
    ''' leaves the table empty. The order of the checks matters. ClearOrphanRecords runs first so
    ''' later per-person queries never see rows with a null PersonID. CheckDuplicateInitialDate runs
    ''' before CheckTransactions, so the latter only finds persons with at most one code-1 history
    ''' row. CheckBadHistoryDates runs before FixNullUserID, so history rows that still have a null
    ''' UserID are left out of its inner-join listing.
    ''' </summary>
    Protected Overrides Sub DoReport()

        RaiseEventReportStatusMessage("QC Report")
        If (MsgBox("If there are data errors, this will automatically fix them now." & vbCrLf & _
                "Are you sure you would like to continue?", MsgBoxStyle.YesNo, "ZenviNix Data Correction") = MsgBoxResult.Yes) Then
            RaiseEventStatusBarText("Collecting Data")


            'Checking for bad data
            RaiseEventReportStatusMessage("Step 1 of 2:  Checking Data")
            RaiseEventStatusBarText("Clear Orphan Records")
            ClearOrphanRecords()
            RaiseEventStatusBarText("Missing ILPS")
            CheckMissingILP()
            RaiseEventStatusBarText("Bad History Dates")
            CheckBadHistoryDates()
            RaiseEventStatusBarText("Duplicate Entry Dates")
            CheckDuplicateInitialDate()
            RaiseEventStatusBarText("Fix Null Contact ID")
            FixNullContactID()

            ' Resets the progress bar to a one-step range between groups. Later steps either
            ' reinitialize it with their own counts (CheckInactiveData, CheckTransactions) or do
            ' not report progress at all.
            RaiseEventStatusBarInitProgress(1)
            RaiseEventStatusBarText("Inactive Data")
            CheckInactiveData()
            RaiseEventStatusBarText("Dropped Goals")
            CheckDroppedGoals()
            RaiseEventStatusBarText("Transaction Dates")
            CheckTransactionDateRanges()

            RaiseEventStatusBarInitProgress(1)
            RaiseEventStatusBarText("Transactions")
            ' Passing True turns on the inactive-person date clamping in CheckTransactions;
            ' without it only missing initial entries are added.
            CheckTransactions(True)
            RaiseEventStatusBarText("Fix Null Users")
            FixNullUserID()
            RaiseEventStatusBarText("Fix Disabilities")
            FixDisabilites()
            RaiseEventStatusBarText("Creating Report")
            RaiseEventReportStatusMessage("Step 2 of 2:  Creating Report")
            ' The export runs last so the table already holds every row that CheckBadHistoryDates
            ' added.
            ExcelDump()

            RaiseEventStatusBarText("Report Finished")
            RaiseEventReportStatusMessage("QC Report Finished")
        Else

            RaiseEventStatusBarText("QC Report Cancelled")
        End If

    End Sub

#Region "Excel Dump of Status Report"
    'Sorry but this needs to use interops since the error central lib cannot provide the code
    'to automate Access copy and open which is needed to dump as excel file.....
    '****************************************************************
    ' PRINT EXCEL SPREADSHEET ROUTINE
Public Sub ExcelDump()

        Dim _ilCounter As Integer
        Dim _iRows As Integer

        Dim _rowReportLine As DataRow
        Dim _sTemp As String

        Dim _sCurrentFile As String
        Dim _dAccessVersion As Decimal
        Dim _vAccessVersion As Object
        Dim _oSite As GARVADOR.Core.cSiteProfile

        Dim _dcDataClient As fenvibex.DataTools.CDataClientBase
        Dim _iCount As Integer
        Try
            ' The progress range equals the number of table rows, and the row loop below adds one
            ' step per exported row.
            RaiseEventStatusBarInitProgress(m_dsQCReport.Tables("ConsumerHistoryErrors").Rows.Count)

            ' The workbook that is opened and filled is the file at the path CreateTemplateCopy
            ' returns.
            _sCurrentFile = CreateTemplateCopy("QCReport.xls", Nothing, True)

            ' The object is late-bound through COM, so every property and method used on ExcelApp
            ' below is resolved at run time rather than checked when compiling.
            ExcelApp = CreateObject("Excel.Application")
            ExcelApp.Workbooks.Open(_sCurrentFile)

            '***************************************************************************
            'The following code checks the installed version of Access or Office. 
            'where Version >= 14 is version 2010,  15 is 2013, and 16 is 2016, 12 is 2007
            '***************************************************************************
            _vAccessVersion = AccessInterop.GetAccessVersionNumber(AccessInterop.GetAccessClassName)
            ' Nothing and DBNull both become 0. A value that is not numeric leaves _dAccessVersion
            ' at its default of 0. In either case screen updating is never switched off; a
            ' reported version of "16" gives 16, which passes the >= 14 test.
            If IsNothing(_vAccessVersion) OrElse IsDBNull(_vAccessVersion) Then _vAccessVersion = 0
            If IsNumeric(_vAccessVersion) Then _dAccessVersion = CDec(_vAccessVersion)

            If _dAccessVersion >= 14 Then
                ' this deactivates the screen rendering while building a workbook which ends in a failure in previous versions
                ExcelApp.Screenupdating = False
            End If

            ' The template must contain sheets named "Summary" and "Consumer History Errors";
            ' Cells takes a 1-based (row, column) pair.
            ExcelApp.Sheets("Summary").Select()
            ExcelApp.ActiveSheet.Cells(6, 1) = " "
            _dcDataClient = m_oApp.DataClient
            _oSite = New cSiteProfile(_dcDataClient)
            _oSite.Load()

            ExcelApp.ActiveSheet.Cells(8, 1) = _oSite.CenterName
            ExcelApp.ActiveSheet.Cells(9, 1) = _oSite.Address
            ' Builds the city line. A City of " Town ", state code "XY", ZipCode "12345" and Zip9
            ' "6789" give "Town, XY 12345-6789". A Nothing or empty City compares equal to
            ' vbNullString in VB, so the leading comma is dropped. A state lookup that finds
            ' nothing converts to empty text.
            _sTemp = ""
            If _oSite.City <> vbNullString Then _sTemp = _oSite.City.Trim
            If _sTemp.Length > 0 Then _sTemp &= ", "
            _sTemp &= Convert.ToString(m_oApp.DataClient.ExecuteScalar("Select StateCode from States where StateID = " & _oSite.StateID.ToString()))
            ' Zip9 is appended only when ZipCode is present, so a lone Zip9 never appears.
            If _oSite.ZipCode <> vbNullString Then
                _sTemp &= " " & _oSite.ZipCode.Trim
                If _oSite.Zip9 <> vbNullString Then _sTemp &= "-" & _oSite.Zip9
            End If
            ExcelApp.ActiveSheet.Cells(10, 1) = _sTemp
            ExcelApp.ActiveSheet.Cells(16, 1) = "Created: " & Date.Now().ToString("MMMM d yyyy h:mm tt")
            ExcelApp.ActiveSheet.Cells(16, 4) = "By: " & m_oApp.User.Initials
            ExcelApp.ActiveSheet.Cells(16, 6) = "Software Version: " & m_oApp.DisplayVersion
            ' The database line shows either the Access file path or the SQL server and database
            ' name, depending on the server type of the open connection.
            If m_oApp.ServerType = DatabaseType.Access Then
                ExcelApp.ActiveSheet.Cells(18, 1) = "Database File: " & m_oApp.AccessPath
            Else
                ExcelApp.ActiveSheet.Cells(18, 1) = "Database: " & m_oApp.SQLServer & ", " & m_oApp.SQLDb
            End If

            ' Data starts on sheet row 3; rows above it on that sheet are not written.
            _iRows = 3 'first row of data
            ExcelApp.Sheets("Consumer History Errors").Select()
            For Each _rowReportLine In m_dsQCReport.Tables("ConsumerHistoryErrors").Rows
                _iCount = m_dsQCReport.Tables("ConsumerHistoryErrors").Columns.Count
                ' Sheet columns are 1-based and DataRow items are 0-based, so sheet column c
                ' receives item c-1. With the six columns, HID lands in column 1 and QCStatus in
                ' column 6, and the third table row goes to sheet row 5.
                For _ilCounter = 1 To _iCount
                    ExcelApp.ActiveSheet.Cells(_iRows, _ilCounter) = _rowReportLine.Item(_ilCounter - 1)
                Next
                _iRows += 1
                RaiseEventStatusBarIncreaseProgress()
            Next

            ' this reavivates the screen after closing the workbook in previous version to handle the Access\Excel Bug
            If _dAccessVersion >= 14 Then
                ExcelApp.Screenupdating = True
            End If
            ' The workbook is only made visible; it is neither saved nor closed here, and is left
            ' open for the user.
            ExcelApp.Visible = True

        Catch ex As Exception
            Throw ex

        End Try

    End Sub
#End Region

    ''' <summary>
    ''' Counts People rows where both ILP flags are False and ContactID is 0 or 1. A positive count
    ''' only raises a warning dialog: no data is changed and nothing is added to the report table.
    ''' </summary>
    Private Sub CheckMissingILP()
        Dim _sSQL As String
        Dim _iCount As Integer = 0
        Try
            _sSQL = "SELECT Count(People.PersonID) From People WHERE (((People.ILPcheck)=False) AND ((People.ILPWaiver)=False) AND ((People.ContactID)=0 Or (People.ContactID)=1));"
            _iCount = CInt(m_oApp.DataClient.ExecuteScalar(_sSQL))
            If _iCount > 0 Then
                MsgBox("Warning: There are " & CStr(_iCount) & " active consumer records in this database " & vbCrLf & _
                       " for which no ILP information has been recorded." & vbCrLf & _
                       "This missing data may affect your report statistics." & vbCrLf & _
                       "It is strongly recommended that you run a Consumer Summary Report " & vbCrLf & _
                       "and correct these errors after you have viewed the QC Report." & vbCrLf & _
                       "(Select people with blank ILPs on the 'Demographics' tab of the Consumer Summary report).", MsgBoxStyle.Exclamation, "Erroneous Data Detected")
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Lists history rows, except those coded 401, whose date falls before a fixed lower bound or
    ''' after tomorrow (Now plus one day, formatted by FormatDate). Because of the inner joins, a
    ''' history row whose person or user has no match is never listed.
    ''' </summary>
    Private Sub CheckBadHistoryDates()
        Dim _sSQL As String
        Dim _ds As New DataSet
        Dim _dt As New DataTable
        Try
            _sSQL = "SELECT [Consumer History].HID, Date, [Consumer History].Notes, People.FirstName + ' ' + People.LastName as name, Initials FROM People INNER JOIN ([Consumer History] INNER JOIN [Database Users] ON [Consumer History].UserID = [Database Users].UserID) ON People.PersonID = [Consumer History].PersonID WHERE [Consumer History].HistoryCodeID <> 401 And ([Consumer History].Date <#1/1/1990# Or [Consumer History].Date >" & m_oApp.DataClient.FormatDate(Now.AddDays(1), False) & ")"
            ' The adapter fills the first table of _ds, which is read below as Tables(0).
            m_oApp.DataClient.DataAdapter(_sSQL).Fill(_ds)
            _dt = _ds.Tables(0)
            For Each _row As DataRow In _dt.Rows
                Dim _newRow As DataRow = m_dsQCReport.Tables("ConsumerHistoryErrors").NewRow
                _newRow("HID") = _row("HID")
                ' The query aliases the column as lowercase "name". The lookup by "Name" still
                ' finds it, because a DataTable column lookup falls back to a case-insensitive
                ' match.
                _newRow("Name") = _row("Name")
                _newRow("Date") = _row("Date")
                ' Staff shows "n/a" only when the joined user row exists but has null Initials.
                If Not IsDBNull(_row("Initials")) Then
                    _newRow("Staff") = _row("Initials")
                Else
                    _newRow("Staff") = "n/a"
                End If
                _newRow("Notes") = _row("Notes")
                _newRow("QCStatus") = "Questionable Date"
                m_dsQCReport.Tables("ConsumerHistoryErrors").Rows.Add(_newRow)
            Next
            ' When the query returns nothing, a single placeholder row is added so the exported
            ' sheet still shows a result; its other columns keep their empty defaults.
            If _dt.Rows.Count = 0 Then
                Dim _emptyRow As DataRow = m_dsQCReport.Tables("ConsumerHistoryErrors").NewRow
                _emptyRow("Name") = "No Erroneous Data found"
                m_dsQCReport.Tables("ConsumerHistoryErrors").Rows.Add(_emptyRow)
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Private Sub SetInitialDate()
    End Sub

    ''' <summary>
    ''' For each person with more than one history row coded 1, deletes all of that person's code-1
    ''' rows except the earliest by date. For example, three rows dated early, middle and late are
    ''' read in that order: counter 1 keeps the early row, and counters 2 and 3 delete the other
    ''' two. If two rows share the earliest date, SQL does not fix their order, so either one may be
    ''' kept.
    ''' </summary>
    Private Sub CheckDuplicateInitialDate()
        Dim _sSQL As String
        Dim _ds As New DataSet
        Dim _dt As New DataTable
        ' This query and the fill run before the Try, so a failure here propagates without
        ' reaching the Finally block.
        _sSQL = "select personid from (SELECT personid, count(historycodeid) as CHID FROM [Consumer History] where [Consumer History].HistoryCodeID = 1 group by personid ) where CHID > 1 and PersonID is not null"
        m_oApp.DataClient.DataAdapter(_sSQL).Fill(_ds)
        _dt = _ds.Tables(0)
        Dim _dr As IDataReader
        Try
            For Each _row As DataRow In _dt.Rows
                _sSQL = "SELECT HID From [Consumer History] WHERE ((([Consumer History].PersonID) = " & _row("PersonID") & ") " & "And (([Consumer History].HistoryCodeID) = 1)) ORDER BY [Consumer History].Date"
                _dr = m_oApp.DataClient.ExecuteReader(_sSQL)
                ' The counter restarts for each person, so exactly one code-1 row survives per
                ' person.
                Dim _iCount As Integer = 1
                While _dr.Read
                    If _iCount > 1 Then
                        m_oApp.DataClient.ExecuteNonQuery("Delete from [Consumer History] where HID =" & _dr("HID"))
                    End If
                    _iCount += 1
                End While
                _dr.Close()
                _dr.Dispose()
            Next
        Catch ex As Exception
            Throw ex
        Finally
            _dr = Nothing
            _dt.Dispose()
            _ds = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Gives every person with a null ContactID the fixed value 10.
    ''' </summary>
    Private Sub FixNullContactID()
        Dim _sSQL As String = "Update People Set ContactID = 10 where ContactID is null"
        Try
            m_oApp.DataClient.ExecuteNonQuery(_sSQL)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Uses the lowest UserID in Database Users as the owner for rows that have none. With users 3,
    ''' 7 and 9 that is 3. An empty user table makes Min return DBNull, which becomes 1, and a
    ''' non-numeric result leaves the default of 1.
    ''' </summary>
    Private Sub FixNullUserID()
        Dim _sSQL As String
        Dim _iUserID As Integer = 1
        _sSQL = "Select Min(UserID) from [Database Users]"
        Try
            Dim _oResult As Object = m_oApp.DataClient.ExecuteScalar(_sSQL)
            If IsDBNull(_oResult) Then _oResult = 1
            If IsNumeric(_oResult) Then _iUserID = CInt(_oResult)
            ' The same id is written into People, Consumer History and the
            ' People-Services-Referrals Junction, in each case only where UserID is null.
            _sSQL = "Update People Set UserID =" & CStr(_iUserID) & " where UserID is null"
            m_oApp.DataClient.ExecuteNonQuery(_sSQL)
            _sSQL = "Update [Consumer History] Set UserID =" & CStr(_iUserID) & " where UserID is null"
            m_oApp.DataClient.ExecuteNonQuery(_sSQL)
            _sSQL = "Update [People-Services-Referrals Junction] Set UserID =" & CStr(_iUserID) & " where UserID is null"
            m_oApp.DataClient.ExecuteNonQuery(_sSQL)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Deletes rows with a null PersonID from each person-linked table. The Keyword and
    ''' Services-Referrals junctions also lose rows whose PersonID no longer matches any People row.
    ''' The statements run one after another with no transaction, so a failure partway leaves the
    ''' earlier deletes in place.
    ''' </summary>
    Private Sub ClearOrphanRecords()
        Try
            Dim _sSQL As String = "Delete FROM [Consumer History] WHERE [Consumer History].PersonID Is Null"
            m_oApp.DataClient.ExecuteNonQuery(_sSQL)
            _sSQL = "Delete FROM [People-Services-Referrals Junction] WHERE [People-Services-Referrals Junction].PersonID is null"
            m_oApp.DataClient.ExecuteNonQuery(_sSQL)
            _sSQL = "Delete FROM [Consumer Goal History] WHERE [Consumer Goal History].PersonID Is Null"
            m_oApp.DataClient.ExecuteNonQuery(_sSQL)
            _sSQL = "Delete FROM [Intake History] WHERE [Intake History].PersonID Is Null"
            m_oApp.DataClient.ExecuteNonQuery(_sSQL)
            _sSQL = "Delete FROM [Service Requests] WHERE [Service Requests].PersonID Is Null"
            m_oApp.DataClient.ExecuteNonQuery(_sSQL)
            _sSQL = "Delete FROM [People-Keyword Junction] WHERE [People-Keyword Junction].PersonID Is Null"
            m_oApp.DataClient.ExecuteNonQuery(_sSQL)
            _sSQL = "Delete FROM [People-Mailing Junction] WHERE [People-Mailing Junction].PersonID Is Null"
            m_oApp.DataClient.ExecuteNonQuery(_sSQL)
            _sSQL = "Delete FROM [People-People Junction] WHERE [People-People Junction].PersonID Is Null"
            m_oApp.DataClient.ExecuteNonQuery(_sSQL)
            _sSQL = "Delete from [People-Keyword Junction] where PersonID not in (Select PersonID from People)"
            m_oApp.DataClient.ExecuteNonQuery(_sSQL)
            _sSQL = "Delete from [People-Services-Referrals Junction] where PersonID not in (Select PersonID from People)"
            m_oApp.DataClient.ExecuteNonQuery(_sSQL)
            _sSQL = "Delete FROM [Disabilities] WHERE [Disabilities].PersonID Is Null"
            m_oApp.DataClient.ExecuteNonQuery(_sSQL)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' A goal with no finish date and an OutcomeScore of -1 gets its start date as its finish date;
    ''' rows with any other score are left untouched.
    ''' </summary>
    Private Sub CheckDroppedGoals()
        Dim _sSQL As String = "Update [Consumer Goal History] Set GoalFinishDate = GoalStartDate Where ((([Consumer Goal History].[GoalFinishDate]) Is Null) And (([Consumer Goal History].[OutcomeScore])=-1))"
        Try
            m_oApp.DataClient.ExecuteNonQuery(_sSQL)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Wherever an end date precedes its start or request date, the end date is set to that start
    ''' or request date and a note is appended. A goal started on the 10th and ended on the 5th ends
    ''' up finishing on the 10th. Rows where either date is null are not matched, because comparing
    ''' with null is never true.
    ''' </summary>
    Private Sub CheckTransactionDateRanges()
        Try
            ' iif(isnull(...)) turns a null text field into empty text first, because + with a
            ' null operand yields null and would discard the appended note.
            Dim _sSQL As String = "Update [Consumer Goal History] Set GoalFinishDate = GoalStartDate, Outcome = iif(isnull([Outcome]),'', [Outcome]) + ' QC: End Date corrected' where GoalFinishDate < GoalStartDate"
            m_oApp.DataClient.ExecuteNonQuery(_sSQL)
            _sSQL = "Update [Intake History] Set EndDate = StartDate, Notes = iif(isnull([Notes]),'', [Notes]) + ' QC: End Date Corrected' where EndDate < StartDate"
            m_oApp.DataClient.ExecuteNonQuery(_sSQL)
            _sSQL = "Update [People-Services-Referrals Junction] Set EndDate = RequestDate, Notes = iif(isnull([Notes]),'', [Notes]) + ' QC: End Date Corrected' Where EndDate < RequestDate"
            m_oApp.DataClient.ExecuteNonQuery(_sSQL)
            _sSQL = "Update [Service Requests] Set EndDate = RequestDate, Notes = iif(isnull([Notes]),'', [Notes]) + ' QC: End Date Corrected' where EndDate < RequestDate"
            m_oApp.DataClient.ExecuteNonQuery(_sSQL)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Walks every person returned by CollectAll. For each one, it adds an initial-entry history
    ''' row when no code-1 row exists, dated at the person's earliest dated history or at Now if
    ''' there is none. When _CheckInactive is set and the person has the Inactive contact type,
    ''' every goal, referral, intake and service request date that is null or later than the
    ''' person's inactive date is replaced by that date. The replaced value is kept in the notes or
    ''' outcome text.
    ''' </summary>
    Private Sub CheckTransactions(Optional ByVal _CheckInactive As Boolean = False)
        Dim _sSQL As String
        Dim _oPerson As cPerson
        Dim _colPeople As cColPerson
        Dim _dr As IDataReader
        _colPeople = New cColPerson(m_oApp.DataClient, False)
        Try
            _colPeople.CollectAll("", DateTime.MinValue)
            RaiseEventStatusBarInitProgress(_colPeople.Count)
            For Each _oPerson In _colPeople
                _sSQL = "select Top 1 Hid from [Consumer History] where personid = " & _oPerson.PersonID & " And HistoryCodeID = 1"
                ' DBNull becomes 0, and CInt also turns Nothing into 0, so a person without a
                ' matching row takes the insert branch.
                Dim _oValue As Object = m_oApp.DataClient.ExecuteScalar(_sSQL)
                If IsDBNull(_oValue) Then _oValue = 0
                If CInt(_oValue) = 0 Then
                    _sSQL = "select min([Date]) from [consumer history] where personID = " & _oPerson.PersonID & " And Date is Not Null"
                    Dim _oDate As Object = m_oApp.DataClient.ExecuteScalar(_sSQL)
                    ' A person with no dated history at all gets an initial entry stamped with the
                    ' current time.
                    If Not IsDate(_oDate) Then _oDate = DateTime.Now
                    Dim _oHistory As New cConsumerHistory(m_oApp.DataClient, False) With {.PersonID = _oPerson.PersonID, .Date = CDate(_oDate), .Notes = "Do not delete this record, was missing and added by QC Function", .HistoryCodeID = GARVADOR.Core.Constants.HistoryCodes.InitialEntry}
                    _oHistory.Add()
                End If
                If _CheckInactive AndAlso _oPerson.ContactID = GARVADOR.Core.Constants.ContactTypes.Inactive Then
                    ' This date is the cutoff that every null or later date below is clamped to.
                    Dim _dtInactive As Date = _oPerson.InactiveDate(DateTime.Now)
                    If IsDate(_dtInactive) Then
                        ' Only rows with at least one null date or a date past the cutoff are
                        ' fetched. Each date is then tested on its own, so only the offending
                        ' fields are rewritten.
                        _sSQL = "SELECT HID,GoalStartDate,GoalEndDate,GoalFinishDate,OutcomeScore From [Consumer Goal History] WHERE [Consumer Goal History].PersonID =" & _oPerson.PersonID & " And (GoalStartDate is Null OR GoalEndDate is Null OR GoalFinishDate is Null OR GoalStartDate >" & m_oApp.DataClient.FormatDate(_dtInactive, False) & " Or GoalEndDate >" & m_oApp.DataClient.FormatDate(_dtInactive, False) & " OR GoalFinishDate >" & m_oApp.DataClient.FormatDate(_dtInactive, False) & ")"
                        _dr = m_oApp.DataClient.ExecuteReader(_sSQL)
                        While _dr.Read
                            ' OrElse short-circuits, so a DBNull value is never compared with the
                            ' cutoff. The late-bound > compares the stored date with _dtInactive.
                            If IsDBNull(_dr("GoalStartDate")) OrElse _dr("GoalStartDate") > _dtInactive Then
                                ' The appended note records the old value. A null old value prints
                                ' as empty text, giving "was " followed by nothing.
                                _sSQL = "Update [Consumer Goal History] set Outcome = iif(isnull([Outcome]),'', [Outcome]) + ' QC: Start date corrected, was " & _dr("GoalStartDate").ToString() & "', GoalStartdate = " & m_oApp.DataClient.FormatDate(_dtInactive, False) & "Where HID =" & _dr("HID")
                                m_oApp.DataClient.ExecuteNonQuery(_sSQL)
                            End If
                            If IsDBNull(_dr("GoalEndDate")) OrElse _dr("GoalEndDate") > _dtInactive Then
                                _sSQL = "Update [Consumer Goal History] set Outcome = iif(isnull([Outcome]),'', [Outcome]) + ' QC: End date corrected, was " & _dr("GoalEndDate").ToString() & "', GoalEnddate = " & m_oApp.DataClient.FormatDate(_dtInactive, False) & "Where HID =" & _dr("HID")
                                m_oApp.DataClient.ExecuteNonQuery(_sSQL)
                            End If
                            If IsDBNull(_dr("GoalFinishDate")) OrElse _dr("GoalFinishDate") > _dtInactive Then
                                _sSQL = "Update [Consumer Goal History] set Outcome = iif(isnull([Outcome]),'', [Outcome]) + ' QC: Finish date corrected, was " & _dr("GoalFinishDate").ToString() & "', GoalFinishdate = " & m_oApp.DataClient.FormatDate(_dtInactive, False) & "Where HID =" & _dr("HID")
                                m_oApp.DataClient.ExecuteNonQuery(_sSQL)
                                ' A goal whose finish date is set here also gets OutcomeScore -1
                                ' when it had none, the same value CheckDroppedGoals selects on.
                                If IsDBNull(_dr("OutcomeScore")) Then
                                    _sSQL = "Update [Consumer Goal History] set OutcomeScore = -1 Where HID =" & _dr("HID")
                                    m_oApp.DataClient.ExecuteNonQuery(_sSQL)
                                End If
                            End If
                        End While
                        _dr.Close()
                        _dr.Dispose()
                        ' Referrals whose service has ISServiceCode 8 are excluded, and the inner
                        ' join also skips referrals that have no matching Services row.
                        _sSQL = "SELECT HID, RequestDate, EndDate FROM [People-Services-Referrals Junction] INNER JOIN Services ON [People-Services-Referrals Junction].ServiceID = Services.ServiceID WHERE (((Services.ISServiceCode)<>8) AND (([People-Services-Referrals Junction].PersonID)=" & _oPerson.PersonID & ")) And (RequestDate is Null or EndDate is Null OR RequestDate >" & m_oApp.DataClient.FormatDate(_dtInactive, False) & " OR EndDate >" & m_oApp.DataClient.FormatDate(_dtInactive, False) & ")"
                        _dr = m_oApp.DataClient.ExecuteReader(_sSQL)
                        While _dr.Read
                            If IsDBNull(_dr("RequestDate")) OrElse _dr("RequestDate") > _dtInactive Then
                                _sSQL = "Update [People-Services-Referrals Junction] set Notes = iif(isnull([Notes]),'', [Notes]) + ' QC: Request date corrected, was " & _dr("RequestDate").ToString() & "', Requestdate = " & m_oApp.DataClient.FormatDate(_dtInactive, False) & "Where HID =" & _dr("HID")
                                m_oApp.DataClient.ExecuteNonQuery(_sSQL)
                            End If
                            If IsDBNull(_dr("EndDate")) OrElse _dr("EndDate") > _dtInactive Then
                                _sSQL = "Update [People-Services-Referrals Junction] set Notes = iif(isnull([Notes]),'', [Notes]) + ' QC: End date corrected, was " & _dr("EndDate").ToString() & "', Enddate = " & m_oApp.DataClient.FormatDate(_dtInactive, False) & "Where HID =" & _dr("HID")
                                m_oApp.DataClient.ExecuteNonQuery(_sSQL)
                            End If
                        End While
                        _dr.Close()
                        _dr.Dispose()
                        _sSQL = "SELECT HID, StartDate, EndDate From [Intake History] WHERE [Intake History].PersonID=" & _oPerson.PersonID & " And (StartDate is null or Enddate is null Or Startdate >" & m_oApp.DataClient.FormatDate(_dtInactive, False) & " OR EndDate > " & m_oApp.DataClient.FormatDate(_dtInactive, False) & ")"
                        _dr = m_oApp.DataClient.ExecuteReader(_sSQL)
                        While _dr.Read
                            ' Intake dates that were null get a note without a "was" part; dates
                            ' that were later than the cutoff record their old value.
                            If IsDBNull(_dr("StartDate")) Then
                                _sSQL = "Update [Intake History] set Notes = iif(isnull([Notes]),'', [Notes]) + ' QC: Start date corrected', Startdate = " & m_oApp.DataClient.FormatDate(_dtInactive, False) & "Where HID =" & _dr("HID")
                                m_oApp.DataClient.ExecuteNonQuery(_sSQL)
                            ElseIf _dr("StartDate") > _dtInactive Then
                                _sSQL = "Update [Intake History] set Notes = iif(isnull([Notes]),'', [Notes]) + ' QC: Start date corrected, was " & _dr("StartDate").ToString() & "', Startdate = " & m_oApp.DataClient.FormatDate(_dtInactive, False) & "Where HID =" & _dr("HID")
                                m_oApp.DataClient.ExecuteNonQuery(_sSQL)
                            End If
                            If IsDBNull(_dr("EndDate")) Then
                                _sSQL = "Update [Intake History] set Notes = iif(isnull([Notes]),'', [Notes]) + ' QC: End date corrected', Enddate = " & m_oApp.DataClient.FormatDate(_dtInactive, False) & "Where HID =" & _dr("HID")
                                m_oApp.DataClient.ExecuteNonQuery(_sSQL)
                            ElseIf _dr("EndDate") > _dtInactive Then
                                _sSQL = "Update [Intake History] set Notes = iif(isnull([Notes]),'', [Notes]) + ' QC: End date corrected, was " & _dr("EndDate").ToString() & "', Enddate = " & m_oApp.DataClient.FormatDate(_dtInactive, False) & "Where HID =" & _dr("HID")
                                m_oApp.DataClient.ExecuteNonQuery(_sSQL)
                            End If
                        End While
                        _dr.Close()
                        _dr.Dispose()
                        ' Once the dates are filled, intake rows with both dates set but no
                        ' InactiveID take the person's InactiveReason over the range from a fixed
                        ' early date to now. When that reason is DBNull, the Other code is used.
                        ' The count check skips the InactiveReason call when no row needs it.
                        _sSQL = "Select Count(HID) from [Intake History] where inactiveid is null and StartDate is not null and EndDate is not null and PersonID =" & _oPerson.PersonID
                        _oValue = m_oApp.DataClient.ExecuteScalar(_sSQL)
                        If IsDBNull(_oValue) Then _oValue = 0
                        If CInt(_oValue) <> 0 Then
                            _oValue = _oPerson.InactiveReason(CDate("01/01/1900"), DateTime.Now)
                            If IsDBNull(_oValue) Then _oValue = GARVADOR.Core.Constants.InactiveCodes.Other
                            _sSQL = "Update [Intake History] Set InactiveID = " & CInt(_oValue) & ", Notes = iif(isnull([Notes]),'', [Notes]) + ' QC: Reason for inactivity set'  Where inactiveid is null and StartDate is not null and EndDate is not null and PersonID =" & _oPerson.PersonID
                            m_oApp.DataClient.ExecuteNonQuery(_sSQL)
                        End If
                        ' Service requests follow the same clamp-and-note pattern as referrals,
                        ' but without the Services join.
                        _sSQL = "SELECT HID, RequestDate, EndDate From [Service Requests] WHERE PersonID=" & _oPerson.PersonID & " And (RequestDate is null or Enddate is null Or RequestDate >" & m_oApp.DataClient.FormatDate(_dtInactive, False) & " OR EndDate > " & m_oApp.DataClient.FormatDate(_dtInactive, False) & ")"
                        _dr = m_oApp.DataClient.ExecuteReader(_sSQL)
                        While _dr.Read
                            If IsDBNull(_dr("RequestDate")) OrElse _dr("RequestDate") > _dtInactive Then
                                _sSQL = "Update [Service Requests] set Notes = iif(isnull([Notes]),'', [Notes]) + ' QC: Request date corrected, was " & _dr("RequestDate").ToString() & "', Requestdate = " & m_oApp.DataClient.FormatDate(_dtInactive, False) & "Where HID =" & _dr("HID")
                                m_oApp.DataClient.ExecuteNonQuery(_sSQL)
                            End If
                            If IsDBNull(_dr("EndDate")) OrElse _dr("EndDate") > _dtInactive Then
                                _sSQL = "Update [Service Requests] set Notes = iif(isnull([Notes]),'', [Notes]) + ' QC: End date corrected, was " & _dr("EndDate").ToString() & "', Enddate = " & m_oApp.DataClient.FormatDate(_dtInactive, False) & "Where HID =" & _dr("HID")
                                m_oApp.DataClient.ExecuteNonQuery(_sSQL)
                            End If
                        End While
                        _dr.Close()
                        _dr.Dispose()
                    End If
                End If
                ' Adds one step per collected person, matching the range set from
                ' _colPeople.Count.
                RaiseEventStatusBarIncreaseProgress()
            Next
        Catch ex As Exception
            Throw ex
        Finally
            _dr = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Takes the latest code-6 history date per person whose ContactID is 1 or 7 and uses it as
    ''' that person's inactive date. A person of the Consumer type whose latest reactivation is
    ''' earlier than that date (or missing) gets a code-7 row one second after their newest history
    ''' row. For example, code 6 on day 10, a reactivation on day 5 and the last history on day 12
    ''' give a new row on day 12 plus one second. For a person of the Inactive type, a reactivation
    ''' newer than the inactive date is deleted, and service history dated after it, excluding
    ''' ISServiceCode 8, is moved back to it.
    ''' </summary>
    Private Sub CheckInactiveData()
        Dim _sSQL As String
        Dim _ds As New DataSet
        Dim _dt As New DataTable
        _sSQL = " SELECT distinct([Consumer History].PersonID), max(date) as InactiveDate, People.ContactID FROM [Consumer History] Inner Join People on [Consumer History].PersonID = People.PersonID where Date is not null and Historycodeid = 6 and People.ContactID in (1,7) Group by [Consumer History].PersonID, People.ContactID Order by [Consumer History].PersonID"
        m_oApp.DataClient.DataAdapter(_sSQL).Fill(_ds)
        _dt = _ds.Tables(0)
        RaiseEventStatusBarInitProgress(_dt.Rows.Count)
        Dim _dr As IDataReader
        Try
            Dim _row As DataRow
            Dim _oMaxDate As Object
            For Each _row In _dt.Rows
                If _row("ContactID") = GARVADOR.Core.Constants.ContactTypes.Consumer Then
                    _sSQL = "Select Max(Date) as MaxDate from [Consumer History] where PersonID= " & _row("PersonID") & " And HistoryCodeID =" & GARVADOR.Core.Constants.HistoryCodes.ConsumerReactivates
                    _oMaxDate = m_oApp.DataClient.ExecuteScalar(_sSQL)
                    ' A missing reactivation date becomes a fixed early date, so any real inactive
                    ' date compares as later and the code-7 row is written.
                    If Not IsDate(_oMaxDate) Then _oMaxDate = "1/1/1900"
                    If CDate(_oMaxDate) < _row("InactiveDate") Then
                        _sSQL = "Select Max(Date) as MaxDate from [Consumer History] where PersonID= " & _row("PersonID")
                        _oMaxDate = m_oApp.DataClient.ExecuteScalar(_sSQL)
                        If Not IsDate(_oMaxDate) Then _oMaxDate = DateTime.Now
                        Dim _oHistory As New cConsumerHistory(m_oApp.DataClient, False) With {.PersonID = CInt(_row("PersonID")), .Date = CDate(_oMaxDate).AddSeconds(1), .HistoryCodeID = 7, .Notes = "QC: Written " & Now, .UserID = m_oApp.User.UserID}
                        _oHistory.Add()
                    End If
                ElseIf _row("contactid") = GARVADOR.Core.Constants.ContactTypes.Inactive Then
                    _sSQL = "Select Max(Date) as MaxDate from [Consumer History] where PersonID= " & _row("PersonID") & " And HistoryCodeID =" & GARVADOR.Core.Constants.HistoryCodes.ConsumerReactivates
                    Dim _oReactivated As Object = m_oApp.DataClient.ExecuteScalar(_sSQL)
                    If Not IsDate(_oReactivated) Then _oReactivated = "1/1/1900"
                    If CDate(_oReactivated) > _row("InactiveDate") Then
                        ' Only reactivation rows dated exactly at the latest reactivation date are
                        ' deleted; older reactivation rows stay.
                        _sSQL = "Delete from [Consumer History] where PersonID= " & _row("PersonID") & " And HistoryCodeID=" & GARVADOR.Core.Constants.HistoryCodes.ConsumerReactivates & " And Date = " & m_oApp.DataClient.FormatDate(_oReactivated)
                        m_oApp.DataClient.ExecuteNonQuery(_sSQL)
                    End If
                    _sSQL = "Select count(HID) from [Consumer History] Inner Join Services on [Consumer History].ServiceID = Services.ServiceID where personid=" & _row("PersonID") & " AND Date >" & m_oApp.DataClient.FormatDate(_row("InactiveDate")) & " AND Services.ISServiceCode <> 8"
                    If CInt(m_oApp.DataClient.ExecuteScalar(_sSQL)) > 0 Then
                        _sSQL = "Update [Consumer History] Inner Join Services on [Consumer History].ServiceID = Services.ServiceID Set [Date] = " & m_oApp.DataClient.FormatDate(_row("InactiveDate")) & ", Notes = iif(isnull([Notes]),'', [Notes]) + 'QC: Date moved to before date of inactivity' " & " Where PersonID=" & _row("PersonID") & " AND Date >" & m_oApp.DataClient.FormatDate(_row("InactiveDate")) & " And Services.ISServiceCode <> 8"
                        m_oApp.DataClient.ExecuteNonQuery(_sSQL)
                    End If
                End If
                RaiseEventStatusBarIncreaseProgress()
            Next
            ' Second pass: persons of the Inactive contact type with no ConsumerBecomesInactive
            ' history row get a code-6 row with InactiveID 5, dated one second after their newest
            ' history row, or just after now when they have none.
            _sSQL = "select PersonID from People where ContactID = " & GARVADOR.Core.Constants.ContactTypes.Inactive & " and PersonID not in (select distinct personid from [Consumer History] where HistoryCodeID = " & GARVADOR.Core.Constants.HistoryCodes.ConsumerBecomesInactive & ")"
            _dr = m_oApp.DataClient.ExecuteReader(_sSQL)
            RaiseEventStatusBarInitProgress(1)
            ' The progress range is the row count of the same query, wrapped in count(*).
            RaiseEventStatusBarInitProgress(CInt(m_oApp.DataClient.ExecuteScalar("select count(*) from (" & _sSQL & ") as t")))
            While _dr.Read
                _sSQL = "Select Max(Date) as MaxDate from [Consumer History] where PersonID= " & _dr("PersonID")
                Dim _oLastDate As Object = m_oApp.DataClient.ExecuteScalar(_sSQL)
                If Not IsDate(_oLastDate) Then _oLastDate = DateTime.Now
                Dim _oHistory As New cConsumerHistory(m_oApp.DataClient, False) With {.PersonID = CInt(_dr("PersonID")), .Date = CDate(_oLastDate).AddSeconds(1), .HistoryCodeID = 6, .InactiveID = 5, .Notes = "QC: Written " & Now, .UserID = m_oApp.User.UserID}
                _oHistory.Add()
                RaiseEventStatusBarIncreaseProgress()
            End While
            _dr.Close()
            _dr.Dispose()
            ' Persons with any code-6 history row carrying InactiveID 3 get CommFormatID 0. The
            ' rows written above carry InactiveID 5, so they do not trigger this update.
            _sSQL = "Update People Set CommFormatID = 0 where PersonID in (Select Distinct(PersonID) from [Consumer History] where HistoryCodeID = 6 and InactiveID = 3) and personid is not null"
            m_oApp.DataClient.ExecuteNonQuery(_sSQL)
        Catch ex As Exception
            Throw ex
        Finally
            _dr = Nothing
            _dt.Dispose()
            _dt = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Each person with a DisabilityID but no Disabilities row gets one row copying that id, with
    ''' DisOrder 1, UserID 1 and the current date. The Top 1 probe only decides whether the bulk
    ''' insert is needed at all; when no person qualifies, DBNull or Nothing becomes 0 and the
    ''' insert is skipped.
    ''' </summary>
    Private Sub FixDisabilites()
        Dim _sSQL As String = ""
        _sSQL = "select top 1 personid from people where DisabilityID is not Null And personID not In (select distinct PersonID from Disabilities where personid is not null)"
        Dim _oPersonID As Object = m_oApp.DataClient.ExecuteScalar(_sSQL)
        If IsDBNull(_oPersonID) Or IsNothing(_oPersonID) Then _oPersonID = 0
        If _oPersonID > 0 Then
            _sSQL = "insert into [Disabilities] (personid,DisabilityID,DisOrder,UserID,[Date]) select personid, DisabilityID,1,1," & m_oApp.DataClient.FormatDate(DateTime.Now) & " from people where DisabilityID is not Null And personID not In (select distinct PersonID from Disabilities where personid is not null)"
            m_oApp.DataClient.ExecuteNonQuery(_sSQL)
        End If
    End Sub

End Class
