Imports GARVADOR.Core


<CLSCompliant(False)> _
Partial Public Class cMIDataCompilation
	Inherits cReportBase

	Protected m_dThisStartDate As Date ' For start date for this month. Indicators should always begin on the first day of the month.
	Protected m_dThisStopDate As Date ' For end date for this month. Indicators should always end on the first day of next month.
	Protected m_dLastStartDate As Date ' For start date for the same one or two months in the previous year depending on run date. 
	Protected m_dLastStopDate As Date ' For end date for the same one or two months in the previous year depending on run date.

	Protected m_dsMIDataSet As DataSet
	Protected m_oPeople As cColPerson

	Protected m_iUserID As Integer
	Protected m_iAnonymousID As Integer

	Private m_hshConsumerGoals As New Hashtable
	Private m_Outreaches As cColOutreach

	Public Overrides ReadOnly Property MailingListSupported() As Boolean
		Get
			Return False
		End Get
	End Property

	Public ReadOnly Property DataSet() As DataSet
		Get
			Return m_dsMIDataSet
		End Get
	End Property

	Private ReadOnly Property ConsumerGoals(ByVal PersonID As Integer) As cColConsumerGoalHistory
		Get
			' Each person's goals are fetched once for this period and reused on later calls.
			If Not m_hshConsumerGoals.Contains(PersonID) Then
				Dim oGoals As cColConsumerGoalHistory
				oGoals = New cColConsumerGoalHistory(m_oApp.DataClient, m_oApp.IsReplica)
				oGoals.CollectByPersonIDDuringPeriod(PersonID, m_dThisStartDate, m_dThisStopDate, 0)
				m_hshConsumerGoals.Add(PersonID, oGoals)
			End If
			Return CType(m_hshConsumerGoals(PersonID), cColConsumerGoalHistory)
		End Get
	End Property

	Private ReadOnly Property Outreaches() As cColOutreach
		Get
			' Outreaches are loaded once for this period and reused on later calls.
			If m_Outreaches Is Nothing Then
				m_Outreaches = New cColOutreach(m_oApp.DataClient, m_oApp.IsReplica)
				m_Outreaches.CollectByDateRange(m_dThisStartDate, m_dThisStopDate, False)
			End If
			Return m_Outreaches
		End Get
	End Property

	Public Sub New(ByVal startDate As Date, ByVal endDate As Date)
		' This constructor leaves the user ID, anonymous ID and people collection unset.
		MyBase.New(Nothing, Nothing)

		m_dThisStartDate = startDate
		m_dThisStopDate = endDate

		'Ensure that if stop date is not set to first of month, we change to first of next month to properly calc people months
		If m_dThisStopDate.Day <> 1 Then
			' A stop date mid-month is pushed to the first of the following month, so 15 Mar
			' becomes 1 Apr.
			m_dThisStopDate = New Date(m_dThisStopDate.Year, m_dThisStopDate.Month, 1).AddMonths(1)
		End If

		' The prior range is the full year ending where this period starts: a start of 1 Mar
		' gives 1 Mar a year earlier up to 1 Mar.
		m_dLastStopDate = m_dThisStartDate
		m_dLastStartDate = m_dLastStopDate.AddYears(-1)

		m_dsMIDataSet = New DataSet
		Me.BuildDataSet()
	End Sub

	Public Sub New(ByVal _oApp As IApplication, ByRef _oReportArgs As System.Collections.Specialized.NameValueCollection)
		MyBase.New(_oApp, _oReportArgs)

		m_dThisStartDate = CDate(m_oReportArgs.Get("StartDate"))
		' The report's StopDate is treated as inclusive; adding a day makes it an exclusive
		' bound, so a stop of 31 Jan becomes 1 Feb.
		m_dThisStopDate = CDate(m_oReportArgs.Get("StopDate")).AddDays(1)

		m_dLastStopDate = m_dThisStartDate
		m_dLastStartDate = m_dLastStopDate.AddYears(-1)

		'Set Current User Data
		m_iUserID = m_oApp.User.UserID
		m_iAnonymousID = m_oApp.AnonPersonID
		m_oPeople = New cColPerson(m_oApp.DataClient, False)

		m_dsMIDataSet = New DataSet
		Me.BuildDataSet()
	End Sub
End Class
