Imports GARVADOR.Core
Imports System.IO

''' <summary>
''' Unduplicated People Served: each person active during the period once, with their contacts
''' and service hours in it, in a new Excel workbook. When grants are chosen (GrantIDs), only
''' people with a contact under them are listed and only those contacts are counted; grants in
''' ExcludeCARESOnly are left out of the counts.
''' </summary>
<CLSCompliant(False)> _
Public Class cUnduplicatedPeopleServed
    Inherits cReportBase

    Private m_dThisStartDate As Date
    Private m_dThisStopDate As Date
    Private m_sGrantIDs As String
    Private m_sCARESGrantIDs As String

    Public Overrides ReadOnly Property MailingListSupported() As Boolean
        Get
            Return False
        End Get
    End Property

    Public Sub New(ByVal _oApp As IApplication, ByVal _oReportArgs As Specialized.NameValueCollection)
        MyBase.New(_oApp, _oReportArgs)
        m_dThisStartDate = CDate(m_oReportArgs.Get("StartDate"))
        ' The stop date is exclusive, so the chosen last day counts in full.
        m_dThisStopDate = CDate(m_oReportArgs.Get("StopDate")).AddDays(1)
        m_sGrantIDs = If(m_oReportArgs.Get("GrantIDs"), "")
        m_sCARESGrantIDs = If(m_oReportArgs.Get("ExcludeCARESOnly"), "")
    End Sub

    Protected Overrides Sub DoReport()
        RaiseEventReportStatusMessage("Unduplicated People Served")
        RaiseEventStatusBarText("Collecting People")
        Dim oPeople As New cColPerson(m_oApp.DataClient, m_oApp.IsReplica)
        oPeople.CollectAll("", Date.MinValue)
        RaiseEventStatusBarInitProgress(oPeople.Count)

        Dim headings() As String = {"DBID", "Name", "Status", "Disability", "City", "Zip", "Contacts", "Service Hours"}
        Dim rows As New List(Of Object())
        For Each oPerson As cPerson In oPeople
            If oPerson.ActiveDuringPeriod(m_dThisStartDate, m_dThisStopDate) Then
                Dim contacts As Integer = oPerson.ContactCount(m_dThisStartDate, m_dThisStopDate, m_sGrantIDs, m_sCARESGrantIDs)
                If m_sGrantIDs.Length = 0 OrElse contacts > 0 Then
                    Dim disability As String = ""
                    If Not IsDBNull(oPerson.DisabilityID) AndAlso oPerson.DisabilityID <> Integer.MinValue Then disability = cDisabilityCode.GetName(m_oApp.DataClient, oPerson.DisabilityID)
                    rows.Add(New Object() {oPerson.PersonID, oPerson.LastName & ", " & oPerson.FirstName, oPerson.ContactType, disability, oPerson.City, oPerson.ZipCode, contacts, oPerson.GetServiceHours(m_dThisStartDate, m_dThisStopDate, m_sGrantIDs, m_sCARESGrantIDs)})
                End If
            End If
            RaiseEventStatusBarIncreaseProgress()
        Next

        RaiseEventStatusBarText("Creating Report")
        ExcelApp = CreateObject("Excel.Application")
        ExcelApp.Workbooks.Add()
        Dim sheet As Object = ExcelApp.ActiveSheet
        sheet.Cells(1, 1) = "Unduplicated People Served " & m_dThisStartDate.ToShortDateString() & " - " & m_dThisStopDate.AddDays(-1).ToShortDateString()
        For c As Integer = 0 To headings.Length - 1
            sheet.Cells(2, c + 1) = headings(c)
        Next
        sheet.Rows(2).Font.Bold = True
        For r As Integer = 0 To rows.Count - 1
            For c As Integer = 0 To headings.Length - 1
                sheet.Cells(r + 3, c + 1) = rows(r)(c)
            Next
        Next
        sheet.Cells(rows.Count + 3, 1) = "Total"
        sheet.Cells(rows.Count + 3, 2) = rows.Count

        ' The workbook is saved in the temp folder, as the other reports' template copies are.
        Dim fileName As String = Path.Combine(Path.GetTempPath(), "Unduplicated People Served.xlsx")
        If File.Exists(fileName) Then File.Delete(fileName)
        ExcelApp.ActiveWorkbook.SaveAs(fileName)
        m_sReportFileName = fileName
        ExcelApp.Visible = True
    End Sub

End Class
