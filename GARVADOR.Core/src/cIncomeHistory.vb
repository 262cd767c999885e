' Maps one row of the [Income History] table, identified by HID, onto an object that can load,
' insert, update and delete that row, plus a shared query that totals a person's income in effect
' on a given date. Each property setter records the new value in m_UpdateHash under its column
' name, and Update turns those entries into the SET clause, so only edited columns are written.
' Load, Add and Update store a hash of the ToString text as a baseline. Update can reload the row
' and compare against that baseline to detect changes made elsewhere since the last read. With the
' replica flag set, Add marks rows with rNew and Update marks them with rChange.
Imports fenvibex.DataTools
Imports System.Text

Public Class cIncomeHistory
	Implements IDatabaseObject

	''' <summary>
	''' Hash of the ToString text as it was last loaded or saved. Update compares a fresh read of
	''' the row against it. Clear resets it to 0.
	''' </summary>
	Private m_OriginalHashCode As Integer
	''' <summary>
	''' Row key. Only Load (from the reader) and Add (from ExecuteInsert) assign it. It has no
	''' setter, so it never enters m_UpdateHash. A value of 0 means no row is attached.
	''' </summary>
	Private m_iHID As Integer = 0
	Private m_iPersonID As Integer = 0
	Private m_iIncomeID As Integer = 0
	Private m_dAmount As Decimal = 0.0
	''' <summary>
	''' Nothing for a Date is Date.MinValue. Add writes Null for it, and Update writes null for it,
	''' so an unset date is stored as NULL.
	''' </summary>
	Private m_dStartDate As Date = Nothing
	Private m_dEndDate As Date = Nothing
	Private m_sNotes As String = ""
	Private m_iGrantID As Integer = 0
	Private m_iUserID As Integer = 0
	Private m_iSiteID As Integer = 0
	Private m_brNew As Boolean = False
	Private m_brChange As Boolean = False


	''' <summary>
	''' When True, Add forces rNew on, and Update forces rChange on for rows whose rNew is still
	''' False.
	''' </summary>
	Private m_bIsReplica As Boolean = False

	Public Event PersonIDChanged As EventHandler
	Public Event IncomeIDChanged As EventHandler
	Public Event AmountChanged As EventHandler
	Public Event StartDateChanged As EventHandler
	Public Event EndDateChanged As EventHandler
	Public Event NotesChanged As EventHandler
	Public Event GrantIDChanged As EventHandler
	Public Event UserIDChanged As EventHandler
	Public Event SiteIDChanged As EventHandler
	Public Event rNewChanged As EventHandler
	Public Event rChangeChanged As EventHandler


#Region "Public Properties"

	''' <summary>
	''' Reports HID as the identity for IDatabaseObject callers.
	''' </summary>
	Public ReadOnly Property UniqueIdentifier() As Integer Implements IDatabaseObject.UniqueIdentifier
		Get
			Return HID
		End Get
	End Property


	Public ReadOnly Property HID() As Integer
		Get
			Return m_iHID
		End Get
	End Property


	''' <summary>
	''' Every setter follows this pattern: only a real change stores the value, records it in
	''' m_UpdateHash and raises the event. Setting a value back does not remove the entry: 5 → 7 → 5
	''' leaves PersonID=5 queued, so HasChanges stays True.
	''' </summary>
	Public Property PersonID() As Integer
		Get
			Return m_iPersonID
		End Get
		Set(ByVal Value As Integer)
			If m_iPersonID <> Value Then
				m_iPersonID = Value

				' We'll sort out INSERT vs UPDATE in the Update method
				If m_UpdateHash.ContainsKey("PersonID") Then
					m_UpdateHash("PersonID") = m_iPersonID
				Else
					m_UpdateHash.Add("PersonID", m_iPersonID)
				End If

				RaiseEvent PersonIDChanged(Me, New EventArgs)
			End If
		End Set
	End Property


	Public Property IncomeID() As Integer
		Get
			Return m_iIncomeID
		End Get
		Set(ByVal Value As Integer)
			If m_iIncomeID <> Value Then
				m_iIncomeID = Value

				' We'll sort out INSERT vs UPDATE in the Update method
				If m_UpdateHash.ContainsKey("IncomeID") Then
					m_UpdateHash("IncomeID") = m_iIncomeID
				Else
					m_UpdateHash.Add("IncomeID", m_iIncomeID)
				End If

				RaiseEvent IncomeIDChanged(Me, New EventArgs)
			End If
		End Set
	End Property


	Public Property Amount() As Decimal
		Get
			Return m_dAmount
		End Get
		Set(ByVal Value As Decimal)
			If m_dAmount <> Value Then
				m_dAmount = Value

				' We'll sort out INSERT vs UPDATE in the Update method
				If m_UpdateHash.ContainsKey("Amount") Then
					m_UpdateHash("Amount") = m_dAmount
				Else
					m_UpdateHash.Add("Amount", m_dAmount)
				End If

				RaiseEvent AmountChanged(Me, New EventArgs)
			End If
		End Set
	End Property


	Public Property StartDate() As Date
		Get
			Return m_dStartDate
		End Get
		Set(ByVal Value As Date)
			If m_dStartDate <> Value Then
				m_dStartDate = Value

				' We'll sort out INSERT vs UPDATE in the Update method
				If m_UpdateHash.ContainsKey("StartDate") Then
					m_UpdateHash("StartDate") = m_dStartDate
				Else
					m_UpdateHash.Add("StartDate", m_dStartDate)
				End If

				RaiseEvent StartDateChanged(Me, New EventArgs)
			End If
		End Set
	End Property


	Public Property EndDate() As Date
		Get
			Return m_dEndDate
		End Get
		Set(ByVal Value As Date)
			If m_dEndDate <> Value Then
				m_dEndDate = Value

				' We'll sort out INSERT vs UPDATE in the Update method
				If m_UpdateHash.ContainsKey("EndDate") Then
					m_UpdateHash("EndDate") = m_dEndDate
				Else
					m_UpdateHash.Add("EndDate", m_dEndDate)
				End If

				RaiseEvent EndDateChanged(Me, New EventArgs)
			End If
		End Set
	End Property


	Public Property Notes() As String
		Get
			Return m_sNotes
		End Get
		Set(ByVal Value As String)
			' VB string comparison treats Nothing and "" as equal, so assigning Nothing over "" is
			' not a change and queues nothing.
			If m_sNotes <> Value Then
				m_sNotes = Value

				' We'll sort out INSERT vs UPDATE in the Update method
				If m_UpdateHash.ContainsKey("Notes") Then
					m_UpdateHash("Notes") = m_sNotes
				Else
					m_UpdateHash.Add("Notes", m_sNotes)
				End If

				RaiseEvent NotesChanged(Me, New EventArgs)
			End If
		End Set
	End Property


	Public Property GrantID() As Integer
		Get
			Return m_iGrantID
		End Get
		Set(ByVal Value As Integer)
			If m_iGrantID <> Value Then
				m_iGrantID = Value

				' We'll sort out INSERT vs UPDATE in the Update method
				If m_UpdateHash.ContainsKey("GrantID") Then
					m_UpdateHash("GrantID") = m_iGrantID
				Else
					m_UpdateHash.Add("GrantID", m_iGrantID)
				End If

				RaiseEvent GrantIDChanged(Me, New EventArgs)
			End If
		End Set
	End Property


	Public Property UserID() As Integer
		Get
			Return m_iUserID
		End Get
		Set(ByVal Value As Integer)
			If m_iUserID <> Value Then
				m_iUserID = Value

				' We'll sort out INSERT vs UPDATE in the Update method
				If m_UpdateHash.ContainsKey("UserID") Then
					m_UpdateHash("UserID") = m_iUserID
				Else
					m_UpdateHash.Add("UserID", m_iUserID)
				End If

				RaiseEvent UserIDChanged(Me, New EventArgs)
			End If
		End Set
	End Property


	Public Property SiteID() As Integer
		Get
			Return m_iSiteID
		End Get
		Set(ByVal Value As Integer)
			If m_iSiteID <> Value Then
				m_iSiteID = Value

				' We'll sort out INSERT vs UPDATE in the Update method
				If m_UpdateHash.ContainsKey("SiteID") Then
					m_UpdateHash("SiteID") = m_iSiteID
				Else
					m_UpdateHash.Add("SiteID", m_iSiteID)
				End If

				RaiseEvent SiteIDChanged(Me, New EventArgs)
			End If
		End Set
	End Property


	''' <summary>
	''' The hash keys are used verbatim as column names in the UPDATE statement, so each key must
	''' match a column of [Income History].
	''' </summary>
	Public Property rNew() As Boolean
		Get
			Return m_brNew
		End Get
		Set(ByVal Value As Boolean)
			If m_brNew <> Value Then
				m_brNew = Value

				' We'll sort out INSERT vs UPDATE in the Update method
				If m_UpdateHash.ContainsKey("rNew") Then
					m_UpdateHash("rNew") = m_brNew
				Else
					m_UpdateHash.Add("rNew", m_brNew)
				End If

				RaiseEvent rNewChanged(Me, New EventArgs)
			End If
		End Set
	End Property


	Public Property rChange() As Boolean
		Get
			Return m_brChange
		End Get
		Set(ByVal Value As Boolean)
			If m_brChange <> Value Then
				m_brChange = Value

				' We'll sort out INSERT vs UPDATE in the Update method
				If m_UpdateHash.ContainsKey("rChange") Then
					m_UpdateHash("rChange") = m_brChange
				Else
					m_UpdateHash.Add("rChange", m_brChange)
				End If

				RaiseEvent rChangeChanged(Me, New EventArgs)
			End If
		End Set
	End Property


#End Region

	''' <summary>
	''' HID is saved first because Clear zeroes it. Reloading discards any unsaved edits. An object
	''' with HID 0 is left untouched.
	''' </summary>
	Public Sub ReLoad() Implements IDatabaseObject.ReLoad
		If Me.HID <> 0 Then
			Dim iHID As Integer = Me.HID
			Me.Clear()
			Me.Load(iHID)
		End If
	End Sub

	''' <summary>
	''' Derived from the ToString text, so two objects with identical field values hash alike. This
	''' is what lets the concurrency check in Update compare a fresh read with the stored baseline.
	''' </summary>
	Public Function GetHashCode() As Integer Implements IDatabaseObject.GetHashCode
		Return (Me.ToString).GetHashCode
	End Function

#Region "Private Variables"
	Private m_oDataClient As CDataClientBase
	''' <summary>
	''' Column name → pending value. An empty table means HasChanges is False and Update does
	''' nothing.
	''' </summary>
	Private m_UpdateHash As Hashtable
	Private m_bIsNew As Boolean
#End Region

	Public ReadOnly Property IsNew() As Boolean Implements IDatabaseObject.IsNew
		Get
			Return m_bIsNew
		End Get
	End Property

	Public ReadOnly Property HasChanges() As Boolean Implements IDatabaseObject.HasChanges
		Get
			Return (Me.m_UpdateHash.Count <> 0)
		End Get
	End Property

	''' <summary>
	''' Creates an empty object with IsNew True and baseline 0. The update table must exist before
	''' any setter runs, because setters write to it.
	''' </summary>
	Public Sub New(ByRef _oDataClient As CDataClientBase, ByRef _bIsReplica As Boolean)
		m_oDataClient = _oDataClient
		m_UpdateHash = New Hashtable
		m_bIsReplica = _bIsReplica
		m_bIsNew = True
		m_UpdateHash.Clear()
	End Sub

	''' <summary>
	''' PersonID, UserID and StartDate go through the setters, then the table is cleared, so
	''' HasChanges starts False. Add still inserts them because it reads the fields, not the table.
	''' </summary>
	Public Sub New(ByRef _oDataClient As CDataClientBase, ByRef _bIsReplica As Boolean, _PersonID As Integer, _UserID As Integer)
		m_oDataClient = _oDataClient
		m_UpdateHash = New Hashtable
		PersonID = _PersonID
		UserID = _UserID
		'Grabs the date and time to populate StartDate.
		StartDate = Now
		m_bIsReplica = _bIsReplica
		m_bIsNew = True
		m_UpdateHash.Clear()
	End Sub

	''' <summary>
	''' Returns False and leaves a cleared object (IsNew True) when no row matches. Values pass
	''' through the setters, so change events fire during loading, and the queued entries are
	''' discarded afterwards.
	''' </summary>
	Public Function Load(ByVal _HID As Integer) As Boolean Implements IDatabaseObject.Load
		Dim sSQL As String
		Dim drData As IDataReader = Nothing
		Dim bRetVal As Boolean = False

		Try
			' Clearing first means a NULL column keeps its default (0, "", MinValue) rather than a
			' value left from a previous record.
			Me.Clear()

			' _HID is an Integer, so concatenating it cannot add quoting or extra SQL text.
			sSQL = "SELECT * FROM [Income History] WHERE HID= " & _HID
			drData = m_oDataClient.ExecuteReader(sSQL)

			If (drData.Read()) Then
				If Not IsDBNull(drData("HID")) Then m_iHID = CType(drData("HID"), Integer)
				If Not IsDBNull(drData("PersonID")) Then Me.PersonID = CType(drData("PersonID"), Integer)
				If Not IsDBNull(drData("IncomeID")) Then Me.IncomeID = CType(drData("IncomeID"), Integer)
				If Not IsDBNull(drData("Amount")) Then Me.Amount = CType(drData("Amount"), Decimal)
				If Not IsDBNull(drData("StartDate")) Then Me.StartDate = CType(drData("StartDate"), Date)
				If Not IsDBNull(drData("EndDate")) Then Me.EndDate = CType(drData("EndDate"), Date)
				If Not IsDBNull(drData("Notes")) Then Me.Notes = CType(drData("Notes"), String)
				If Not IsDBNull(drData("GrantID")) Then Me.GrantID = CType(drData("GrantID"), Integer)
				If Not IsDBNull(drData("UserID")) Then Me.UserID = CType(drData("UserID"), Integer)
				If Not IsDBNull(drData("SiteID")) Then Me.SiteID = CType(drData("SiteID"), Integer)
				If Not IsDBNull(drData("rNew")) Then Me.rNew = CType(drData("rNew"), Boolean)
				If Not IsDBNull(drData("rChange")) Then Me.rChange = CType(drData("rChange"), Boolean)
				m_UpdateHash.Clear()
				' Taken after the table is cleared and every field is filled, so it reflects
				' exactly the row as read.
				m_OriginalHashCode = Me.ToString.GetHashCode
				m_bIsNew = False
				bRetVal = True
			End If

		Catch ex As Exception
			Throw ex
		Finally
			' Runs on success and on failure, so the reader is closed even when a cast above
			' throws.
			If Not IsNothing(drData) Then
				If Not drData.IsClosed Then
					drData.Close()
				End If
			End If
			drData = Nothing
		End Try

		Return bRetVal
	End Function


	''' <summary>
	''' Lists every field, one per line. Because GetHashCode hashes this text, adding or removing a
	''' line here changes what the concurrency check compares.
	''' </summary>
	Public Overrides Function ToString() As String Implements IDatabaseObject.ToString
		Dim stTemp As New System.Text.StringBuilder("")
		stTemp.Append("GARVADOR.Core::cIncomeHistory" & System.Environment.NewLine)
		stTemp.Append("HID: " & Me.HID & System.Environment.NewLine)
		stTemp.Append("PersonID: " & Me.PersonID & System.Environment.NewLine)
		stTemp.Append("IncomeID: " & Me.IncomeID & System.Environment.NewLine)
		stTemp.Append("Amount: " & Me.Amount & System.Environment.NewLine)
		stTemp.Append("StartDate: " & Me.StartDate & System.Environment.NewLine)
		stTemp.Append("EndDate: " & Me.EndDate & System.Environment.NewLine)
		stTemp.Append("Notes: " & Me.Notes & System.Environment.NewLine)
		stTemp.Append("GrantID: " & Me.GrantID & System.Environment.NewLine)
		stTemp.Append("UserID: " & Me.UserID & System.Environment.NewLine)
		stTemp.Append("SiteID: " & Me.SiteID & System.Environment.NewLine)
		stTemp.Append("rNew: " & Me.rNew & System.Environment.NewLine)
		stTemp.Append("rChange: " & Me.rChange & System.Environment.NewLine)

		Return stTemp.ToString
	End Function

	''' <summary>
	''' Writes the fields directly instead of through the setters, so no events fire and nothing is
	''' queued for update.
	''' </summary>
	Public Sub Clear() Implements IDatabaseObject.Clear
		If m_UpdateHash.Count > 0 Then m_UpdateHash.Clear()
		m_OriginalHashCode = 0
		m_iHID = 0
		Me.m_iPersonID = 0
		Me.m_iIncomeID = 0
		Me.m_dAmount = 0.0
		Me.m_dStartDate = Nothing
		Me.m_dEndDate = Nothing
		Me.m_sNotes = ""
		Me.m_iGrantID = 0
		Me.m_iUserID = 0
		Me.m_iSiteID = 0
		Me.m_brNew = False
		Me.m_brChange = False
		m_bIsNew = True
	End Sub

	''' <summary>
	''' Returns False without touching the database when nothing is queued. With
	''' CheckForDifferences, it throws UnderlyingDataHasChangedException if the row now hashes
	''' differently from the baseline taken at the last Load, Add or Update.
	''' </summary>
	Public Function Update(Optional ByVal CheckForDifferences As Boolean = True) As Boolean Implements IDatabaseObject.Update
		Dim sSQL As String
		Dim bRetVal As Boolean = False
		Dim oUpdateEnum As IDictionaryEnumerator

		If Me.HasChanges Then
			If CheckForDifferences Then
				Dim oNew As New cIncomeHistory(m_oDataClient, m_bIsReplica)
				oNew.Load(HID)
				If oNew.GetHashCode <> m_OriginalHashCode Then
					Throw New UnderlyingDataHasChangedException()
				End If
			End If

			Try
				' rChange is set through its setter, so it lands in m_UpdateHash before the
				' enumerator is taken below and is written in the same statement.
				If (m_bIsReplica = True) Then
					If m_brNew = False Then
						rChange = True
					End If
				End If

				'Extract a collection of changed items
				oUpdateEnum = m_UpdateHash.GetEnumerator

				sSQL = "UPDATE [Income History] SET "

				'Iterate through the hash adding them to the SQL
				While oUpdateEnum.MoveNext
					' Notes is kept out of the numeric and date tests, so a note such as "123" is
					' written as quoted text rather than a bare number. Numbers use invariant
					' culture, so 12.5 is written as 12.5 regardless of the local decimal
					' separator.
					If oUpdateEnum.Key <> "Notes" AndAlso IsNumeric(oUpdateEnum.Value) Then
						'Numbers
						sSQL = sSQL & oUpdateEnum.Key & " = " & Convert.ToString(oUpdateEnum.Value, System.Globalization.CultureInfo.InvariantCulture) & ", "
					ElseIf oUpdateEnum.Key <> "Notes" AndAlso IsDate(oUpdateEnum.Value) Then
						'Dates
						If oUpdateEnum.Value = Nothing OrElse oUpdateEnum.Value = Date.MinValue Then
							' A date cleared back to Nothing, which equals MinValue, becomes NULL.
							' For example, resetting EndDate yields "EndDate = null".
							sSQL = sSQL & oUpdateEnum.Key & " = null, "
						Else
							sSQL = sSQL & oUpdateEnum.Key & " = " & m_oDataClient.FormatDate(oUpdateEnum.Value) & ", "
						End If
					ElseIf (oUpdateEnum.Key = "Notes" AndAlso oUpdateEnum.Value = "") OrElse (TryCast(oUpdateEnum.Value, String) = String.Empty) Then
						'This block catches when users clear out the text area. We can't find out
						'about the change until they leave the control, so once they are done making
						'changes we need to check to see if the value is empty. If so, set it to NULL.
						sSQL = sSQL & oUpdateEnum.Key & " = null, "
					Else
						'All other fields
						sSQL = sSQL & oUpdateEnum.Key & " = " & CDataClientBase.Quote(oUpdateEnum.Value) & ", "
					End If
				End While
				' Trim the comma and space
				sSQL = sSQL.Remove(sSQL.Length - 2, 2)

				' Add the Where
				sSQL = sSQL & " WHERE HID=" & m_iHID

				' Execute The Query
				m_oDataClient.ExecuteNonQuery(sSQL)

				' After a save the row as stored becomes the new baseline for the next concurrency
				' check.
				m_UpdateHash.Clear()
				' The baseline is read back from the database rather than computed from this
				' object's fields, so it matches whatever a later Update will reload for
				' comparison.
				Dim oStored As New cIncomeHistory(m_oDataClient, m_bIsReplica)
				oStored.Load(m_iHID)
				m_OriginalHashCode = oStored.GetHashCode
				m_bIsNew = False
				bRetVal = True

			Catch ex As Exception
				Throw ex
			End Try
		End If

		Return bRetVal
	End Function

	''' <summary>
	''' Deletes by the current HID but keeps the HID and field values. Only IsNew returns to True.
	''' </summary>
	Public Function Delete() As Boolean Implements IDatabaseObject.Delete
		Dim sSQL As String
		Dim bRetVal As Boolean = False

		Try
			sSQL = "DELETE FROM [Income History] WHERE HID = " & Me.m_iHID
			m_oDataClient.ExecuteNonQuery(sSQL)

			Me.m_bIsNew = True
			bRetVal = True
		Catch ex As Exception
			Throw ex
		End Try

		Return bRetVal
	End Function

	''' <summary>
	''' Builds the INSERT from the fields, not from m_UpdateHash, so every column is written. On
	''' replica data, rNew is switched on first so the inserted row carries it.
	''' </summary>
	Public Function Add() As Boolean Implements IDatabaseObject.Add
		Dim sSQL As String
		Dim bRetVal As Boolean = False

		Try
			If (m_bIsReplica = True) Then
				rNew = True
			End If

			' The column list ends in ", " like the values list, and both are trimmed the same way
			' before the closing brackets are added.
			sSQL = "INSERT INTO [Income History] (PersonID, IncomeID, Amount, StartDate, EndDate, Notes, GrantID, UserID, SiteID, rNew, rChange, "
			' Trim the comma and space
			sSQL = sSQL.Remove(sSQL.Length - 2, 2)

			' Zero and unset values become Null. An Amount of 0 or an ID of 0 is stored as NULL,
			' and a False flag is written as 0. Notes equal to "" also count as Nothing in VB and
			' become Null.
			sSQL = sSQL & ") VALUES (" _
				& IIf(Not m_iPersonID = 0, m_iPersonID, "Null") & ", " _
				& IIf(Not m_iIncomeID = 0, m_iIncomeID, "Null") & ", " _
				& IIf(Not m_dAmount = Decimal.Zero, m_dAmount.ToString(System.Globalization.CultureInfo.InvariantCulture), "Null") & ", " _
				& IIf(Not m_dStartDate = CType(Nothing, Date), m_oDataClient.FormatDate(m_dStartDate), "Null") & ", " _
				& IIf(Not m_dEndDate = CType(Nothing, Date), m_oDataClient.FormatDate(m_dEndDate), "Null") & ", " _
				& IIf(Not m_sNotes = Nothing, CDataClientBase.Quote(m_sNotes), "Null") & ", " _
				& IIf(Not m_iGrantID = 0, m_iGrantID, "Null") & ", " _
				& IIf(Not m_iUserID = 0, m_iUserID, "Null") & ", " _
				& IIf(Not m_iSiteID = 0, m_iSiteID, "Null") & ", " _
				& IIf(m_brNew, m_brNew, "0") & ", " _
				& IIf(m_brChange, m_brChange, "0") & ", " _
				& ""
			' Trim the comma and space
			sSQL = sSQL.Remove(sSQL.Length - 2, 2)

			' Add the final VALUES bracket
			sSQL = sSQL & ")"

			' Execute the query and grab the newly created HID
			m_iHID = CInt(m_oDataClient.ExecuteInsert(sSQL))

			' After the insert the object behaves as a loaded row: nothing is pending, and the
			' baseline comes from re-reading the stored row by its new HID.
			m_bIsNew = False
			Me.m_UpdateHash.Clear()
			Dim oStored As New cIncomeHistory(m_oDataClient, m_bIsReplica)
			oStored.Load(m_iHID)
			m_OriginalHashCode = oStored.GetHashCode
			bRetVal = True

		Catch ex As Exception
			Throw (ex)
		End Try
		Return bRetVal
	End Function

	''' <summary>
	''' Totals Amount over the person's rows whose period covers asOfDate. A row counts if it
	''' started on or before that date and either has no EndDate or ends on or after it, with both
	''' bounds inclusive. For example, a row that ended the day before asOfDate is excluded.
	''' </summary>
	Public Shared Function GetIncomeAmount(ByRef dataClient As CDataClientBase, asOfDate As Date, PersonID As Integer) As Decimal
		Dim sSQL As String

		' Note that due to the way that IFs work, we have to sum across BOTH start and end dates.
		sSQL = "SELECT Sum(Amount) AS SumOfAmount From [Income History] " _
					& "WHERE (PersonID = " & PersonID.ToString & ") AND " _
							& "((StartDate <= " & dataClient.FormatDate(asOfDate) & " AND EndDate Is Null) " _
							& "OR (EndDate >= " & dataClient.FormatDate(asOfDate) & " AND StartDate <= " & dataClient.FormatDate(asOfDate) & "))"
		' PersonID is an Integer, and the dates are rendered by the data client's FormatDate, so
		' no raw text is concatenated into the query.
		Dim oValue As Object = dataClient.ExecuteScalar(sSQL)
		' SUM yields NULL when no row matches, and this maps that case, or a missing result, to a
		' total of 0.
		If IsDBNull(oValue) OrElse (oValue = Nothing) Then
			oValue = 0
		End If
		Return Convert.ToDecimal(oValue)

	End Function

End Class
