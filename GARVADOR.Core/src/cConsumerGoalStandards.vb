' Represents one row of the Consumer Goal Standards table and saves it through a shared data
' client. Property setters record each changed column in a hashtable keyed by column name, and
' Update turns that table into an UPDATE statement. Load, Add and Update clear the table and take
' a hash of ToString as the baseline for spotting edits made elsewhere. Update and Delete target
' the current StandardGoalID, which is zero until Load or Add sets it.
Imports fenvibex.DataTools
Imports System.Text

Public Class cConsumerGoalStandards
		Implements IDatabaseObject
	''' <summary>
	''' Hash of ToString taken after the last Load, Add or successful Update; Update compares a
	''' fresh copy's hash with it.
	''' </summary>
	Private m_OriginalHashCode As Integer = 0
	Private m_iStandardGoalID As Integer = 0
	Private m_sGoalType As String = ""
	Private m_iGoalCode As Integer = 0
	Private m_iAccessCode As Integer = 0
	''' <summary>
	''' Backs the Boolean Active property with an Integer, so True is held as -1 and False as 0, and
	''' those numbers are what Update and Add write.
	''' </summary>
	Private m_bActive As Integer = 0
	Private m_sDescription As String = ""
	'Change notifications
	Public Event GoalTypeChanged As EventHandler
	Public Event GoalCodeChanged As EventHandler
	Public Event AccessCodeChanged As EventHandler
	Public Event DescriptionChanged As EventHandler
	Public Event ActiveChanged As EventHandler
	'Reference to DataClient
	Dim m_oDataClient As CDataClientBase
	''' <summary>
	''' Pending changes as column name to new value; a key appears at most once, so repeated edits
	''' to one property give a single SET clause.
	''' </summary>
	Dim m_UpdateHash As Hashtable
	Dim m_bIsNew As Boolean

	Public ReadOnly Property UniqueIdentifier() As Integer Implements IDatabaseObject.UniqueIdentifier
		Get
			Return StandardGoalID
		End Get
	End Property

	''' <summary>
	''' The ID is copied first because Clear resets it to zero; an object whose ID is zero is left
	''' as it is.
	''' </summary>
	Public Sub ReLoad() Implements IDatabaseObject.ReLoad
		If StandardGoalID <> 0 Then
			Dim iID As Integer = StandardGoalID
			Clear()
			Load(iID)
		End If
	End Sub

	Public Function GetHashCode() As Integer Implements IDatabaseObject.GetHashCode
		Return ToString.GetHashCode
	End Function


	'Properties To Expose The Data
	Public ReadOnly Property StandardGoalID() As Integer
		Get
			Return m_iStandardGoalID
		End Get
	End Property

	Public Property GoalType() As String
		Get
			Return m_sGoalType
		End Get
		Set(value As String)
			' Only a real change is recorded and announced; setting a value back to what was
			' loaded still leaves its entry, so HasChanges stays True.
			If m_sGoalType <> value Then
				m_sGoalType = value
				If m_UpdateHash.ContainsKey("GoalType") Then
					m_UpdateHash.Item("GoalType") = m_sGoalType
				Else
					m_UpdateHash.Add("GoalType", m_sGoalType)
				End If
				RaiseEvent GoalTypeChanged(Me, New EventArgs())
			End If
		End Set
	End Property

	Public Property GoalCode() As Integer
		Get
			Return m_iGoalCode
		End Get
		Set(value As Integer)
			If m_iGoalCode <> value Then
				m_iGoalCode = value
				If m_UpdateHash.ContainsKey("GoalCode") Then
					m_UpdateHash.Item("GoalCode") = m_iGoalCode
				Else
					m_UpdateHash.Add("GoalCode", m_iGoalCode)
				End If
				RaiseEvent GoalCodeChanged(Me, New EventArgs())
			End If
		End Set
	End Property

	Public Property AccessCode() As Integer
		Get
			Return m_iAccessCode
		End Get
		Set(value As Integer)
			If m_iAccessCode <> value Then
				m_iAccessCode = value
				If m_UpdateHash.ContainsKey("AccessCode") Then
					m_UpdateHash.Item("AccessCode") = m_iAccessCode
				Else
					m_UpdateHash.Add("AccessCode", m_iAccessCode)
				End If
				RaiseEvent AccessCodeChanged(Me, New EventArgs())
			End If
		End Set
	End Property

	Public Property Description() As String
		Get
			Return m_sDescription
		End Get
		Set(value As String)
			If m_sDescription <> value Then
				m_sDescription = value
				If m_UpdateHash.ContainsKey("Description") Then
					m_UpdateHash.Item("Description") = m_sDescription
				Else
					m_UpdateHash.Add("Description", m_sDescription)
				End If
				RaiseEvent DescriptionChanged(Me, New EventArgs())
			End If
		End Set
	End Property

	Public Property Active() As Boolean
		Get
			Return m_bActive
		End Get
		Set(value As Boolean)
			If m_bActive <> value Then
				m_bActive = value
				If m_UpdateHash.ContainsKey("Active") Then
					m_UpdateHash.Item("Active") = m_bActive
				Else
					m_UpdateHash.Add("Active", m_bActive)
				End If
				RaiseEvent ActiveChanged(Me, New EventArgs())
			End If
		End Set
	End Property


	Public ReadOnly Property IsNew() As Boolean Implements IDatabaseObject.IsNew
		Get
			Return m_bIsNew
		End Get
	End Property

	Public ReadOnly Property HasChanges() As Boolean Implements IDatabaseObject.HasChanges
		Get
			Return (m_UpdateHash.Count <> 0)
		End Get
	End Property

	'Constructor
	Public Sub New(ByRef _oDataClient As CDataClientBase)
		m_oDataClient = _oDataClient
		m_UpdateHash = New Hashtable
		m_bIsNew = True
	End Sub

	''' <summary>
	''' Clears first and returns True only when a row with that ID exists; otherwise the object
	''' stays cleared and marked new.
	''' </summary>
	Public Function Load(ByVal _StandardGoalID As Integer) As Boolean Implements IDatabaseObject.Load
		Dim bSuccess As Boolean = False
		Dim SQL As String
		Dim IDR As IDataReader = Nothing
		Try
			Me.Clear()
			' Populate with Data from the Database
			SQL = "SELECT * FROM [Consumer Goal Standards] WHERE StandardGoalID= " & _StandardGoalID
			IDR = m_oDataClient.ExecuteReader(SQL)
			If IDR.Read Then
				If Not IsDBNull(IDR("StandardGoalID")) Then
					m_iStandardGoalID = IDR("StandardGoalID")
				End If
				If Not IsDBNull(IDR("GoalType")) Then
					' Values go through the setters, so listeners see change events for every
					' field that differs from the cleared defaults during a load.
					Me.GoalType = IDR("GoalType")
				End If
				If Not IsDBNull(IDR("GoalCode")) Then
					Me.GoalCode = IDR("GoalCode")
				End If
				If Not IsDBNull(IDR("AccessCode")) Then
					Me.AccessCode = IDR("AccessCode")
				End If
				If Not IsDBNull(IDR("Description")) Then
					Me.Description = IDR("Description")
				End If
				If Not IsDBNull(IDR("Active")) Then
					Me.Active = IDR("Active")
				End If
				' Drops what the setters just recorded so loaded values don't count as pending
				' changes, then fixes the concurrency baseline.
				m_UpdateHash.Clear()
				m_OriginalHashCode = Me.ToString.GetHashCode
				m_bIsNew = False
				bSuccess = True
			End If

		Catch ex As Exception
			Throw ex
		Finally
			If Not IDR Is Nothing AndAlso Not IDR.IsClosed Then
				IDR.Close()
			End If
			IDR = Nothing
		End Try
		Return bSuccess
	End Function

	''' <summary>
	''' Doubles as the fingerprint behind GetHashCode and the concurrency check, so any field added
	''' here also takes part in detecting outside edits.
	''' </summary>
	Public Overrides Function ToString() As String Implements IDatabaseObject.ToString
		Dim sb As New StringBuilder("GARVADOR.Core::cConsumerGoalStandards" & Environment.NewLine)
		sb.Append("StandardGoalID: " & StandardGoalID & Environment.NewLine)
		sb.Append("GoalType: " & GoalType & Environment.NewLine)
		sb.Append("GoalCode: " & GoalCode & Environment.NewLine)
		sb.Append("AccessCode: " & AccessCode & Environment.NewLine)
		sb.Append("Description: " & Description & Environment.NewLine)
		sb.Append("Active: " & Active & Environment.NewLine)
		Return sb.ToString
	End Function

	''' <summary>
	''' Resets every field directly, so no change events are raised, and marks the object new.
	''' </summary>
	Public Sub Clear() Implements IDatabaseObject.Clear
		If m_UpdateHash.Count > 0 Then
			m_UpdateHash.Clear()
		End If
		m_OriginalHashCode = 0
		m_iStandardGoalID = 0
		m_sGoalType = ""
		m_iGoalCode = 0
		m_iAccessCode = 0
		m_sDescription = ""
		m_bActive = 0
		m_bIsNew = True
	End Sub

	''' <summary>
	''' Returns False without touching the database when no column changed. With
	''' CheckForDifferences, the stored row is reloaded and its hash compared to the baseline, and a
	''' mismatch throws UnderlyingDataHasChangedException; for example, a Description edited
	''' elsewhere since Load changes ToString and so the hash.
	''' </summary>
	Public Function Update(Optional ByVal CheckForDifferences As Boolean = True) As Boolean Implements IDatabaseObject.Update
		Dim bSuccess As Boolean = False
		If HasChanges() Then
			' Check for Differences
			If CheckForDifferences Then
				Dim oTempOriginal As New cConsumerGoalStandards(m_oDataClient)
				oTempOriginal.Load(StandardGoalID)
				If oTempOriginal.GetHashCode() <> m_OriginalHashCode Then
					Throw New UnderlyingDataHasChangedException
				End If
			End If

			' Proceed with the Update
			Try

				Dim SQL As String
				Dim oEnumer As IDictionaryEnumerator = m_UpdateHash.GetEnumerator
				SQL = "UPDATE [Consumer Goal Standards] SET "
				While oEnumer.MoveNext
					' Each pending value is written by its runtime type: integers bare, dates
					' formatted by the client or null when unset, strings quoted, and an empty
					' string as null, so Description set to "" sends Description = null.
					If TypeOf oEnumer.Value Is Integer Then
						SQL &= (oEnumer.Key & " = " & oEnumer.Value & ", ")
					ElseIf TypeOf oEnumer.Value Is DateTime Then
						If oEnumer.Value = Nothing Or oEnumer.Value = DateTime.MinValue Then
							SQL &= (oEnumer.Key & " = null, ")
						Else
							SQL &= (oEnumer.Key & " = " & m_oDataClient.FormatDate(oEnumer.Value) & ", ")
						End If
					ElseIf (oEnumer.Key = "Notes" AndAlso oEnumer.Value = "") OrElse oEnumer.Value = String.Empty Then
						SQL &= (oEnumer.Key & " = null, ")
					Else
						SQL &= (oEnumer.Key & " = " & CDataClientBase.Quote(oEnumer.Value) & ", ")
					End If
				End While

				' Remove the Trailing Comma from the SQL
				SQL = SQL.Remove(SQL.Length - 2, 2)

				' Finish the SQL Statement
				SQL &= " WHERE StandardGoalID=" & m_iStandardGoalID

				'Execute the SQL Statement; a row no longer there keeps the changes
				If m_oDataClient.ExecuteNonQuery(SQL) <> 1 Then Return False

				'Reset the Hash Table and get the new Hash Code
				m_UpdateHash.Clear()
				' Reached only when exactly one row was affected; the new baseline reflects the
				' saved state, so a later Update compares against it.
				m_OriginalHashCode = Me.ToString.GetHashCode
				m_bIsNew = False
				bSuccess = True
			Catch ex As Exception
				Throw ex
			End Try
		End If
		Return bSuccess
	End Function


	''' <summary>
	''' Removes the row for the current ID and marks the object new, but keeps its field values; the
	''' affected row count is not checked, so True comes back even when no row matched.
	''' </summary>
	Public Function Delete() As Boolean Implements IDatabaseObject.Delete
		Dim bSuccess As Boolean = False
		Try
			Dim SQL As String
			' Perform the Delete
			SQL = "DELETE FROM [Consumer Goal Standards] WHERE StandardGoalID = " & m_iStandardGoalID
			m_oDataClient.ExecuteNonQuery(SQL)
			m_bIsNew = True
			bSuccess = True
		Catch ex As Exception
			Throw ex
		End Try
		Return bSuccess
	End Function


	''' <summary>
	''' Inserts all five data columns from the current fields, whatever is pending, then keeps the
	''' ID that ExecuteInsert returns.
	''' </summary>
	Public Function Add() As Boolean Implements IDatabaseObject.Add
		Dim bSuccess As Boolean = False
		Try
			'Begin the SQL Statement
			Dim SQL As String

			SQL = "INSERT INTO [Consumer Goal Standards] (GoalType, GoalCode, AccessCode, Description, Active, "
			' Remove the Trailing Comma from the SQL
			SQL = SQL.Remove(SQL.Length - 2, 2)
			' VB treats "" as equal to Nothing and Nothing as 0 for an Integer, so an empty
			' GoalType or Description and an AccessCode of 0 go in as Null, while GoalCode is
			' always quoted, even when 0.
			SQL = SQL & ") VALUES (" & IIf(m_sGoalType <> Nothing, CDataClientBase.Quote(m_sGoalType), "Null") & ", " & CDataClientBase.Quote(m_iGoalCode.ToString) & ", " & IIf(m_iAccessCode <> Nothing, CDataClientBase.Quote(m_iAccessCode.ToString), "Null") & ", " & IIf(m_sDescription <> Nothing, CDataClientBase.Quote(m_sDescription), "Null") & ", " & m_bActive & ", " & ""

			' Remove the Trailing Comma from the SQL, then close it
			SQL = SQL.Remove(SQL.Length - 2, 2)
			SQL &= ")"

			' Perform the Insert and get the Id it gave
			m_iStandardGoalID = m_oDataClient.ExecuteInsert(SQL)
			' The object now mirrors the inserted row, so pending changes are dropped and the
			' baseline is taken from this state, new ID included.
			m_bIsNew = False
			'Reset the Hash Table and get the new Hash Code
			m_UpdateHash.Clear()
			m_OriginalHashCode = Me.ToString.GetHashCode()
			bSuccess = True
		Catch ex As Exception
			Throw ex
		End Try
		Return bSuccess
	End Function


End Class
