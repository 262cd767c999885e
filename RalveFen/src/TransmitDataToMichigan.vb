' Copies the Access database file to the temp folder, blanks personal fields and stamps the site
' number in that copy, zips the copy and uploads the zip by FTP, showing each stage and its
' progress on the form. The Load handler checks the server type and file, then starts a background
' thread running BackupDatabase. That thread runs the stages in order, each only while no
' exception has been recorded, and passes its outcome to backupComplete. Compression runs on a
' further delegate thread whose end is signalled through a ZipFileState event that the backup
' thread waits on. Closing the form aborts the backup thread, and each stage's Catch then tries to
' remove its temp files.
Imports fenvibex.DataTools.Ftp
Imports GARVADOR.WindowsForms
Imports System.Threading
Imports System.IO
Imports System.Text.RegularExpressions
Imports fenvibex.DataTools
Imports ICSharpCode.SharpZipLib.Zip
Imports ICSharpCode.SharpZipLib.Core

Public Class TransmitDataToMichigan : Inherits TransferDataForm
    ''' <summary>
    ''' Thread running BackupDatabase; FormClosing aborts it and clears the field.
    ''' </summary>
    Private m_thBackup As System.Threading.Thread

    ''' <summary>
    ''' Carries the input and output files to zipFile and carries any failure back; the event starts
    ''' unsignalled and zipFile sets it in a Finally, so a waiter is released whether zipping worked
    ''' or not.
    ''' </summary>
    Private Class ZipFileState
        Sub New(ByVal inFile As FileInfo, ByVal outFile As FileInfo)
            m_wait = New ManualResetEvent(False)
            m_inFile = inFile
            m_outFile = outFile
        End Sub

        Private m_wait As ManualResetEvent

        ''' <summary>
        ''' Left Nothing on success; BackupDatabase reads it after the wait and treats a non-Nothing
        ''' value as the stage's error.
        ''' </summary>
        Public ZipException As Exception
        Private m_inFile As FileInfo
        Private m_outFile As FileInfo

        Public ReadOnly Property OperationComplete() As ManualResetEvent
            Get
                Return m_wait
            End Get
        End Property

        Public ReadOnly Property OutFile() As FileInfo
            Get
                Return m_outFile
            End Get
        End Property

        Public ReadOnly Property InFile() As FileInfo
            Get
                Return m_inFile
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Stores the application object and marks a transfer as running; FormClosing sets InProgress
    ''' back to False.
    ''' </summary>
    Public Sub New(ByRef _App As cApp)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        GarvadorApp = _App
        InProgress = True
    End Sub

#Region "Event Handlers"

    ''' <summary>
    ''' Answering No leaves the transfer running. Disconnecting first interrupts an upload in
    ''' progress; Close then raises FormClosing, which aborts the backup thread.
    ''' </summary>
    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        If MessageBox.Show(Me, "Your data has not yet been completely transferred." & Environment.NewLine & "Are you sure you wish to cancel?", "Cancel Transfer", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
            If m_FtpClient IsNot Nothing Then
                m_FtpClient.Disconnect()
            End If
            Me.Close()
        End If
    End Sub

    Private Sub TransmitDataToMichigan_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
        If m_thBackup IsNot Nothing Then
            ' Abort raises ThreadAbortException inside BackupDatabase wherever it is running; its
            ' Catch blocks test for that type to clean up temp files, and the exception is raised
            ' again at the end of each Catch, so later stages and backupComplete are not reached.
            m_thBackup.Abort()
            m_thBackup = Nothing
        End If
        If m_FtpClient IsNot Nothing Then
            m_FtpClient.Dispose()
        End If
        InProgress = False
    End Sub

    ''' <summary>
    ''' Only Access is handled: SQL shows a notice and closes, and any other server type leaves
    ''' dbFile Nothing and falls to the file-not-found branch.
    ''' </summary>
    Private Sub TransmitDataToMichigan_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim dbFile As FileInfo = Nothing
        If GarvadorApp.ServerType = GARVADOR.Core.DatabaseType.SQL Then
            MessageBox.Show(Me, "The current version of ZenviNix Manager does not yet support backing up a SQL database.", "SQL Database Not Yet Supported", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Me.Close()
            Return
        ElseIf GarvadorApp.ServerType = GARVADOR.Core.DatabaseType.Access Then
            dbFile = New FileInfo(GarvadorApp.AccessPath)
        End If

        If dbFile IsNot Nothing AndAlso dbFile.Exists Then
            progress.Minimum = 0
            ' Starting range is the file size in bytes; UpdateProgressMeter resets Maximum for
            ' each later operation.
            progress.Maximum = dbFile.Length
            progress.Value = 0

            'Create the secondary thread to transmit data
            m_thBackup = New Thread(New ParameterizedThreadStart(AddressOf BackupDatabase))
            ' A background thread does not keep the process alive if the application exits while
            ' it runs.
            m_thBackup.IsBackground = True
            m_thBackup.Name = "RalveFenBackup"
            ' The FileInfo goes in as Object; BackupDatabase returns at once if it receives
            ' anything else.
            m_thBackup.Start(dbFile)
        Else
            MessageBox.Show(Me, "The path to the database file was not found.", "File Not Found", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Me.Close()
        End If
    End Sub

#End Region

#Region "Local Interface Updates"

    Private Delegate Sub updateStepDelegate(ByVal currentStep As Int32)

    ''' <summary>
    ''' Shows the current stage by drawing its label in ControlText and greying the rest;
    ''' BackupDatabase passes 1 through 4, and any value outside 1 to 5 greys every label.
    ''' </summary>
    Private Sub UpdateStep(ByVal currentStep As Int32)
        If Me.InvokeRequired Then
            Dim ud As New updateStepDelegate(AddressOf UpdateStep)
            ' BeginInvoke queues the call on the UI thread without blocking the worker, so the
            ' labels change a little later.
            Me.BeginInvoke(ud, currentStep)
            Return
        End If

        lblStep1.ForeColor = IIf(currentStep = 1, System.Drawing.SystemColors.ControlText, System.Drawing.SystemColors.ControlDark)
        lblStep2.ForeColor = IIf(currentStep = 2, System.Drawing.SystemColors.ControlText, System.Drawing.SystemColors.ControlDark)
        lblStep3.ForeColor = IIf(currentStep = 3, System.Drawing.SystemColors.ControlText, System.Drawing.SystemColors.ControlDark)
        lblStep4.ForeColor = IIf(currentStep = 4, System.Drawing.SystemColors.ControlText, System.Drawing.SystemColors.ControlDark)
        lblStep5.ForeColor = IIf(currentStep = 5, System.Drawing.SystemColors.ControlText, System.Drawing.SystemColors.ControlDark)
    End Sub

    ''' <summary>
    ''' Raised by the FTP client while SendFile runs on the backup thread, so it goes through
    ''' UpdateProgressMeter, which marshals to the UI thread.
    ''' </summary>
    Private Sub UpdateProgress(ByVal sender As Object, ByVal e As FtpProgressEventArgs) Handles m_FtpClient.FtpProgress
        UpdateProgressMeter(e.CurrentPosition, e.Total, "Sending")
    End Sub

    Private Delegate Sub dgProgressMessage(ByVal sender As Object, ByVal e As FtpProgressMessageEventArgs)

    ''' <summary>
    ''' Shows the FTP client's status text; when raised off the UI thread it re-posts itself with
    ''' the same arguments.
    ''' </summary>
    Private Sub ProgressMessage(ByVal sender As Object, ByVal e As FtpProgressMessageEventArgs) Handles m_FtpClient.FtpProgressMessage
        If Me.InvokeRequired Then
            Dim bs As New dgProgressMessage(AddressOf ProgressMessage)
            Me.BeginInvoke(bs, sender, e)
        Else
            statusLabel.Text = e.Message
        End If
    End Sub

    Private Delegate Sub encryptProgressDelegate(ByVal soFar As Int64, ByVal total As Int64)
    ''' <summary>
    ''' Reports encryption progress under the label "Encrypting" on the same meter.
    ''' </summary>
    Private Sub CSecurity_EncryptProgress(ByVal soFar As Long, ByVal total As Long)
        UpdateProgressMeter(soFar, total, "Encrypting")
    End Sub

    Private Delegate Sub updateProgressMeterDelegate(ByVal soFar As Int64, ByVal total As Int64, ByVal operation As String)
    ''' <summary>
    ''' Example: soFar 2,500,000 of total 10,000,000 gives pct 25, bar text "25.0%" and title
    ''' "Transmit Data - 25% Sending". A zero total keeps pct at 0 instead of dividing by zero.
    ''' Maximum is set before Value so the value fits the new range.
    ''' </summary>
    Private Sub UpdateProgressMeter(ByVal soFar As Int64, ByVal total As Int64, ByVal operation As String)
        If Me.InvokeRequired Then
            Dim up As New updateProgressMeterDelegate(AddressOf UpdateProgressMeter)
            Me.BeginInvoke(up, soFar, total, operation)
        Else
            progress.Minimum = 0
            progress.Maximum = total
            Dim pct As Decimal = 0
            If total <> 0 Then
                pct = soFar / total * 100
            End If
            progress.Text = pct.ToString("n1") & "%"
            progress.Value = soFar
            Text = String.Format("Transmit Data - {0:n0}% {1}", Math.Floor(pct), operation)
            Invalidate()
        End If
    End Sub
#End Region

#Region "Backup Database and Transmit Data"

    Private Delegate Sub showMsgDelegate(ByVal text As String, ByVal caption As String, ByVal buttons As MessageBoxButtons, ByVal icon As MessageBoxIcon)

    Private Delegate Sub backupCompleteDelegate(ByVal success As Boolean, ByVal completeMsg As String, ByVal returnEx As Exception)

    ''' <summary>
    ''' Each stage records its outcome in completeMsg and anyEx; the zip and upload stages run only
    ''' while anyEx is Nothing and their input file exists, and success becomes True only after
    ''' SendFile returns.
    ''' </summary>
    Public Sub BackupDatabase(ByVal fileInfoObject As Object)
        If Not TypeOf fileInfoObject Is FileInfo Then
            Return
        End If

        Dim success As Boolean = False
        Dim completeMsg As String = ""
        Dim anyEx As Exception = Nothing

        Dim DB As FileInfo = CType(fileInfoObject, FileInfo)

        UpdateStep(1)

        'Copy to temp location
        Dim dataZipFile As FileInfo = Nothing
        Dim dataCopy As FileInfo = Nothing
        Dim zipDone As ManualResetEvent = Nothing
        Try
            ' The copy keeps the original file name inside the temp folder; an earlier leftover
            ' with that name is deleted first.
            Dim dataCopyPath As String = Path.GetTempPath() & DB.Name
            If File.Exists(dataCopyPath) Then
                File.Delete(dataCopyPath)
            End If

            ' Refresh makes Exists reflect the file just written, which the next stage checks
            ' before starting.
            dataCopy = DB.CopyTo(dataCopyPath, True)
            dataCopy.Refresh()
        Catch ex As Exception
            completeMsg = "An error occurred while trying to make a local copy of the database." & Environment.NewLine &
                          "Data cannot be transmitted.  Please contact a system administrator."
            anyEx = ex
            ' At this stage zipDone and dataZipFile are still Nothing, so on an abort only the
            ' partial copy is removed.
            If TypeOf ex Is ThreadAbortException Then
                Try
                    File.Delete(Path.GetTempPath() & DB.Name)
                Catch ex2 As Exception

                End Try
                If zipDone IsNot Nothing Then
                    zipDone.WaitOne()
                    zipDone.Close()
                End If
                If dataZipFile IsNot Nothing AndAlso dataZipFile.Exists Then
                    dataZipFile.Delete()
                End If
                completeMsg = "Data transfer cancelled."
            End If
        End Try

        'Write data to be transmitted to the temp location
        If dataCopy IsNot Nothing AndAlso dataCopy.Exists Then ' we successfully copied the database above
            UpdateStep(2)
            'Try to update the data to prepare for transmitting
            Dim dc As New CAccessDataClient()
            ' Points the client at the temp copy, so the updates below change only the copy and
            ' never the source database.
            dc.DataSource = Path.GetTempPath() & DB.Name

            Try
                Dim cmd As String = ""

                ' This text replaces Notes in every row of each table updated below.
                Dim updateMsg As String = "Aggregate database derived from operational data - all personally-identifiable data has been removed."

                ' No WHERE clause, so every People row loses names, address, SSN, phone numbers
                ' and email and takes this site's SiteID.
                cmd = "Update People Set FirstName = Null, LastName = Null, Address = Null, SSN = Null, HomePhone = Null, WorkPhone = Null,TTY=Null,Fax=Null,CellPhone=Null,Address2=Null, email=null, SiteID=" & GarvadorApp.SiteID & ",Notes = '" & updateMsg & "'"
                ' Commands run one after another; the first that fails jumps to the Catch, leaving
                ' later tables unchanged, and the copy is then deleted.
                dc.ExecuteNonQuery(cmd)

                cmd = "Update [Consumer History] Set SiteID=" & GarvadorApp.SiteID & ",Notes = '" & updateMsg & "'"
                dc.ExecuteNonQuery(cmd)

                cmd = "Update [Housing History] Set SiteID=" & GarvadorApp.SiteID & ",Notes = '" & updateMsg & "'"
                dc.ExecuteNonQuery(cmd)

                'Junction between People and Services and Referrals Tables.  No need to update, PeopleID and ReferralID
                'or SerivceID will not be transmitted (therefore no way to associate PeopleID 3 with ReferralID 23).
                cmd = "Update [People-Services-Referrals Junction] Set SiteID=" & GarvadorApp.SiteID & ",Notes = '" & updateMsg & "'"
                dc.ExecuteNonQuery(cmd)

                'Change everything to the site number.  As this is a copy, this won't touch the original records.
                cmd = "Update [Work Log] Set SiteID=" & GarvadorApp.SiteID & ",Notes = '" & updateMsg & "'"
                dc.ExecuteNonQuery(cmd)

                cmd = "Update [Employment History] Set SiteID=" & GarvadorApp.SiteID & ",Notes = '" & updateMsg & "'"
                dc.ExecuteNonQuery(cmd)

                cmd = "Update [Attendant History] Set SiteID=" & GarvadorApp.SiteID & ",Notes = '" & updateMsg & "'"
                dc.ExecuteNonQuery(cmd)

                cmd = "Update [Community Goal History] Set SiteID=" & GarvadorApp.SiteID & ",Notes = '" & updateMsg & "'"
                dc.ExecuteNonQuery(cmd)

                'Clear out other personal data
                cmd = "Update [Consumer Goal History] Set SiteID=" & GarvadorApp.SiteID & ",Notes = '" & updateMsg & "', Outcome = Null, ConsumerActivity= Null, ConsumerProgress= Null, StaffActivity= Null"
                dc.ExecuteNonQuery(cmd)

                cmd = "Update [Disabilities] Set SiteID=" & GarvadorApp.SiteID & ",Notes = '" & updateMsg & "'"
                dc.ExecuteNonQuery(cmd)

                cmd = "Update [Domestic Status History] Set SiteID=" & GarvadorApp.SiteID & ",Notes = '" & updateMsg & "'"
                dc.ExecuteNonQuery(cmd)

                cmd = "Update [Education History] Set SiteID=" & GarvadorApp.SiteID & ",Notes = '" & updateMsg & "'"
                dc.ExecuteNonQuery(cmd)

                cmd = "Update [Events] Set SiteID=" & GarvadorApp.SiteID & ",Notes = '" & updateMsg & "'"
                dc.ExecuteNonQuery(cmd)

                cmd = "Update [Income History] Set SiteID=" & GarvadorApp.SiteID & ",Notes = '" & updateMsg & "'"
                dc.ExecuteNonQuery(cmd)

                cmd = "Update [Insurance History] Set SiteID=" & GarvadorApp.SiteID & ",Notes = '" & updateMsg & "'"
                dc.ExecuteNonQuery(cmd)

                cmd = "Update [Intake History] Set SiteID=" & GarvadorApp.SiteID & ",Notes = '" & updateMsg & "'"
                dc.ExecuteNonQuery(cmd)

                cmd = "Update [Keywords] Set SiteID=" & GarvadorApp.SiteID & ",Notes = '" & updateMsg & "'"
                dc.ExecuteNonQuery(cmd)

                cmd = "Update [Organizations] Set SiteID=" & GarvadorApp.SiteID & ",Notes = '" & updateMsg & "'"
                dc.ExecuteNonQuery(cmd)

                cmd = "Update [People-Assistance Junction] Set SiteID=" & GarvadorApp.SiteID & ",Notes = '" & updateMsg & "'"
                dc.ExecuteNonQuery(cmd)

                cmd = "Update [Personal Assistance Log] Set SiteID=" & GarvadorApp.SiteID & ",Notes = '" & updateMsg & "'"
                dc.ExecuteNonQuery(cmd)

                cmd = "Update [Projects] Set SiteID=" & GarvadorApp.SiteID & ",Notes = '" & updateMsg & "'"
                dc.ExecuteNonQuery(cmd)

                cmd = "Update [Service Requests] Set SiteID=" & GarvadorApp.SiteID & ",Notes = '" & updateMsg & "'"
                dc.ExecuteNonQuery(cmd)

                cmd = "Update [Transportation History] Set SiteID=" & GarvadorApp.SiteID & ",Notes = '" & updateMsg & "'"
                dc.ExecuteNonQuery(cmd)

                cmd = "Update [VR Status History] Set SiteID=" & GarvadorApp.SiteID & ",Notes = '" & updateMsg & "'"
                dc.ExecuteNonQuery(cmd)


            Catch ex As Exception
                ' Deleting the copy and setting it to Nothing makes the zip and upload stages
                ' skip; the Finally below calls Close and Dispose again.
                dc.Close()
                dc.Dispose()
                dataCopy.Delete()
                dataCopy = Nothing
                completeMsg = "Your database needs to be updated to use this feature. " & Environment.NewLine &
                                "Please contact your system administrator for assistance."
                anyEx = ex
                If TypeOf ex Is ThreadAbortException Then
                    If zipDone IsNot Nothing Then
                        zipDone.WaitOne()
                        zipDone.Close()
                    End If
                    If dataZipFile IsNot Nothing AndAlso dataZipFile.Exists Then
                        dataZipFile.Delete()
                    End If
                    completeMsg = "Data transfer cancelled."
                End If
            Finally
                dc.Close()
                dc.Dispose()
            End Try
        End If


        ' Zip up the data
        If anyEx Is Nothing AndAlso dataCopy IsNot Nothing AndAlso dataCopy.Exists Then
            Try
                UpdateStep(3)
                ' The zip takes the database's base name in the temp folder, for example data.mdb
                ' gives data.zip; an old zip of that name is removed first.
                dataZipFile = New FileInfo(Path.GetTempPath() & Path.GetFileNameWithoutExtension(DB.Name) & ".zip")
                If dataZipFile.Exists Then
                    dataZipFile.Delete()
                End If

                Dim zipState As ZipFileState = New ZipFileState(dataCopy, dataZipFile)
                zipDone = zipState.OperationComplete
                ' BeginInvoke runs zipFile on a thread pool thread while this thread blocks on
                ' zipDone. Keeping zipDone in the outer variable lets the abort handler wait for
                ' zipping to stop before deleting the partial zip.
                Dim zipTh As zipFileDelegate = AddressOf zipFile
                zipTh.BeginInvoke(zipState, Nothing, Nothing)

                zipDone.WaitOne()
                zipDone.Close()
                ' Cleared after Close so no later handler waits on a closed handle.
                zipDone = Nothing

                ' Exceptions on the zip thread do not reach this thread; copying it here with
                ' completeMsg still empty makes backupComplete show the generic failure text plus
                ' the error.
                If zipState.ZipException IsNot Nothing Then
                    anyEx = zipState.ZipException
                End If

                If dataZipFile IsNot Nothing Then
                    dataZipFile.Refresh()
                End If
            Catch ex As Exception
                completeMsg = "An error occurred while trying to compress a copy of the database." & Environment.NewLine &
                                "Data cannot be transmitted.  Please contact a system administrator."
                anyEx = ex
                If TypeOf ex Is ThreadAbortException Then
                    If zipDone IsNot Nothing Then
                        zipDone.WaitOne()
                        zipDone.Close()
                    End If
                    If dataZipFile IsNot Nothing AndAlso dataZipFile.Exists Then
                        dataZipFile.Delete()
                    End If
                    completeMsg = "Data transfer cancelled."
                End If
            Finally
                ' The uncompressed copy is deleted whether zipping succeeded or not.
                If dataCopy IsNot Nothing AndAlso dataCopy.Exists Then
                    dataCopy.Delete()
                    dataCopy = Nothing
                End If
            End Try
        End If

        'Transmit the data
        If anyEx Is Nothing AndAlso dataZipFile IsNot Nothing AndAlso dataZipFile.Exists Then
            UpdateStep(4)
            ' Assigning m_FtpClient connects its progress events to UpdateProgress and
            ' ProgressMessage through their Handles clauses.
            m_FtpClient = New FtpClient("ftp.reporting.example", "upload_user", "YOUR_FTP_PASSWORD")
            Dim ftpFolder As String = "/"
            ' A string compared with Nothing in Visual Basic equals an empty string, so an empty
            ' directory keeps "/"; a directory named siteA gives "//siteA".
            If GarvadorApp.InstallationDirectory <> Nothing Then
                ftpFolder &= "/" & GarvadorApp.InstallationDirectory
            End If

            Try
                m_FtpClient.RaiseEvents = True
                ' success is set only when SendFile returns without an exception.
                m_FtpClient.SendFile(ftpFolder, dataZipFile, True)
                success = True
            Catch ex As Exception
                ' On cancel, removing the local zip and the partly sent remote file is attempted and
                ' any failure is ignored. The abort is raised again after this Catch.
                If TypeOf ex Is ThreadAbortException Then
                    Try
                        File.Delete(dataZipFile.FullName)
                    Catch ex2 As Exception

                    End Try
                    Try
                        m_FtpClient.DeleteRemoteFile(ftpFolder, dataZipFile.Name, False)
                    Catch ex2 As Exception

                    End Try
                    m_FtpClient.Disconnect()
                    completeMsg = "Data transfer cancelled."
                Else
                    ' Records the upload error so backupComplete appends its message to this text.
                    completeMsg = "An error occurred while attempting to upload your data.  If the error persists, please contact a system administrator."
                    anyEx = ex
                End If
            End Try
        End If

        'Clean up the temp files.  No reason to leave them around.
        Try
            ' dataCopy is normally already gone here; this covers any path that left it behind.
            If dataCopy IsNot Nothing AndAlso dataCopy.Exists Then
                dataCopy.Delete()
            End If
            ' If no zip name was set because an earlier stage failed, dataZipFile is Nothing and
            ' the resulting exception is absorbed by the Catch below, so backupComplete is still
            ' reached.
            If File.Exists(dataZipFile.FullName) Then
                File.Delete(dataZipFile.FullName)
            End If
        Catch ex As Exception
            'Something went wrong deleting - is this any reason to report an error to the user?
        End Try

        ' Called on the backup thread; backupComplete marshals itself to the UI thread.
        backupComplete(success, completeMsg, anyEx)
    End Sub

    ''' <summary>
    ''' FastZip reports bytes processed against the target size; shown on the meter as
    ''' "Compressing".
    ''' </summary>
    Private Sub zipProcessFile(ByVal sender As Object, ByVal e As ProgressEventArgs)
        UpdateProgressMeter(e.Processed, e.Target, "Compressing")
    End Sub

    Private Delegate Sub zipFileDelegate(ByVal state As ZipFileState)
    ''' <summary>
    ''' Runs on a thread pool thread. Any failure is stored in the state rather than thrown, and the
    ''' Finally sets the event so BackupDatabase is released in every case.
    ''' </summary>
    Private Sub zipFile(ByVal state As ZipFileState)
        Try
            Dim fze As New FastZipEvents()
            fze.Progress = AddressOf zipProcessFile

            ' The events object passed here routes FastZip's progress reports to zipProcessFile.
            Dim fz As New FastZip(fze)
            fz.CreateEmptyDirectories = False
            fz.RestoreDateTimeOnExtract = True
            ' The filter matches only the copy's file name, escaped for the filter syntax, so other
            ' files in the temp folder are not taken. Recursion is off.
            fz.CreateZip(state.OutFile.FullName, state.InFile.Directory.FullName, False, Regex.Escape(Path.DirectorySeparatorChar & state.InFile.Name).Replace(";", "\;") & "$")
        Catch ex As Exception
            state.ZipException = ex
        Finally
            state.OperationComplete.Set()
        End Try
    End Sub

    ''' <summary>
    ''' Marshals to the UI thread without waiting; DoEvents lets pending messages such as progress
    ''' updates run before the modal box blocks the thread.
    ''' </summary>
    Private Sub showMsg(ByVal text As String, ByVal caption As String, ByVal buttons As MessageBoxButtons, ByVal icon As MessageBoxIcon)
        If Me.InvokeRequired Then
            Dim dg As New showMsgDelegate(AddressOf showMsg)
            Me.BeginInvoke(dg, text, caption, buttons, icon)
            Return
        End If

        Application.DoEvents()

        MessageBox.Show(Me, text, caption, buttons, icon)
    End Sub

    ''' <summary>
    ''' Runs on the UI thread, shows the outcome, then closes the form, which runs the FormClosing
    ''' cleanup.
    ''' </summary>
    Private Sub backupComplete(ByVal success As Boolean, ByVal completeMsg As String, ByVal returnEx As Exception)
        If Me.InvokeRequired Then
            Dim bc As New backupCompleteDelegate(AddressOf backupComplete)
            Me.BeginInvoke(bc, success, completeMsg, returnEx)
            Return
        End If

        ' An empty completeMsg chooses by success; otherwise the stage's own text is used.
        ' Example: an upload failure with "Connection refused" shows the upload error text, a
        ' blank line, "Error message:" and that message, with the Error icon.
        Dim msg As String = If(completeMsg = String.Empty, If(success, "Data transmitted successfully!", "Data transfer failed to complete."), completeMsg)

        If returnEx IsNot Nothing Then
            msg &= Environment.NewLine & Environment.NewLine & "Error message:" & Environment.NewLine & returnEx.Message
        End If

        MessageBox.Show(Me, msg, "Transmit Data", MessageBoxButtons.OK, IIf(success, MessageBoxIcon.Information, MessageBoxIcon.Error))
        Me.Close()
    End Sub

#End Region
End Class
