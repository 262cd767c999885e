Imports GARVADOR.Core

''' <summary>
''' One information and referral record (report argument "HID") typed into a copy of the IandR.doc
''' template in Word: the person, the request and whom it was referred to. IRLog's detail form
''' exports its record through this report.
''' </summary>
Public Class IandR
    Inherits cReportBase

    Public Sub New(ByVal _oApp As IApplication, ByVal _oReportArgs As System.Collections.Specialized.NameValueCollection)
        MyBase.New(_oApp, _oReportArgs)
    End Sub

    Public Overrides ReadOnly Property MailingListSupported() As Boolean
        Get
            Return False
        End Get
    End Property

    Protected Overrides Sub DoReport()
        Dim oIandR As New cServiceReferral(m_oApp.DataClient, m_oApp.IsReplica)
        If Not oIandR.Load(CType(m_oReportArgs.Get("HID"), Integer)) Then
            Throw New Exception("The I&R record " & m_oReportArgs.Get("HID") & " was not found.")
        End If
        Dim oPerson As New cPerson(m_oApp.DataClient, m_oApp.IsReplica)
        oPerson.Load(oIandR.PersonID)

        ' The primary referral first, then the additional staff referrals.
        Dim staff As New List(Of String)
        If oIandR.ReferralID <> 0 Then staff.Add(oIandR.ReferredToName)
        For Each row As DataRow In oIandR.ReferredToStaff.Rows
            staff.Add(cDatabaseUser.GetName(m_oApp.DataClient, CInt(row("PersonID"))))
        Next
        Dim orgs As New List(Of String)
        For Each row As DataRow In oIandR.ReferredToOrgs.Rows
            orgs.Add(cOrganization.GetName(m_oApp.DataClient, CInt(row("OrganizationID"))))
        Next

        Me.RaiseEventReportStatusMessage("Creating Report")
        Dim sFile As String = Me.CreateTemplateCopy("IandR.doc", Nothing, True)
        Me.WordApp = CreateObject("Word.Application")

        ' As in the other Word reports: from Office 2013 on, reading mode is turned off before the
        ' read-only copy opens.
        Dim useReadingMode As Decimal = 0
        Dim accessVersion As Object = AccessInterop.GetAccessVersionNumber(AccessInterop.GetAccessClassName)
        If Not IsNothing(accessVersion) AndAlso Not IsDBNull(accessVersion) AndAlso IsNumeric(accessVersion) Then
            useReadingMode = CType(accessVersion, Decimal)
        End If
        If (useReadingMode > 14) Then
            Me.WordApp.Application.Options.AllowReadingMode = False
        End If

        Me.WordApp.Documents.Open(sFile)

        TypeAtBookmark("Name", oPerson.FullName)
        TypeAtBookmark("Address", Trim(oPerson.Address & " " & oPerson.Address2))
        TypeAtBookmark("CityStateZip", oPerson.CityStateZip)
        TypeAtBookmark("HomePhone", oPerson.HomePhone)
        TypeAtBookmark("CellPhone", oPerson.CellPhone)
        TypeAtBookmark("Email", oPerson.Email)
        TypeAtBookmark("RequestDate", oIandR.RequestDate.ToString("g"))
        TypeAtBookmark("Service", oIandR.Service)
        TypeAtBookmark("ReferralSource", oIandR.ReferralSource)
        TypeAtBookmark("FromOrganization", oIandR.FromOrganization)
        TypeAtBookmark("ReferredToStaff", String.Join(", ", staff))
        TypeAtBookmark("ReferredToOrgs", String.Join(", ", orgs))
        TypeAtBookmark("Hours", oIandR.Hours.ToString("0.00"))
        TypeAtBookmark("Staff", cDatabaseUser.GetName(m_oApp.DataClient, oIandR.UserID))
        TypeAtBookmark("Notes", oIandR.Notes)

        ' Word is shown only after every value has been typed.
        Me.WordApp.Visible = True
    End Sub

    Private Sub TypeAtBookmark(ByVal bookmark As String, ByVal text As String)
        ' -1 is wdGoToBookmark.
        Me.WordApp.Selection.GoTo(-1, , , bookmark)
        Me.WordApp.Selection.TypeText(If(text, String.Empty))
    End Sub

End Class
