' Lets the user pick last month's date range, link report-option checkboxes, and create, edit or
' delete the Windows scheduled task that runs this executable with "/reports". The schedule
' handler opens the task by a fixed name and creates it if it is missing. For a new task it asks
' for the Windows password, and for an existing one it asks whether to edit or delete. It then
' shows the task's Schedule property page, saves, and reports the outcome. Both the task and the
' scheduler object are disposed at the end of every path.
Imports GARVADOR.WindowsForms
Imports GARVADOR.Core
Imports System.Runtime.InteropServices
Imports fenvibex.DataTools
Imports System.IO
Imports GARVADOR.Reports
Imports System.Linq
Imports fenvibex.DEncrypt.Core
Imports fenvibex.VersionCheck.Core
Imports WinFormControls

Partial Public Class frmMain
	Inherits GARVADOR.WindowsForms.GARVADORForm

#Region " Methods and Events"

#Region " Control Events "

	''' <summary>
	''' Sets dtStart to the 1st of the previous month; dtStop's day comes from the 1st of the next
	''' month minus one day, which is the previous month's last day (28, 29, 30 or 31).
	''' </summary>
	Private Sub rbLastMonth_Click(sender As Object, e As System.EventArgs) Handles rbLastMonth.Click
		' In January the previous month is December of the prior year, so the year is stepped back
		' as well as the month.
		If (DateTime.Now.Month = 1) Then
			dtStart.Value = New Date(DateTime.Now.AddYears(-1).Year, _
															 DateTime.Now.AddMonths(-1).Month, _
															 1)

			dtStop.Value = New Date(DateTime.Now.AddYears(-1).Year, _
															DateTime.Now.AddMonths(-1).Month, _
															dtStart.Value.AddMonths(1).AddDays(-1).Day)
		Else
			dtStart.Value = New Date(DateTime.Now.Year, _
															 DateTime.Now.AddMonths(-1).Month, _
															 1)

			dtStop.Value = New Date(DateTime.Now.Year, _
															DateTime.Now.AddMonths(-1).Month, _
															dtStart.Value.AddMonths(1).AddDays(-1).Day)
		End If
	End Sub

	''' <summary>
	''' Anonymised results rule out notes, so notes are cleared and locked. Unchecking only
	''' re-enables the box and leaves it unchecked.
	''' </summary>
	Private Sub chkAnonResults_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles chkAnonResults.CheckedChanged
		If (chkAnonResults.Checked = True) Then
			chkIncludeNotes.Checked = False
			chkIncludeNotes.Enabled = False
		Else
			chkIncludeNotes.Enabled = True
		End If
	End Sub

	Private Sub ScheduleReportsToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles ScheduleReportsToolStripMenuItem.Click
		Dim UpdatingTask As Boolean = False
		Dim st As New fenvibex.TaskScheduler.ScheduledTasks
		' The task is looked up by a fixed name, so there is at most one such task, and Nothing
		' means it has not been created yet.
		Dim task As fenvibex.TaskScheduler.Task = st.OpenTask("ZenviNix Manager Report Generation")
		' Defaults to Yes so a newly created task goes straight to setup without the edit/delete
		' prompt.
		Dim messageBoxResult As DialogResultEx = DialogResultEx.Yes

		If (task Is Nothing) Then
			task = st.CreateTask("ZenviNix Manager Report Generation")

		Else
			UpdatingTask = True
			' Yes leads to editing, No to deleting, and Cancel skips both branches, leaving only
			' the disposal at the end.
			messageBoxResult = MessageBoxEx.Show(Me, "The scheduled task already exists, would you like to" & Environment.NewLine & "edit the settings or delete the scheduled task?", _
																"Already Exists", MessageBoxButtonsEx.YesNoCancel, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1)
		End If

		If (messageBoxResult = DialogResultEx.Yes) Then
			Dim result As DialogResult = DialogResult.OK

			' An existing task keeps its stored account, so no password is asked for and result
			' stays OK, going straight to the schedule page.
			If (UpdatingTask = False) Then
				task.ApplicationName = Application.ExecutablePath
				task.Parameters = "/reports"

				task.Comment = "Schedule Consumer Summary Report generation to occur at a certain time."

				task.WorkingDirectory = Application.StartupPath

				Dim f As New Font(Me.Font.FontFamily, 10, FontStyle.Bold, GraphicsUnit.Point)

				Dim sWinPass As String = String.Empty

				' The password typed into the dialog is read back from sWinPass and passed to
				' SetAccountInformation below.
				result = WinFormControls.InputBox.ShowDialog(sWinPass, Me, WinFormControls.InputBox.InputType.Password, _
																			"In order to create a Scheduled Task to generate reports at a given time, you must enter your Windows logon password to ensure that the process has sufficient permissions. " & Environment.NewLine & Environment.NewLine & _
																			"NOTE that this is your Windows logon password, NOT the password you may use to access any ZenviNix applications." & Environment.NewLine & Environment.NewLine & _
																			"BLANK PASSWORDS ARE NOT ALLOWED." & Environment.NewLine & Environment.NewLine & _
																			"This is a Microsoft Windows restriction.  If you do not specify a password when you log into your computer, you will need to set a password for your user, """ & Environment.UserName & _
																			""", before scheduling a report task." & Environment.NewLine & "If your password is blank or you do not enter a password when logging into your computer, press Cancel below and contact a system administrator if you need assistance setting your password." & Environment.NewLine & Environment.NewLine & _
																			"Please enter your Windows logon password:", "Enter Windows Logon Password", f, MessageBoxIcon.None, False)
				' The bold font is only needed while the dialog is shown, so it is released
				' straight after.
				f.Dispose()

				' Any result other than Cancel stores the account, but only OK goes on to the
				' schedule page at the check below.
				If (result <> DialogResult.Cancel) Then
					task.SetAccountInformation(Environment.UserName, sWinPass)

					' Set to 3 hours
					task.MaxRunTime = TimeSpan.FromHours(3)
					task.Priority = ProcessPriorityClass.Normal


				End If

			End If

			' A Cancel from the password dialog ends here without saving, and the new task is
			' never shown or saved.
			If (result = DialogResult.OK) Then
				' The task is saved only when the property sheet returns True; otherwise a "not
				' created/updated" message is shown.
				If (task.DisplayPropertySheet(fenvibex.TaskScheduler.Task.PropPages.Schedule)) Then
					' Check the next persistent time to ensure that everything went okay!
					Dim bOK As Boolean = True

					' A failed save clears bOK, so neither success message appears and only the
					' error box is shown.
					Try
						task.Save()

					Catch ex As Exception
						bOK = False

						Dim sMsg As String = "An error occurred when trying to create the scheduled task."
						Dim taskDeleted As Boolean = False
						' An "Access is denied" message is taken as a wrong password, and only in
						' that case is the half-made task deleted.
						If (ex.Message.Contains("Access is denied")) Then
							sMsg &= Environment.NewLine & "It is likely that you have entered an incorrect Windows logon password."
							taskDeleted = st.DeleteTask(task.Name)

						End If

						' If the task was not deleted, either for another error or because the
						' delete failed, the user is warned it may still run.
						If (taskDeleted = False) Then
							sMsg &= Environment.NewLine & "The task may still exist and may even still execute unless you remove it using the Control Panel."

						End If

						sMsg &= Environment.NewLine & "You may want to contact a system administrator if you need further assistance." & _
										Environment.NewLine & Environment.NewLine & _
										"Error Message: " & ex.Message
						If (ex.InnerException IsNot Nothing) Then
							sMsg &= Environment.NewLine & "Additional Information: " & ex.InnerException.Message
						End If

						MessageBox.Show(Me, sMsg, "Error Creating Task", _
														MessageBoxButtons.OK, MessageBoxIcon.Error)

					End Try

					If (bOK = True) Then
						' A next run time equal to Nothing means the saved schedule has no time to
						' fire, so a warning replaces the plain success message.
						If (task.NextRunTime = Nothing OrElse task.NextRunTime = Nothing) Then
							MessageBox.Show(Me, "The task was " & IIf(UpdatingTask = True, "updated", "created") & " successfully, but is not scheduled to run at any time." & _
								IIf(UpdatingTask = False, Environment.NewLine & "You may edit the schedule at any time by again selecting ""Schedule Reports"" from the ""File"" menu.", ""), _
															IIf(UpdatingTask = True, "Edit", "Create") & " Scheduled Task", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

						Else
							MessageBox.Show(Me, "Scheduled task was " & IIf(UpdatingTask = True, "updated", "created") & " successfully." & _
								IIf(UpdatingTask = False, Environment.NewLine & "You may edit the schedule at any time by again selecting ""Schedule Reports"" from the ""File"" menu.", ""), _
															IIf(UpdatingTask = True, "Edit", "Create") & " Scheduled Task", MessageBoxButtons.OK, MessageBoxIcon.Information)
						End If

					End If

				Else
					MessageBox.Show(Me, "Scheduled task was not " & IIf(UpdatingTask = True, "updated", "created") & ".", IIf(UpdatingTask = True, "Edit", "Create") & " Scheduled Task", _
													MessageBoxButtons.OK, MessageBoxIcon.Information)

				End If

			End If

		ElseIf (messageBoxResult = DialogResultEx.No) Then
			' bDeleted stays False when DeleteTask throws, so the Finally block shows the error
			' box, adding the exception text when oEx was captured.
			Dim bDeleted As Boolean = False
			Dim oEx As Exception = Nothing

			Try
				bDeleted = st.DeleteTask(task.Name)


			Catch ex As Exception
				oEx = ex

			Finally
				If (bDeleted = False) Then
					MessageBox.Show(Me, "An error occurred when trying to delete the scheduled task." & Environment.NewLine & _
													"It may still exist and may even still execute as usual unless you remove it" & Environment.NewLine & _
													"using the Control Panel or by contacting a system administrator for assistance." & _
													IIf(oEx IsNot Nothing, Environment.NewLine & Environment.NewLine & _
													"Additional Information: " & oEx.Message, ""), _
													"Error Deleting Task", MessageBoxButtons.OK, MessageBoxIcon.Error)


				Else
					MessageBox.Show(Me, "The scheduled task was deleted successfully.", "Delete Scheduled Task", _
													MessageBoxButtons.OK, MessageBoxIcon.Information)

				End If

			End Try

		End If

		' task is never Nothing here, because a missing task was created above, so it can be
		' disposed on every path, including Cancel.
		task.Dispose()
		task = Nothing

		st.Dispose()
		st = Nothing
	End Sub

#End Region

#End Region

#Region " Menu Events"

	''' <summary>
	''' "All counties" makes the specific county list irrelevant, so the list is disabled while it
	''' is checked.
	''' </summary>
	Private Sub chkAllCounties_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkAllCounties.CheckedChanged
		If chkAllCounties.Checked = True Then
			lstCounty.Enabled = False
		Else
			lstCounty.Enabled = True
		End If
	End Sub

	''' <summary>
	''' The CARES exclusion is offered only when all grants are selected. Picking grants by hand
	''' disables it.
	''' </summary>
	Private Sub chkAllGrants_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkAllGrants.CheckedChanged
		If chkAllGrants.Checked = True Then
			lstGrants.Enabled = False
			chkExcludeCARES.Enabled = True
		Else
			lstGrants.Enabled = True
			chkExcludeCARES.Enabled = False
		End If
	End Sub

#End Region

#Region "Enums and Delegates"
	''' <summary>
	''' These delegate types have signatures for a status or progress string, a progress maximum, a
	''' no-argument step or start, and report-finish event args.
	''' </summary>
	Public Delegate Sub dDisplayStatus(ByVal msg As String)
	Public Delegate Sub dProgressMessage(ByVal Msg As String)
	Public Delegate Sub dInitProgress(ByVal MaxValue As Integer)
	Public Delegate Sub dIncreaseProgress()
	Public Delegate Sub dReportStart()
	Public Delegate Sub dReportFinish(ByVal sender As Object, ByVal args As GARVADOR.Reports.ReportFinishedEventArgs)

	''' <summary>
	''' Its signature matches System.AsyncCallback, taking the IAsyncResult of an asynchronous call.
	''' </summary>
	Private Delegate Sub compactAndRepairCallbackDg(ByVal ar As IAsyncResult)
#End Region

End Class
