Imports GARVADOR.Core
Imports fenvibex.DataTools

''' <summary>
''' One Information and Referral record (ReportArgs "HID", from the I&amp;R log's detail window)
''' written to a new Word document: the caller, the request and where it was referred.
''' </summary>
<CLSCompliant(False)> _
Public Class IandR
    Inherits cReportBase

    Public Overrides ReadOnly Property MailingListSupported() As Boolean
        Get
            Return False
        End Get
    End Property

    Public Sub New(ByVal _oApp As IApplication, ByVal _oReportArgs As Specialized.NameValueCollection)
        MyBase.New(_oApp, _oReportArgs)
    End Sub

    Protected Overrides Sub DoReport()
        Dim oReferral As New cServiceReferral(m_oApp.DataClient, m_oApp.IsReplica)
        If Not oReferral.Load(CInt(m_oReportArgs.Get("HID"))) Then
            Throw New ArgumentException("No Information and Referral record has the HID " & m_oReportArgs.Get("HID") & ".")
        End If
        Dim oPerson As New cPerson(m_oApp.DataClient, m_oApp.IsReplica)
        oPerson.Load(oReferral.PersonID)

        Dim text As New System.Text.StringBuilder
        text.Append("Information and Referral" & vbCr & vbCr)
        text.Append("Name:" & vbTab & oPerson.FirstName & " " & oPerson.LastName & vbCr)
        text.Append("Address:" & vbTab & oPerson.Address & vbCr)
        text.Append(vbTab & oPerson.City & " " & oPerson.ZipCode & vbCr)
        text.Append("Phone:" & vbTab & StringFormatting.PhoneNumber(oPerson.HomePhone) & vbCr)
        text.Append("Email:" & vbTab & oPerson.Email & vbCr & vbCr)
        text.Append("Requested:" & vbTab & oReferral.RequestDate.ToString("g") & vbCr)
        text.Append("Service:" & vbTab & oReferral.Service & vbCr)
        text.Append("Hours:" & vbTab & oReferral.Hours.ToString("0.00") & vbCr)
        text.Append("Notes:" & vbTab & oReferral.Notes & vbCr & vbCr)
        text.Append("Referred to staff:" & vbCr)
        For Each dr As DataRow In oReferral.ReferredToStaff.Rows
            text.Append(vbTab & cDatabaseUser.GetName(m_oApp.DataClient, CInt(dr("PersonID")), False) & vbCr)
        Next
        text.Append("Referred to organizations:" & vbCr)
        For Each dr As DataRow In oReferral.ReferredToOrgs.Rows
            Dim oOrg As New cOrganization(m_oApp.DataClient, m_oApp.IsReplica)
            If oOrg.Load(CInt(dr("OrganizationID"))) Then text.Append(vbTab & oOrg.OrgName & vbCr)
        Next

        WordApp = CreateObject("Word.Application")
        WordApp.Documents.Add()
        WordApp.Selection.TypeText(text.ToString())
        WordApp.Visible = True
    End Sub

End Class
