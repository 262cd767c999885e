' Shows one site profile record in a form and saves it back when the form closes. On Load, the
' state drop-down is filled first and BindForm then copies each property of a freshly loaded
' cSiteProfile into its matching control. FormClosing loads the record again, copies the control
' values back, calls Update(False) and then GarvadorApp.GetValues(False). Load and save each
' create their own cSiteProfile through GarvadorApp.DataClient, and the form keeps no record
' between them.
Imports GARVADOR.Core

Public Class frmSiteProfile

#Region "Public Constructor"
    ''' <summary>
    ''' Passes the application object and the manager icon to the base form before the designer
    ''' builds the controls.
    ''' </summary>
    Public Sub New(ByRef _App As GARVADOR.WindowsForms.cApp)
        MyBase.New(_App, My.Resources.ManagerIcon)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
    End Sub
#End Region

#Region "Form Properties"
    Protected Overrides Property ResizeControls() As Boolean
        Get
            ' The getter always reports False, whatever value was set, so any code that reads this
            ' property sees resizing switched off.
            Return False
        End Get
        Set(ByVal Value As Boolean)
            ' An assigned value still reaches the base property, even though the getter above
            ' ignores it.
            MyBase.ResizeControls = Value
        End Set
    End Property
#End Region

#Region "Private Methods"
    ''' <summary>
    ''' Filling the drop down with the values from the refrence table
    ''' </summary>
    ''' <remarks>This should be called in the load</remarks>
    Private Sub FillDropDowns()
        Dim sSql As String

        ' BindForm sets SelectedValue to a StateID and the closing handler reads it back with
        ' CInt, so this list must be filled before BindForm runs.
        sSql = "SELECT StateID, StateCode FROM [States] ORDER BY StateCode" 'Fill the Drop Downs
        acState.Fill(GarvadorApp.DataClient, sSql, True, 0, "")
    End Sub

    ''' <summary>
    ''' Populate the controls on the form.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub BindForm()
        ' A new instance is loaded here, so the controls show what is stored now, not any earlier
        ' copy.
        Dim SiteProfile As New cSiteProfile(GarvadorApp.DataClient)

        SiteProfile.Load()

        txtCenterName.Text = SiteProfile.CenterName
        txtAddress.Text = SiteProfile.Address
        txtCity.Text = SiteProfile.City
        txtMissionStatement.Text = SiteProfile.Mission
        txtStaffSize.Text = SiteProfile.SizeofStaff
        txtZip.Text = SiteProfile.ZipCode
        txtZip9.Text = SiteProfile.Zip9
        ' This only finds an item if FillDropDowns has already filled the list.
        acState.SelectedValue = SiteProfile.StateID
        txtPhone.Text = SiteProfile.Phone
        txtA1a.Text = SiteProfile.Ques1A1A
        txtA1b.Text = SiteProfile.Ques1A1B
        chkA1c.Checked = SiteProfile.Ques1A1C
        chkA2a.Checked = SiteProfile.Ques1A2A
        txtA2a.Text = SiteProfile.Ques1A2AOther
        chkA2b.Checked = SiteProfile.Ques1A2B
        chkA2c.Checked = SiteProfile.Ques1A2C
        txtDMStotNum.Text = SiteProfile.FreeText1
        txtDMSDis.Text = SiteProfile.FreeText2
        txtDMSMinority.Text = SiteProfile.FreeText3
        txtOStotNum.Text = SiteProfile.FreeText4
        txtOSDis.Text = SiteProfile.FreeText5
        txtOSMinority.Text = SiteProfile.FreeText6
        chk2A.Checked = SiteProfile.Ques2A
        chk2B.Checked = SiteProfile.Ques2B
        chk2C.Checked = SiteProfile.Ques2C
        chk2D.Checked = SiteProfile.Ques2D
        chk2E.Checked = SiteProfile.Ques2E
        chk2F.Checked = SiteProfile.Ques2F
        chk2G.Checked = SiteProfile.Ques2G
        chk2H.Checked = SiteProfile.Ques2H
        chk3A.Checked = SiteProfile.Ques3A
        chk3B.Checked = SiteProfile.Ques3B
        chk3C.Checked = SiteProfile.Ques3C
        chk3D.Checked = SiteProfile.Ques3D
        chk3E.Checked = SiteProfile.Ques3E
        chk3F1.Checked = SiteProfile.Ques3F1
        chk3F2.Checked = SiteProfile.Ques3F2
        chk3F3.Checked = SiteProfile.Ques3F3
        chk4A.Checked = SiteProfile.Ques4A
        chk4B.Checked = SiteProfile.Ques4B
        chk4C.Checked = SiteProfile.Ques4C
        chk4D.Checked = SiteProfile.Ques4D
        chk5A.Checked = SiteProfile.Ques5A
        chk5B.Checked = SiteProfile.Ques5B
    End Sub
#End Region

#Region "Form Methods"
    ''' <summary>
    ''' Save the data from the controls on the form.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub frmSiteProfile_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        Dim SiteProfile As cSiteProfile

        ' The record is loaded again before it is overwritten, so any property this handler
        ' doesn't assign keeps the value Load read.
        SiteProfile = New cSiteProfile(GarvadorApp.DataClient)
        SiteProfile.Load()

        SiteProfile.CenterName = txtCenterName.Text
        SiteProfile.Address = txtAddress.Text
        SiteProfile.City = txtCity.Text
        SiteProfile.Mission = txtMissionStatement.Text
        ' Numeric text is converted with CInt, which rounds, so "12.6" is saved as 13. Empty text
        ' is saved as 0. Other text, such as "abc", leaves the loaded value unchanged.
        If IsNumeric(txtStaffSize.Text) Then
            SiteProfile.SizeofStaff = CInt(txtStaffSize.Text)
        ElseIf txtStaffSize.Text.Length = 0 Then
            SiteProfile.SizeofStaff = 0
        End If
        SiteProfile.ZipCode = txtZip.Text
        SiteProfile.Zip9 = txtZip9.Text
        SiteProfile.StateID = CInt(acState.SelectedValue)
        SiteProfile.Phone = txtPhone.Text
        SiteProfile.Ques1A1A = txtA1a.Text
        SiteProfile.Ques1A1B = txtA1b.Text
        SiteProfile.Ques1A1C = chkA1c.Checked
        SiteProfile.Ques1A2A = chkA2a.Checked
        SiteProfile.Ques1A2AOther = txtA2a.Text
        SiteProfile.Ques1A2B = chkA2b.Checked
        SiteProfile.Ques1A2C = chkA2c.Checked
        ' The same rule is applied to each of the six count boxes. Numeric text is stored exactly
        ' as typed, so "12.6" stays "12.6". Empty text becomes "0", and non-numeric text keeps the
        ' stored value.
        If IsNumeric(txtDMStotNum.Text) Then
            SiteProfile.FreeText1 = txtDMStotNum.Text
        ElseIf txtDMStotNum.Text.Length = 0 Then
            SiteProfile.FreeText1 = CStr(0)
        End If
        If IsNumeric(txtDMSDis.Text) Then
            SiteProfile.FreeText2 = txtDMSDis.Text
        ElseIf txtDMSDis.Text.Length = 0 Then
            SiteProfile.FreeText2 = CStr(0)
        End If
        If IsNumeric(txtDMSMinority.Text) Then
            SiteProfile.FreeText3 = txtDMSMinority.Text
        ElseIf txtDMSMinority.Text.Length = 0 Then
            SiteProfile.FreeText3 = CStr(0)
        End If
        If IsNumeric(txtOStotNum.Text) Then
            SiteProfile.FreeText4 = txtOStotNum.Text
        ElseIf txtOStotNum.Text.Length = 0 Then
            SiteProfile.FreeText4 = CStr(0)
        End If
        If IsNumeric(txtOSDis.Text) Then
            SiteProfile.FreeText5 = txtOSDis.Text
        ElseIf txtOSDis.Text.Length = 0 Then
            SiteProfile.FreeText5 = CStr(0)
        End If
        If IsNumeric(txtOSMinority.Text) Then
            SiteProfile.FreeText6 = txtOSMinority.Text
        ElseIf txtOSMinority.Text.Length = 0 Then
            SiteProfile.FreeText6 = CStr(0)
        End If
        SiteProfile.Ques2A = chk2A.Checked
        SiteProfile.Ques2B = chk2B.Checked
        SiteProfile.Ques2C = chk2C.Checked
        SiteProfile.Ques2D = chk2D.Checked
        SiteProfile.Ques2E = chk2E.Checked
        SiteProfile.Ques2F = chk2F.Checked
        SiteProfile.Ques2G = chk2G.Checked
        SiteProfile.Ques2H = chk2H.Checked
        SiteProfile.Ques3A = chk3A.Checked
        SiteProfile.Ques3B = chk3B.Checked
        SiteProfile.Ques3C = chk3C.Checked
        SiteProfile.Ques3D = chk3D.Checked
        SiteProfile.Ques3E = chk3E.Checked
        SiteProfile.Ques3F1 = chk3F1.Checked
        SiteProfile.Ques3F2 = chk3F2.Checked
        SiteProfile.Ques3F3 = chk3F3.Checked
        SiteProfile.Ques4A = chk4A.Checked
        SiteProfile.Ques4B = chk4B.Checked
        SiteProfile.Ques4C = chk4C.Checked
        SiteProfile.Ques4D = chk4D.Checked
        SiteProfile.Ques5A = chk5A.Checked
        SiteProfile.Ques5B = chk5B.Checked
        ' The save runs on every close, because this handler never sets e.Cancel and never checks
        ' CloseReason.
        SiteProfile.Update(False)

        ' Runs after Update on every close, whether or not anything was edited.
        GarvadorApp.GetValues(False)
    End Sub

    Private Sub frmSiteProfile_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' Lets the panel scroll when its controls extend past its visible area.
        pnlMain.AutoScroll = True

        ' Must run before BindForm so the state selection has items to match.
        FillDropDowns()

        BindForm()
    End Sub
#End Region
End Class
