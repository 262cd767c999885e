' Lets the user choose and check a database connection, either an Access file or a SQL Server
' database, and stores that choice in the shared cApp object. On Load the fields are filled from
' cApp. ServerType_Click and chkWindowsAuth_CheckedChanged then enable only the fields that apply
' to the chosen server type and authentication mode. Both the test button and OK call
' ConnectionIsValid, which opens a connection and, when a nonzero minimum version was given to the
' constructor, compares the newest Version row against it. Only when that passes does OK copy the
' fields back to cApp, call RefreshConnection and close with DialogResult.OK.
Imports GARVADOR.Core
Imports System.Data
Imports System.Data.SqlClient
Imports fenvibex.DataTools
Imports System.Text.RegularExpressions


Public Class frmConnect
#Region " Members "
    ''' <summary>
    ''' Settings object that is read on Load and written on a successful OK; the form keeps the
    ''' reference it was given, so the caller sees those changes.
    ''' </summary>
    Private m_oApp As cApp
    ''' <summary>
    ''' Minimum acceptable version; zero, the constructor default, turns the version check off so
    ''' only connectivity is tested.
    ''' </summary>
    Private m_dMinFileServerVersion As Decimal
#End Region

#Region " Properties "
    Public ReadOnly Property App() As cApp
        Get
            Return m_oApp
        End Get
    End Property
#End Region


#Region " Constructors "
    Public Sub New(ByRef _oApp As cApp, Optional ByVal _dMinFileServerVersion As Decimal = 0)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

        Me.Icon = My.Resources.Network
        m_oApp = _oApp
        m_dMinFileServerVersion = _dMinFileServerVersion
    End Sub
#End Region

#Region " Form Events "
    ''' <summary>
    ''' Closes without touching cApp, so the stored settings stay as they were.
    ''' </summary>
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub btnChoosePath_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnChoosePath.Click
        'set initial directory for dialog
        If Me.txtAccessFilePath.Text.Length > 1 Then
            ' Trims characters from the end until a backslash is last, so C:\Data\app.mdb becomes
            ' C:\Data\; text with no backslash shrinks to an empty string, where the length test
            ' ends the loop.
            Dim sPath As String = Me.txtAccessFilePath.Text
            Do Until sPath.EndsWith("\") OrElse sPath.Length = 0
                sPath = sPath.Substring(0, sPath.Length - 1)
            Loop
            Me.ChooseAccessFile.InitialDirectory = sPath
        End If

        'set filename/path for access file
        If Me.ChooseAccessFile.ShowDialog() = Windows.Forms.DialogResult.OK Then
            Me.txtAccessFilePath.Text = Me.ChooseAccessFile.FileName
        End If
    End Sub

    ''' <summary>
    ''' One handler serves both radio buttons; the user and password boxes also depend on Windows
    ''' authentication, so they stay disabled for SQL while it is checked.
    ''' </summary>
    Private Sub ServerType_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbServerAccess.Click, rbServerSQL.Click
        Me.btnChoosePath.Enabled = Me.rbServerAccess.Checked
        Me.txtAccessFilePath.Enabled = Me.rbServerAccess.Checked

        Me.txtSQLServer.Enabled = Me.rbServerSQL.Checked
        Me.txtSQLDatabase.Enabled = Me.rbServerSQL.Checked
        Me.txtSQLUser.Enabled = Me.rbServerSQL.Checked AndAlso Not Me.chkWindowsAuth.Checked
        Me.txtSQLPassword.Enabled = Me.rbServerSQL.Checked AndAlso Not Me.chkWindowsAuth.Checked
        Me.btnTestSQL.Enabled = Me.rbServerSQL.Checked
        Me.chkWindowsAuth.Enabled = Me.rbServerSQL.Checked
    End Sub

    Private Sub btnTestSQL_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTestSQL.Click
        ' Passes True so a success message is shown; failures are reported by ConnectionIsValid
        ' itself.
        ConnectionIsValid(True)
    End Sub

    Private Sub chkWindowsAuth_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkWindowsAuth.CheckedChanged
        ' With Windows authentication the user and password are not used to build the connection,
        ' so their boxes are locked.
        If Me.chkWindowsAuth.Checked Then
            Me.txtSQLUser.Enabled = False
            Me.txtSQLPassword.Enabled = False
        Else
            Me.txtSQLUser.Enabled = True
            Me.txtSQLPassword.Enabled = True
        End If
    End Sub

    Private Sub frmConnect_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'manually set Form values to current settings
        If m_oApp.ServerType = DatabaseType.SQL Then
            Me.txtSQLDatabase.Text = m_oApp.SQLDb
            Me.txtSQLServer.Text = m_oApp.SQLServer
            Me.txtSQLUser.Text = m_oApp.SQLUser
            Me.txtSQLPassword.Text = m_oApp.SQLPassword
            Me.chkWindowsAuth.Checked = m_oApp.SQLWindowsAuth
            Me.rbServerSQL.Select()
        ElseIf m_oApp.ServerType = DatabaseType.Access Then
            Me.txtAccessFilePath.Text = m_oApp.AccessPath
            Me.rbServerAccess.Select()
        End If

    End Sub
#End Region

#Region " ConnectionIsValid "
    ''' <summary>
    ''' Returns True only when a connection opens and, if a minimum is set, the newest version meets
    ''' it; every failure is shown in a message box rather than thrown, so callers only check the
    ''' returned value.
    ''' </summary>
    Public Function ConnectionIsValid(Optional ByVal bShowSuccessMsg As Boolean = False) As Boolean
        Dim bResult As Boolean = False
        Dim da As CAccessDataClient = Nothing
        Dim cn As SqlConnection = Nothing
        ' Takes the newest row by VersionDate; VersionNumber may hold text, which is cleaned
        ' further down.
        Dim sSQL As String = "SELECT TOP 1 VersionNumber FROM Version ORDER BY VersionDate DESC"
        Dim oVersion As Object = Nothing

        Try
            Me.Cursor = Cursors.WaitCursor

            If rbServerAccess.Checked Then
                'Access version
                da = New CAccessDataClient
                da.DataSource = Me.txtAccessFilePath.Text
                ' GetConnection opens the file, so a wrong or missing path fails here also when no
                ' minimum version is checked.
                da.GetConnection()

                ' The query runs only when a minimum is set, so a database without a Version table
                ' still passes when no minimum was given.
                If CDbl(m_dMinFileServerVersion) <> 0.0 Then
                    oVersion = da.ExecuteScalar(sSQL)
                End If

                da.Close()
            Else
                'SQL version
                If Me.chkWindowsAuth.Checked Then
                    ' The connection string is built with SqlConnectionStringBuilder, which quotes
                    ' entered values; with integrated security no user or password is included.
                    cn = New SqlConnection(New SqlConnectionStringBuilder With { _
                        .DataSource = txtSQLServer.Text, _
                        .InitialCatalog = txtSQLDatabase.Text, _
                        .IntegratedSecurity = True}.ConnectionString)
                Else
                    cn = New SqlConnection(New SqlConnectionStringBuilder With { _
                        .DataSource = txtSQLServer.Text, _
                        .InitialCatalog = txtSQLDatabase.Text, _
                        .UserID = txtSQLUser.Text, _
                        .Password = txtSQLPassword.Text}.ConnectionString)
                End If

                cn.Open()

                If CDbl(m_dMinFileServerVersion) <> 0.0 Then
                    Dim cmd As New SqlCommand(sSQL, cn)
                    oVersion = cmd.ExecuteScalar()
                End If

                cn.Close()
                cn = Nothing
            End If

            If CDbl(m_dMinFileServerVersion) <> 0.0 Then
                ' A DBNull version leaves bResult False, which leads to the version message below.
                If Not IsDBNull(oVersion) Then
                    ' Letters, spaces and commas (the class also matches the comma) are removed,
                    ' so "v 2.5" becomes "2.5"; with a minimum of 2.4 that gives True, and with a
                    ' minimum of 3.0 it gives False.
                    If Not IsNumeric(oVersion) Then
                        'remove letters and spaces form version get numeric value
                        oVersion = Regex.Replace(CStr(oVersion), "[a-z,A-Z]", "")
                        oVersion = Regex.Replace(CStr(oVersion), " ", "")
                    End If
                    If IsNumeric(oVersion) Then
                        bResult = (CDec(oVersion) >= m_dMinFileServerVersion)
                    End If
                End If

                ' Also reached when the value is still not numeric after stripping.
                If Not bResult Then
                    MessageBox.Show(Me, _
                        "This fileserver does not meet minimum version requirements." & _
                        Environment.NewLine & Environment.NewLine & _
                        "Please contact Contoso Support for more information.", _
                        "Invalid Version", _
                        MessageBoxButtons.OK, _
                        MessageBoxIcon.Error)
                End If
            Else
                'we did not need to check db version...
                bResult = True
            End If

            'if version check succeeded...
            If bResult Then
                If bShowSuccessMsg Then
                    'Connection success MsgBox
                    MessageBox.Show(Me, "Test connection was successful!", "SQL Database Connection", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
            End If

        Catch exc As Exception
            ' Any exception whose text contains "Version", such as an error naming the Version
            ' table, is reported as a version failure instead of a connection failure; bResult
            ' stays False in both cases.
            If exc.ToString.IndexOf("Version") > -1 Then
                MessageBox.Show(Me, "This fileserver does not meet minimum version requirements." & _
                        Environment.NewLine & Environment.NewLine & _
                        "Please contact Contoso Support for more information.", _
                        "Invalid Version", _
                        MessageBoxButtons.OK, _
                        MessageBoxIcon.Error)
            Else
                MessageBox.Show(Me, "A connection could not be created with the provided information." & Environment.NewLine & Environment.NewLine & "Please correct your connection settings or choose ""Cancel"" to continue." & Environment.NewLine & Environment.NewLine & exc.Message, "Invalid Connection Settings", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        Finally

            'cleanup
            If Not da Is Nothing Then
                ' The Access client is closed again even if the Try block already closed it, then
                ' disposed.
                da.Close()
                da.Dispose()
                da = Nothing
            End If
            'An error occurs in VB 2008 - no matter what is done to clean up this object, we have to do this to ensure that the cn is closed.  We get a "There is already an open connection error..."
            If Not cn Is Nothing Then
                ' The SQL connection is still open here only when an exception came after cn.Open;
                ' on the normal path it was already closed and set to Nothing.
                If cn.State = ConnectionState.Open Then
                    cn.Close()
                    cn = Nothing
                End If
            End If
            ' Restored in Finally so the wait cursor ends on both success and failure.
            Me.Cursor = Cursors.Default

        End Try

        Return bResult
    End Function

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        ' Settings are written only after a successful check; a failed check leaves cApp unchanged
        ' and the form open for correction.
        If ConnectionIsValid() Then
            'set control settings
            If Me.rbServerAccess.Checked Then
                m_oApp.ServerType = DatabaseType.Access
                m_oApp.AccessPath = Me.txtAccessFilePath.Text
            Else
                m_oApp.ServerType = DatabaseType.SQL
                ' With Windows authentication, the user and password already stored in cApp are
                ' kept, not cleared.
                If Me.chkWindowsAuth.Checked Then
                    m_oApp.SQLWindowsAuth = True
                Else
                    m_oApp.SQLWindowsAuth = False
                    m_oApp.SQLUser = Me.txtSQLUser.Text
                    m_oApp.SQLPassword = Me.txtSQLPassword.Text
                End If
                m_oApp.SQLServer = Me.txtSQLServer.Text
                m_oApp.SQLDb = Me.txtSQLDatabase.Text
            End If

            ' record changes to config of running app and close form.
            m_oApp.RefreshConnection()
            ' Set after RefreshConnection, so the caller gets OK only once cApp holds and uses the
            ' new settings.
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
        End If
    End Sub
#End Region

    Private Sub btnRemoteAssistance_Click(sender As Object, e As EventArgs) Handles btnRemoteAssistance.Click
        ' Passes this form to StartRemoteHelp on the same cApp instance the form edits.
        Me.App.StartRemoteHelp(Me, True)
    End Sub

End Class
