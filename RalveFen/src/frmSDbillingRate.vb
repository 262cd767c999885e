' Edits one billing rate stored in the BillRate column of the [Database Users] row with UserID 1.
' On load the stored rate is shown, or 14.84 when it is null, zero or negative. Save writes the
' value back only if it is numeric, and the other button closes without writing.
Imports GARVADOR.WindowsForms
Imports GARVADOR.Core

Imports GARVADOR.Reports.Web
Public Class frmSDbillingRate
    Inherits GARVADORForm

    Public Sub New(ByRef _App As GARVADOR.WindowsForms.cApp)
        MyBase.New(_App, My.Resources.ManagerIcon)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Private Sub btnSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSave.Click
        If IsNumeric(txtRate.Text) Then
            ' The value is parsed to Decimal in the current culture and written with the invariant
            ' culture, so the SQL text always uses a dot. For example, "12,5" under a
            ' comma-decimal culture becomes 12.5.
            GarvadorApp.DataClient.ExecuteNonQuery("Update [Database Users] Set BillRate = " & CDec(txtRate.Text).ToString(System.Globalization.CultureInfo.InvariantCulture) & " Where UserID = 1")
            Me.Close()
        Else
            ' On non-numeric input the form stays open and the box is cleared for a new entry.
            MessageBox.Show(Me, "Please Enter a Numeric Value", "ZenviNix SD Billing Rate", _
                            MessageBoxButtons.OK, MessageBoxIcon.Information)
            txtRate.Text = ""
            txtRate.Focus()
        End If
    End Sub

    Private Sub frmSDbillingRate_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim Rate As Decimal = 14.84D
        Dim StoredRate As Object

        StoredRate = GarvadorApp.DataClient.ExecuteScalar("Select BillRate from [Database Users] where UserID = 1")
        ' DBNull becomes 0, so the greater-than-zero test below falls back to the default rate.
        If IsDBNull(StoredRate) Then StoredRate = 0
        If StoredRate > 0 Then
            Rate = CDec(StoredRate)
        End If
        ' Assigning the Decimal to Text converts it using the current culture's decimal separator.
        txtRate.Text = Rate
        txtRate.Focus()
    End Sub

    ''' <summary>
    ''' Closes without saving, so the stored rate is left unchanged.
    ''' </summary>
    Private Sub btnclearRate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnclearRate.Click
        Me.Close()
    End Sub
End Class
