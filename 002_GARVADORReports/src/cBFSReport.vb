Imports GARVADOR.Core
Imports fenvibex.DataTools

<CLSCompliant(False)> _
Partial Public Class cBFSReport
	Inherits cReportBase

#Region "Private Members"

	Protected m_dThisStartDate As DateTime
	Protected m_dThisStopDate As DateTime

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

End Class
