' Entry point that either runs scheduled tasks picked by command-line switches or opens the
' interactive main window. "/backup" backs up the Access database file and, early in the morning,
' closes the data client and opens a .accdb file through the shell. "/reports" builds a consumer
' summary report over the range from ReportArgs. Outcomes are written by LogEventViewer to the
' Application event log, with the user name as raw data. An interactive start reads that log back
' to show this user's newest error once, keeping the shown entry's time in the registry.
Imports System
Imports System.IO
Imports fenvibex.DataTools
Imports GARVADOR.Core
Imports GARVADOR.WindowsForms
Imports GARVADOR.Reports
Imports fenvibex.TaskScheduler
Imports System.Security.Permissions


Module modMain
    ''' <summary>
    ''' Passed to Init as the minimum user level needed to open the main window.
    ''' </summary>
    Public Const MINIMUM_USERLEVEL As Integer = 8
    Private thdReport As Threading.Thread


    Public Sub Main(args() As String)
        Try
            ' Set to False by either switch, so a task run never opens the window; when both
            ' switches are given, the backup runs first and then the report.
            Dim runMain As Boolean = True 'Initialized to True because this will be the new, standard way of running
            If Not args Is Nothing AndAlso args.Length > 0 Then
                ' ArrayList.Contains compares whole arguments exactly and case-sensitively, so
                ' "/Backup" or "-backup" is not recognised and the window opens instead.
                Dim alArgs As New ArrayList(args)
                If alArgs.Contains("/backup") Then
                    Dim exBackup As Exception = Nothing
                    Dim blnBackupSuccess As Boolean = False
                    Try
                        ' AndAlso short-circuits, so the data client is set up only after settings
                        ' load; blank FTP credentials also end up in the settings error below with
                        ' no backup attempted.
                        If My.GarvadorApp.GetSettings AndAlso My.GarvadorApp.SetupDataClient(Nothing, 0, False, True) AndAlso Not String.IsNullOrWhiteSpace(My.GarvadorApp.FtpUsername) AndAlso Not String.IsNullOrWhiteSpace(My.GarvadorApp.FtpPassword) Then
                            If My.GarvadorApp.ServerType = DatabaseType.Access Then
                                Dim frm As New frmBackup(My.GarvadorApp)
                                Dim fiCurrent As New IO.FileInfo(My.GarvadorApp.AccessPath)
                                If fiCurrent.Exists Then
                                    ' The result carries both a success flag and an exception,
                                    ' which are logged together after the Try.
                                    Dim result As BackupResult = frm.BackupDatabase(fiCurrent, True)
                                    blnBackupSuccess = result.Success
                                    exBackup = result.Exception
                                Else
                                    LogEventViewer("Scheduled Database Backup:  The database file '" & My.GarvadorApp.AccessPath & "' was not found.  Backup did NOT succeed.", EventLogEntryType.Error)
                                End If
                            Else
                                LogEventViewer("Scheduled Database Backup:  Scheduled backups of a ZenviNix SQL database is not yet supported.", EventLogEntryType.Error)
                            End If
                        Else
                            LogEventViewer("Scheduled Database Backup:  ZenviNix settings could not be retrieved to obtain the FTP username and password for backing up the database.  Please review the FTP configuration in ZenviNix Manager (the 'FTP Config' menu item under the 'Config' menu) to resolve the issue.  The database was NOT backed up.", EventLogEntryType.Error)
                        End If
                    Catch ex As Exception
                        exBackup = ex
                    End Try
                    ' An exception outranks success; with neither, nothing more is logged, since
                    ' the missing-file and unsupported-server branches already wrote their own
                    ' error.
                    If Not exBackup Is Nothing Then
                        LogEventViewer("An exception was caught when attempting a scheduled backup of the ZenviNix database '" & My.GarvadorApp.AccessPath & "'.", EventLogEntryType.Error, exBackup)
                    ElseIf blnBackupSuccess Then
                        LogEventViewer("Scheduled backup of the database '" & My.GarvadorApp.AccessPath & "' succeeded.", EventLogEntryType.Information)
                    End If

                    'Initiate a compact and repair if the task is run in the wee hours of the morning
                    If DateTime.Now.Hour < 8 Then
                        ' Hour below 8 means a local start from midnight to 7:59, and this step
                        ' runs whether or not the backup succeeded.
                        Try
                            If My.GarvadorApp.ServerType = DatabaseType.Access Then
                                If My.GarvadorApp.AccessPath.EndsWith(".accdb") Then   'We only want compact/repair with 2007+ databases as 2003 databases are read-only with the limitations of GARVADOR
                                    My.GarvadorApp.DataClient.Close()   'Should release the lock on the file
                                    'Initiating repair file in such a hacked up way because the lock held by the ADODB "dataclient" object will prevent
                                    '  MS Access from compacting and repairing the file
                                    LogEventViewer("Initiating automatic compact and repair of the database '" & My.GarvadorApp.AccessPath & "'.", EventLogEntryType.Information)
                                    ' Process.Start on a file path hands it to the shell's
                                    ' associated program and does not wait for it to exit.
                                    System.Diagnostics.Process.Start(My.GarvadorApp.AccessPath)
                                End If
                            End If
                        Catch ex As Exception
                            LogEventViewer("Error attempting to initiate an automatic compact and repair for dataase '" & My.GarvadorApp.AccessPath & "'.", EventLogEntryType.Error, ex)
                        End Try
                    End If
                    runMain = False
                End If
                If alArgs.Contains("/reports") Then
                    Dim exReport As Exception = Nothing
                    Dim blnReportSuccess As Boolean = False
                    Try
                        ' Unlike the backup, the report needs no FTP credentials.
                        If My.GarvadorApp.GetSettings AndAlso My.GarvadorApp.SetupDataClient(Nothing, 0, False, True) Then
                            If My.GarvadorApp.ServerType = DatabaseType.Access Then
                                If New IO.FileInfo(My.GarvadorApp.AccessPath).Exists Then
                                    ' RunReport catches its own errors and reports the outcome through
                                    ' ReportFinished. An error in building the report goes to DoException
                                    ' here. Both are logged below.
                                    Try
                                        Dim bolFinal As Boolean = False
                                        ' The flag is True only for the NewYork state and goes in
                                        ' as the sixth constructor argument.
                                        If My.GarvadorApp.State = GARVADOR.Core.Constants.States.NewYork Then
                                            bolFinal = True
                                        End If
                                        Dim rpt As New cConsumerSummaryReport(My.GarvadorApp, ReportArgs(), False, False, False, bolFinal, True)
                                        ' The lambda writes into the enclosing locals, which is
                                        ' how the outcome from ReportFinished reaches the logging
                                        ' step below.
                                        AddHandler rpt.ReportFinished, Sub(sender As Object, e As ReportFinishedEventArgs)
                                                                           blnReportSuccess = e.Success
                                                                           exReport = e.Exception
                                                                       End Sub
                                        rpt.RunReport()
                                    Catch ex As Exception
                                        exReport = ex
                                        ' DoException shows a dialog only in interactive sessions,
                                        ' so on a scheduled run this error reaches the user only
                                        ' through the event log.
                                        DoException(ex)
                                    End Try
                                Else
                                    LogEventViewer("Scheduled Report:  The database file '" & My.GarvadorApp.AccessPath & "' was not found.  Report generation did NOT succeed.", EventLogEntryType.Error)
                                End If
                            Else
                                LogEventViewer("Scheduled Report:  Scheduled report of a ZenviNix SQL database is not yet supported.", EventLogEntryType.Error)
                            End If
                        Else
                            LogEventViewer("Scheduled Report:  ZenviNix settings could not be retrieved.  Please review your settings in ZenviNix Manager to resolve the issue.  The report was NOT generated.", EventLogEntryType.Error)
                        End If
                    Catch ex As Exception
                        exReport = ex
                    End Try
                    If Not exReport Is Nothing Then
                        LogEventViewer("An exception was caught when attempting a scheduled report of the ZenviNix database '" & My.GarvadorApp.AccessPath & "'.", EventLogEntryType.Error, exReport)
                    ElseIf blnReportSuccess Then
                        LogEventViewer("Scheduled report generated sucessfully from the database '" & My.GarvadorApp.AccessPath & "' succeeded.", EventLogEntryType.Information)
                    End If

                    runMain = False
                End If
            End If
            If runMain Then
                ' Scans the Application log newest first, but the first entry from this product
                ' decides: an Error tagged with the current user is kept, and any other entry
                ' stops the scan with nothing, so a later Information entry hides an earlier
                ' error.
                Dim elApplication As New EventLog("Application")
                Dim oEntry As EventLogEntry = Nothing
                Dim idx As Integer
                For idx = elApplication.Entries.Count - 1 To 0 Step -1
                    If elApplication.Entries.Item(idx).Source = Application.ProductName Then
                        ' LogEventViewer stores the user name as UTF-16 bytes in the entry data,
                        ' and Encoding.Unicode turns them back into text for the comparison.
                        If elApplication.Entries.Item(idx).EntryType = EventLogEntryType.Error AndAlso System.Text.Encoding.Unicode.GetString(elApplication.Entries.Item(idx).Data) = Environment.UserName Then
                            oEntry = elApplication.Entries.Item(idx)
                            Exit For
                        Else
                            Exit For
                        End If
                    End If
                Next idx

                ' The time of the last shown error sits in HKLM\Software\<product> as
                ' LastScheduledTaskError; if the key is missing it is created, the value stays 0
                ' and the form is shown.
                If Not oEntry Is Nothing Then
                    Dim blnShowErrorForm As Boolean = True
                    Dim reg As New CRegistry
                    Dim lLastError As Long = 0
                    If reg.DoesKeyExist(CRegistry.ERegistryPossibleRoots.HKEY_LOCAL_MACHINE, "Software\" & Application.ProductName) Then
                        lLastError = CLng(reg.QueryValue(CRegistry.ERegistryPossibleRoots.HKEY_LOCAL_MACHINE, "Software\" & Application.ProductName, "LastScheduledTaskError", 0L))
                    Else
                        reg.CreateKey(CRegistry.ERegistryPossibleRoots.HKEY_LOCAL_MACHINE, "Software\" & Application.ProductName)
                    End If
                    If lLastError <> 0 Then
                        ' FromBinary reverses the ToBinary value written after the dialog closes.
                        Dim dtLastError As Date = Date.FromBinary(lLastError)
                        ' The comparison is strict, so an entry with the same time as the stored
                        ' one is not shown again.
                        blnShowErrorForm = Date.Compare(oEntry.TimeWritten, dtLastError) > 0
                    End If
                    If blnShowErrorForm Then
                        ' LogEventViewer puts two newlines between the message and the exception
                        ' text; e.g. "A" + CRLF CRLF + "B" gives index 1, the title takes "A" plus
                        ' a CR, the detail takes the rest, and Trim leaves "A" and "B".
                        Dim idxReturn As Integer = oEntry.Message.IndexOf(Environment.NewLine & Environment.NewLine)
                        Dim strTitle As String = "An error on " & oEntry.TimeWritten.ToShortDateString() & " at " & oEntry.TimeWritten.ToShortTimeString() & ":" & Environment.NewLine
                        Dim strErr As String = ""
                        If idxReturn = -1 Then
                            strTitle &= oEntry.Message
                        Else
                            strTitle &= oEntry.Message.Substring(0, idxReturn + 1)
                            strErr = oEntry.Message.Substring(idxReturn)
                        End If
                        Dim frm As New frmError(strTitle.Trim, strErr.Trim, "&Close")
                        frm.ShowDialog()
                        frm.Dispose()
                        ' Written only after the user closes the form; being under HKLM, it is
                        ' shared by every user of the machine.
                        reg.CreateValue(CRegistry.ERegistryPossibleRoots.HKEY_LOCAL_MACHINE, "Software\" & Application.ProductName, "LastScheduledTaskError", oEntry.TimeWritten.ToBinary(), Microsoft.Win32.RegistryValueKind.QWord)
                    End If
                End If

                ' Registered only on the interactive path; task runs rely on the outer Try alone.
                AddHandler AppDomain.CurrentDomain.UnhandledException, AddressOf OnUnhandledException

                Application.EnableVisualStyles()
                ' If Init fails no window opens, and settings are saved only after the main form
                ' closes.
                If My.GarvadorApp.Init(False, Nothing, MINIMUM_USERLEVEL) Then
                    Dim fm As New frmMain(My.GarvadorApp)
                    fm.ShowDialog()
                    My.GarvadorApp.SaveSettings()
                End If
            End If
        Catch ex As Exception
            DoException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The start is always 1 October of the previous calendar year, and the stop is the end of the
    ''' last finished calendar quarter; run in May of year Y, it gives 1 October of Y-1 to 31 March
    ''' of Y, and run in November, 1 October of Y-1 to 30 September of Y.
    ''' </summary>
    Private Function ReportArgs() As Collections.Specialized.NameValueCollection
        Dim r As New Collections.Specialized.NameValueCollection

        Dim dteStart, dteStop As Date

        If Date.Now.Month >= 10 And Date.Now.Month <= 12 Then
            dteStart = (New Date(Date.Now.AddYears(-1).Year, 10, 1))
            dteStop = (New Date(Date.Now.Year, 9, 30))
        ElseIf Date.Now.Month >= 1 And Date.Now.Month <= 3 Then
            dteStart = (New Date(Date.Now.AddYears(-1).Year, 10, 1))
            dteStop = (New Date(Date.Now.AddYears(-1).Year, 12, 31))
        ElseIf Date.Now.Month >= 4 And Date.Now.Month <= 6 Then
            dteStart = (New Date(Date.Now.AddYears(-1).Year, 10, 1))
            dteStop = (New Date(Date.Now.Year, 3, 31))
        ElseIf Date.Now.Month >= 7 And Date.Now.Month <= 9 Then
            dteStart = (New Date(Date.Now.AddYears(-1).Year, 10, 1))
            dteStop = (New Date(Date.Now.Year, 6, 30))
        End If

        ' CStr formats each date in the current culture and drops the midnight time, so the report
        ' must parse it with the same culture.
        r.Add("StartDate", CStr(dteStart))
        r.Add("StopDate", CStr(dteStop))
        r.Add("CountyID", CStr(0))
        r.Add("GrantIDs", CStr(0))

        Return r
    End Function

    ''' <summary>
    ''' Shows a modal error form with an Exit button only when the session is interactive; otherwise
    ''' the exception is dropped with no record.
    ''' </summary>
    Public Sub DoException(ByVal ex As Exception)
        If Environment.UserInteractive Then
            Dim fm As New frmError(ex, "E&xit")
            fm.ShowDialog()
        End If
    End Sub

    ''' <summary>
    ''' A non-Exception object makes CType throw, and that throw, like any failure while showing the
    ''' form, is swallowed by the Catch.
    ''' </summary>
    Public Sub OnUnhandledException(ByVal sender As Object, ByVal e As UnhandledExceptionEventArgs)
        If Not e.ExceptionObject Is Nothing Then
            Try
                DoException(CType(e.ExceptionObject, Exception))
            Catch fatal As Exception
                'Nothing to do
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Registers the event source on every call; the ArgumentException raised when it already
    ''' exists is ignored, while any other exception goes back to the caller.
    ''' </summary>
    Public Sub LogEventViewer(ByVal msg As String, ByVal type As EventLogEntryType, Optional ByVal ex As Exception = Nothing)
        Try
            EventLog.CreateEventSource(Application.ProductName, "Application")
        Catch arg As ArgumentException
            'Nothing to do
        End Try

        Dim strMessage As String = msg
        If Not ex Is Nothing Then
            ' ex.ToString adds the type, message and stack trace after a blank line, which Main
            ' relies on to split title from detail.
            strMessage &= Environment.NewLine & Environment.NewLine & ex.ToString
        End If
        ' Event ID and category are both 0; the raw data holds the user name so Main can find this
        ' user's errors.
        EventLog.WriteEntry(Application.ProductName, strMessage, type, 0, 0, System.Text.Encoding.Unicode.GetBytes(Environment.UserName))
    End Sub
End Module
