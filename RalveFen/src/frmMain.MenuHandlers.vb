' Handles the main window's menu commands and one check box. Most handlers open a configuration
' dialog modally with the shared GarvadorApp object and dispose it on return. A few do more.
' Compact and repair closes this form's data connection and runs the compact on a delegate's
' worker thread, and compactAndRepairCallback marshals the result back to the UI thread. The
' backup, transmit and receive commands share the single m_frmTransferData field, so only one
' transfer form exists at a time. The backup schedule command creates, edits or deletes a Windows
' scheduled task that relaunches this executable with a /backup switch.
Imports fenvibex
Imports fenvibex.DataTools
Imports fenvibex.DEncrypt
Imports fenvibex.Crypto
Imports GARVADOR.Core
Imports GARVADOR.WindowsForms
Imports GARVADOR.Reports
Imports WinFormControls
Imports fenvibex.TaskScheduler

Partial Public Class frmMain
    Inherits GARVADORForm

#Region "Menu Handers"
    ''' <summary>
    ''' Opens the connection dialog; work is done only when the user confirms with OK. A successful
    ''' SetupDataClient, checked against MINIMUM_USERLEVEL, persists the new settings. A False
    ''' result falls back to Init, which the message describes as retrying the previous database.
    ''' The dialog is disposed on every path, including when an exception goes to DoException.
    ''' </summary>
    Private Sub ConnectToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ConnectToolStripMenuItem.Click
        'Connect button.
        Dim frm As New frmConnect(GarvadorApp, GarvadorApp.MinFileServerVersion)

        If frm.ShowDialog() = DialogResult.OK Then
            Try
                ' Settings are saved only after SetupDataClient reports success, so a failed or
                ' cancelled connect never overwrites the stored connection details.
                If GarvadorApp.SetupDataClient(Me, MINIMUM_USERLEVEL, False, False) Then
                    GarvadorApp.SaveSettings()
                Else
                    MessageBox.Show(Me, "The reconnect attempt was either cancelled or an error occurred when connecting to the database.  A connection will be attempted with the previous database.", "Connect Attempt Unsuccessful", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    GarvadorApp.Init(False, Nothing, 0)
                End If
            Catch ex As Exception
                DoException(ex)
            End Try
        End If
        frm.Dispose()
    End Sub

    Private Sub ExitToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExitToolStripMenuItem.Click
        ' Closing the main form goes through the normal form-closing sequence rather than ending
        ' the process directly.
        Me.Close()
    End Sub

    Private Sub AboutToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AboutToolStripMenuItem.Click
        ' Modal About box, disposed as soon as it is dismissed.
        Dim frmAbt As New frmAbout()
        frmAbt.ShowDialog(Me)
        frmAbt.Dispose()
    End Sub

    Private Sub DatabaseUsersToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DatabaseUsersToolStripMenuItem.Click
        ' The configuration dialogs that follow share one pattern: construct with GarvadorApp,
        ' show modally owned by this form, then dispose. Anything they change goes through
        ' GarvadorApp rather than back to this handler.
        Dim frm As New RalveFen.frmDatabaseUsers(GarvadorApp)
        frm.ShowDialog(Me)
        frm.Dispose()
    End Sub

    Private Sub SiteProfileToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SiteProfileToolStripMenuItem.Click
        Dim frm As New RalveFen.frmSiteProfile(GarvadorApp)
        frm.ShowDialog(Me)
        frm.Dispose()
    End Sub

    Private Sub ServicesToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ServicesToolStripMenuItem.Click
        Dim frm As New RalveFen.frmServicesConfig(GarvadorApp)
        frm.ShowDialog(Me)
        frm.Dispose()
    End Sub

    Private Sub DisabilitiesToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DisabilitiesToolStripMenuItem.Click
        Dim frm As New RalveFen.frmDisabilities(GarvadorApp)
        frm.ShowDialog(Me)
        frm.Dispose()
    End Sub

    Private Sub FTPConfigToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FTPConfigToolStripMenuItem.Click
        Dim frm As New RalveFen.frmFTPConfig(GarvadorApp)
        frm.ShowDialog(Me)
        frm.Dispose()
    End Sub

    Private Sub GrantsToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GrantsToolStripMenuItem.Click
        Dim frm As New RalveFen.frmGrants(GarvadorApp)
        frm.ShowDialog(Me)
        frm.Dispose()
    End Sub

    Private Sub ConsumerGoalStandardsToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ConsumerGoalStandardsToolStripMenuItem.Click
        Dim frm As New RalveFen.frmConfigConGoalStandards(GarvadorApp)
        frm.ShowDialog(Me)
        frm.Dispose()
    End Sub

    Private Sub CommunityActivitiesToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CommunityActivitiesToolStripMenuItem.Click
        Dim frm As New RalveFen.frmCommunityActivities(GarvadorApp)
        frm.ShowDialog(Me)
        frm.Dispose()
    End Sub

    Private Sub CompactAndRepairToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' The whole command applies only to Access file databases; for any other server type the
        ' click does nothing.
        If (GarvadorApp.ServerType = DatabaseType.Access) Then
            'First, check to see who is currently connected to the application.
            Dim bIsLocal As Boolean = True
            Dim sDatabasePath As String = GarvadorApp.AccessPath

            ' Path.GetExtension returns the extension with its leading dot. Files ending in
            ' ".accdb" get an information box and the method returns before any connection check.
            If (System.IO.Path.GetExtension(GarvadorApp.AccessPath) = ".accdb") Then
                MsgBox("Sorry, this feature is not currently available for Access 2007 and 2010 databases." & vbNewLine & "Please open the file server directly to compact and repair.", MsgBoxStyle.OkOnly Or MsgBoxStyle.Information, "Function Not Available")

                Return
            End If

            ' Builds a comma-separated machine list for the confirmation text. For example,
            ' machines A and B give "A, B", because the separator is added only once the string is
            ' non-empty.
            Dim listConnectedUsers As List(Of CAccessDataClient.ConnectedUser) = CAccessDataClient.GetConnectedUsers(sDatabasePath, False)
            Dim sConnectedUsers As String = String.Empty
            For Each user As fenvibex.DataTools.CAccessDataClient.ConnectedUser In listConnectedUsers
                If sConnectedUsers.Length > 0 Then sConnectedUsers += ", "
                sConnectedUsers += user.Machine
            Next

            Dim sMessage As String = "You are about to compact and repair your database located at:" & Environment.NewLine & sDatabasePath & Environment.NewLine & Environment.NewLine & _
                                     "Everyone using any GARVADOR or ZenviNix applications must exit out of them before continuing."
            ' The message wording switches on whether any other machines were listed, but both
            ' branches still require OK to proceed.
            If sConnectedUsers.Length > 0 Then
                sMessage &= Environment.NewLine & "The following computers were found to be connected:" & Environment.NewLine & vbTab & sConnectedUsers & Environment.NewLine & Environment.NewLine & _
                                                  "Once everyone has exited and you believe the database is no longer in use, click 'OK' to continue."
            Else
                sMessage &= Environment.NewLine & "However, it appears that no one else is connected to the database." & Environment.NewLine & _
                                                  "Click 'OK' to continue."
            End If

            If (MessageBox.Show(Me, sMessage, "ZenviNix Compact and Repair", MessageBoxButtons.OKCancel, MessageBoxIcon.Information) = Windows.Forms.DialogResult.Cancel) Then
                ' Cancel clears the path, so the non-empty test below works as the single gate for
                ' the rest of the operation.
                sDatabasePath = String.Empty
            End If

            If (sDatabasePath <> String.Empty) Then
                If (System.IO.File.Exists(sDatabasePath)) Then
                    ' Sets the wait cursor, closes this application's own data connection so it
                    ' does not hold the file open, and disables the form until the callback
                    ' restores it.
                    If (bIsLocal) Then
                        Cursor = Cursors.WaitCursor
                        GarvadorApp.DataClient.Close()
                        enableForm(False, True)
                    End If

                    ProgressMessage("Compacting and repairing...")

                    ' The compact runs through BeginInvoke on the delegate, so the UI thread
                    ' returns at once. The delegate is also passed as the state object, although
                    ' the callback recovers it from the AsyncResult instead.
                    Dim d As New CAccessDataClient.CompactAndRepairDelegate(AddressOf CAccessDataClient.CompactAndRepair)
                    Dim cb As New AsyncCallback(AddressOf compactAndRepairCallback)
                    d.BeginInvoke(sDatabasePath, cb, d)
                Else
                    MessageBox.Show(Me, "File specified was not found.", "File Not Found", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If
            End If

        End If
    End Sub
    ''' <summary>
    ''' Completion handler for the asynchronous compact. It may first be called on a worker thread;
    ''' in that case it re-posts itself to the UI thread with the same IAsyncResult and returns, so
    ''' all the cursor, form and message box work below runs on the UI thread.
    ''' </summary>
    Private Sub compactAndRepairCallback(ByVal ar As IAsyncResult)
        If (Me.InvokeRequired) Then
            Dim d As New compactAndRepairCallbackDg(AddressOf compactAndRepairCallback)
            Me.BeginInvoke(d, New Object() {ar})
            Return
        End If

        Dim succeeded As Boolean = False
        Dim e As Exception = Nothing
        Try
            ' AsyncDelegate recovers the original CompactAndRepairDelegate so EndInvoke can be
            ' called on it. Its return value is an Exception object: Nothing means the compact
            ' reported no error. An exception thrown by EndInvoke itself is caught separately.
            e = DirectCast(DirectCast(ar, System.Runtime.Remoting.Messaging.AsyncResult).AsyncDelegate, fenvibex.DataTools.CAccessDataClient.CompactAndRepairDelegate).EndInvoke(ar)
            succeeded = True
        Catch ex As Exception
            e = ex
        Finally
            ' The Finally block puts the cursor, form state and status text back whether EndInvoke
            ' returned or threw.
            Me.Cursor = Cursors.Default
            enableForm(True, True)

            ProgressMessage("Ready")
        End Try

        ' There are three outcomes. If EndInvoke returned an exception, the compact reported an
        ' error. If it returned Nothing, the compact succeeded. If EndInvoke threw, an unexpected
        ' error is shown. Either error message adds the inner exception's text when there is one.
        If (succeeded) Then
            If (e IsNot Nothing) Then
                MessageBox.Show(Me, "Error compacting and repairing database:" & Environment.NewLine & vbTab & e.Message & If(e.InnerException IsNot Nothing, Environment.NewLine & "Additional information:" & Environment.NewLine & vbTab & e.InnerException.Message, ""), "Compact and Repair", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Else
                MessageBox.Show(Me, "Database successfully compacted and repaired!", "Compact and Repair", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Else
            MessageBox.Show(Me, "An unexpected error occurred:" & Environment.NewLine & vbTab & e.Message & If(e.InnerException IsNot Nothing, Environment.NewLine & "Additional information:" & Environment.NewLine & vbTab & e.InnerException.Message, ""), "Application Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If
    End Sub

    Private Sub CheckReportConfigToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckReportConfigToolStripMenuItem.Click
        CheckReportConfig()
    End Sub


    Private Sub UpdateToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UpdateToolStripMenuItem.Click
        ' The update form is shown modeless and centred on the screen, so the main window stays
        ' usable. This handler keeps no reference and does not dispose it.
        Dim frmUpd As New frmUpdate(GarvadorApp)

        frmUpd.StartPosition = FormStartPosition.CenterScreen

        frmUpd.Show()
    End Sub
    Private Sub BackupToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BackupToolStripMenuItem.Click
        ' FTP backup is refused outright for SQL server installations; only the file-based
        ' database is sent.
        If GarvadorApp.ServerType = DatabaseType.SQL Then
            MessageBox.Show(Me, "FTP Backup is not supported for SQL installations." & Environment.NewLine & Environment.NewLine & "Please contact tech support for assistance.", "Backup Not Supported", MessageBoxButtons.OK, MessageBoxIcon.Error)

            Return
        End If

        ' When InProgress, read through TransferDataForm, is true and a transfer form exists, that
        ' form is brought forward instead of starting another. The same guard appears in the
        ' transmit and receive handlers because all three share m_frmTransferData.
        If (Me.m_frmTransferData IsNot Nothing AndAlso TransferDataForm.InProgress) Then
            Me.m_frmTransferData.Activate()
            Return
        End If

        If MessageBox.Show(Me, "You have chosen to send your data to Contoso via FTP for backup or analysis." & Environment.NewLine & Environment.NewLine & _
                               "Click 'OK' to proceed with sending your data, otherwise click 'Cancel'.", _
                           "Transmit Data", MessageBoxButtons.OKCancel, MessageBoxIcon.Question) = Windows.Forms.DialogResult.OK Then
            ' Any earlier transfer form is disposed before the field is replaced, so the field
            ' only ever holds the latest one.
            If Me.m_frmTransferData IsNot Nothing Then
                Me.m_frmTransferData.Dispose()
            End If

            Me.m_frmTransferData = New frmBackup(GarvadorApp)
            Me.m_frmTransferData.Show()
        End If
    End Sub
    Private Sub TransmitDataToDNMToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TransmitDataToDNMToolStripMenuItem.Click
        ' Same single-transfer guard as the backup command.
        If (Me.m_frmTransferData IsNot Nothing AndAlso TransferDataForm.InProgress) Then
            Me.m_frmTransferData.Activate()
            Return
        End If

        If MessageBox.Show(Me, "You have chosen to send your data to MI BELDEDOR." & Environment.NewLine & Environment.NewLine & _
                               "Click 'OK' to proceed with sending your data, otherwise click 'Cancel'.", "Transmit Data", MessageBoxButtons.OKCancel, MessageBoxIcon.Question) = Windows.Forms.DialogResult.OK Then
            ' Replaces whatever transfer form was held before, whichever of the three commands
            ' created it.
            If (Me.m_frmTransferData IsNot Nothing) Then Me.m_frmTransferData.Dispose()

            Me.m_frmTransferData = New TransmitDataToMichigan(GarvadorApp)
            Me.m_frmTransferData.Show()
        End If
    End Sub
    Private Sub ReceiveDataToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ReceiveDataToolStripMenuItem.Click
        ' In Visual Basic, comparing a String to Nothing with = is also true for an empty string.
        ' A blank FTP user name or password therefore counts as incomplete configuration and stops
        ' the download before any transfer form is made.
        If (GarvadorApp.FtpUsername = Nothing OrElse GarvadorApp.FtpPassword = Nothing) Then
            MessageBox.Show(Me, "FTP Configuration is incomplete." & Environment.NewLine & Environment.NewLine & "Please contact tech support for assistance.", "Configuration Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return
        ElseIf (Me.m_frmTransferData IsNot Nothing AndAlso TransferDataForm.InProgress) Then
            Me.m_frmTransferData.Activate()
            Return
        End If

        If MessageBox.Show(Me, "You have chosen to download data from the Contoso FTP server to replace your current data file." & Environment.NewLine & _
                           "Users will need to exit all GARVADOR and ZenviNix applications once the file is downloaded, but you will be prompted when this is necessary." & Environment.NewLine & Environment.NewLine & _
                           "Click 'OK' to proceed with the download, otherwise click 'Cancel'.", "Receive Data", MessageBoxButtons.OKCancel, MessageBoxIcon.Question) = Windows.Forms.DialogResult.OK Then
            ' After confirmation the previous transfer form is disposed and a receive form takes
            ' the shared field.
            If (Me.m_frmTransferData IsNot Nothing) Then Me.m_frmTransferData.Dispose()

            Me.m_frmTransferData = New frmReceiveData(GarvadorApp)
            Me.m_frmTransferData.Show()
        End If
    End Sub
    Private Sub ScheduleBackupToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ScheduleBackupToolStripMenuItem.Click
        ' The task is looked up by a constant name. OpenTask gives Nothing when it is absent, and
        ' that case creates a new task instead of asking the user.
        Dim ts As New ScheduledTasks 'Usin fenvibex.TaskScheduler
        Dim bExists As Boolean = False
        Dim schedTask As fenvibex.TaskScheduler.Task = ts.OpenTask("ZenviNix Manager Scheduled Backup")

        ' Defaults to Yes so that a brand-new task goes straight into the create/edit branch. For
        ' an existing task the three-way box decides: Yes edits, No deletes, and Cancel falls
        ' through to cleanup only.
        Dim messageBoxResult As WinFormControls.DialogResultEx = DialogResultEx.Yes
        If IsNothing(schedTask) Then
            'This task doesn't exist, create it...
            schedTask = ts.CreateTask("ZenviNix Manager Scheduled Backup")
        Else
            'This task exists, ask if they want to edit or delete it
            bExists = True

            messageBoxResult = MessageBoxEx.Show(Me, "The scheduled task already exists, would you like to" & Environment.NewLine & "edit the settings or delete the scheduled task?", "Already Exists", MessageBoxButtonsEx.YesNoCancel, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1)
        End If

        If messageBoxResult = DialogResultEx.Yes Then
            ' Starts as OK so an existing task skips the password prompt and goes straight to the
            ' schedule property sheet.
            Dim result As System.Windows.Forms.DialogResult = DialogResult.OK

            If Not bExists Then


                ' A new task runs this same executable from its startup folder with the /backup
                ' argument, so the scheduled run starts the application in backup mode.
                schedTask.ApplicationName = Application.ExecutablePath()
                schedTask.Parameters = "/backup"
                schedTask.Comment = "Automated backup of your ZenviNix database file server to a Contoso server."
                schedTask.WorkingDirectory = Application.StartupPath


                Dim fBold As New Font(Me.Font.FontFamily, 10, FontStyle.Bold, GraphicsUnit.Point)
                Dim sPassword As String = String.Empty
                ' The Windows logon password is collected through a password-style input box that
                ' uses a 10-point bold font. That font is disposed immediately after the dialog
                ' closes.
                result = WinFormControls.InputBox.ShowDialog(sPassword, Me, WinFormControls.InputBox.InputType.Password, "In order to create a Scheduled Task to automate the backup process, you must enter your Windows logon password to ensure that the process has sufficient permissions. " & Environment.NewLine & Environment.NewLine & _
                                       "NOTE that this is your Windows logon password, NOT the password you may use to access any ZenviNix applications." & Environment.NewLine & Environment.NewLine & _
                                       "BLANK PASSWORDS ARE NOT ALLOWED." & Environment.NewLine & Environment.NewLine & _
                                       "This is a Microsoft Windows restriction.  If you do not specify a password when you log into your computer, you will need to set a password for your user, """ & Environment.UserName & """, before scheduling a backup task." & Environment.NewLine & _
                                       "If your password is blank or you do not enter a password when logging into your computer, press Cancel below and contact a system administrator if you need assistance setting your password." & Environment.NewLine & Environment.NewLine & _
                                       "Please enter your Windows logon password:", _
                                       "Enter Windows Logon Password", fBold, MessageBoxIcon.None, False)
                fBold.Dispose()

                ' Any result other than Cancel stores the current Windows user and password on the
                ' task, with a three-hour run limit and normal priority. Only an OK result goes on
                ' to the schedule sheet below.
                If result <> DialogResult.Cancel Then
                    schedTask.SetAccountInformation(Environment.UserName, sPassword)
                    schedTask.MaxRunTime = TimeSpan.FromHours(3)
                    schedTask.Priority = System.Diagnostics.ProcessPriorityClass.Normal
                End If
            End If

            If result = DialogResult.OK Then
                ' The task is saved only when the schedule property sheet returns True; otherwise
                ' the "not created/updated" notice is shown.
                If schedTask.DisplayPropertySheet(fenvibex.TaskScheduler.Task.PropPages.Schedule) = True Then
                    Dim bSuccess As Boolean = True


                    Try
                        schedTask.Save()
                    Catch ex As Exception
                        bSuccess = False

                        Dim bFixed As Boolean = False

                        Dim sError As String = "An error occurred when trying to create the scheduled task."
                        ' The error text is matched for "Access is denied", which is treated as a
                        ' wrong logon password. In that case the half-created task is deleted, and
                        ' bFixed records whether DeleteTask reported success.
                        If ex.Message.Contains("Access is denied") Then
                            sError &= Environment.NewLine & "It is likely that you have entered an incorrect Windows logon password."
                            bFixed = ts.DeleteTask(schedTask.Name)
                        End If

                        ' When the task could not be removed, the user is warned that it may still
                        ' exist and run.
                        If Not bFixed Then
                            sError &= Environment.NewLine & "The task may still exist and may even still execute unless you remove it using the Control Panel."
                        End If

                        sError &= Environment.NewLine & "You may want to contact a system administrator if you need further assistance." & Environment.NewLine & Environment.NewLine & _
                                  "Error Message: " & ex.Message

                        If (ex.InnerException IsNot Nothing) Then
                            sError &= Environment.NewLine & "Additional Information: " & ex.InnerException.Message
                        End If

                        MessageBox.Show(Me, sError, "Error Creating Task", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End Try


                    If (bSuccess) Then
                        ' A NextRunTime equal to DateTime.MinValue is treated as "saved but never
                        ' scheduled", and the user gets a warning instead of plain success. The
                        ' IIf wording switches between created and updated using bExists.
                        If schedTask.NextRunTime = DateTime.MinValue OrElse schedTask.NextRunTime = DateTime.MinValue Then
                            MessageBox.Show(Me, "The task was " & IIf(bExists, "updated", "created") & " successfully, but is not scheduled to run at any time." & IIf(Not bExists, Environment.NewLine & "You may edit the schedule at any time by again selecting ""Schedule Database Backup"" from the ""File"" menu.", ""), IIf(bExists, "Edit", "Create") & " Scheduled Task", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        Else
                            MessageBox.Show(Me, "Scheduled task was " & IIf(bExists, "updated", "created") & " successfully." & IIf(Not bExists, Environment.NewLine & "You may edit the schedule at any time by again selecting ""Schedule Database Backup"" from the ""File"" menu.", ""), IIf(bExists, "Edit", "Create") & " Scheduled Task", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        End If
                    End If
                Else
                    'The form was canceled or errored, show a message anyway to keep track of what happened...
                    MessageBox.Show(Me, "Scheduled task was not " & IIf(bExists, "updated", "created") & ".", IIf(bExists, "Edit", "Create") & " Scheduled Task", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
            End If
        ElseIf messageBoxResult = DialogResultEx.No Then
            'Try to delete the task
            Dim bResult As Boolean = False
            ' If DeleteTask throws, the exception is kept so its message can go into the error
            ' box. The Finally branch reports failure both when it throws and when it returns
            ' False.
            Dim exDelete As Exception = Nothing

            Try
                bResult = ts.DeleteTask(schedTask.Name)
            Catch ex As Exception
                exDelete = ex
            Finally
                If (Not bResult) Then
                    MessageBox.Show(Me, "An error occurred when trying to delete the scheduled task." & Environment.NewLine & _
                                         "It may still exist and may even still execute as usual unless you remove it" & Environment.NewLine & _
                                         "using the Control Panel or by contacting a system administrator for assistance." & If((exDelete IsNot Nothing), Environment.NewLine & Environment.NewLine & "Additional Information: " & exDelete.Message, ""), "Error Deleting Task", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Else
                    MessageBox.Show(Me, "The scheduled task was deleted successfully.", "Delete Scheduled Task", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
            End Try
        End If

        ' The task and scheduler objects are disposed on every path out of the dialogs, including
        ' Cancel on the existing-task prompt.
        schedTask.Dispose()
        schedTask = Nothing

        ts.Dispose()
        ts = Nothing
    End Sub

    Private Sub ConnectionsStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ConnectionsStripMenuItem.Click
        Try
            ' Lists machines holding the Access file at AccessPath. An empty list gets its own
            ' message, and any exception, for example from reading the file, is shown as a warning
            ' instead of being thrown.
            Dim listConnectedUsers As List(Of CAccessDataClient.ConnectedUser) = CAccessDataClient.GetConnectedUsers(GarvadorApp.AccessPath, False)
            If (listConnectedUsers.Count = 0) Then
                MessageBox.Show("No one else was found to be connected to the database.", "Connected Users", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Else
                Dim sConnectedUsers As New System.Text.StringBuilder
                For i As Integer = 0 To listConnectedUsers.Count - 1
                    sConnectedUsers.Append(vbTab & listConnectedUsers.Item(i).Machine)
                    If (listConnectedUsers.Item(i).User.ToLower() <> "admin") Then sConnectedUsers.Append("\" & listConnectedUsers.Item(i).User)
                    ' Breaks the line after every third entry but never after the last one. With
                    ' seven users, breaks come after the 3rd and 6th entries, giving rows of 3, 3
                    ' and 1.
                    If (((i + 1) Mod 3) = 0 AndAlso (i + 1) < listConnectedUsers.Count) Then sConnectedUsers.Append(Environment.NewLine)
                Next
                MessageBox.Show("The following computers were found to be connected to the database:" & Environment.NewLine & Environment.NewLine & _
                                sConnectedUsers.ToString(), "Connected Users", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Catch ex As Exception
            MessageBox.Show("An error occurred while attempting to check who is connected." & Environment.NewLine & Environment.NewLine & ex.Message, "Unexpected Error", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    Private Sub CombinePeopleToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CombinePeopleToolStripMenuItem.Click
        Dim frm As New RalveFen.frmCombinePeople(GarvadorApp)
        frm.ShowDialog(Me)
        frm.Dispose()
    End Sub

    Private Sub MailingListCodesToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MailingListCodesToolStripMenuItem.Click
        Dim frm As New RalveFen.frmMailingLists(GarvadorApp)
        frm.ShowDialog(Me)
        frm.Dispose()
    End Sub

    Private Sub QCReportToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles QCReportToolStripMenuItem.Click
        ' Runs the QC report through the form's shared RunReport path, using its constant from
        ' ReportConstants.
        RunReport(ReportConstants.Reports.QCReport)
    End Sub

    Private Sub RemoteAssistanceToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RemoteAssistanceToolStripMenuItem.Click
        ' Starts remote help through GarvadorApp, passing this form as the owner.
        GarvadorApp.StartRemoteHelp(Me, True)
    End Sub
    Private Sub HoursAllocationMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles HoursAllocationMenuItem.Click
        Dim frm As New RalveFen.frmHoursAllocation(GarvadorApp)
        frm.ShowDialog(Me)
        frm.Dispose()
    End Sub
    Private Sub OnlineHelpToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OnlineHelpToolStripMenuItem.Click
        Try
            ' Process.Start with a web address asks the shell to open it in the default browser.
            ' Any failure is caught, and the address is shown in a message box instead.
            Process.Start("http://help.vendor.example")
        Catch ex As Exception
            MessageBox.Show(Me, "An error occurred when trying to launch Online Help in your default browser." & Environment.NewLine & Environment.NewLine & "Visit http://help.vendor.example for the Online Help.", "Error Launching Online Help", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
#End Region

    Private Sub chkLettersQue_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkLettersQue.CheckedChanged
        ' The letters control and its label are shown or hidden together, following the check box
        ' state.
        If chkLettersQue.Checked Then
            acLetters.Visible = True
            lblLetters.Visible = True
        Else
            acLetters.Visible = False
            lblLetters.Visible = False
        End If
    End Sub
End Class
