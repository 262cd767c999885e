Imports System.Threading
Imports fenvibex.DataTools
Imports fenvibex.DataTools.Ftp

Public Class frmReceiveData
    Inherits TransferDataForm

    ''' <summary>
    ''' Worker thread that runs ReceiveData. Load sets it, and Cancel or closing the form aborts it.
    ''' handleFormClose clears it so a second close does not try to abort it again.
    ''' </summary>
    Private m_thDownload As Thread

#Region "Constructor / Init"

    ''' <summary>
    ''' Stores the app object that Load and ReceiveData read later, and raises the InProgress flag
    ''' on TransferDataForm, which only handleFormClose lowers again.
    ''' </summary>
    Public Sub New(ByRef _App As GARVADOR.WindowsForms.cApp)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.GarvadorApp = _App
        ' InProgress is accessed through the TransferDataForm type, so it is shared rather than
        ' tied to this form instance.
        TransferDataForm.InProgress = True

    End Sub

#End Region

#Region "Control events"

    ''' <summary>
    ''' Nothing happens unless the user answers Yes; a No leaves the transfer running untouched.
    ''' </summary>
    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        If MessageBox.Show(Me, "Your data has not yet been completely downloaded." & Environment.NewLine & "Are you sure you wish to cancel?", "Cancel Transfer", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
            If (m_thDownload IsNot Nothing) AndAlso (m_thDownload.IsAlive) Then
                ' Abort raises ThreadAbortException inside ReceiveData. Its catch blocks mark the
                ' run as silently cancelled, and downloadComplete then closes the form, so Close
                ' is not called on this branch.
                m_thDownload.Abort()
            Else
                ' With no live worker there is nothing to interrupt, so any client that was
                ' created is disconnected and the form closes directly.
                If m_FtpClient IsNot Nothing Then
                    m_FtpClient.Disconnect()
                End If
                Me.Close()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Every close path, including the Close at the end of downloadComplete, passes through here.
    ''' </summary>
    Private Sub frmReceiveData_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        handleFormClose()
    End Sub

    Private Delegate Sub handleFormCloseDg()
    ''' <summary>
    ''' Must run on the UI thread; from any other thread it re-posts itself with BeginInvoke and
    ''' returns at once. The worker is stopped first, then the client it used is disposed, then the
    ''' shared flag is lowered.
    ''' </summary>
    Private Sub handleFormClose()
        If InvokeRequired Then
            Dim dg As New handleFormCloseDg(AddressOf handleFormClose)
            BeginInvoke(dg)
        Else
            If m_thDownload IsNot Nothing Then
                If m_thDownload.IsAlive Then
                    m_thDownload.Abort()
                End If
                ' Clearing the field makes a repeated call skip the abort step.
                m_thDownload = Nothing
            End If

            ' ReceiveData creates the client, so it is still Nothing if the form closes before the
            ' worker reaches step 1.
            If m_FtpClient IsNot Nothing Then
                m_FtpClient.Dispose()
            End If

            TransferDataForm.InProgress = False
        End If
    End Sub

    ''' <summary>
    ''' Picks the local database file and starts the download worker. The SQL server type only shows
    ''' a notice and closes. Any type other than SQL or Access leaves dbFile as Nothing and falls
    ''' into the not-found branch below.
    ''' </summary>
    Private Sub frmReceiveData_Load(sender As Object, e As EventArgs) Handles Me.Load
        Dim dbFile As IO.FileInfo = Nothing

        If GarvadorApp.ServerType = GARVADOR.Core.DatabaseType.SQL Then
            MessageBox.Show(Me, "The current version of ZenviNix Manager does not yet support retrieving SQL database data.", "SQL Database Not Yet Supported", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Me.Close()
            Exit Sub
        ElseIf GarvadorApp.ServerType = GARVADOR.Core.DatabaseType.Access Then
            dbFile = New IO.FileInfo(GarvadorApp.AccessPath)
        End If

        If (dbFile IsNot Nothing) AndAlso (dbFile.Exists) Then
            ' The local file's size is only a starting scale. UpdateProgressMeter resets Maximum
            ' to the server-reported total once progress events arrive.
            progress.Minimum = 0 : progress.Maximum = dbFile.Length : progress.Value = 0

            m_thDownload = New System.Threading.Thread(AddressOf ReceiveData)
            ' As a background thread it does not keep the process running after the UI exits.
            m_thDownload.IsBackground = True
            m_thDownload.Name = "RalveFenDownload"
            ' The thread entry takes one Object argument, so the FileInfo is passed untyped, and
            ' ReceiveData checks its type before using it.
            m_thDownload.Start(dbFile)
        Else
            MessageBox.Show(Me, "The path to the database file was not found.", "File Not Found", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Me.Close()
        End If
    End Sub

#End Region

#Region "Control helpers"

    Private Delegate Sub updateStepDelegate(ByVal currentStep As Integer)
    ''' <summary>
    ''' Shows the given step (1 to 5) in normal text and greys the other labels; any other number
    ''' greys all five. It can be called from the worker because it re-posts itself to the UI
    ''' thread. ReceiveData only uses steps 1 to 3.
    ''' </summary>
    Private Sub UpdateStep(ByVal currentStep As Integer)
        If Me.InvokeRequired Then
            Dim _dg As New updateStepDelegate(AddressOf UpdateStep)
            Me.BeginInvoke(_dg, New Object() {currentStep})
        Else
            lblStep1.ForeColor = IIf(currentStep = 1, SystemColors.ControlText, SystemColors.ControlDark)
            lblStep2.ForeColor = IIf(currentStep = 2, SystemColors.ControlText, SystemColors.ControlDark)
            lblStep3.ForeColor = IIf(currentStep = 3, SystemColors.ControlText, SystemColors.ControlDark)
            lblStep4.ForeColor = IIf(currentStep = 4, SystemColors.ControlText, SystemColors.ControlDark)
            lblStep5.ForeColor = IIf(currentStep = 5, SystemColors.ControlText, SystemColors.ControlDark)
        End If
    End Sub

    ''' <summary>
    ''' Forwards the FTP client's byte counts; UpdateProgressMeter handles its own move to the UI
    ''' thread.
    ''' </summary>
    Private Sub UpdateProgress(ByVal sender As Object, ByVal e As FtpProgressEventArgs) Handles m_FtpClient.FtpProgress
        ' Switch to the main UI thread to update the progress control.
        UpdateProgressMeter(e.CurrentPosition, e.Total)
    End Sub

    ''' <summary>
    ''' When called off the UI thread, it re-posts itself through dgProgressMessage with the same
    ''' sender and arguments. BeginInvoke means the FTP client does not wait for the label to
    ''' update.
    ''' </summary>
    Private Sub ProgressMessage(ByVal sender As Object, ByVal e As FtpProgressMessageEventArgs) Handles m_FtpClient.FtpProgressMessage
        If Me.InvokeRequired Then
            Dim _dg As New dgProgressMessage(AddressOf ProgressMessage)
            Me.BeginInvoke(_dg, New Object() {sender, e})
        Else
            Me.statusLabel.Text = e.Message
        End If
    End Sub

    Private Delegate Sub updateProgressMeterDelegate(ByVal soFar As Long, ByVal total As Long)
    ''' <summary>
    ''' Updates the progress meter as the file download progresses.
    ''' </summary>
    ''' <param name="soFar">The bytes transfered so far.</param>
    ''' <param name="total">The total bytes to be transfered.</param>
    Private Sub UpdateProgressMeter(ByVal soFar As Long, ByVal total As Long)
        ' BeginInvoke queues the update without blocking, so the download thread does not wait on
        ' painting.
        If Me.InvokeRequired Then
            Dim _dg As New updateProgressMeterDelegate(AddressOf UpdateProgressMeter)
            Me.BeginInvoke(_dg, soFar, total)
        Else
            ' Any exception while setting the control values is ignored, which leaves the meter as
            ' it was.
            Try
                Dim pct As Decimal = 0
                ' A zero total skips the update entirely, avoiding a division by zero; the form is
                ' still invalidated.
                If total <> 0 Then
                    progress.Minimum = 0
                    progress.Maximum = total
                    ' Example: soFar 2,500,000 of total 10,000,000 gives pct 25.0, so the bar
                    ' shows "25.0%" and the title "Receive Data - 25% Complete". Chr(37) supplies
                    ' the percent sign, and Floor keeps 99.9 from showing as 100 in the title.
                    pct = soFar / total * System.Convert.ToDecimal(100)

                    progress.Value = soFar
                    progress.Text = String.Concat(pct.ToString("n1"), Chr(37))
                    Me.Text = String.Concat("Receive Data - ", System.Math.Floor(pct).ToString("n0"), Chr(37), " Complete")
                End If
                Me.Invalidate()
            Catch ex As Exception
            End Try
        End If
    End Sub

#End Region

#Region "Receive data"

    ''' <summary>
    ''' Runs on the worker thread in three steps. It finds the single data file on the server,
    ''' downloads it to a temp file, then, after the user confirms, swaps it in for the live
    ''' database and keeps a timestamped backup. success, completeMsg and returnEx collect the
    ''' outcome. The Finally removes the temp file and passes the outcome to downloadComplete. A
    ''' non-FileInfo argument does nothing at all.
    ''' </summary>
    Public Sub ReceiveData(ByVal fileInfoObject As Object)
        If TypeOf fileInfoObject Is IO.FileInfo Then
            ' isSilent marks a user cancellation. The Finally turns it into success = True, so the
            ' closing box uses the information icon rather than the error one.
            Dim isSilent As Boolean = False
            Dim success As Boolean = True
            Dim completeMsg As String = ""
            Dim returnEx As Exception = Nothing


            Dim dbFile As IO.FileInfo = CType(fileInfoObject, IO.FileInfo)
            Dim dataFilename As String = String.Empty
            Dim rxDataFile As IO.FileInfo = Nothing

            Try
                Me.UpdateStep(1)
                m_FtpClient = New fenvibex.DataTools.Ftp.FtpClient("ftp.filetransfer.example", GarvadorApp.FtpUsername, GarvadorApp.FtpPassword)
                ' The remote folder is "/" plus the FTP user name, plus "/" and the installation
                ' directory when set. For example, user "abc" with directory "site1" gives
                ' "/abc/site1".
                Dim FtpPath As String = "/" & GarvadorApp.FtpUsername
                ' In VB, comparing a String with Nothing also matches the empty string, so both
                ' Nothing and "" skip the extra segment.
                If GarvadorApp.InstallationDirectory <> Nothing Then
                    FtpPath = FtpPath & "/" & GarvadorApp.InstallationDirectory
                End If

                'Step 1.  Check for file to download.
                Try
                    Dim files As New SortedList(Of String, FtpItem)
                    ' The pattern keeps names ending in .mdb or .accdb. Exactly one match is
                    ' required, so there is never a choice about which file to take, and Values(0)
                    ' is that single entry.
                    Dim res As Boolean = m_FtpClient.GetDirectoryListing(FtpPath, True, files, "(.+\.mdb$)|(.+\.accdb$)")
                    If (res) AndAlso (files.Count = 1) Then
                        'An MDB or ACCDB file was found.
                        dataFilename = files.Values(0).Name
                    Else
                        'Either more than one MDB/ACCDB was found OR there was some other error.
                        If Not res Then
                            completeMsg = "Error retrieving FTP directory listing."
                        ElseIf files.Count = 0 Then
                            completeMsg = "No data file was found to be downloaded."
                        Else
                            completeMsg = "More than one data file was found to download.  Only one can exist on the server for you to receive it."
                        End If
                        ' This advice line is appended to each of the three failure texts above.
                        completeMsg = completeMsg & Environment.NewLine & "If you believe this is in error, please contact a system administrator."
                        success = False
                    End If
                Catch exFtpCheck As Exception
                    ' The exception is kept in returnEx so that downloadComplete appends its
                    ' message to the text shown.
                    completeMsg = "An error occurred while attempting to check for a data file to download." & Environment.NewLine & "Data cannot be received.  Please contact a system administrator."
                    returnEx = exFtpCheck
                    success = False
                End Try


                'Step 2.  Download the data file from the FTP server.
                If success Then
                    Me.UpdateStep(2)

                    'Download the data file.
                    Try
                        'Download to %TEMP% folder.
                        rxDataFile = New IO.FileInfo(IO.Path.GetTempPath & IO.Path.GetRandomFileName)
                        Application.DoEvents()
                        ' Enables the progress events handled by UpdateProgress and
                        ' ProgressMessage, so the meter moves while GetFile runs.
                        m_FtpClient.RaiseEvents = True
                        ' GetFile's result becomes success. A False result skips step 3 with
                        ' completeMsg still empty, so downloadComplete falls back to its generic
                        ' failure text.
                        success = m_FtpClient.GetFile(FtpPath, dataFilename, rxDataFile, False)
                        ' Refresh re-reads the file's attributes after GetFile has written it.
                        rxDataFile.Refresh()
                    Catch exFtp As Exception
                        ' A Cancel during the download lands here. It is rethrown so the outer
                        ' catch records the same cancelled state.
                        If TypeOf exFtp Is System.Threading.ThreadAbortException Then
                            'Check if the download has just been aborted due to the user cancelling.
                            'If the user cancels, exit silently.
                            isSilent = True
                            m_FtpClient.Disconnect()
                            completeMsg = "Data transfer cancelled."
                            Throw exFtp
                        Else
                            completeMsg = "An error occurred while attempting to download your data.  If the error persists, please contact a system administrator."
                            returnEx = exFtp
                            success = False
                        End If
                    End Try
                End If

                'Step 3.  Move the downloaded file into the existing place 
                If success AndAlso (Not isSilent) AndAlso (rxDataFile IsNot Nothing) Then
                    Me.UpdateStep(3)

                    'Bring this window to the front so the user sees the next message.
                    toFront(True)

                    'Close the CAccessDataClient so the underlying file is not in use.
                    GarvadorApp.DataClient.Close()

                    Dim abortRetry As DialogResult
                    ' replaceData and replaceDataUsersConnected run on the UI thread through
                    ' Invoke, and they block the worker until the user answers. Cancel at this
                    ' first prompt ends the run silently in the Else branch below.
                    If replaceData() = Windows.Forms.DialogResult.OK Then
                        abortRetry = replaceDataUsersConnected()
                        ' The loop ends on OK or Ignore (proceed) or Abort (silent cancel). Retry
                        ' checks again, and it returns OK without a prompt once no computers
                        ' remain connected, which also ends the loop.
                        Do
                            Select Case abortRetry
                                Case Windows.Forms.DialogResult.OK, Windows.Forms.DialogResult.Ignore
                                    'Proceed with the data replacement.
                                    Exit Do
                                Case Windows.Forms.DialogResult.Abort
                                    isSilent = True
                                    completeMsg = "Receive data cancelled."
                                    success = False
                                    Exit Do
                                Case Windows.Forms.DialogResult.Retry
                                    'The user has indicated they wish to check for connected users again.
                                    abortRetry = replaceDataUsersConnected()
                            End Select
                        Loop


                        ' Only an Abort in the loop above has set isSilent at this point.
                        If Not isSilent Then
                            'Replace the current mdb/accdb file with
                            'the one we downloaded.
                            Try
                                Dim rxDataPath As String = rxDataFile.FullName
                                Dim dataPath As String = dbFile.FullName

                                'Move the database file to its backup location.
                                Dim dbBackupFile = dbFile.Directory.FullName & _
                                    IO.Path.DirectorySeparatorChar & _
                                    IO.Path.GetFileNameWithoutExtension(dbFile.FullName) & _
                                    String.Format("{0:yyyyMMddHHmm}", Date.Now) & ".bak"
                                ' The live file is moved aside first so its path is free for the
                                ' downloaded file.
                                dbFile.MoveTo(dbBackupFile)

                                'Replace the live data with the newly downloaded data.
                                'If that cannot be done, put the previous data file back in place.
                                Try
                                    ' If this move fails, the backup is moved back to the live
                                    ' path and the exception is rethrown into exReplace, so the
                                    ' live data ends up as it was before.
                                    rxDataFile.MoveTo(dataPath)
                                Catch exMove As Exception
                                    IO.File.Move(dbBackupFile, dataPath)
                                    Throw
                                End Try

                                ' MoveTo repoints rxDataFile at the live path. Recreating it at
                                ' the old temp path makes the Finally check an empty temp
                                ' location, so the new live file is not deleted.
                                rxDataFile = New IO.FileInfo(rxDataPath)
                                completeMsg = "Data received successfully!" & Environment.NewLine & Environment.NewLine & _
                                                 "Previous data file moved to: " & dbBackupFile & Environment.NewLine & Environment.NewLine & _
                                                 "All users may return to using GARVADOR and ZenviNix applications at this time."

                            Catch exReplace As Exception
                                completeMsg = "An error occurred while backing up your live data." & Environment.NewLine & _
                                                 "Your existing data has not been affected, but the data downloaded could not be put in place." & _
                                                 Environment.NewLine & "This error can be caused if someone is still connected to the live database." & _
                                                 Environment.NewLine & Environment.NewLine & _
                                                 "If the error persists, please contact a system administrator."
                                returnEx = exReplace
                                success = False
                            End Try
                        End If
                    Else
                        isSilent = True
                        completeMsg = "Receive data cancelled."
                        success = False
                    End If
                End If
            Catch ex As Exception
                ' The runtime re-raises ThreadAbortException at the end of this catch, but the
                ' Finally still runs, so downloadComplete is still called after a cancel.
                If TypeOf ex Is System.Threading.ThreadAbortException Then
                    'Check if the download has just been aborted due to the user cancelling.
                    'If the user cancels, exit silently.
                    isSilent = True
                    m_FtpClient.Disconnect()
                    completeMsg = "Data transfer cancelled."
                Else
                    completeMsg = "An error occurred while attempting to download your data.  If the error persists, please contact a system administrator."
                    returnEx = ex
                    success = False
                End If
            Finally
                'Delete the downloaded data file, if it is set and exists.
                If rxDataFile IsNot Nothing Then
                    rxDataFile.Refresh()
                    Try
                        If rxDataFile.Exists Then
                            rxDataFile.Delete()
                        End If
                    Catch exfinal As Exception
                        'If it couldn't be deleted, just skip the error.  
                        'The file will just be overwritten by a later download.
                    End Try
                End If

                'Make sure the success flag is true if this exits silently.
                If isSilent = True Then
                    success = True
                End If
                ' Called on every outcome, including a cancel. It moves to the UI thread itself
                ' and ends by closing the form.
                Me.downloadComplete(success, completeMsg, returnEx)
            End Try
        End If
    End Sub

    Private Delegate Function replaceDataDg() As DialogResult
    ''' <summary>
    ''' Uses Invoke rather than BeginInvoke because the worker needs the OK or Cancel answer before
    ''' it continues.
    ''' </summary>
    Private Function replaceData() As DialogResult
        If InvokeRequired Then
            Dim dg As New replaceDataDg(AddressOf replaceData)
            Return Invoke(dg)
        Else
            Dim message As String = "The data has been successfully received, and now the live data will be replaced." & Environment.NewLine & _
                                        "Note:  A backup will be made of your current data before it is replaced." & Environment.NewLine & Environment.NewLine & _
                                        "Press 'OK' to proceed."
            Return MessageBox.Show(Me, message, "Download Ready", MessageBoxButtons.OKCancel, MessageBoxIcon.Question)
        End If
    End Function

    Private Delegate Function replaceDataUsersConnectedDg() As DialogResult
    ''' <summary>
    ''' Returns OK without showing anything when no computer is connected; otherwise it returns
    ''' Abort, Retry or Ignore from the prompt.
    ''' </summary>
    Private Function replaceDataUsersConnected() As DialogResult
        If InvokeRequired Then
            Dim dg As New replaceDataUsersConnectedDg(AddressOf replaceDataUsersConnected)
            Return Invoke(dg)
        Else
            Dim res As DialogResult = DialogResult.OK
            Dim connectedUsers As String = getConnectedComputers()
            If connectedUsers.Length > 0 Then
                Dim promptUsersExit As String = "All users must exit all GARVADOR and ZenviNix applications before the live data can be replaced." & Environment.NewLine & _
                                                "The following computers were found to still be connected to the database:" & Environment.NewLine & _
                                                vbTab & connectedUsers & Environment.NewLine & _
                                                "If your computer is listed, make sure that you have exited GARVADOR Client." & Environment.NewLine & Environment.NewLine & _
                                                "Press 'Abort' to cancel the download, 'Retry' to check again for connected users, and 'Ignore' to try and proceed anyway."
                res = MessageBox.Show(Me, promptUsersExit, "Connected Users", MessageBoxButtons.AbortRetryIgnore, MessageBoxIcon.Exclamation)
            End If
            Return res
        End If
    End Function

    ''' <summary>
    ''' Builds a comma-separated list of distinct machine names, or an empty string when none are
    ''' connected. For example, users on machines A, B and A give "A, B".
    ''' </summary>
    Private Function getConnectedComputers() As String
        ' Reads the same database path that Load turned into dbFile.
        Dim users As List(Of CAccessDataClient.ConnectedUser) = CAccessDataClient.GetConnectedUsers(GarvadorApp.AccessPath, True)
        Dim computers As New List(Of String)
        Dim returnUsers As String = ""

        For Each u In users
            If Not computers.Contains(u.Machine) Then
                computers.Add(u.Machine)
                If returnUsers.Length > 0 Then
                    returnUsers = returnUsers & ", "
                End If
                returnUsers = returnUsers & u.Machine
            End If
        Next

        Return returnUsers
    End Function

    Private Delegate Sub toFrontDg(ByVal makeTopMost As Boolean)
    ''' <summary>
    ''' Uses synchronous Invoke so the window is in front, and topmost when asked, before the worker
    ''' shows its next prompt.
    ''' </summary>
    Private Sub toFront(ByVal makeTopMost As Boolean)
        If InvokeRequired Then
            Dim dg As New toFrontDg(AddressOf toFront)
            Invoke(dg, New Object() {makeTopMost})
        Else
            BringToFront()
            TopMost = makeTopMost
        End If
    End Sub

    Private Delegate Sub showMsgDelegate(ByVal text As String, ByVal caption As String, ByVal buttons As MessageBoxButtons, ByVal icon As MessageBoxIcon)
    ''' <summary>
    ''' BeginInvoke lets a worker-thread caller continue without waiting for the box to close.
    ''' </summary>
    Private Sub showMsg(ByVal text As String, ByVal caption As String, ByVal buttons As MessageBoxButtons, ByVal icon As MessageBoxIcon)
        If Me.InvokeRequired Then
            Dim _dg As New showMsgDelegate(AddressOf showMsg)
            Me.BeginInvoke(_dg, text, caption, buttons, icon)
        Else
            Application.DoEvents()
            MessageBox.Show(Me, text, caption, buttons, icon)
        End If
    End Sub

    Private Delegate Sub downloadCompleteDelegate(ByVal success As Boolean, ByVal completeMsg As String, ByVal returnEx As Exception)
    ''' <summary>
    ''' The final step on the UI thread. It builds the message, appends any exception text, shows
    ''' it, closes the form, and on success re-initialises the app, exiting the application if that
    ''' returns False.
    ''' </summary>
    Private Sub downloadComplete(ByVal success As Boolean, ByVal completeMsg As String, ByVal returnEx As Exception)
        If Me.InvokeRequired Then
            Dim _dg As New downloadCompleteDelegate(AddressOf downloadComplete)
            Me.BeginInvoke(_dg, success, completeMsg, returnEx)
        Else
            ' success is also True after a silent cancel, so cancelled runs are brought forward,
            ' show the information icon and re-initialise as well.
            If success Then
                toFront(False)
            End If

            Dim msg As String
            ' Within ReceiveData, the message is empty only when GetFile returned False, which
            ' gives the generic failure text.
            If completeMsg = String.Empty Then
                If success Then
                    msg = "Data received successfully!"
                Else
                    msg = "Data transfer failed to complete."
                End If
            Else
                msg = completeMsg
            End If

            If returnEx IsNot Nothing Then
                msg = msg & Environment.NewLine & Environment.NewLine & "Error message:" & Environment.NewLine & returnEx.Message
            End If

            MessageBox.Show(Me, msg, "Receive Data", MessageBoxButtons.OK, IIf(success, MessageBoxIcon.Information, MessageBoxIcon.Error))
            ' Close runs handleFormClose synchronously, so the client is disposed and InProgress
            ' is cleared before reinit starts.
            Me.Close()

            If success Then
                If reinit() = False Then
                    Application.Exit()
                End If
            End If
        End If
    End Sub

    Private Delegate Function reinitDg() As Boolean
    ''' <summary>
    ''' Returns the result of GarvadorApp.Init. Through Invoke, a worker-thread caller gets that
    ''' Boolean back as an Object, which is then converted.
    ''' </summary>
    Private Function reinit() As Boolean
        If Me.InvokeRequired Then
            Dim _dg As New reinitDg(AddressOf reinit)
            Return CBool(Convert.ToBoolean(Me.Invoke(_dg)))
        Else
            'Proceed with normal start-up
            Return GarvadorApp.Init(False, Nothing, 0)
        End If
    End Function

#End Region

    ''' <summary>
    ''' Its signature matches ProgressMessage, so that handler can re-post itself to the UI thread.
    ''' </summary>
    Private Delegate Sub dgProgressMessage(ByVal sender As Object, ByVal e As fenvibex.DataTools.Ftp.FtpProgressMessageEventArgs)
End Class
