Imports GARVADOR.Core
Imports fenvibex.DataTools

<CLSCompliant(False)> _
Partial Public Class cBFSReport
	Inherits cReportBase

#Region "Private Members"

	Protected m_dThisStartDate As DateTime
	Protected m_dThisStopDate As DateTime
	Private m_dsBFS As New DataSet

	''' <summary>
	''' The listings of the report: CatLoss counts consumers by the cause of their vision loss,
	''' DeclineClass by their other impairment, each on its own tab stops (SetTabs).
	''' </summary>
	Private Enum ReportListingType
		CatLoss
		DeclineClass
		SeverityDecliner
	End Enum

#End Region

#Region "Override Properties"

	''' <summary>
	''' Fixed at False: this report never offers a mailing list.
	''' </summary>
	Public Overrides ReadOnly Property MailingListSupported() As Boolean
		Get
			Return False
		End Get
	End Property

#End Region

#Region "Constructor(s)"

	Public Sub New(_oApp As IApplication, _oReportArgs As System.Collections.Specialized.NameValueCollection)
		MyBase.New(_oApp, _oReportArgs)

		' Each value is converted from text by VB date rules; unparsable text throws
		' InvalidCastException, so construction fails.
		Me.m_dThisStartDate = CType(Me.m_oReportArgs.Get("StartDate"), DateTime)
		Me.m_dThisStopDate = CType(Me.m_oReportArgs.Get("StopDate"), DateTime)

	End Sub

#End Region

#Region "Report"

	''' <summary>
	''' One row for each line of a listing: Listing (CatLoss or DeclineClass), Name and Count.
	''' </summary>
	Public ReadOnly Property DataSet() As DataSet
		Get
			Return m_dsBFS
		End Get
	End Property

	''' <summary>
	''' Counts the consumers served under the BFS grant in the period (Consumer History entries
	''' from the start date through the stop date) by the cause and the other impairment recorded
	''' in [BFS Info], then writes both listings to a new Word document.
	''' </summary>
	Protected Overrides Sub DoReport()
		RaiseEventReportStatusMessage("BFS Monthly Report")
		RaiseEventStatusBarText("Collecting Data")
		Dim oPeople As New cColPerson(m_oApp.DataClient, m_oApp.IsReplica)
		oPeople.CollectByConsumerHistory(m_dThisStartDate, m_dThisStopDate.AddDays(1), ReportingFunctions.getBFSGrantID(m_oApp.DataClient))
		Dim served As New List(Of Integer)
		For Each oPerson As cPerson In oPeople
			served.Add(oPerson.PersonID)
		Next

		Dim dtListing As New DataTable("Listing")
		dtListing.Columns.Add("Listing", GetType(ReportListingType))
		dtListing.Columns.Add("Name", GetType(String))
		dtListing.Columns.Add("Count", GetType(Integer)).DefaultValue = 0
		m_dsBFS.Tables.Add(dtListing)
		For Each cause As Constants.BFSCauses In [Enum].GetValues(GetType(Constants.BFSCauses))
			dtListing.Rows.Add(ReportListingType.CatLoss, cause.ToString(), 0)
		Next
		For Each impairment As Constants.BFSImpairments In [Enum].GetValues(GetType(Constants.BFSImpairments))
			dtListing.Rows.Add(ReportListingType.DeclineClass, impairment.ToString(), 0)
		Next

		Dim ds As New DataSet
		m_oApp.DataClient.DataAdapter("SELECT personID, CauseID, ImpairmentID FROM [BFS Info]").Fill(ds)
		For Each dr As DataRow In ds.Tables(0).Rows
			If Not IsDBNull(dr("personID")) AndAlso served.Contains(CInt(dr("personID"))) Then
				If Not IsDBNull(dr("CauseID")) AndAlso [Enum].IsDefined(GetType(Constants.BFSCauses), CInt(dr("CauseID"))) Then
					dtListing.Select("Listing = " & CInt(ReportListingType.CatLoss) & " AND Name = '" & CType(CInt(dr("CauseID")), Constants.BFSCauses).ToString() & "'")(0)("Count") += 1
				End If
				If Not IsDBNull(dr("ImpairmentID")) AndAlso [Enum].IsDefined(GetType(Constants.BFSImpairments), CInt(dr("ImpairmentID"))) Then
					dtListing.Select("Listing = " & CInt(ReportListingType.DeclineClass) & " AND Name = '" & CType(CInt(dr("ImpairmentID")), Constants.BFSImpairments).ToString() & "'")(0)("Count") += 1
				End If
			End If
		Next

		RaiseEventStatusBarText("Creating Report")
		Dim oProfile As New cSiteProfile(m_oApp.DataClient)
		oProfile.Load()
		WordApp = CreateObject("Word.Application")
		WordApp.Documents.Add()
		WordApp.Selection.TypeText("BFS Monthly Report" & vbCr & oProfile.CenterName & vbCr & _
			"Reporting Period: " & m_dThisStartDate.ToShortDateString() & " - " & m_dThisStopDate.ToShortDateString() & vbCr & _
			"Consumers Served: " & served.Count & vbCr & vbCr)
		WriteListing(dtListing, ReportListingType.CatLoss, "Cause of Vision Loss")
		WriteListing(dtListing, ReportListingType.DeclineClass, "Other Impairments")
		WordApp.Visible = True
	End Sub

	Private Sub WriteListing(ByVal dtListing As DataTable, ByVal style As ReportListingType, ByVal heading As String)
		WordApp.Selection.TypeText(heading & vbCr)
		SetTabs(style)
		For Each dr As DataRow In dtListing.Select("Listing = " & CInt(style))
			WordApp.Selection.TypeText(vbTab & dr("Name").ToString() & vbTab & dr("Count").ToString() & vbCr)
		Next
		WordApp.Selection.TypeText(vbCr)
	End Sub

#End Region

End Class
