Option Strict On
Option Explicit On
Option Infer On

Namespace My

    ''' <summary>
    ''' The attribute keeps the module name out of IntelliSense, so callers write My.GarvadorApp and
    ''' My.CheckVersion directly.
    ''' </summary>
    <HideModuleName()>
    Module CustomizedMyModule
        ''' <summary>
        ''' One instance is created with the module and shared by every caller for the life of the
        ''' process. The version-check methods below attach handlers to its events and read its
        ''' setup directory.
        ''' </summary>
        Private WithEvents m_GarvadorApp As New GARVADOR.WindowsForms.cApp
        Public ReadOnly Property GarvadorApp() As GARVADOR.WindowsForms.cApp
            Get
                Return m_GarvadorApp
            End Get
        End Property

        ''' <summary>
        ''' Handles two flows. The first relays the result of the app's own version check. The
        ''' second checks for a setup package, downloads it and unpacks it into
        ''' GarvadorSetupDirectory, then records the new version in version.txt there.
        ''' </summary>
        Public Class CheckVersion
            Public Delegate Sub CheckVersionCompleteEventHandler(ByVal sender As fenvibex.VersionCheck.Core.CheckVersion, ByVal setupStarted As Boolean, downloadSuccessful As Boolean)
            Public Shared Event CheckVersionComplete As CheckVersionCompleteEventHandler
            Public Shared Sub CheckAsync(ByVal versionCheckUrl As String)
                ' The handler is attached before the check starts so that completion is caught,
                ' and checkComplete detaches it again.
                AddHandler My.GarvadorApp.CheckVersionComplete, AddressOf checkComplete
                My.GarvadorApp.CheckVersion(versionCheckUrl)
            End Sub

            Private Shared Sub checkComplete(ByVal sender As fenvibex.VersionCheck.Core.CheckVersion, setupStarted As Boolean, downloadSuccessful As Boolean)
                ' Only a non-Nothing sender detaches the handler and relays the event; a Nothing
                ' sender leaves the handler attached and raises nothing.
                If Not sender Is Nothing Then
                    RemoveHandler My.GarvadorApp.CheckVersionComplete, AddressOf checkComplete
                    RaiseEvent CheckVersionComplete(sender, setupStarted, downloadSuccessful)
                End If
            End Sub

            ''' <summary>
            ''' Returns the first line of version.txt when it parses as a Decimal, and "0.0" when it
            ''' does not or when the file is new. It returns String.Empty when the file can't be
            ''' opened for writing or any IO step throws. For example, "2.5" gives "2.5", and
            ''' "1.2.3" fails the parse and gives "0.0".
            ''' </summary>
            Public Shared Function GetGarvadorVersion() As String
                Dim allowWrite As Boolean = True
                ' The name is appended without a separator, so GarvadorSetupDirectory must already
                ' end with one.
                Dim saveLocation As String = My.GarvadorApp.GarvadorSetupDirectory + "version.txt"
                Dim updateCurrentVersion As String = "0.0"
                Try
                    If Not System.IO.Directory.Exists(My.GarvadorApp.GarvadorSetupDirectory) Then
                        System.IO.Directory.CreateDirectory(My.GarvadorApp.GarvadorSetupDirectory)
                    End If
                    If System.IO.File.Exists(saveLocation) Then
                        Dim versionData As String() = System.IO.File.ReadAllLines(saveLocation)
                        If versionData.Length > 0 Then
                            updateCurrentVersion = versionData(0)
                        End If
                        ' Opening for write only probes permission; OpenOrCreate does not
                        ' truncate, so the version line survives.
                        Dim testFile As System.IO.FileStream = System.IO.File.Open(saveLocation, IO.FileMode.OpenOrCreate, IO.FileAccess.Write)
                        allowWrite = testFile.CanWrite
                        testFile.Close()
                        testFile.Dispose()
                    Else
                        ' A missing file is created holding one blank line, and the version stays
                        ' "0.0".
                        System.IO.File.AppendAllText(saveLocation, System.Environment.NewLine)
                    End If

                    Dim tryValue As Decimal = 0D
                    If Not Decimal.TryParse(updateCurrentVersion, tryValue) Then
                        updateCurrentVersion = "0.0"
                    End If
                Catch ex As Exception
                    ' Any exception, including access denied from the probe above, is treated as
                    ' unwritable.
                    allowWrite = False
                End Try
                If Not allowWrite Then
                    ' An empty result means the setup files can't be updated here, and
                    ' CheckGarvadorVersion skips the check on it.
                    updateCurrentVersion = String.Empty
                End If
                Return updateCurrentVersion
            End Function

            ''' <summary>
            ''' Does nothing when GetGarvadorVersion returns empty. A version.txt whose first line
            ''' is "-1" parses as a Decimal, reaches this method, and turns the check off. Results
            ''' arrive later through GarvadorVersionCheckComplete.
            ''' </summary>
            Public Shared Sub CheckGarvadorVersion(ByVal versionCheckUrl As String, ByVal appGuid As String)
                Dim updateCurrentVersion As String = GetGarvadorVersion()
                If updateCurrentVersion <> String.Empty Then
                    Dim cvGarvador As New fenvibex.VersionCheck.Core.CheckVersion(versionCheckUrl, fenvibex.VersionCheck.Core.Platform.AnyCPU)
                    If updateCurrentVersion <> "-1" Then
                        cvGarvador.DownloadAutomatically = True
                        cvGarvador.CloseDownloadFormAutomatically = True
                        AddHandler cvGarvador.CheckVersionComplete, AddressOf checkGarvadorComplete
                        cvGarvador.CheckAsync(appGuid, updateCurrentVersion, False)
                    End If
                End If
            End Sub

            Public Delegate Sub GarvadorVersionCheckCompleteEventHandler(ByVal sender As fenvibex.VersionCheck.Core.CheckVersion, ByVal downloadSuccessful As Boolean)
            Public Shared Event GarvadorVersionCheckComplete As GarvadorVersionCheckCompleteEventHandler
            ''' <summary>
            ''' Drops setupStarted and relays only when sender is not Nothing.
            ''' </summary>
            Private Shared Sub checkGarvadorComplete(ByVal sender As fenvibex.VersionCheck.Core.CheckVersion, setupStarted As Boolean, downloadSuccessful As Boolean)
                If Not sender Is Nothing Then
                    RaiseEvent GarvadorVersionCheckComplete(sender, downloadSuccessful)
                End If
            End Sub

            ''' <summary>
            ''' Set while an update is running, so a second UpdateGarvador call arriving meanwhile
            ''' returns at once without raising any event.
            ''' </summary>
            Shared garvadorDownloadStarted As Boolean = False

            Public Delegate Sub UpdateGarvadorDelegate(ByVal cvGarvador As fenvibex.VersionCheck.Core.CheckVersion, ByRef formForMessages As System.Windows.Forms.Form)
            Public Shared Event GarvadorVersionDownloadStatus As GarvadorVersionDownloadStatusEventHandler
            Public Delegate Sub GarvadorVersionDownloadStatusEventHandler(ByVal statusMessage As String)
            Public Shared Event GarvadorVersionDownloadComplete As GarvadorVersionDownloadCompleteEventHandler
            Public Delegate Sub GarvadorVersionDownloadCompleteEventHandler(ByVal success As Boolean)
            Public Shared Sub UpdateGarvador(ByVal cvGarvador As fenvibex.VersionCheck.Core.CheckVersion, ByRef formForMessages As System.Windows.Forms.Form)
                ' Marshals the whole call onto the form's UI thread; Invoke blocks until that run
                ' finishes, and the message boxes below need that thread.
                If Not formForMessages Is Nothing AndAlso formForMessages.InvokeRequired Then
                    Dim d As New UpdateGarvadorDelegate(AddressOf UpdateGarvador)
                    formForMessages.Invoke(d, New Object() {cvGarvador, formForMessages})
                Else
                    If Not garvadorDownloadStarted Then
                        garvadorDownloadStarted = True
                        Dim updateSuccess As Boolean = False
                        If Not cvGarvador Is Nothing Then
                            Dim filesExist As Boolean = False
                            ' With strings, "<> Nothing" also treats an empty path as missing. An
                            ' existing setup file is reused; otherwise it is downloaded.
                            If cvGarvador.SetupFile <> Nothing AndAlso IO.File.Exists(cvGarvador.SetupFile) Then
                                filesExist = True
                            Else
                                Try
                                    filesExist = cvGarvador.DownloadCurrent(formForMessages)
                                Catch ex As Exception
                                    ' A download exception is reported here and leaves filesExist
                                    ' False, so nothing is extracted.
                                    MessageBox.Show(formForMessages, "An error occurred when trying to download the setup files." + System.Environment.NewLine +
                                                    "Error Message: " + ex.Message + System.Environment.NewLine + System.Environment.NewLine +
                                                    "You may also check the website http://www.updates.example/downloads.aspx to manually download updates.", "ZenviNix Client Update Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                                End Try
                            End If
                            ' Only a .zip package is extracted; any other result ends with
                            ' updateSuccess False.
                            If filesExist AndAlso cvGarvador.SetupFile <> String.Empty AndAlso IO.File.Exists(cvGarvador.SetupFile) AndAlso
                               IO.Path.GetExtension(cvGarvador.SetupFile).ToLower = ".zip" Then
                                Try
                                    Dim saveLocation As String = My.GarvadorApp.GarvadorSetupDirectory + "version.txt"
                                    RaiseEvent GarvadorVersionDownloadStatus("Download complete, extracting files...")
                                    ' Each current exe is renamed to .old first, with any older
                                    ' .old deleted so Move doesn't fail on an existing target. For
                                    ' example, setup.exe becomes setup.exe.old.
                                    For Each exeFile As String In IO.Directory.GetFiles(My.GarvadorApp.GarvadorSetupDirectory, "*.exe")
                                        If IO.File.Exists(exeFile + ".old") Then
                                            IO.File.Delete(exeFile + ".old")
                                        End If
                                        IO.File.Move(exeFile, exeFile + ".old")
                                    Next
                                    Dim fz As New ICSharpCode.SharpZipLib.Zip.FastZip
                                    ' The ".exe$" filter is a regular expression, so only entries
                                    ' whose names end in exe are extracted.
                                    fz.ExtractZip(cvGarvador.SetupFile, My.GarvadorApp.GarvadorSetupDirectory, ".exe$")
                                    ' textLines(1) gives two elements. GetGarvadorVersion reads
                                    ' only the version on the first line; the second holds the
                                    ' upload date as month/day/year without leading zeros, wrapped
                                    ' in # signs, and the slash follows the current culture's date
                                    ' separator.
                                    Dim textLines(1) As String
                                    textLines(0) = cvGarvador.NewVersion.Version.ToString
                                    textLines(1) = String.Format("#{0:M/d/yyyy}#", cvGarvador.NewVersion.UploadDate)
                                    IO.File.WriteAllLines(saveLocation, textLines)
                                    RaiseEvent GarvadorVersionDownloadStatus("ZenviNix Client setup files updated successfully!")
                                    MessageBox.Show(formForMessages, "The installation files for ZenviNix Client have been updated successfully." + System.Environment.NewLine +
                                                    "All users should be prompted that a new version is available the next time ZenviNix Client is started.", "ZenviNix Client Update Complete", MessageBoxButtons.OK, MessageBoxIcon.Information)
                                    ' The package is deleted only on success; after a failure it
                                    ' remains for the existing-file branch above.
                                    IO.File.Delete(cvGarvador.SetupFile)
                                    updateSuccess = True
                                Catch ex As Exception
                                    RaiseEvent GarvadorVersionDownloadStatus("Error updating ZenviNix Client setup files.")
                                    MessageBox.Show(formForMessages, "An error occurred when trying to extract the new ZenviNix Client installation files." + System.Environment.NewLine +
                                                    "Error Message: " + ex.Message + System.Environment.NewLine + System.Environment.NewLine +
                                                    "This may be due to not having permission to save files on your server." + System.Environment.NewLine +
                                                    "You may also check the website http://www.updates.example/downloads.aspx to manually download updates.", "ZenviNix Client Update Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                                Finally
                                    ' If any exe exists after the attempt, the .old backups are
                                    ' dropped. If none does, each backup is restored by cutting
                                    ' the four-character ".old" suffix, so "a.exe.old" becomes
                                    ' "a.exe".
                                    If IO.Directory.GetFiles(My.GarvadorApp.GarvadorSetupDirectory, "*.exe").Length > 0 Then
                                        For Each deleteFile As String In IO.Directory.GetFiles(My.GarvadorApp.GarvadorSetupDirectory, "*.exe.old")
                                            IO.File.Delete(deleteFile)
                                        Next
                                    Else
                                        For Each oldFile As String In IO.Directory.GetFiles(My.GarvadorApp.GarvadorSetupDirectory, "*.exe.old")
                                            IO.File.Move(oldFile, oldFile.Substring(0, oldFile.Length - 4))
                                        Next
                                    End If
                                End Try
                            End If
                        End If
                        ' The flag is cleared and completion raised on every path through this
                        ' branch. updateSuccess is True only after version.txt was written and the
                        ' package deleted.
                        garvadorDownloadStarted = False
                        RaiseEvent GarvadorVersionDownloadComplete(updateSuccess)
                    End If
                End If
            End Sub
        End Class
    End Module

End Namespace
