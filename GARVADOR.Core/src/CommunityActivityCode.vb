' Keeps one row of the [Community Activity Codes] table in memory and writes it back through a
' CDataClientBase. Load fills the fields, then clears the change log and stores a hash of ToString
' as the baseline. Each property setter then records its column and new value in m_UpdateHash.
' Update turns that log into an UPDATE keyed by the original ActivityID, after first reloading the
' row to confirm its hash still matches the baseline. Add inserts the row and Delete removes it.
Imports System.Text
Imports fenvibex.DataTools

Public Class CommunityActivityCode
	Implements IDatabaseObject
	Implements IComparable

	Public Event ActivityIDChanged As EventHandler
	Public Event ActivityChanged As EventHandler
	Public Event DescriptionChanged As EventHandler

	''' <summary>
	''' Reports the ID the row was last loaded or saved under, so an ActivityID that has been
	''' changed but not yet saved does not show here.
	''' </summary>
	Public ReadOnly Property UniqueIdentifier As Integer Implements IDatabaseObject.UniqueIdentifier
		Get
			Return m_iActivityIDOriginal
		End Get
	End Property

	' Data members
	Private m_OriginalHashCode As Integer = 0 ' Need to use the original data to figure out if the unsaved object data has changed outside of this object's methods
	''' <summary>
	''' Row key as last read from or written to the database; Update and Delete match rows on it,
	''' and Integer Nothing means 0, which ReLoad treats as nothing loaded.
	''' </summary>
	Private m_iActivityIDOriginal As Integer = Nothing
	Private m_iActivityID As Integer = Nothing
	Private m_sActivity As String = Nothing
	Private m_sDescription As String = Nothing
	Private m_oDataClient As CDataClientBase
	''' <summary>
	''' Maps a column name to its pending value for each field changed since the last Load, Update
	''' or Add; its count drives HasChanges and its entries become the SET clause.
	''' </summary>
	Private m_UpdateHash As Hashtable

	Public Sub ReLoad() Implements IDatabaseObject.ReLoad
		If m_iActivityIDOriginal <> Nothing Then
			' Clear zeroes m_iActivityIDOriginal, so the ID is copied out first and used to reload
			' the same row.
			Dim OldIDLoaded As Integer = m_iActivityIDOriginal
			Clear()
			Load(OldIDLoaded)
		End If
	End Sub

	''' <summary>
	''' Objects with the same original ID, Activity and Description hash alike; an ActivityID edit
	''' is not part of the hash until it is saved, because ToString prints the original ID.
	''' </summary>
	Public Function GetHashCode() As Integer Implements IDatabaseObject.GetHashCode
		Return ToString().GetHashCode() ' This is (pseudo)unique (with changed data) because the ToString method incorporates ALL of the data members
	End Function

	''' <summary>
	''' Orders by hash value rather than by Activity or ID, so the order has no meaning for display;
	''' any other type throws.
	''' </summary>
	Public Function CompareTo(obj As Object) As Integer Implements IComparable.CompareTo
		If TypeOf obj Is CommunityActivityCode Then
			Dim obj2 As CommunityActivityCode = DirectCast(obj, CommunityActivityCode)
			Return Me.GetHashCode().CompareTo(obj2.GetHashCode())
		Else
			Throw New Exception("object is not a CommunityActivityCode.")
		End If
	End Function

	Public Property ActivityID() As Integer
		Get
			Return m_iActivityID
		End Get
		Set(ByVal value As Integer)
			' Only a real change is logged and announced. A later change to the same field
			' overwrites its entry, so each column appears once in the UPDATE.
			If (m_iActivityID <> value) Then
				m_iActivityID = value
				If m_UpdateHash.ContainsKey("ActivityID") Then
					m_UpdateHash("ActivityID") = m_iActivityID
				Else
					m_UpdateHash.Add("ActivityID", m_iActivityID)
				End If
				RaiseEvent ActivityIDChanged(Me, New EventArgs())
			End If
		End Set
	End Property

	Public Property Activity() As String
		Get
			Return m_sActivity
		End Get
		Set(ByVal value As String)
			' VB string comparison treats Nothing and an empty string as equal, so assigning "" to
			' an unset field logs nothing.
			If (m_sActivity <> value) Then
				m_sActivity = value
				If m_UpdateHash.ContainsKey("Activity") Then
					m_UpdateHash("Activity") = m_sActivity
				Else
					m_UpdateHash.Add("Activity", m_sActivity)
				End If
				RaiseEvent ActivityChanged(Me, New EventArgs())
			End If
		End Set
	End Property

	Public Property Description() As String
		Get
			Return m_sDescription
		End Get
		Set(ByVal value As String)
			If (m_sDescription <> value) Then
				m_sDescription = value
				If m_UpdateHash.ContainsKey("Description") Then
					m_UpdateHash("Description") = m_sDescription
				Else
					m_UpdateHash.Add("Description", m_sDescription)
				End If
				RaiseEvent DescriptionChanged(Me, New EventArgs())
			End If
		End Set
	End Property

	Public ReadOnly Property IsNew As Boolean Implements IDatabaseObject.IsNew
		Get
			Return m_bIsNew
		End Get
	End Property
	Private m_bIsNew As Boolean

	Public ReadOnly Property HasChanges As Boolean Implements IDatabaseObject.HasChanges
		Get
			Return m_UpdateHash.Count > 0
		End Get
	End Property

	Public Sub New(ByRef oDataClient As CDataClientBase)
		m_oDataClient = oDataClient
		m_UpdateHash = New Hashtable()
		m_bIsNew = True
		' m_oDataClient must be set before this line because GetNewID queries the table; a fresh
		' object gets Max(ActivityID)+1, e.g. 13 when the highest stored ID is 12, and stays
		' marked new.
		m_iActivityID = GetNewID()
		m_iActivityIDOriginal = m_iActivityID
	End Sub

	''' <summary>
	''' Returns False when no row has the given ID, leaving the object cleared and new with ID 0; a
	''' database error is rethrown after the reader is closed.
	''' </summary>
	Public Function Load(_ActivityID As Integer) As Boolean Implements IDatabaseObject.Load
		Dim returnValue As Boolean = False
		Dim SQL As String = Nothing
		Dim oDR As IDataReader = Nothing
		Try
			Clear()
			SQL = "SELECT * FROM [Community Activity Codes] WHERE ActivityID = " & _ActivityID.ToString()
			oDR = m_oDataClient.ExecuteReader(SQL)
			' Only the first matching row is used.
			If oDR.Read() Then
				If Not IsDBNull(oDR("ActivityID")) Then m_iActivityID = CInt(oDR("ActivityID"))
				m_iActivityIDOriginal = m_iActivityID
				If Not IsDBNull(oDR("Activity")) Then
					' Assigning through the property setters logs these fields and raises the
					' change events, which is why the log is cleared below.
					Me.Activity = Convert.ToString(oDR("Activity"))
				End If
				If Not IsDBNull(oDR("Description")) Then
					Me.Description = Convert.ToString(oDR("Description"))
				End If

				'Clear the update log so we can track actions after loading the object
				m_UpdateHash.Clear()
				' Store the hashcode for the object after loading data to test if the underlying data has changed before updating
				m_OriginalHashCode = ToString.GetHashCode
				m_bIsNew = False
				returnValue = True
			End If
		Catch ex As Exception
			Throw ex
		Finally
			If Not oDR Is Nothing Then
				If Not oDR.IsClosed Then oDR.Close()
				oDR = Nothing
			End If
		End Try
		Return (returnValue)
	End Function

	''' <summary>
	''' Its output feeds GetHashCode, so adding a field here changes the baseline that Update
	''' compares against.
	''' </summary>
	Public Overrides Function ToString() As String Implements IDatabaseObject.ToString
		Dim s As New StringBuilder("CommunityActivityCode" & Environment.NewLine)
		s.Append("ActivityID: " & m_iActivityIDOriginal.ToString() & Environment.NewLine)
		s.Append("Activity: " & Me.Activity & Environment.NewLine)
		s.Append("Description: " & Me.Description & Environment.NewLine)
		Return s.ToString()
	End Function

	''' <summary>
	''' Fields are written directly, so no change events are raised while resetting to an empty, new
	''' object.
	''' </summary>
	Public Sub Clear() Implements IDatabaseObject.Clear
		If m_UpdateHash.Count > 0 Then
			m_UpdateHash.Clear()
		End If
		m_OriginalHashCode = 0

		'Clear all the data
		m_iActivityID = Nothing
		m_iActivityIDOriginal = Nothing
		m_sActivity = Nothing
		m_sDescription = Nothing
		m_bIsNew = True
	End Sub

	''' <summary>
	''' Returns False without writing when nothing is pending. It also returns False when the UPDATE
	''' does not hit exactly one row, and the pending changes are then kept. With
	''' CheckForDifferences set to False, the stored row is overwritten without comparison.
	''' </summary>
	Public Function Update(Optional ByVal CheckForDifferences As Boolean = True) As Boolean Implements IDatabaseObject.Update
		Dim bSuccess As Boolean = False

		If Me.HasChanges Then

			If CheckForDifferences Then
				' Check to see if the underlying data has changed 
				Dim tempObj As IDatabaseObject = Activator.CreateInstance(Me.GetType, m_oDataClient)
				tempObj.Load(m_iActivityIDOriginal)
				' If the loaded version is different from the original version, we have a problem
				If tempObj.GetHashCode <> m_OriginalHashCode Then
					Throw New UnderlyingDataHasChangedException
				End If
			End If

			Try
				' Hashtable order is not fixed, so the SET columns come out in any order. This
				' class only stores Integer and String values, so its own setters reach only the
				' numeric and string branches.
				Dim en As IDictionaryEnumerator = m_UpdateHash.GetEnumerator
				Dim sSQL As String = ""
				While en.MoveNext()
					If sSQL.Length > 0 Then sSQL += ", "
					If TypeOf en.Value Is Date Then
						If en.Value = Nothing OrElse CDate(en.Value) = Nothing Then
							sSQL += en.Key.ToString & " = null"
						Else
							sSQL += en.Key.ToString & " = " & m_oDataClient.FormatDate(Convert.ToDateTime(en.Value))
						End If
					ElseIf TypeOf en.Value Is Boolean Then
						sSQL += en.Key.ToString & " = " & CStr(IIf(Boolean.Parse(en.Value.ToString), "1", "0"))
					ElseIf CDataClientBase.IsNumeric(en.Value) AndAlso Not TypeOf en.Value Is String Then
						sSQL += en.Key.ToString & " = " & Convert.ToString(en.Value)
					ElseIf (en.Key.ToString = "Notes" AndAlso en.Value.ToString = "") OrElse Convert.ToString(en.Value) = String.Empty Then
						sSQL += en.Key.ToString & " = null"
					Else
						sSQL += en.Key.ToString & " = " & CDataClientBase.Quote(Convert.ToString(en.Value))
					End If
				End While

				' Matching on the original ID lets a changed ActivityID move the row: setting it
				' from 5 to 7 gives SET ActivityID = 7 WHERE ActivityID = 5, after which the
				' original becomes 7.
				sSQL += " WHERE ActivityID = " & m_iActivityIDOriginal.ToString
				' Try to update the database, if a record is actually updated (1 record affected) then save the changes
				If m_oDataClient.ExecuteNonQuery("UPDATE [Community Activity Codes] SET " & sSQL) = 1 Then
					'Be sure to update our original with the new new values now that we've saved them
					m_iActivityIDOriginal = m_iActivityID

					'Clear the update log since we just update this data
					m_UpdateHash.Clear()
					' The new baseline comes from the values just written, so the next Update
					' compares against them.
					m_OriginalHashCode = ToString.GetHashCode
					m_bIsNew = False
					bSuccess = True
				End If
			Catch ex As Exception
				Throw ex
			End Try
		End If

		Return bSuccess
	End Function

	Public Function Delete() As Boolean Implements IDatabaseObject.Delete
		Dim bSuccess As Boolean = False
		Try
			Dim sSQL As String = "DELETE FROM [Community Activity Codes] WHERE ActivityID = " & m_iActivityIDOriginal.ToString
			bSuccess = (m_oDataClient.ExecuteNonQuery(sSQL) = 1)
			' The object is marked new whatever the affected count, and its field values stay in
			' place so Add can insert them again.
			m_bIsNew = True
		Catch ex As Exception
			Throw ex
		End Try

		Return bSuccess
	End Function

	Public Function Add() As Boolean Implements IDatabaseObject.Add
		Dim bSuccess As Boolean = False
		Try
			' An ID of 0, or one already in the table, is replaced by Max+1, because the ID picked
			' at construction is not reserved and another insert may have used it.
			If m_iActivityID = Nothing OrElse IDExists(m_oDataClient, m_iActivityID) Then
				m_iActivityID = GetNewID()
			End If
			' A field that is Nothing or empty is inserted as Null; other values pass through
			' CDataClientBase.Quote.
			Dim sSQL As String = "INSERT INTO [Community Activity Codes] " &
			"(ActivityID, Activity, Description) VALUES (" &
			m_iActivityID.ToString & ", " & IIf(m_sActivity <> Nothing, CDataClientBase.Quote(m_sActivity), "Null") & ", " &
			IIf(m_sDescription <> Nothing, CDataClientBase.Quote(m_sDescription), "Null") & ")"

			' Only a single inserted row commits the ID and clears pending changes; otherwise the
			' object stays new and the method returns False.
			If m_oDataClient.ExecuteNonQuery(sSQL) = 1 Then
				m_iActivityIDOriginal = m_iActivityID
				m_bIsNew = False
				m_UpdateHash.Clear()
				m_OriginalHashCode = ToString.GetHashCode
				bSuccess = True
			End If
		Catch ex As Exception
			Throw ex
		End Try
		Return bSuccess
	End Function

	''' <summary>
	''' Shared, so callers can test an ID without an instance; a DBNull count is read as 0, and any
	''' positive count means the ID is taken.
	''' </summary>
	Public Shared Function IDExists(ByRef _DataClient As CDataClientBase, _id As Integer) As Boolean
		Dim iValue As Object = _DataClient.ExecuteScalar("select count(ActivityID) from [Community Activity Codes] where ActivityID = " + _id.ToString)
		If IsDBNull(iValue) Then iValue = 0
		Return Convert.ToInt64(iValue) > 0
	End Function

	Private Function GetNewID() As Integer
		Dim iValue As Object = m_oDataClient.ExecuteScalar("select Max(ActivityID) from [Community Activity Codes]")
		If IsDBNull(iValue) Then iValue = 0
		' An empty table gives DBNull from Max, so the first ID is 1.
		Return Convert.ToInt32(iValue) + 1
	End Function
End Class
