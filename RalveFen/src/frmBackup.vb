' Copies the Access database file to the temp folder and passes the copy to an encryption
' component, whose events report compression, encryption and FTP transfer progress back to this
' form. Loading the form starts a background thread that runs BackupDatabase. The worker's
' progress handlers and completion helpers re-post themselves to the UI thread with BeginInvoke
' before touching any control. The constructor sets the shared InProgress flag on
' TransferDataForm, and closing the form clears it. Scheduled callers can run the public
' BackupDatabase directly to keep numbered remote copies plus one monthly copy, with no dialog
' shown.
Imports System.Threading
Imports System.IO
Imports System.Text.RegularExpressions
Imports Microsoft.VisualBasic.FileIO
Imports System.Windows.Forms

Public Class frmBackup
    Inherits TransferDataForm

    Public Sub New(ByRef _App As GARVADOR.WindowsForms.cApp)
        Me.InitializeComponent()
        Me.GarvadorApp = _App

        ' InProgress is shared across TransferDataForm instances, so it stays True from here until
        ' FormClosing resets it.
        TransferDataForm.InProgress = True
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Dim result As DialogResult = MessageBox.Show(Me, "Your data has not yet been completely transferred." & Environment.NewLine & _
                                                         "Are you sure you wish to cancel?", _
                                                         "Cancel Transfer", _
                                                         MessageBoxButtons.YesNo, _
                                                         MessageBoxIcon.Question)

        If result = DialogResult.Yes Then
            ' The confirmation only ends the form. Disconnecting first stops any transfer on this
            ' client, and Close then aborts the worker thread in FormClosing.
            If m_FtpClient IsNot Nothing Then
                m_FtpClient.Disconnect()
            End If

            Me.Close()
        End If
    End Sub

    Private Sub frmBackup_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' This also runs when backupComplete closes the form after the worker has finished its
        ' work. Setting the field to Nothing keeps a later close from aborting the thread again.
        If m_thBackup IsNot Nothing Then
            m_thBackup.Abort()
            m_thBackup = Nothing
        End If

        If m_FtpClient IsNot Nothing Then
            m_FtpClient.Dispose()
        End If

        TransferDataForm.InProgress = False
    End Sub

    Private Sub frmBackup_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim fiFileServer As FileInfo = Nothing

        ' Only Access databases, which are single files on disk, can be backed up. A SQL server
        ' type ends the form here, and any other type leaves fiFileServer empty, so the not-found
        ' message below is shown.
        If GarvadorApp.ServerType = GARVADOR.Core.DatabaseType.SQL Then
            MessageBox.Show(Me, "The current version of ZenviNix Manager does not yet support backing up a SQL database.", "SQL Database Not Yet Supported", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Me.Close()
            Exit Sub
        ElseIf GarvadorApp.ServerType = GARVADOR.Core.DatabaseType.Access Then
            fiFileServer = New FileInfo(GarvadorApp.AccessPath)
        End If

        If fiFileServer IsNot Nothing AndAlso fiFileServer.Exists Then
            progress.Minimum = 0
            ' The bar starts scaled to the database size in bytes. Each later progress callback
            ' rescales Maximum to its own total.
            progress.Maximum = fiFileServer.Length
            progress.Value = 0

            m_thBackup = New Thread(AddressOf BackupDatabase)
            ' As a background thread, the worker does not keep the process alive once the UI
            ' exits.
            m_thBackup.IsBackground = True
            m_thBackup.Name = "RalveFenBackup"
            ' The FileInfo becomes the thread's start argument and is routed to the one-argument
            ' BackupDatabase overload.
            m_thBackup.Start(fiFileServer)
        Else
            MessageBox.Show(Me, "The path to the database file was not found.", "File Not Found", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' Highlights the label of the current step and greys the other four labels. Off the UI thread,
    ''' it queues itself with BeginInvoke and returns right away.
    ''' </summary>
    Private Sub UpdateStep(ByVal currentStep As Integer)
        If Me.InvokeRequired Then
            Dim d As New updateStepDelegate(AddressOf UpdateStep)
            Me.BeginInvoke(d, New Object() {currentStep})
        Else
            lblStep1.ForeColor = CType(IIf(currentStep = 1, SystemColors.ControlText, SystemColors.ControlDark), Color)
            lblStep2.ForeColor = CType(IIf(currentStep = 2, SystemColors.ControlText, SystemColors.ControlDark), Color)
            lblStep3.ForeColor = CType(IIf(currentStep = 3, SystemColors.ControlText, SystemColors.ControlDark), Color)
            lblStep4.ForeColor = CType(IIf(currentStep = 4, SystemColors.ControlText, SystemColors.ControlDark), Color)
            lblStep5.ForeColor = CType(IIf(currentStep = 5, SystemColors.ControlText, SystemColors.ControlDark), Color)
        End If
    End Sub

    Private Sub ProgressMessage(ByVal sender As Object, _
                                ByVal message As String)
        If Me.InvokeRequired Then
            Dim d As New dgProgressMessage(AddressOf ProgressMessage)
            Me.BeginInvoke(d, New Object() {sender, message})
        Else
            statusLabel.Text = message
        End If
    End Sub

    Private Sub UpdateCryptProgress(ByVal sender As Object, _
                                    ByVal SoFar As System.Int64, _
                                    ByVal Total As System.Int64)
        UpdateProgressMeter(SoFar, Total, "Encrypting")
    End Sub

    Private Sub UpdateZipProgress(ByVal sender As Object, _
                                  ByVal SoFar As System.Int64, _
                                  ByVal Total As System.Int64)
        UpdateProgressMeter(SoFar, Total, "Compressing")
    End Sub

    ''' <summary>
    ''' Adapts the FTP client's progress event signature to the common meter. It keeps only the byte
    ''' counts and labels the work "SFTP".
    ''' </summary>
    Private Sub UpdateProgressMeter(ByVal sender As fenvibex.DEncrypt.Core.FtpClient, _
                                    ByVal transferred As Long, _
                                    ByVal total As Long, _
                                    ByVal localFileName As String, _
                                    ByVal bytesPerSecond As Double, _
                                    ByVal remaining As System.TimeSpan)
        UpdateProgressMeter(transferred, total, "SFTP")
    End Sub

    Private Sub UpdateProgressMeter(ByVal soFar As Long, _
                                    ByVal total As Long, _
                                    ByVal operation As String)

        ' Each progress event first arrives here from the worker thread, so it is queued to the UI
        ' thread, where InvokeRequired is False and the else branch runs.
        If Me.InvokeRequired Then
            Dim d As New updateProgressMeterDelegate(AddressOf UpdateProgressMeter)
            Me.BeginInvoke(d, New Object() {soFar, total, operation})
        Else
            progress.Minimum = 0
            progress.Maximum = total

            Dim percentComplete As Decimal = 0

            ' A total of zero, such as the reset call from encryptionComplete, gives 0% instead of
            ' a division by zero. For example, soFar 512 of total 2048 shows "25.0%" on the bar
            ' and "Transmit Data - 25% Compressing" as the title.
            If total <> 0 Then
                percentComplete = CType(((soFar / total) * 100), Decimal)
            End If

            progress.Text = percentComplete.ToString("n1") & "%"
            progress.Value = soFar
            Me.Text = String.Format("Transmit Data - {0:n0}% {1}", Math.Floor(percentComplete), operation)
            Me.Invalidate()
        End If
    End Sub

    ''' <summary>
    ''' Builds the automation settings (FTP site, folders, file patterns) by deserializing an
    ''' embedded resource. Each call returns a fresh object, which the caller then changes for this
    ''' one run.
    ''' </summary>
    Private Function getSettings() As fenvibex.DEncrypt.Core.AutomationEntry
        Dim stream As Stream
        Try
            stream = System.Reflection.Assembly.GetExecutingAssembly().GetManifestResourceStream("RalveFen.ZenviNixBackup.bin")
        Catch ex As Exception
            Throw New Exception("Unable to transfer data at this time.")
        End Try
        Dim formatter As System.Runtime.Serialization.IFormatter = New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
        ' With Simple style, the serialized types are matched to loaded assemblies by name without
        ' checking the exact version.
        CType(formatter, System.Runtime.Serialization.Formatters.Binary.BinaryFormatter).AssemblyFormat = System.Runtime.Serialization.Formatters.FormatterAssemblyStyle.Simple

        Dim res As fenvibex.DEncrypt.Core.AutomationEntry = CType(formatter.Deserialize(stream), fenvibex.DEncrypt.Core.AutomationEntry)
        stream.Close()

        Return res
    End Function

    ''' <summary>
    ''' Thread entry point for a backup started from the UI. Any failure except a thread abort is
    ''' turned into a failed result and shown through backupComplete, so the form still reports and
    ''' closes.
    ''' </summary>
    Private Function BackupDatabase(ByVal fileInfoObject As FileInfo) As BackupResult
        Try
            Return BackupDatabase(fileInfoObject, False)
        Catch ex As Exception When Not TypeOf ex Is ThreadAbortException
            Dim failed As New BackupResult(False, String.Empty, ex)
            backupComplete(failed)
            Return failed
        End Try
    End Function

    ''' <summary>
    ''' Runs the whole backup in order: make a local copy, process it with the encryption component,
    ''' and always delete the copy afterwards. If scheduledBackup is False, it reports the outcome
    ''' through backupComplete. If it is True, it only returns the outcome.
    ''' </summary>
    Public Function BackupDatabase(ByVal fiFileServer As FileInfo, ByVal scheduledBackup As Boolean) As BackupResult
        If fiFileServer Is Nothing OrElse Not fiFileServer.Exists Then
            Return New BackupResult(False)
        End If


        Dim encryptionSuccess As Boolean = False
        Dim copyResults As String = String.Empty
        Dim errException As Exception = Nothing

        UpdateStep(1)

        Dim SiteProfile As New GARVADOR.Core.cSiteProfile(GarvadorApp.DataClient)
        SiteProfile.Load()

        ' The temp name is built as State_City_SiteID(six digits)_fileName. For example, state
        ' "A", city "B", site 42 and "db.mdb" give "A_B_000042_db.mdb".
        Dim oTempFile As String = Path.GetTempPath() & String.Format("{0}_{1}_{2:#000000}_{3}", SiteProfile.State, SiteProfile.City, GarvadorApp.SiteID, fiFileServer.Name)
        Dim oSettings As fenvibex.DEncrypt.Core.AutomationEntry = getSettings()

        ' Scheduled runs keep up to five numbered copies per site in the "backup" folder, plus one
        ' copy whose name contains "_Monthly". The local name chosen here decides which remote
        ' copy the new upload takes the place of.
        If scheduledBackup Then
            oSettings.FtpFolder = "backup"
            Dim fileNameOnly = Path.GetFileNameWithoutExtension(oTempFile)
            Dim filesOnFtp As New List(Of fenvibex.DataTools.Ftp.FtpItem)
            Using ftp As New fenvibex.DEncrypt.Core.FtpClient("", oSettings.FtpSite.Server, oSettings.FtpSite.UserName, oSettings.FtpSite.Password, True, oSettings.FtpSite.SshKey)
                ' Keeps only the remote items whose names start with the site's base name, e.g.
                ' "A_B_000042_db".
                filesOnFtp = ftp.GetListing(oSettings.FtpFolder).Where(Function(i) Regex.IsMatch(i.Name, "^" & Regex.Escape(fileNameOnly) & ".*$")).ToList

                ' Takes the first monthly match in listing order and keeps it out of the count of
                ' numbered copies.
                Dim mostRecentMonthly = filesOnFtp.FirstOrDefault(Function(i) Regex.IsMatch(i.Name, "^" & Regex.Escape(fileNameOnly) & "_Monthly.*$"))

                If mostRecentMonthly IsNot Nothing Then
                    filesOnFtp.Remove(mostRecentMonthly)
                End If

                ' While slots remain, the next number is the count plus one. For example, two
                ' existing copies give "A_B_000042_db_03.mdb".
                If filesOnFtp.Count < 5 Then
                    Dim iFidx As Integer = filesOnFtp.Count + 1
                    oTempFile = Path.ChangeExtension(Path.Combine(Path.GetDirectoryName(oTempFile), Path.GetFileNameWithoutExtension(oTempFile) & "_" & iFidx.ToString("00")), Path.GetExtension(oTempFile))
                Else
                    ' With five or more copies, the one with the earliest Modified time is the
                    ' copy whose slot gets reused.
                    Dim oldestCopy = filesOnFtp.OrderBy(Function(i) i.Modified).FirstOrDefault
                    ' A monthly copy is refreshed when none exists yet or when the current one is
                    ' at least 30 days old.
                    If mostRecentMonthly Is Nothing OrElse Datetime.Now.Subtract(mostRecentMonthly.Modified).TotalDays >= 30 Then

                        Dim monthlyName As String = String.Empty

                        ' With an existing monthly copy, it is deleted and its exact name is
                        ' reused, so the earliest numbered copy is renamed into its place.
                        If mostRecentMonthly IsNot Nothing Then
                            monthlyName = mostRecentMonthly.FullName
                            ftp.DeleteFile(monthlyName)
                        Else
                            ' Without an existing monthly copy, the name comes from swapping the
                            ' "_NN_" part of the earliest copy for "_Monthly_". If no such part is
                            ' found, monthlyName stays empty and nothing is renamed.
                            Dim m As Match = Regex.Match(oldestCopy.FullName, "_\d\d_")

                            If m IsNot Nothing AndAlso m.Length > 0 Then
                                Dim ix As Integer = oldestCopy.FullName.LastIndexOf(m.Value)
                                monthlyName = oldestCopy.FullName.Remove(ix, m.Length).Insert(ix, "_Monthly_")
                            End If
                        End If

                        If Not String.IsNullOrEmpty(monthlyName) Then
                            ftp.Rename(oldestCopy.FullName, monthlyName)
                        End If
                    End If

                    ' Strips every extension and then the text from the last underscore. For
                    ' example, "A_B_000042_db_03_mdb.zip.enc" (the name that zipping and encrypting
                    ' give "A_B_000042_db_03.mdb") becomes "A_B_000042_db_03", the slot to reuse.
                    ' The name must contain an underscore, or Substring throws.
                    Dim originalDbName As String = Path.GetFileNameWithoutExtension(oldestCopy.Name)

                    While Not String.IsNullOrEmpty(Path.GetExtension(originalDbName))
                        originalDbName = Path.GetFileNameWithoutExtension(originalDbName)
                    End While

                    originalDbName = originalDbName.Substring(0, originalDbName.LastIndexOf("_"))
                    ' The base name in the full temp path is swapped for the reused slot name, so
                    ' the new upload takes the place of the earliest copy's number.
                    oTempFile = oTempFile.Replace(fileNameOnly, originalDbName)

                End If
            End Using

        End If

        Dim fiTemp As FileInfo = Nothing

        Try
            ' An older copy left in the temp folder is removed first, so the copy below starts
            ' fresh.
            If File.Exists(oTempFile) Then
                File.Delete(oTempFile)
            End If

            fiTemp = fiFileServer.CopyTo(oTempFile, True)
            ' Refresh updates the cached file details, so the Exists check below sees the copy
            ' that was just made.
            fiTemp.Refresh()
            UpdateStep(2)
        Catch ex As Exception
            copyResults = "An error occurred while trying to make a local copy of the database." & Environment.NewLine & _
                          "Data cannot be transmitted.  Please contact a system administrator."
            errException = ex

            ' On cancellation, a partial copy is removed and a shorter message replaces the error
            ' text.
            If TypeOf ex Is System.Threading.ThreadAbortException Then
                If File.Exists(oTempFile) Then
                    File.Delete(oTempFile)
                End If
                copyResults = "Data transfer cancelled."
            End If
        End Try

        Try
        ' Encryption only runs if the copy step raised nothing and the copy exists on disk.
        ' Otherwise encryptionSuccess stays False.
        If errException Is Nothing AndAlso fiTemp IsNot Nothing AndAlso fiTemp.Exists Then
            Using m_ecnEncryption As New fenvibex.DEncrypt.Core.EncryptionApp(Me)
                ' The settings are pointed at just the temp copy: its folder is both source and
                ' destination, and its file name is the only include pattern.
                oSettings.RootFolder = fiTemp.DirectoryName
                oSettings.DestinationFolder = fiTemp.DirectoryName
                oSettings.FilePatterns_Include = fiTemp.Name

                AddHandler m_ecnEncryption.EncryptionComplete, AddressOf encryptionComplete
                AddHandler m_ecnEncryption.ProgressMessage, AddressOf ProgressMessage
                AddHandler m_ecnEncryption.CryptProgressUpdated, AddressOf UpdateCryptProgress
                AddHandler m_ecnEncryption.ZipProgressUpdated, AddressOf UpdateZipProgress
                AddHandler m_ecnEncryption.ZipFileProgressUpdated, AddressOf zipProcessFile
                AddHandler m_ecnEncryption.FtpProgress, AddressOf UpdateProgressMeter

                ' ProcessEntry returns the errors it collected. A Nothing list or an empty list
                ' both count as success, and only the first error is kept for the result.
                Dim aexErrorList As List(Of Exception) = oSettings.ProcessEntry(m_ecnEncryption, False)

                encryptionSuccess = (aexErrorList Is Nothing) OrElse (aexErrorList.Count = 0)
                If Not encryptionSuccess Then
                    errException = aexErrorList(0)
                End If
            End Using
        End If
        Finally

        ' The local copy is removed whether encryption succeeded, failed or threw. A failure to
        ' delete is ignored, so it cannot hide the real outcome.
        Try
            If (fiTemp IsNot Nothing) AndAlso fiTemp.Exists Then
                fiTemp.Delete()
            End If
        Catch ex As Exception
            'Do nothing.
        End Try
        End Try

        Dim result As New BackupResult(encryptionSuccess, copyResults, errException)
        ' Scheduled runs show no dialog and leave the form open. The caller reads the returned
        ' result instead.
        If Not scheduledBackup Then
            backupComplete(result)
        End If

        Return result
    End Function

    ''' <summary>
    ''' Step 3 is shown only on the callback where the compressed byte count reaches its total.
    ''' </summary>
    Private Sub zipProcessFile(ByVal sender As Object, _
                               ByVal SoFar As System.Int64, _
                               ByVal Total As System.Int64)
        If SoFar = Total Then
            UpdateStep(3)
        End If
    End Sub

    Private Delegate Sub showMsgDelegate(ByVal text As String, ByVal caption As String, ByVal buttons As MessageBoxButtons, ByVal icon As MessageBoxIcon)
    ''' <summary>
    ''' Shows a message box owned by this form from any thread by queuing the call to the UI thread.
    ''' DoEvents first processes pending messages.
    ''' </summary>
    Private Sub showMsg(ByVal text As String, _
                        ByVal caption As String, _
                        ByVal buttons As MessageBoxButtons, _
                        ByVal icon As MessageBoxIcon)
        If Me.InvokeRequired Then
            Dim d As New showMsgDelegate(AddressOf showMsg)
            Me.BeginInvoke(d, New Object() {text, caption, buttons, icon})
        Else
            Application.DoEvents()
            MessageBox.Show(Me, text, caption, buttons, icon)
        End If
    End Sub

    ''' <summary>
    ''' Resets the progress meter to zero and marks step 5 once the encryption component reports it
    ''' is finished, whatever the success value is.
    ''' </summary>
    Private Sub encryptionComplete(ByVal sender As Object, _
                                   ByVal success As Boolean, _
                                   ByVal exError As Exception, _
                                   ByVal originalFile As System.IO.FileInfo, _
                                   ByVal encryptedFile As System.IO.FileInfo)
        UpdateProgressMeter(0, 0, String.Empty)
        UpdateStep(5)
    End Sub

    Private Sub backupComplete(ByVal result As BackupResult)
        If Me.InvokeRequired Then
            Dim d As New backupCompleteDelegate(AddressOf backupComplete)
            Me.BeginInvoke(d, New Object() {result})
        Else
            Dim message As String

            ' An explicit message, such as the copy-failure or cancellation text, wins over the
            ' generic success or failure wording. Any exception text is added below it.
            If String.IsNullOrEmpty(result.Message) Then message = If(result.Success, "Data transmitted successfully!", "Data transfer failed to complete.") Else message = result.Message
            If result.Exception IsNot Nothing Then message &= Environment.NewLine & Environment.NewLine & "Error message:" & Environment.NewLine & result.Exception.Message
            MessageBox.Show(Me, message, "Transmit Data", MessageBoxButtons.OK, CType(IIf(result.Success, MessageBoxIcon.Information, MessageBoxIcon.Error), MessageBoxIcon))
            ' Closing here runs FormClosing, which cleans up the thread and the FTP client and
            ' clears InProgress.
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' The worker thread started in frmBackup_Load. FormClosing aborts it and clears it.
    ''' </summary>
    Private m_thBackup As Thread

    ''' <summary>
    ''' These delegates match the signatures of the methods they wrap, so BeginInvoke can re-post
    ''' each call with its arguments packed into an Object array.
    ''' </summary>
    Private Delegate Sub backupCompleteDelegate(ByVal result As BackupResult)
    Private Delegate Sub dgProgressMessage(ByVal sender As Object, _
                                           ByVal message As String)
    Private Delegate Sub updateProgressMeterDelegate(ByVal soFar As Long, _
                                                     ByVal total As Long, _
                                                     ByVal operation As String)
    Private Delegate Sub updateStepDelegate(ByVal currentStep As Integer)
End Class
