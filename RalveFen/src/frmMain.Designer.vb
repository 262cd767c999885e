Partial Class frmMain
    Inherits GARVADOR.WindowsForms.GARVADORForm

    Private thdReport As System.Threading.Thread
    Friend WithEvents ScheduleReportsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents lblCountyList As System.Windows.Forms.Label
    Friend WithEvents lstCounty As System.Windows.Forms.ListBox
    Friend WithEvents chkAllCounties As System.Windows.Forms.CheckBox
    Friend WithEvents chkAllGrants As System.Windows.Forms.CheckBox
    Friend WithEvents lstGrants As System.Windows.Forms.ListBox
    Friend WithEvents chkExcludeCARES As System.Windows.Forms.CheckBox
    Private m_frmTransferData As TransferDataForm

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents rbLastMonth As System.Windows.Forms.RadioButton
    Friend WithEvents chkAnonResults As System.Windows.Forms.CheckBox
    Friend WithEvents chkIncludeNotes As System.Windows.Forms.CheckBox
    Friend WithEvents ScheduleBackupToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CombinePeopleToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tooltipDoNotResize As ToolTip
    Friend WithEvents chkDoNotResize As CheckBox
    Friend WithEvents bottomSplitContainer As SplitContainer
    Friend WithEvents lblStaff As Label
    Friend WithEvents acStaff As WinFormControls.AutoCompleteComboBox
    Friend WithEvents QCReportToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents lblReportName As Label
    Friend WithEvents ToolStripSeparator3 As ToolStripSeparator
    Friend WithEvents RemoteAssistanceToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator4 As ToolStripSeparator
    Friend WithEvents AboutToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents HoursAllocationMenuItem As ToolStripMenuItem
    Friend WithEvents OnlineHelpToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator5 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents MailingListCodesToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents chkLettersQue As System.Windows.Forms.CheckBox
    Friend WithEvents lblLetters As System.Windows.Forms.Label
    Friend WithEvents acLetters As WinFormControls.AutoCompleteComboBox
    Friend WithEvents TransmitDataToDNMToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents lblGrant As System.Windows.Forms.Label
    Friend WithEvents ReceiveDataToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ConnectionsStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents UpdateToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents BackupToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents pnlTop As System.Windows.Forms.Panel
    Friend WithEvents StatusBar As WinFormControls.ProgressStatus
    Friend WithEvents lblFileServer As System.Windows.Forms.Label
    Friend WithEvents btnDoReport As System.Windows.Forms.Button
    Friend WithEvents acReports As WinFormControls.AutoCompleteComboBox
    Friend WithEvents MainMenu As System.Windows.Forms.MenuStrip
    Friend WithEvents FileToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ConnectToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ExitToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents HelpToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ConfigToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DatabaseUsersToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SiteProfileToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ServicesToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DisabilitiesToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FTPConfigToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents GrantsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ConsumerGoalStandardsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CommunityActivitiesToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CheckReportConfigToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents txtOutput As System.Windows.Forms.TextBox
    Friend WithEvents dtStart As System.Windows.Forms.DateTimePicker
    Friend WithEvents dtStop As System.Windows.Forms.DateTimePicker
    Friend WithEvents lblStop As System.Windows.Forms.Label
    Friend WithEvents lblStart As System.Windows.Forms.Label
    Friend WithEvents gbDateRange As System.Windows.Forms.GroupBox
    Friend WithEvents rbLastQuarter As System.Windows.Forms.RadioButton
    Friend WithEvents rbLastYear As System.Windows.Forms.RadioButton
    Friend WithEvents diagSaveReport As System.Windows.Forms.SaveFileDialog
    Friend WithEvents btnExit As System.Windows.Forms.Button

    Public Sub New(ByRef _GarvadorApp As GARVADOR.WindowsForms.cApp)
        MyBase.New(_GarvadorApp, My.Resources.ManagerIcon)
        InitializeComponent()
    End Sub

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
End Class
