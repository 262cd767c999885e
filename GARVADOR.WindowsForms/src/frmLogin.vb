Imports GARVADOR.Core
Imports fenvibex.DataTools
Public Class frmLogin
	Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

	''' <summary>
	''' Keeps the application object for database access, defaults and user state, and keeps the
	''' minimum user level, which this form only passes on to CheckUser after a connection change.
	''' </summary>
	Sub New(ByRef _oApp As cApp, Optional ByVal MinimumUserLevel As Integer = 0)
		MyBase.New()

		'This call is required by the Windows Form Designer.
		InitializeComponent()

		'Add any initialization after the InitializeComponent() call
		Me.Icon = My.Resources.Key
		m_oApp = _oApp
		m_nMinimumUserLevel = MinimumUserLevel
	End Sub

#End Region

#Region "Member Variables"
	Private m_oApp As cApp

	''' <summary>
	''' Set on the first activation so that the initial focus choice is not repeated every time the
	''' form is reactivated.
	''' </summary>
	Private m_ActivatedOnce As Boolean = False
	Private m_sUserName As String = String.Empty
	Private m_nMinimumUserLevel As Integer = 0
#End Region

#Region "Constants"
	''' <summary>
	''' The {0} placeholder is filled with UserName in InitializeForm, so UserName must be set
	''' before the form loads for the prompt to show it.
	''' </summary>
	Private Const promptText As String = "Your UserName ""{0}"" was not found in the database.  Please select from the following users or contact your local system administrator."
#End Region

#Region "Properties"
	Public Property UserName() As String
		Get
			Return m_sUserName
		End Get
		Set(ByVal Value As String)
			m_sUserName = Value
		End Set
	End Property

	Public ReadOnly Property Password() As String
		Get
			Password = txtPassword.Text
		End Get
	End Property

#End Region

#Region "Methods and Functions"
	Private Sub InitializeForm()
		Dim sSQL As String
		Dim vResult
		' set the form text to reflect userName
		lblPrompt.Text = String.Format(promptText, UserName)
		' populate the user combobox.
		sSQL = "SELECT UserID, FirstName + ' ' + LastName FROM [Database Users] WHERE Active=" & CInt(True) & " ORDER BY LastName ASC"
		' The list holds only active users, with the full name shown and UserID as the value; in
		' VB CInt(True) is -1, so the filter reads Active=-1.
		acUser.Fill(m_oApp.DataClient, sSQL, False, -1, "")
		'If the login process has previously logged in, then try to populate
		'the user combo box with the same user and advance to the password
		'field
		If m_oApp.Defaults.Contains("UserID") AndAlso acUser.FindByValue(Convert.ToUInt32(m_oApp.Defaults("UserID"))) > -1 Then
			acUser.SelectedValue = Convert.ToInt32(m_oApp.Defaults("UserID"))
			txtPassword.Focus()
		Else
			If acUser.FindByValue(1) > -1 Then
				acUser.SelectedValue = 1
			Else
				acUser.SelectedIndex = 0
			End If
			acUser.Focus()
		End If
		' The newest Site Profile row supplies the site name, and a database null becomes an empty
		' label.
		vResult = m_oApp.DataClient.ExecuteScalar("select Top 1 CenterName from [Site Profile] order by [ID] DESC")
		If IsDBNull(vResult) Then vResult = ""
		lblSiteName.Text = vResult.ToString
	End Sub
#End Region

#Region "Event Handlers"
	''' <summary>
	''' The focus choice from InitializeForm is made again here because focus set during Load may
	''' not hold before the form is shown.
	''' </summary>
	Private Sub frmLogin_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
		If Not m_ActivatedOnce Then
			If m_oApp.Defaults.Contains("UserID") AndAlso acUser.FindByValue(Convert.ToUInt32(m_oApp.Defaults("UserID"))) > -1 Then
				txtPassword.Focus()
			Else
				acUser.Focus()
			End If
			m_ActivatedOnce = True
		End If
	End Sub

	Private Sub frmLogin_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
		InitializeForm()
	End Sub

	Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
		DialogResult = Windows.Forms.DialogResult.Cancel
		Me.Close()
	End Sub

	''' <summary>
	''' Each branch builds a count query for the selected user, so a result above zero means the
	''' login is accepted.
	''' </summary>
	Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click

		Dim sSQL As String
		Dim bMasterAccess As Boolean = False
		' If the master password is entered, then allow access automatically.  
		' Probably another level of access as well.  
		If txtPassword.Text = "<MASTER_PASSWORD>" Then
			sSQL = "SELECT Count(UserID) AS UserFound FROM [Database Users] WHERE UserID=" & acUser.SelectedValue
			bMasterAccess = True
		ElseIf txtPassword.Text = "" Then
			' An empty password is only accepted for users that have no employee ID assigned.
			' Once an employee ID has been assigned, it must be entered as the password.
			sSQL = "SELECT Count(UserID) AS UserFound FROM [Database Users] WHERE UserID=" & acUser.SelectedValue & " AND EmployeeID IS NULL"
		Else
			' Any non-empty password other than the special value must equal the user's
			' EmployeeID.
			sSQL = "SELECT Count(UserID) AS UserFound FROM [Database Users] WHERE UserID=" & acUser.SelectedValue & " AND EmployeeID=" & cDataClientBase.Quote(txtPassword.Text)
		End If
		If m_oApp.DataClient.ExecuteScalar(sSQL) > 0 Then
			' Saving the UserID lets the next InitializeForm preselect this user and move straight
			' to the password field.
			If m_oApp.Defaults.Contains("UserID") Then
				m_oApp.Defaults("UserID") = acUser.SelectedValue
			Else
				m_oApp.Defaults.Add("UserID", acUser.SelectedValue)
			End If
			m_oApp.User.Load(CType(acUser.SelectedValue, Integer))
			If bMasterAccess Then
				' Logins made with the special password get level 10 instead of the user's stored
				' level.
				m_oApp.UserLevel = 10
			Else
				m_oApp.UserLevel = m_oApp.User.UserLevel
			End If
			DialogResult = Windows.Forms.DialogResult.OK
			Me.Close()
		Else
			MessageBox.Show(Me, "Incorrect password.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
			txtPassword.Focus()
			txtPassword.SelectAll()
			Exit Sub
		End If
	End Sub

	''' <summary>
	''' After a successful connection change, the login closes with OK if CheckUser passes for the
	''' minimum level; otherwise the form reloads its lists from the new connection.
	''' </summary>
	Private Sub btnChangeConnection_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnChangeConnection.Click
		Using oFrmConnect As New frmConnect(m_oApp, Me.m_oApp.MinFileServerVersion)

		If oFrmConnect.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
			' is there a user name
			If m_oApp.CheckUser(False, Nothing, m_nMinimumUserLevel) Then
				DialogResult = Windows.Forms.DialogResult.OK
				Me.Close()
			Else
				InitializeForm()
			End If
		Else
			acUser.Focus()
		End If
		End Using
	End Sub

	Private Sub acUser_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles acUser.KeyDown

		' Pressing Enter in the user list moves on to the password field instead of submitting.
		If e.KeyCode = Keys.Enter Or e.KeyCode = Keys.Return Then txtPassword.Focus()

	End Sub

	Private Sub txtPassword_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtPassword.KeyDown

		' Pressing Enter in the password field runs the same check as clicking OK.
		If e.KeyCode = Keys.Enter Or e.KeyCode = Keys.Return Then btnOK_Click(btnOK, New System.EventArgs)

	End Sub

	Private Sub btnRemoteAssistance_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnRemoteAssistance.Click

		m_oApp.StartRemoteHelp(Me, True)

	End Sub
#End Region

End Class
