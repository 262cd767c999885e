' Saves, deletes and resets a person record in the People table, and keeps its keyword and
' mailing-list junction rows in step with the sets held in memory. Update turns the column/value
' pairs collected in m_UpdateHash into one UPDATE statement. It can first reload the row to see
' whether it changed since the baseline was taken. It then sets a new baseline hash from ToString
' and syncs keywords and mailing lists. Each sync compares the wanted IDs with the stored ones
' inside a transaction, then reloads its DataSet and raises its change event; Delete removes
' dependent rows before the People row, and Clear returns every field to its unsaved state.
Option Explicit On

Imports System.Collections.Generic

Imports fenvibex.DataTools

Partial Public Class cPerson
	Implements IDatabaseObject

	'Variables not in the database.

	Public Overrides Function ToString() As String Implements IDatabaseObject.ToString
		' Lists the stored fields one per tab-indented line; Update hashes this string to set its
		' baseline, so a field left out here is not seen by the change check.
		Return "" _
			  & "GARVADOR.Core::cPerson" & Environment.NewLine _
			  & vbTab & "PersonID: " & PersonID & Environment.NewLine _
			  & vbTab & "First Name: " & FirstName & Environment.NewLine _
			  & vbTab & "Last Name: " & LastName & Environment.NewLine _
			  & vbTab & "Address: " & Address & Environment.NewLine _
			  & vbTab & "Address2: " & Address2 & Environment.NewLine _
			  & vbTab & "City: " & City & Environment.NewLine _
			  & vbTab & "State ID: " & StateID & Environment.NewLine _
			  & vbTab & "Zip Code: " & ZipCode & Environment.NewLine _
			  & vbTab & "Zip 9: " & Zip9 & Environment.NewLine _
			  & vbTab & "County ID: " & CountyID & Environment.NewLine _
			  & vbTab & "EZ Flag: " & EZFlag & Environment.NewLine _
			  & vbTab & "Work Phone: " & WorkPhone & Environment.NewLine _
			  & vbTab & "Extension: " & Extension & Environment.NewLine _
			  & vbTab & "TTY: " & TTY & Environment.NewLine _
			  & vbTab & "Fax: " & Fax & Environment.NewLine _
			  & vbTab & "Cell Phone: " & CellPhone & Environment.NewLine _
			  & vbTab & "Home Phone: " & HomePhone & Environment.NewLine _
			  & vbTab & "Email: " & Email & Environment.NewLine _
			  & vbTab & "SSN: " & SSN & Environment.NewLine _
			  & vbTab & "DOB: " & DOB & Environment.NewLine _
			  & vbTab & "Gender: " & Gender & Environment.NewLine _
			  & vbTab & "Organization ID: " & OrganizationID & Environment.NewLine _
			  & vbTab & "Position ID: " & PositionID & Environment.NewLine _
			  & vbTab & "Contact ID: " & ContactID & Environment.NewLine _
			  & vbTab & "Disability ID: " & DisabilityID & Environment.NewLine _
			  & vbTab & "Severe: " & Severe & Environment.NewLine _
			  & vbTab & "Ethnic ID: " & EthnicID & Environment.NewLine _
			  & vbTab & "Hispanic: " & Hispanic & Environment.NewLine _
			  & vbTab & "Comm Format ID: " & CommFormatID & Environment.NewLine _
			  & vbTab & "Veteran: " & Veteran & Environment.NewLine _
			  & vbTab & "Voter: " & Voter & Environment.NewLine _
			  & vbTab & "Notes: " & Notes & Environment.NewLine _
			  & vbTab & "FN Code: " & FNCode & Environment.NewLine _
			  & vbTab & "Employed Flag: " & EmployedFlag & Environment.NewLine _
			  & vbTab & "User ID: " & UserID & Environment.NewLine _
			  & vbTab & "Site ID: " & SiteID & Environment.NewLine _
			  & vbTab & "ILP Check: " & ILPCheck & Environment.NewLine _
			  & vbTab & "ILP Waiver: " & ILPWaiver & Environment.NewLine _
			  & vbTab & "English P: " & EnglishP & Environment.NewLine _
			  & vbTab & "Special Language ID: " & SpecialLanguageID & Environment.NewLine _
			  & vbTab & "Title ID: " & TitleID & Environment.NewLine _
			  & vbTab & "New PID: " & NewPID & Environment.NewLine _
			  & vbTab & "r New: " & rNew & Environment.NewLine _
			  & vbTab & "r Change: " & rChange & Environment.NewLine _
			  & vbTab & "Update Counter: " & UpdateCounter & Environment.NewLine _
			  & vbTab & "Estimated DOB: " & EstimatedDOB & Environment.NewLine _
			  & vbTab & "c Homeless: " & cHomeless & Environment.NewLine
	End Function

	Public Sub Clear() Implements IDatabaseObject.Clear
		' Empties the pending column changes so a later Update carries nothing from before the
		' reset.
		If (m_UpdateHash.Count > 0) Then Me.m_UpdateHash.Clear()

		' Dropping the child collections forces them to be read again; with m_dsMailingLists at
		' Nothing, UpdateMailingLists leaves the junction table untouched until the lists are
		' reloaded.
		m_CaseNotes = Nothing
		m_Goals = Nothing
		m_EmploymentHistory = Nothing
		m_EducationHistory = Nothing
		m_HousingHistory = Nothing
		m_Referrals = Nothing
		m_IncomeHistory = Nothing
		m_DomesticStatus = Nothing
		m_InsuranceHistory = Nothing
		m_VRHistory = Nothing
		m_AttendantHistory = Nothing
		m_TransportationHistory = Nothing
		m_dsMailingLists = Nothing
		m_AssisEquip = Nothing

		' Resets the baseline that Update compares a fresh load against.
		m_OriginalHashCode = 0

		m_iPersonID = 0
		m_sFirstName = ""
		m_sLastName = ""
		m_sAddress = ""
		m_sAddress2 = ""
		m_sCity = ""
		m_iStateID = 0
		m_sZipCode = ""
		m_sZip9 = ""
		m_iCountyID = 0
		m_bEZFlag = 0
		m_sWorkPhone = ""
		m_sExtension = ""
		m_sTTY = ""
		m_sFax = ""
		m_sCellPhone = ""
		m_sHomePhone = ""
		m_sEmail = ""
		m_sSSN = ""
		m_dDOB = Nothing
		m_iGender = 0
		m_iOrganizationID = 0
		m_iPositionID = 0
		m_iContactID = 0
		' The disability ID alone resets to Int32.MinValue rather than 0.
		m_iDisabilityID = Int32.MinValue
		m_bSevere = 0
		m_iEthnicID = 0
		m_bHispanic = 0
		m_iCommFormatID = 0
		m_bVeteran = 0
		m_bVoter = 0
		m_sNotes = ""
		m_sFNCODE = ""
		m_bEmployedFlag = 0
		m_iUserID = 0
		m_iSiteID = 0
		m_bILPCheck = 0
		m_bILPWaiver = 0
		m_bEnglishP = 0
		m_iSpecialLanguageID = 0
		m_iTitleID = 0
		m_iNewPID = 0
		m_brNew = 0
		m_brChange = 0
		m_iUpdateCounter = 0
		m_bEstimatedDOB = 0
		m_bcHomeless = 0
		m_bADP = 0

		' While the object counts as new, GetKeywords and GetMailingLists query with 0=1 and get
		' empty tables.
		m_bIsNew = True
	End Sub

	''' <summary>
	''' Returns False without touching the database when nothing has changed. Otherwise it writes
	''' the pending columns, resets the baseline, syncs keywords and mailing lists and returns True;
	''' any failure is rethrown, so False only ever means there was nothing to save.
	''' </summary>
	Public Function Update(Optional ByVal CheckForDifferences As Boolean = True) As Boolean Implements IDatabaseObject.Update
		Dim bReturn As Boolean = False
		If Not HasChanges Then Return False

		If (CheckForDifferences) Then
			'Try and check for any updates to the object since we loaded it that
			'we might overwrite... if there are changes, ask them if they want
			'to do this or not... throw the UnderlyingDataHasChangedException()
			Dim oTestc As cPerson = New cPerson(m_oDataClient, m_bIsReplica)
			' A second instance on the same data client reads the current row; if its hash differs
			' from the stored baseline, the row changed since it was read and the write is
			' refused.
			oTestc.Load(PersonID)
			If oTestc.GetHashCode <> m_OriginalHashCode Then
				Throw New UnderlyingDataHasChangedException()
			End If
		End If

		Try
			If m_bIsReplica Then
				' On a replica, a row not flagged as new is flagged as changed; a row already
				' flagged new keeps only that flag.
				If Not m_brNew Then rChange = True
			End If


			Dim sSQL As String
			Dim enu As IDictionaryEnumerator = Me.m_UpdateHash.GetEnumerator
			sSQL = "UPDATE [People] SET "
			' Each pending entry becomes "column=value, " in the enumerator's order. For example
			' {StateID: 5, DOB: DateTime.MinValue} with PersonID 12 gives "UPDATE [People] SET
			' StateID=5, DOB=null WHERE PersonID=12".
			While enu.MoveNext
				' Text is never taken for a number or a date, so a zip code that parses as a
				' number is written quoted.
				If IsNumeric(enu.Value) AndAlso Not TypeOf enu.Value Is String Then
					sSQL = sSQL & enu.Key & "=" & enu.Value & ", "
				ElseIf IsDate(enu.Value) AndAlso Not TypeOf enu.Value Is String Then
					' In VB a Date compared with Nothing equals DateTime.MinValue, so both unset
					' forms are written as SQL null; real dates go through the client's
					' FormatDate.
					If (enu.Value = Nothing) OrElse (enu.Value = DateTime.MinValue) Then
						sSQL = sSQL & enu.Key & "=null, "
					Else
						sSQL = sSQL & enu.Key & "=" & m_oDataClient.FormatDate(enu.Value) & ", "
					End If
				Else
					' Nothing and an empty string both store Null, so a cleared text field is
					' saved as Null rather than as an empty string.
					If (enu.Value Is Nothing) OrElse TryCast(enu.Value, String) = String.Empty Then
						sSQL = sSQL & enu.Key & "=Null" & ", "
					Else
						sSQL = sSQL & enu.Key & "=" & CDataClientBase.Quote(CType(enu.Value, String)) & ", "
					End If
				End If
			End While
			' Strips the final ", " the loop leaves behind.
			sSQL = sSQL.Remove((sSQL.Length - 2), 2)
			sSQL = sSQL & " WHERE PersonID=" & m_iPersonID

			m_oDataClient.ExecuteNonQuery(sSQL)

			'end of history - check for move-in/move-out
			CheckHousingHistory()

			' Pending changes are cleared only after the UPDATE and the housing check succeed, so
			' after a failure they are still there for a retry.
			m_UpdateHash.Clear()
			' From now on the baseline is the state just written, so the next Update compares
			' against it, with the phones and SSN in the digits-only form that Load gives them.
			TakePhonesAsLoaded()
			m_OriginalHashCode = ToString.GetHashCode

			' Keyword and mailing-list sync run after the main row is written, each in its own
			' transaction.
			UpdateKeywords()
			UpdateMailingLists()
			m_bIsNew = False
			bReturn = True
		Catch ex As Exception
			Throw ex
		End Try

		Return bReturn
	End Function

	''' <summary>
	''' Holds the phones and SSN in the digits-only form that Load gives them, so a baseline
	''' taken after a save matches the row as a reload reads it.
	''' </summary>
	Private Sub TakePhonesAsLoaded()
		m_sWorkPhone = StringFormatting.MakeNumeric(m_sWorkPhone)
		m_sExtension = StringFormatting.MakeNumeric(m_sExtension)
		m_sTTY = StringFormatting.MakeNumeric(m_sTTY)
		m_sFax = StringFormatting.MakeNumeric(m_sFax)
		m_sCellPhone = StringFormatting.MakeNumeric(m_sCellPhone)
		m_sHomePhone = StringFormatting.MakeNumeric(m_sHomePhone)
		m_sSSN = StringFormatting.MakeNumeric(m_sSSN)
	End Sub

	Private Sub UpdateKeywords()
		' Skipped for a person whose ID is 0 or below, and when keywords were never loaded, so
		' stored keyword rows stay as they are.
		If PersonID > 0 Then
			Dim rs As DataTableReader = Nothing
			If m_dsKeywords IsNot Nothing AndAlso m_dsKeywords.Tables.Count <> 0 Then
				Try
					' Duplicate KeywordIDs in the wanted set are collapsed first. Example: stored
					' {1,2} and wanted {2,3} put 1 in arrList for deletion and insert 3, while 2
					' is left alone.
					Dim dtKeywords As DataTable = CDataClientBase.SelectDTDistinct(m_dsKeywords.Tables(0), New String() {"KeywordID"})
					' The read, the inserts and the deletes share one transaction, which is rolled
					' back on any error.
					m_oDataClient.BeginTransaction()

					'Keywords that need to be removed from the junction table.
					Dim arrList As New ArrayList
					Dim ds As New DataSet
					m_oDataClient.DataAdapter("Select distinct KeywordID from [People-Keyword Junction] where KeywordID is not Null and PersonID = " & PersonID).Fill(ds)
					rs = ds.Tables(0).CreateDataReader
					While rs.Read
						'Test if the must not be there.
						If dtKeywords.Select("KeywordID = " & rs.Item("KeywordID")).Length = 0 Then
							arrList.Add(System.Convert.ToInt32(rs.Item("KeywordID")))
						End If
					End While
					rs.Close()
					rs = Nothing

					Dim iAdded As Int32 = 0
					If dtKeywords.Rows.Count > 0 Then
						'Keywords that have been added to the junction table.
						For Each dr As DataRow In dtKeywords.Rows
							' Null IDs in the wanted set are skipped; only IDs missing from the
							' stored rows are inserted, with rNew set from the replica flag as a
							' TriState.
							If IsDBNull(dr.Item("KeywordID")) = False Then
								If ds.Tables(0).Select("KeywordID = " & dr.Item("KeywordID")).Length = 0 Then
									'They must not be there.
									Dim sSQL As String = "INSERT INTO [People-Keyword Junction] (PersonID, KeywordID, rNew) VALUES (" & PersonID & ", " & dr.Item("KeywordID") & ", " & IIf(m_bIsReplica, TriState.True, TriState.False) & ")"
									iAdded += m_oDataClient.ExecuteNonQuery(sSQL)
								End If
							End If
						Next
					End If

					'Free the DataSet.
					ds.Dispose()

					' The IDs were copied into arrList earlier, so the deletes can run after the
					' DataSet is disposed.
					For Each Id As Int32 In arrList
						m_oDataClient.ExecuteNonQuery("DELETE FROM [People-Keyword Junction] WHERE PersonID = " & PersonID & " and KeywordID = " & Id)
					Next

					' After the commit, GetKeywords reloads the set from the database, so
					' m_dsKeywords matches what was stored and KeywordsChanged fires.
					If m_oDataClient.TransactionIsOpen Then m_oDataClient.CommitTransaction()
					Me.GetKeywords()
				Catch ex As Exception
					' Closes any open reader and rolls back before rethrowing, so a failed sync
					' leaves the junction table as it was.
					If rs IsNot Nothing Then rs.Close()
					If m_oDataClient.TransactionIsOpen Then m_oDataClient.RollBackTransaction()
					Throw ex
				End Try
			End If
		End If
	End Sub

	Private Sub UpdateMailingLists()
		' Follows the same steps as UpdateKeywords on [People-Mailing Junction], keyed by
		' MailingListID; it is skipped when the lists were never loaded or were dropped by Clear.
		If PersonID > 0 Then
			Dim rs As DataTableReader = Nothing
			If m_dsMailingLists IsNot Nothing AndAlso m_dsMailingLists.Tables.Count <> 0 Then
				Try
					' Example: stored {4} and wanted {4,7} insert 7 and delete nothing.
					Dim dtMailingLists As DataTable = CDataClientBase.SelectDTDistinct(m_dsMailingLists.Tables(0), New String() {"MailingListID"})
					m_oDataClient.BeginTransaction()

					'Mailing Lists that need to be removed from the junction table.
					Dim arrList As New ArrayList
					Dim ds As New DataSet
					m_oDataClient.DataAdapter("Select distinct MailingListID from [People-Mailing Junction] where MailingListID is not Null and PersonID = " & PersonID).Fill(ds)
					rs = ds.Tables(0).CreateDataReader
					While rs.Read
						'Test if the must not be there.
						If dtMailingLists.Select("MailingListID = " & rs.Item("MailingListID")).Length = 0 Then
							arrList.Add(System.Convert.ToInt32(rs.Item("MailingListID")))
						End If
					End While
					rs.Close()
					rs = Nothing

					Dim iAdded As Int32 = 0
					If dtMailingLists.Rows.Count > 0 Then
						'Mailing Lists that have been added to the junction table.
						For Each dr As DataRow In dtMailingLists.Rows
							If IsDBNull(dr.Item("MailingListID")) = False Then
								If ds.Tables(0).Select("MailingListID = " & dr.Item("MailingListID")).Length = 0 Then
									'They must not be there.
									Dim sSQL As String = "INSERT INTO [People-Mailing Junction] (PersonID, MailingListID, rNew) VALUES (" & PersonID & ", " & dr.Item("MailingListID") & ", " & IIf(m_bIsReplica, TriState.True, TriState.False) & ")"
									iAdded += m_oDataClient.ExecuteNonQuery(sSQL)
								End If
							End If
						Next
					End If

					'Free the DataSet.
					ds.Dispose()

					For Each Id As Int32 In arrList
						m_oDataClient.ExecuteNonQuery("DELETE FROM [People-Mailing Junction] WHERE PersonID = " & PersonID & " and MailingListID = " & Id)
					Next

					If m_oDataClient.TransactionIsOpen Then m_oDataClient.CommitTransaction()
					' Reloading after the commit refreshes m_dsMailingLists and raises
					' MailingListsChanged.
					Me.GetMailingLists()
				Catch ex As Exception
					If rs IsNot Nothing Then rs.Close()
					If m_oDataClient.TransactionIsOpen Then m_oDataClient.RollBackTransaction()
					Throw ex
				End Try
			End If
		End If
	End Sub

	Private Sub GetKeywords()
		' Disposes the old DataSet before replacing it; with no data client, m_dsKeywords stays
		' Nothing and UpdateKeywords then skips.
		If m_dsKeywords IsNot Nothing Then m_dsKeywords.Dispose()
		m_dsKeywords = Nothing

		If (m_oDataClient IsNot Nothing) Then
			Dim sds As New CBuildSQL
			' The inner join keeps only junction rows whose KeywordID exists in [Keywords].
			sds.SQL = "Select [People-Keyword Junction].KeywordID from [People-Keyword Junction] " _
					  & "INNER JOIN [Keywords] ON ([People-Keyword Junction].KeywordID = [Keywords].KeywordID)"

			If IsNew Then
				' "0=1" matches no row, giving a new person an empty table that already has the
				' KeywordID column.
				sds.AddItem("0=1")
			Else
				sds.AddItem("[People-Keyword Junction].PersonID = " & PersonID)
			End If

			m_dsKeywords = New DataSet
			m_oDataClient.DataAdapter(sds.SQL).Fill(m_dsKeywords)
			' The table name carries the ID, so person 12 gets "Keywords12".
			m_dsKeywords.Tables(0).TableName = "Keywords" & PersonID.ToString

			RaiseEvent KeywordsChanged(Me, New EventArgs)
		End If
	End Sub

	Private Sub GetMailingLists()
		If m_dsMailingLists IsNot Nothing Then m_dsMailingLists.Dispose()
		m_dsMailingLists = Nothing

		If (m_oDataClient IsNot Nothing) Then
			Dim sds As New CBuildSQL
			sds.SQL = "Select [People-Mailing Junction].MailingListID from [People-Mailing Junction] " _
					  & "INNER JOIN [Mailing List Codes] ON ([People-Mailing Junction].MailingListID = [Mailing List Codes].MailingListID)"

			If IsNew Then
				sds.AddItem("0=1")
			Else
				sds.AddItem("[People-Mailing Junction].MailingListID is not Null")
				sds.AddItem("[People-Mailing Junction].PersonID = " & PersonID)
			End If

			m_dsMailingLists = New DataSet
			m_oDataClient.DataAdapter(sds.SQL).Fill(m_dsMailingLists)
			' Person 12 gets "MailingLists12", in the same way as the keyword table.
			m_dsMailingLists.Tables(0).TableName = "MailingLists" & PersonID.ToString

			RaiseEvent MailingListsChanged(Me, New EventArgs)
		End If
	End Sub

	''' <summary>
	''' Deletes dependent rows table by table, with the People row last; any exception is rethrown,
	''' so False is never returned.
	''' </summary>
	Public Function Delete() As Boolean Implements IDatabaseObject.Delete
		Dim bReturn As Boolean = False
		Dim sSQL As String

		Try
			sSQL = "DELETE FROM [Consumer History] WHERE [Consumer History].PersonID=" & PersonID
			m_oDataClient.ExecuteNonQuery(sSQL)

			sSQL = "DELETE FROM [People-Services-Referrals Junction] WHERE [People-Services-Referrals Junction].PersonID=" & PersonID
			m_oDataClient.ExecuteNonQuery(sSQL)

			sSQL = "DELETE FROM [People-Keyword Junction] WHERE [People-Keyword Junction].PersonID=" & PersonID
			m_oDataClient.ExecuteNonQuery(sSQL)

			sSQL = "DELETE FROM [People-Mailing Junction] WHERE [People-Mailing Junction].PersonID=" & PersonID
			m_oDataClient.ExecuteNonQuery(sSQL)

			sSQL = "DELETE FROM [Consumer Goal History] WHERE [Consumer Goal History].PersonID=" & PersonID
			m_oDataClient.ExecuteNonQuery(sSQL)

			sSQL = "DELETE FROM [Intake History] WHERE [Intake History].PersonID=" & PersonID
			m_oDataClient.ExecuteNonQuery(sSQL)

			sSQL = "DELETE FROM [Service Requests] WHERE [Service Requests].PersonID=" & PersonID
			m_oDataClient.ExecuteNonQuery(sSQL)

			sSQL = "DELETE FROM [Housing History] WHERE PersonID=" & PersonID
			m_oDataClient.ExecuteNonQuery(sSQL)

			sSQL = "DELETE FROM [People] WHERE People.PersonID=" & PersonID
			m_oDataClient.ExecuteNonQuery(sSQL)

			' After the delete, the object counts as new again but keeps its field values.
			m_bIsNew = True
			bReturn = True
		Catch ex As Exception
			Throw ex
		End Try

		Return bReturn
	End Function

	Public Function Add() As Boolean Implements IDatabaseObject.Add
		' Passes True to the Boolean overload of Add.
		Return Add(True)
	End Function

End Class
