' Checks two products against a version service through the shared My.CheckVersion object and
' shows the results on this form. Load starts the Zenvinix check and, unless the Garvador version
' reads as -1, the Garvador check. Each completion callback re-posts itself to the UI thread,
' detaches itself, keeps the returned CheckVersion and calls updateForm, which rebuilds labels and
' buttons from whichever results exist. The Garvador update attaches status and completion
' handlers, then posts UpdateGarvador, and when it finishes the Garvador check runs again.
Imports System.Configuration
Imports fenvibex.VersionCheck.Core

Public Class frmUpdate
	''' <summary>
	''' These delegate types match the callback signatures so each callback can pass itself to
	''' BeginInvoke or Invoke and run again on the UI thread.
	''' </summary>
	Private Delegate Sub dg_checkComplete(ByVal sender As CheckVersion, ByVal setupStarted As Boolean, ByVal downloadSuccessful As Boolean)
	Private Delegate Sub dg_checkGarvadorComplete(ByVal sender As CheckVersion, ByVal downloadSuccessful As Boolean)
	Private Delegate Sub dgUpdateStatusText(ByVal msg As String)

	Private GarvadorApp As GARVADOR.WindowsForms.cApp
	''' <summary>
	''' Both stay Nothing until a check returns a NewVersion, and updateForm reads Nothing as no
	''' result for that product.
	''' </summary>
	Private m_cvGarvador As CheckVersion = Nothing
	Private m_cvZenvinix As CheckVersion = Nothing
	Private bmpOK As Bitmap = Nothing
	''' <summary>
	''' Empty until Load fills it; "-1" hides the Garvador row, while empty or "0.0" is shown as
	''' UNKNOWN.
	''' </summary>
	Private m_GARVADORVersion As String = ""

	Private Sub CheckGarvador()
		' IIf evaluates both branches, but both are plain strings here, so that is harmless.
		Me.lblVersionGarvador.Text = IIf(Me.m_GARVADORVersion = String.Empty OrElse Me.m_GARVADORVersion = "0.0", "UNKNOWN", Me.m_GARVADORVersion)
		Me.lblCurrentGarvador.Text = ""
		Me.lnkGarvadorNotes.Text = ""

		' An empty version skips the service call and shows the permissions warning instead.
		If Me.m_GARVADORVersion <> String.Empty Then

			AddHandler My.CheckVersion.GarvadorVersionCheckComplete, AddressOf Me.checkCompleteGarvador
			My.CheckVersion.CheckGarvadorVersion(ConfigurationManager.AppSettings.Item("VersionCheckUrl"), ConfigurationManager.AppSettings.Item("ZenvinixClientGuid"))
		Else
			MessageBox.Show(Me, "You do not have sufficient permissions to update ZenviNix Client setup files on your server." + Environment.NewLine + "This error may also be caused in the off chance that someone else is already in the process of updating the files.", "Insufficient Permissions", MessageBoxButtons.OK, MessageBoxIcon.Warning)
		End If
	End Sub

	Private Sub CheckZenvinix()
		Me.lblVersionZenvinix.Text = GarvadorApp.DisplayVersion
		Me.btnUpdateZenvinix.Visible = False
		Me.lnkZenviNixNotes.Text = ""

		AddHandler My.CheckVersion.CheckVersionComplete, AddressOf Me.checkCompleteZenvinix
		My.CheckVersion.CheckAsync(ConfigurationManager.AppSettings.Item("VersionCheckUrl"))
	End Sub

	Private Sub frmUpdate_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
		' The check resource is drawn scaled into a fixed 16x16 bitmap.
		Me.bmpOK = New Bitmap(16, 16)
		Dim g As Graphics = Graphics.FromImage(Me.bmpOK)
		g.DrawImage(My.Resources.GreenCheck.ToBitmap, 0, 0, 16, 16)
		g.Dispose()

		Me.CheckZenvinix()
		Me.m_GARVADORVersion = My.CheckVersion.GetGarvadorVersion
		' AndAlso keeps CDbl away from an empty string, so an empty version falls through to
		' CheckGarvador and its warning.
		If Me.m_GARVADORVersion <> String.Empty AndAlso CDbl(Me.m_GARVADORVersion) = -1 Then
			Me.lblGarvador.Visible = False
		Else
			Me.CheckGarvador()
		End If
	End Sub

	Private Sub checkCompleteZenvinix(ByVal sender As CheckVersion, ByVal setupStarted As Boolean, ByVal downloadSuccessful As Boolean)
		' The check may report from another thread, so the call is re-posted with the same
		' arguments and this pass returns.
		If Me.InvokeRequired Then
			Dim d As New dg_checkComplete(AddressOf Me.checkCompleteZenvinix)
			Me.BeginInvoke(d, sender, setupStarted, downloadSuccessful)
		Else
			' The handler is removed once the result is on the UI thread. CheckGarvador adds it again
			' after every client download, so keeping it would run the callback once per earlier
			' registration.
			RemoveHandler My.CheckVersion.CheckVersionComplete, AddressOf Me.checkCompleteZenvinix

			If sender.NewVersion IsNot Nothing Then
				Me.lblCurrentZenvinix.Text = sender.NewVersion.Version.ToString
				Me.m_cvZenvinix = sender
			Else
				Me.lblCurrentZenvinix.Text = "UNKNOWN"
			End If

			Me.updateForm()
		End If
	End Sub

	Private Sub checkCompleteGarvador(ByVal sender As CheckVersion, ByVal downloadSuccessful As Boolean)
		If Me.InvokeRequired Then
			Dim d As New dg_checkGarvadorComplete(AddressOf Me.checkCompleteGarvador)
			Me.BeginInvoke(d, sender, downloadSuccessful)
		Else
			RemoveHandler My.CheckVersion.GarvadorVersionCheckComplete, AddressOf Me.checkCompleteGarvador

			If sender.NewVersion IsNot Nothing Then
				Me.lblCurrentGarvador.Text = sender.NewVersion.Version.ToString
				Me.m_cvGarvador = sender

				' A successful download in the check result starts the update at once, as if the
				' button had been clicked.
				If Me.m_cvGarvador.DownloadSuccessful Then
					Me.btnUpdateGarvador_Click(Nothing, EventArgs.Empty)
				End If
			Else
				Me.lblCurrentGarvador.Text = "UNKNOWN"
			End If

			Me.updateForm()
		End If
	End Sub

	Private Sub updateForm()
		' These flags record which checks have returned a usable result, and every rule below
		' depends on them.
		Dim chkGarvador As Boolean = (Me.m_cvGarvador IsNot Nothing)
		Dim chkNcm As Boolean = (Me.m_cvZenvinix IsNot Nothing)

		If chkNcm Then
			If Me.m_cvZenvinix.IsCurrent Then
				Me.addOKImage(Me.lnkZenviNixNotes, False)
				Me.btnUpdateZenvinix.Visible = False
			Else
				Me.lnkZenviNixNotes.Text = "Notes"
				Me.btnUpdateZenvinix.Visible = True
			End If
		End If

		If chkGarvador Then
			If Me.m_cvGarvador.IsCurrent Then
				Me.addOKImage(Me.lnkGarvadorNotes, False)
				Me.btnUpdateGarvador.AccessibleDescription = "Select to download and replace current ZenviNix Client setup files"
			Else
				Me.lnkGarvadorNotes.Text = "Notes"
				Me.btnUpdateGarvador.AccessibleDescription = "Select to update ZenviNix Client"
			End If
		End If

		' The Garvador update is offered only once both results are in and Zenvinix is current.
		Me.btnUpdateGarvador.Visible = chkNcm AndAlso chkGarvador AndAlso Me.m_cvZenvinix.IsCurrent
		' The note appears only for a non-custom client when both results are in and Zenvinix is
		' outdated.
		Me.lblGarvadorNote.Visible = Not Me.GarvadorApp.CustomGarvadorClient AndAlso chkNcm AndAlso chkGarvador AndAlso Not Me.m_cvZenvinix.IsCurrent

		' The status turns complete once Zenvinix has answered and Garvador has either answered or
		' was marked -1.
		If chkNcm AndAlso (chkGarvador OrElse (Me.m_GARVADORVersion <> String.Empty AndAlso CDbl(Me.m_GARVADORVersion) = -1)) Then
			Me.statusText.Text = "Check complete."
		End If
	End Sub

	Public Sub New(ByRef _App As GARVADOR.WindowsForms.cApp)
		'This designer's call is required.
		Me.InitializeComponent()

		'Add any other intialization here.
		Me.Icon = My.Resources.ManagerIcon
		Me.GarvadorApp = _App
	End Sub

	Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOK.Click
		Me.Close()
	End Sub

	''' <summary>
	''' Detaching on close stops the shared CheckVersion from calling into a closed form.
	''' </summary>
	Private Sub frmUpdate_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
		RemoveHandler My.CheckVersion.CheckVersionComplete, AddressOf Me.checkCompleteZenvinix
		RemoveHandler My.CheckVersion.GarvadorVersionCheckComplete, AddressOf Me.checkCompleteGarvador
	End Sub

	Private Sub UpdateStatusText(ByVal msg As String)
		If Me.statusBar.InvokeRequired Then
			Dim d As New dgUpdateStatusText(AddressOf Me.UpdateStatusText)
			' Invoke waits for the UI thread, so the sender blocks until the text is set.
			Me.statusBar.Invoke(d, msg)
		Else
			Me.statusText.Text = msg

			' DoEvents lets the label repaint while the UI thread is busy running the update.
			Application.DoEvents()
		End If
	End Sub

	Private Sub btnUpdateGarvador_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnUpdateGarvador.Click
		AddHandler My.CheckVersion.GarvadorVersionDownloadStatus, AddressOf Me.UpdateStatusText
		AddHandler My.CheckVersion.GarvadorVersionDownloadComplete, AddressOf Me.GarvadorDownloadComplete

		' The handlers are attached before UpdateGarvador is posted so its status and completion
		' events are not missed. BeginInvoke runs the update after this handler returns, on the UI
		' thread.
		Dim d As New My.CheckVersion.UpdateGarvadorDelegate(AddressOf My.CheckVersion.UpdateGarvador)
		Me.BeginInvoke(d, Me.m_cvGarvador, Me)
	End Sub
	''' <summary>
	''' Both download handlers are detached before the re-check, so the next update can attach them
	''' once again.
	''' </summary>
	Private Sub GarvadorDownloadComplete(ByVal success As Boolean)
		RemoveHandler My.CheckVersion.GarvadorVersionDownloadStatus, AddressOf Me.UpdateStatusText
		RemoveHandler My.CheckVersion.GarvadorVersionDownloadComplete, AddressOf Me.GarvadorDownloadComplete

		Me.CheckGarvador()
	End Sub

	Private Sub btnUpdateZenvinix_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnUpdateZenvinix.Click
		If Me.m_cvZenvinix IsNot Nothing Then
			' The application exits only when DownloadCurrent reports true.
			If Me.m_cvZenvinix.DownloadCurrent(Me) Then
				Application.Exit()
			End If
		End If
	End Sub

	Private Sub addOKImage(ByVal referenceControl As Control, ByVal addToLeft As Boolean)
		Dim loc As New Point
		If addToLeft Then
			loc.X = referenceControl.Location.X - My.Resources.GreenCheck16x16.Width - 10
		Else
			loc.X = referenceControl.Location.X
		End If

		' A control at Y=40 with height 20 gives 40 + (20 - 16) / 2 = 42, and with height 21 the
		' Double 2.5 rounds to even, giving 42.
		loc.Y = referenceControl.Location.Y + ((referenceControl.Height - 16) / 2)

		Dim pb As New PictureBox()
		' The name comes from the Y position, so a check beside a control at Y 42 is called
		' "pbOK42".
		pb.Name = "pbOK" + loc.Y.ToString("#0")
		pb.Image = My.Resources.GreenCheck16x16
		pb.Size = New Size(16, 16)
		pb.Location = loc
		Me.Controls.Add(pb)
		pb.BringToFront()
	End Sub

	Private Sub NotesLink_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkGarvadorNotes.Click, lnkZenviNixNotes.Click
		' One handler serves both links, and the sender picks which result's notes are shown.
		If sender Is Me.lnkGarvadorNotes Then
			If Me.m_cvGarvador IsNot Nothing AndAlso Me.m_cvGarvador.NewVersion IsNot Nothing Then
				MessageBox.Show(Me, Me.m_cvGarvador.NewVersion.UserNotes, "ZenviNix Client Release Notes", MessageBoxButtons.OK, MessageBoxIcon.Information)
			End If
		ElseIf sender Is Me.lnkZenviNixNotes Then
			If Me.m_cvZenvinix IsNot Nothing AndAlso Me.m_cvZenvinix.NewVersion IsNot Nothing Then
				MessageBox.Show(Me, Me.m_cvZenvinix.NewVersion.UserNotes, "ZenviNix Manager Release Notes", MessageBoxButtons.OK, MessageBoxIcon.Information)
			End If
		End If
	End Sub
End Class
