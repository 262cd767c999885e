' Builds the P2P summary's county tallies and turns every table of m_dsP2PSummary into a Word
' document. DoReport runs the calculation steps in a fixed order, ending with CountiesServed and
' then WordDump, so that each table is filled before it is written out. CountiesServed makes seven
' passes over people collections, each against its own named table: one over all people and six
' over consumer-history collections for the report period. WordDump reads the shared dataset and
' the period fields m_dThisStartDate and m_dThisStopDate, and hands the text to Word through
' late-bound COM. That late binding, and the Object arithmetic on NumServed, both need Option
' Strict Off.
Option Strict Off
Option Explicit On

Imports fenvibex.DataTools
Imports GARVADOR.Core



Partial Public Class cP2PSummaryReport
	Inherits cReportBase
	'local variable(s) to hold property value(s)
	
	'holds the P2P report data
	
	
	Private Function CountiesServed() As Boolean

		' Holds the untyped result of each county-name query so that DBNull can be tested before
		' it is turned into a string.
		Dim oCounty As Object
		Dim oPerson As cPerson
		Dim oColPerson As cColPerson

		Try

               oCounty = New Object

               ' The first pass uses CollectAll rather than consumer history, so CountiesServed
               ' counts every collected person active in the period, not one service group.
               oColPerson = New cColPerson(m_oApp.DataClient, False)
               RaiseEventStatusBarText("Gathering Counties")
               oColPerson.CollectAll("", Date.MinValue)


               m_dsP2PSummary.Tables("CountiesServed").NewRow()
               RaiseEventStatusBarInitProgress(oColPerson.Count)
               For Each oPerson In oColPerson
                   ' People are counted only if active in the period and holding a positive
                   ' CountyID, so a CountyID of 0 or below is never tallied.
                   If oPerson.ActiveDuringPeriod(m_dThisStartDate, m_dThisStopDate, True) _
                                                   AndAlso oPerson.CountyID > 0 Then

                       ' A filter such as "CountyID = 5" that finds no row means this is the
                       ' county's first person in the table. In that case a row is created;
                       ' otherwise the existing row's count is raised.
                       If m_dsP2PSummary.Tables("CountiesServed").Select("CountyID = " & oPerson.CountyID).Length = 0 Then

                           Dim dr As  _
                           DataRow = m_dsP2PSummary.Tables("CountiesServed").NewRow
                           dr("CountyID") = oPerson.CountyID 'not shown but useful to have it in the ds in case in the future we want additional columns
                           ' Builds the display label by joining the county name and state code,
                           ' as "Name (ST)". The query runs only once per distinct county in each
                           ' table, not once per person.
                           oCounty = m_oApp.DataClient.ExecuteScalar("Select County & ' (' & statecode & ')' as Cty from Counties inner join states on counties.stateid = states.stateid where CountyID = " _
                             & oPerson.CountyID)
                           ' A DBNull result is replaced by "Unknown" so that the County column
                           ' always gets a string.
                           If IsDBNull(oCounty) Then
                               oCounty = "Unknown"
                           End If
                           dr("County") = CStr(oCounty)
                           ' A new county starts at 1 because the person that created its row is
                           ' its first. For example, three active people in county 5 and one in
                           ' county 9 leave two rows: 5 with NumServed 3, and 9 with 1.
                           dr("NumServed") = 1
                           m_dsP2PSummary.Tables("CountiesServed").Rows.Add(dr)
                       Else

                           For Each dr As  _
                           DataRow In m_dsP2PSummary.Tables("CountiesServed").Select("CountyID = " & _
                            oPerson.CountyID)
                               dr("NumServed") = dr("NumServed") + 1
                           Next dr
                       End If


                   End If
                   RaiseEventStatusBarIncreaseProgress()
               Next oPerson


               'CHECK P2P Counties Served
               oColPerson = Nothing
               ' A fresh collection is made for each pass, so that no people from the previous
               ' pass carry over into this table's tally.
               oColPerson = New cColPerson(m_oApp.DataClient, False)
               ' Each consumer-history pass differs only in the number passed here and the table
               ' it fills. The filter and tally logic after it matches the first pass.
               oColPerson.CollectByConsumerHistory(m_dThisStartDate, m_dThisStopDate, 1, False)

               m_dsP2PSummary.Tables("P2PCountiesServed").NewRow()
               RaiseEventStatusBarInitProgress(oColPerson.Count)
               ' The same activity test is repeated even though the collection is already drawn
               ' for the period, so every table counts people by the same rule.
               For Each oPerson In oColPerson
                   If oPerson.ActiveDuringPeriod(m_dThisStartDate, m_dThisStopDate, True) AndAlso _
                      oPerson.CountyID > 0 Then

                       ' Each table is tallied on its own, so one person can add 1 to their county
                       ' in several tables.
                       If m_dsP2PSummary.Tables("P2PCountiesServed").Select("CountyID = " & _
                         oPerson.CountyID).Length = 0 Then

                           Dim dr As DataRow = _
                       m_dsP2PSummary.Tables("P2PCountiesServed").NewRow

                           dr("CountyID") = oPerson.CountyID 'not shown but useful to have it in the ds in case in the future we want additional columns
                           oCounty = m_oApp.DataClient.ExecuteScalar("Select County & ' (' & statecode & ')' as Cty from Counties inner join states on counties.stateid = states.stateid where CountyID = " _
                             & oPerson.CountyID)
                           If IsDBNull(oCounty) Then
                               oCounty = "Unknown"
                           End If
                           dr("County") = CStr(oCounty)
                           dr("NumServed") = 1

                           m_dsP2PSummary.Tables("P2PCountiesServed").Rows.Add(dr)
                       Else

                           For Each dr As DataRow In _
                           m_dsP2PSummary.Tables("P2PCountiesServed").Select _
                               ("CountyID = " & oPerson.CountyID)
                               dr("NumServed") = dr("NumServed") + 1
                           Next dr
                       End If
                   End If
                   RaiseEventStatusBarIncreaseProgress()
               Next

               'CHECK MSC Counties Served
               oColPerson = Nothing
               oColPerson = New cColPerson(m_oApp.DataClient, False)
               ' Same pass as above, using argument 2 and the MSCCountiesServed table.
               oColPerson.CollectByConsumerHistory(m_dThisStartDate, m_dThisStopDate, 2, False)

               m_dsP2PSummary.Tables("MSCCountiesServed").NewRow()
               RaiseEventStatusBarInitProgress(oColPerson.Count)
               For Each oPerson In oColPerson
                   If oPerson.ActiveDuringPeriod(m_dThisStartDate, m_dThisStopDate, True) AndAlso _
                      oPerson.CountyID > 0 Then

                       If m_dsP2PSummary.Tables("MSCCountiesServed").Select("CountyID = " & _
                       oPerson.CountyID).Length = 0 Then

                           Dim dr As DataRow = _
                       m_dsP2PSummary.Tables("MSCCountiesServed").NewRow

                           dr("CountyID") = oPerson.CountyID 'not shown but useful to have it in the ds in case in the future we want additional columns
                           oCounty = m_oApp.DataClient.ExecuteScalar("Select County & ' (' & statecode & ')' as Cty from Counties inner join states on counties.stateid = states.stateid where CountyID = " _
                             & oPerson.CountyID)
                           If IsDBNull(oCounty) Then
                               oCounty = "Unknown"
                           End If
                           dr("County") = CStr(oCounty)
                           dr("NumServed") = 1

                           m_dsP2PSummary.Tables("MSCCountiesServed").Rows.Add(dr)
                       Else

                           For Each dr As DataRow In m_dsP2PSummary. _
                           Tables("MSCCountiesServed").Select("CountyID = " & oPerson.CountyID)
                               dr("NumServed") = dr("NumServed") + 1
                           Next dr
                       End If
                   End If
                   RaiseEventStatusBarIncreaseProgress()
               Next

               'CHECK NYSCares Counties Served
               oColPerson = Nothing
               oColPerson = New cColPerson(m_oApp.DataClient, False)
               ' Same pass, using argument 3 and the NYSCaresCountiesServed table.
               oColPerson.CollectByConsumerHistory(m_dThisStartDate, m_dThisStopDate, 3, False)

               m_dsP2PSummary.Tables("NYSCaresCountiesServed").NewRow()
               RaiseEventStatusBarInitProgress(oColPerson.Count)
               For Each oPerson In oColPerson
                   If oPerson.ActiveDuringPeriod(m_dThisStartDate, m_dThisStopDate, True) AndAlso _
                      oPerson.CountyID > 0 Then

                       If m_dsP2PSummary.Tables("NYSCaresCountiesServed").Select("CountyID = " & _
                       oPerson.CountyID).Length = 0 Then

                           Dim dr As DataRow = _
                       m_dsP2PSummary.Tables("NYSCaresCountiesServed").NewRow

                           dr("CountyID") = oPerson.CountyID 'not shown but useful to have it in the ds in case in the future we want additional columns
                           oCounty = m_oApp.DataClient.ExecuteScalar("Select County & ' (' & statecode & ')' as Cty from Counties inner join states on counties.stateid = states.stateid where CountyID = " _
                             & oPerson.CountyID)
                           If IsDBNull(oCounty) Then
                               oCounty = "Unknown"
                           End If
                           dr("County") = CStr(oCounty)
                           dr("NumServed") = 1

                           m_dsP2PSummary.Tables("NYSCaresCountiesServed").Rows.Add(dr)
                       Else

                           For Each dr As DataRow In m_dsP2PSummary. _
                           Tables("NYSCaresCountiesServed").Select("CountyID = " & oPerson.CountyID)
                               dr("NumServed") = dr("NumServed") + 1
                           Next dr
                       End If
                   End If
                   RaiseEventStatusBarIncreaseProgress()
               Next


               'CHECK CommunityBuilding Counties Served
               oColPerson = Nothing
               oColPerson = New cColPerson(m_oApp.DataClient, False)
               ' Same pass, using argument 4 and the CommunityBuildingCountiesServed table.
               oColPerson.CollectByConsumerHistory(m_dThisStartDate, m_dThisStopDate, 4, False)

               m_dsP2PSummary.Tables("CommunityBuildingCountiesServed").NewRow()
               RaiseEventStatusBarInitProgress(oColPerson.Count)
               For Each oPerson In oColPerson
                   If oPerson.ActiveDuringPeriod(m_dThisStartDate, m_dThisStopDate, True) AndAlso _
                      oPerson.CountyID > 0 Then

                       If m_dsP2PSummary.Tables("CommunityBuildingCountiesServed").Select( _
                           "CountyID = " & oPerson.CountyID).Length = 0 Then

                           Dim dr As DataRow = _
                       m_dsP2PSummary.Tables("CommunityBuildingCountiesServed").NewRow

                           dr("CountyID") = oPerson.CountyID 'not shown but useful to have it in the ds in case in the future we want additional columns
                           oCounty = m_oApp.DataClient.ExecuteScalar("Select County & ' (' & statecode & ')' as Cty from Counties inner join states on counties.stateid = states.stateid where CountyID = " _
                             & oPerson.CountyID)
                           If IsDBNull(oCounty) Then
                               oCounty = "Unknown"
                           End If
                           dr("County") = CStr(oCounty)
                           dr("NumServed") = 1

                           m_dsP2PSummary.Tables("CommunityBuildingCountiesServed").Rows.Add(dr)
                       Else

                           For Each dr As DataRow In m_dsP2PSummary. _
                           Tables("CommunityBuildingCountiesServed").Select("CountyID = " & oPerson.CountyID)
                               dr("NumServed") = dr("NumServed") + 1
                           Next dr
                       End If
                   End If
                   RaiseEventStatusBarIncreaseProgress()
               Next


               'CHECK PTIC Counties Served
               oColPerson = Nothing
               oColPerson = New cColPerson(m_oApp.DataClient, False)
               ' Same pass, using argument 7 and the PTICCountiesServed table.
               oColPerson.CollectByConsumerHistory(m_dThisStartDate, m_dThisStopDate, 7, False)

               m_dsP2PSummary.Tables("PTICCountiesServed").NewRow()
               RaiseEventStatusBarInitProgress(oColPerson.Count)
               For Each oPerson In oColPerson
                   If oPerson.ActiveDuringPeriod(m_dThisStartDate, m_dThisStopDate, True) AndAlso _
                      oPerson.CountyID > 0 Then

                       If m_dsP2PSummary.Tables("PTICCountiesServed").Select("CountyID = " & _
                         oPerson.CountyID).Length = 0 Then

                           Dim dr As DataRow = _
                       m_dsP2PSummary.Tables("PTICCountiesServed").NewRow

                           dr("CountyID") = oPerson.CountyID 'not shown but useful to have it in the ds in case in the future we want additional columns
                           oCounty = m_oApp.DataClient.ExecuteScalar("Select County & ' (' & statecode & ')' as Cty from Counties inner join states on counties.stateid = states.stateid where CountyID = " _
                             & oPerson.CountyID)
                           If IsDBNull(oCounty) Then
                               oCounty = "Unknown"
                           End If
                           dr("County") = CStr(oCounty)
                           dr("NumServed") = 1

                           m_dsP2PSummary.Tables("PTICCountiesServed").Rows.Add(dr)
                       Else

                           For Each dr As  _
                           DataRow In m_dsP2PSummary.Tables("PTICCountiesServed").Select("CountyID = " & _
                           oPerson.CountyID)
                               dr("NumServed") = dr("NumServed") + 1
                           Next dr
                       End If
                   End If
                   RaiseEventStatusBarIncreaseProgress()
               Next

               'CHECK F2F Counties Served
               oColPerson = Nothing
               oColPerson = New cColPerson(m_oApp.DataClient, False)
               ' Same pass, using argument 8 and the F2FCountiesServed table.
               oColPerson.CollectByConsumerHistory(m_dThisStartDate, m_dThisStopDate, 8, False)

               m_dsP2PSummary.Tables("F2FCountiesServed").NewRow()
               RaiseEventStatusBarInitProgress(oColPerson.Count)
               For Each oPerson In oColPerson
                   If oPerson.ActiveDuringPeriod(m_dThisStartDate, m_dThisStopDate, True) AndAlso _
                      oPerson.CountyID > 0 Then

                       If m_dsP2PSummary.Tables("F2FCountiesServed").Select("CountyID = " & _
                         oPerson.CountyID).Length = 0 Then

                           Dim dr As DataRow = _
                       m_dsP2PSummary.Tables("F2FCountiesServed").NewRow

                           dr("CountyID") = oPerson.CountyID 'not shown but useful to have it in the ds in case in the future we want additional columns
                           oCounty = m_oApp.DataClient.ExecuteScalar("Select County & ' (' & statecode & ')' as Cty from Counties inner join states on counties.stateid = states.stateid where CountyID = " _
                             & oPerson.CountyID)
                           If IsDBNull(oCounty) Then
                               oCounty = "Unknown"
                           End If
                           dr("County") = CStr(oCounty)
                           dr("NumServed") = 1

                           m_dsP2PSummary.Tables("F2FCountiesServed").Rows.Add(dr)
                       Else

                           For Each dr As  _
                           DataRow In m_dsP2PSummary.Tables("F2FCountiesServed").Select("CountyID = " & _
                           oPerson.CountyID)
                               dr("NumServed") = dr("NumServed") + 1
                           Next dr
                       End If
                   End If
                   RaiseEventStatusBarIncreaseProgress()
               Next
               oColPerson = Nothing

		Catch Ex As Exception
			' The exception is passed back to DoReport, so any pass after a failure is not run and
			' WordDump is never reached.
			Throw Ex
		End Try

	End Function
	
	''' <summary>
	''' Runs the report as six announced steps. The order matters: every table-filling step runs
	''' before WordDump, which only reads what the dataset holds by then. Each table named in
	''' CountiesServed must already exist in m_dsP2PSummary with CountyID, County and NumServed
	''' columns; otherwise Tables(name) returns Nothing and the pass throws.
	''' </summary>
	Protected Overrides Sub DoReport()

           RaiseEventReportStatusMessage("P2P Summary Report Started")
           ' Runs before any calculation, so the steps below work from the data as it stands after
           ' this call.
           ClearBadData()

           RaiseEventReportStatusMessage("Step 1 of 6:  Section A")
		CalculateServices()
           CalculateReferrals()
           RaiseEventReportStatusMessage("Step 2 of 6:  Section B")
		CalculateSectionB()
           RaiseEventReportStatusMessage("Step 3 of 6:  Section C")
		CalculateSectionC()
           RaiseEventReportStatusMessage("Step 4 of 6:  Sections D-I")
		GatherActivityData()
           RaiseEventReportStatusMessage("Step 5 of 6:  Counties Served")
           ' Its Boolean return value is not used here; failures come back only as exceptions.
           CountiesServed()
           RaiseEventReportStatusMessage("Step 6 of 6:  Creating Report")
           ' Runs last, so the document reflects every table filled by the earlier steps.
           Call WordDump()
           RaiseEventReportStatusMessage("P2P Summary Report Finished")
	End Sub
	
	''' <summary>
	''' Writes every section table of dsP2PSummary to a new Word document, in the order the
	''' tables were built: the table name as a heading, a tab-separated line of its column names,
	''' then one line for each row. The document stays open in Word for the user to save.
	''' </summary>
	Private Sub WordDump()
		Dim text As New System.Text.StringBuilder
		' The heading shows the stop date less one day, so the stop field is treated as the day
		' after the period. For example, a stop date of the first of next month prints as the last
		' day of this month. vbCr is the paragraph break Word uses when the text is typed in.
		text.Append("P2P Summary Report" & vbCr & m_dThisStartDate.ToShortDateString() & " - " & m_dThisStopDate.AddDays(-1).ToShortDateString() & vbCr & vbCr)
		For Each dt As DataTable In m_dsP2PSummary.Tables
			text.Append(dt.TableName & vbCr)
			' The column header line is built from the table's own columns, so new columns appear
			' without any change here. This includes CountyID, which is kept in the county tables.
			text.Append(String.Join(vbTab, dt.Columns.Cast(Of DataColumn)().Select(Function(c) c.ColumnName)) & vbCr)
			For Each dr As DataRow In dt.Rows
				' Convert.ToString turns DBNull cells into empty strings, so a null leaves an
				' empty slot between tabs and does not throw.
				text.Append(String.Join(vbTab, dr.ItemArray.Select(Function(v) Convert.ToString(v))) & vbCr)
			Next
			' A blank paragraph separates each table from the next one.
			text.Append(vbCr)
		Next
		' Late-bound COM automation, which needs Word registered on the machine; otherwise
		' CreateObject throws and no document is made.
		WordApp = CreateObject("Word.Application")
		WordApp.Documents.Add()
		' The whole report goes in as one typed string at the new document's insertion point, so
		' no Word tables or formatting are applied.
		WordApp.Selection.TypeText(text.ToString())
		' Word is made visible only after the text is in, so the user first sees the finished
		' document.
		WordApp.Visible = True
	End Sub

End Class
