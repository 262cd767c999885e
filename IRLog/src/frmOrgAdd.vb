' Builds a new organization from the entered name, contact and phone, saves it through the
' application's data client, and closes on success. The name is required, and blank contact or
' phone fields stay unset.
Option Explicit On
Imports fenvibex.DataTools
Imports GARVADOR.Core
Imports GARVADOR.WindowsForms


Public Class frmOrgAdd
    Inherits GARVADORForm
   
    Public Sub New (ByRef _App As cApp)

        MyBase.New(_App, My.Resources.IR_log)
        
   
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Private Sub btnAdd_Click(sender As Object, e As EventArgs) Handles btnAdd.Click
        Try

            ' The record is created before the name check, so an empty name abandons it unsaved.
            Dim newOrg = New cOrganization(GarvadorApp.DataClient, False)

            ' Only an empty box is rejected, so a name made of spaces still passes.
            If txtOrgname.Text.Length > 0 Then
                newOrg.OrgName = txtOrgname.Text
                newOrg.Notes = "This organization was added via the IRLog"
            Else
                MessageBox.Show(Me, "You must enter an Organization Name to add an Organization.", "Organization Name Required", MessageBoxButtons.OK, MessageBoxIcon.Information)
                txtOrgname.Focus()
                Exit Sub

            End If

            If txtContact.Text.Length > 0 Then
                newOrg.POC = txtContact.Text
            End If

            If txtPhone.Text.Length > 0 Then
                newOrg.Phone = txtPhone.Text
            End If

            ' A failure here goes to the Catch, which reports it and leaves the dialog open for
            ' another try.
            newOrg.Add()

            MessageBox.Show(Me, "Organization was successfully added.", "Organization Added", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Me.Close()
        Catch ex As Exception
            MessageBox.Show(Me, "An error has occurred: " & ex.Message, "Error Adding Organization", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    ''' <summary>
    ''' Closes without saving anything.
    ''' </summary>
    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Me.Close()

    End Sub
End Class
