' Maps rows of the CommunityActivityHistory table to objects, and sets of row IDs to a collection.
' Each property setter records the changed column and its new value in m_UpdateHash. Update turns
' that hash into an UPDATE statement for just those columns, while Add inserts all five data
' columns and reads back the new ID. Load, Add and Update each end by emptying the hash and
' storing a hash of the ToString text, so a later Update can reload the row and refuse to write if
' it no longer matches. The collection class runs an ID query and registers each ID with its base,
' using LoadObject to build the object for an ID.
Option Explicit On

Imports fenvibex.DataTools

Public Class cMICommunityActivityHistory
	Implements IDatabaseObject

	''' <summary>
	''' Hash of the ToString text taken at the last Load, Add or Update; Clear resets it to 0.
	''' </summary>
	Private m_OriginalHashCode As Integer = 0

	Private m_iID As Integer = 0
	Private m_iReportID As Integer = 0
	Private m_iPriorityServiceAreaID As Integer = 0
	Private m_iCommunityActivityID As Integer = 0
	Private m_iHours As Integer = 0
	Private m_iEntities As Integer = 0

	Public Event ReportIDChanged As EventHandler
	Public Event PriorityServiceAreaIDChanged As EventHandler
	Public Event CommunityActivityIDChanged As EventHandler
	Public Event HoursChanged As EventHandler
	Public Event EntitiesChanged As EventHandler

	Private m_oDataClient As CDataClientBase
	''' <summary>
	''' Column name to pending value for each property changed since the last Load, Add or Update;
	''' its count alone drives HasChanges.
	''' </summary>
	Private m_UpdateHash As Hashtable
	''' <summary>
	''' True after construction, Clear and Delete; False once Load finds the row or Add or Update
	''' succeeds.
	''' </summary>
	Private m_bIsNew As Boolean

	Public ReadOnly Property UniqueIdentifier As Integer Implements IDatabaseObject.UniqueIdentifier
		Get
			Return ID
		End Get
	End Property

	Public Sub ReLoad() Implements IDatabaseObject.ReLoad
		If ID = 0 Then Exit Sub
		' The ID is copied first because Clear sets m_iID to 0.
		Dim iID = ID
		Clear()
		Load(iID)
	End Sub

	''' <summary>
	''' Built from the ToString text, so it changes whenever any field or the ID changes; the
	''' concurrency check in Update relies on this.
	''' </summary>
	Public Shadows Function GetHashCode() As Integer Implements IDatabaseObject.GetHashCode
		Return ToString.GetHashCode()
	End Function

	''' <summary>
	''' Only Load and Add assign the ID; no setter exists.
	''' </summary>
	Public ReadOnly Property ID() As Integer
		Get
			Return m_iID
		End Get
	End Property
	Public Property ReportID() As Integer
		Get
			Return m_iReportID
		End Get
		Set(ByVal value As Integer)
			' Assigning the current value does nothing, so no column is marked and no event fires;
			' a second change to the same column replaces its pending value.
			If m_iReportID = value Then Exit Property
			m_iReportID = value
			If m_UpdateHash.ContainsKey("ReportID") Then
				m_UpdateHash.Item("ReportID") = m_iReportID
			Else
				m_UpdateHash.Add("ReportID", m_iReportID)
			End If
			RaiseEvent ReportIDChanged(Me, New System.EventArgs())
		End Set
	End Property
	Public Property PriorityServiceAreaID() As Integer
		Get
			Return m_iPriorityServiceAreaID
		End Get
		Set(ByVal value As Integer)
			If m_iPriorityServiceAreaID = value Then Exit Property
			m_iPriorityServiceAreaID = value
			If m_UpdateHash.ContainsKey("PriorityServiceAreaID") Then
				m_UpdateHash.Item("PriorityServiceAreaID") = m_iPriorityServiceAreaID
			Else
				m_UpdateHash.Add("PriorityServiceAreaID", m_iPriorityServiceAreaID)
			End If
			RaiseEvent PriorityServiceAreaIDChanged(Me, New System.EventArgs())
		End Set
	End Property
	Public Property CommunityActivityID() As Integer
		Get
			Return m_iCommunityActivityID
		End Get
		Set(ByVal value As Integer)
			If m_iCommunityActivityID = value Then Exit Property
			m_iCommunityActivityID = value
			If m_UpdateHash.ContainsKey("CommunityActivityID") Then
				m_UpdateHash.Item("CommunityActivityID") = m_iCommunityActivityID
			Else
				m_UpdateHash.Add("CommunityActivityID", m_iCommunityActivityID)
			End If
			RaiseEvent CommunityActivityIDChanged(Me, New System.EventArgs())
		End Set
	End Property
	Public Property Hours() As Integer
		Get
			Return m_iHours
		End Get
		Set(ByVal value As Integer)
			If m_iHours = value Then Exit Property
			m_iHours = value
			If m_UpdateHash.ContainsKey("Hours") Then
				m_UpdateHash.Item("Hours") = m_iHours
			Else
				m_UpdateHash.Add("Hours", m_iHours)
			End If
			RaiseEvent HoursChanged(Me, New System.EventArgs())
		End Set
	End Property
	Public Property Entities() As Integer
		Get
			Return m_iEntities
		End Get
		Set(ByVal value As Integer)
			If m_iEntities = value Then Exit Property
			m_iEntities = value
			If m_UpdateHash.ContainsKey("Entities") Then
				m_UpdateHash.Item("Entities") = m_iEntities
			Else
				m_UpdateHash.Add("Entities", m_iEntities)
			End If
			RaiseEvent EntitiesChanged(Me, New System.EventArgs())
		End Set
	End Property
	Public ReadOnly Property IsNew() As Boolean Implements IDatabaseObject.IsNew
		Get
			Return m_bIsNew
		End Get
	End Property

	Public ReadOnly Property HasChanges() As Boolean Implements IDatabaseObject.HasChanges
		Get
			Return m_UpdateHash.Count <> 0
		End Get
	End Property

	Public Sub New(ByRef _oDataClient As CDataClientBase)
		m_oDataClient = _oDataClient
		m_UpdateHash = New Hashtable
		m_bIsNew = True
	End Sub

	''' <summary>
	''' Returns True only when the row exists; otherwise the object stays cleared with ID 0 and
	''' IsNew True.
	''' </summary>
	Public Function Load(ByVal _ID As Integer) As Boolean Implements IDatabaseObject.Load
		Dim bReturn As Boolean = False
		Dim SQL As String
		Dim dataReader As IDataReader = Nothing
		Try
			Clear()
			SQL = "SELECT * FROM [CommunityActivityHistory] WHERE ID = " & _ID
			dataReader = m_oDataClient.ExecuteReader(SQL)
			If dataReader.Read() Then
				If Not IsDBNull(dataReader("ID")) Then m_iID = CInt(dataReader("ID"))
				If Not IsDBNull(dataReader("ReportID")) Then ReportID = CInt(dataReader("ReportID"))
				If Not IsDBNull(dataReader("PriorityServiceAreaID")) Then PriorityServiceAreaID = CInt(dataReader("PriorityServiceAreaID"))
				If Not IsDBNull(dataReader("CommunityActivityID")) Then CommunityActivityID = CInt(dataReader("CommunityActivityID"))
				If Not IsDBNull(dataReader("Hours")) Then Hours = CInt(dataReader("Hours"))
				If Not IsDBNull(dataReader("Entities")) Then Entities = CInt(dataReader("Entities"))
				
				m_UpdateHash.Clear()
				' This baseline is what Update compares a fresh reload against.
				m_OriginalHashCode = Me.ToString.GetHashCode
				m_bIsNew = False
				bReturn = True
			End If
		Catch ex As Exception
			Throw ex
		Finally
			' The reader is closed whether the query succeeded, found no row or threw.
			If Not dataReader Is Nothing AndAlso Not dataReader.IsClosed Then dataReader.Close()
			dataReader = Nothing
		End Try
		Return bReturn
	End Function
	''' <summary>
	''' Any field added to this text becomes part of the concurrency check, since GetHashCode hashes
	''' it.
	''' </summary>
	Public Overrides Function ToString() As String Implements IDatabaseObject.ToString
		Dim sb As New System.Text.StringBuilder("GARVADOR.Core::cMICommunityActivityHistory" & System.Environment.NewLine)
		sb.Append("ID: " & ID & System.Environment.NewLine)
		sb.Append("ReportID: " & ReportID & System.Environment.NewLine)
		sb.Append("PriorityServiceAreaID: " & PriorityServiceAreaID & System.Environment.NewLine)
		sb.Append("CommunityActivityID: " & CommunityActivityID & System.Environment.NewLine)
		sb.Append("Hours: " & Hours & System.Environment.NewLine)
		sb.Append("Entities: " & Entities & System.Environment.NewLine)
		Return sb.ToString
	End Function

	''' <summary>
	''' Fields are assigned directly rather than through the setters, so no Changed events fire and
	''' nothing is marked as pending.
	''' </summary>
	Public Sub Clear() Implements IDatabaseObject.Clear
		If m_UpdateHash.Count > 0 Then m_UpdateHash.Clear()
		m_OriginalHashCode = 0
		m_iID = 0
		m_iReportID = 0
		m_iPriorityServiceAreaID = 0
		m_iCommunityActivityID = 0
		m_iHours = 0
		m_iEntities = 0
		m_bIsNew = True
	End Sub

	''' <summary>
	''' With nothing pending it returns False without touching the database.
	''' </summary>
	Public Function Update(Optional ByVal CheckForDifferences As Boolean = True) As Boolean Implements IDatabaseObject.Update
		Dim bReturn As Boolean = False
		Dim SQL As String
		If HasChanges Then
			If CheckForDifferences Then 'determine if the underlying data has changed by comparing the database hash code with our original hash code.
				' A fresh copy of the row is loaded and its text hash compared with the stored
				' baseline. A row changed by another writer, or deleted (leaving the copy cleared
				' with ID 0), gives different text and raises UnderlyingDataHasChangedException
				' before anything is written.
				Dim oCheckForDifferences As New cMICommunityActivityHistory(m_oDataClient)
				oCheckForDifferences.Load(ID)
				If oCheckForDifferences.GetHashCode <> m_OriginalHashCode Then
					Throw New UnderlyingDataHasChangedException
				End If
			End If
			Try
				' Column order follows Hashtable enumeration, not the order of assignment. With
				' Hours set to 12 and Entities to 3 on row 5, the result is for example "UPDATE
				' [CommunityActivityHistory] SET Hours = 12, Entities = 3 WHERE ID=5".
				Dim enumerator As IDictionaryEnumerator = m_UpdateHash.GetEnumerator()
				SQL = "UPDATE [CommunityActivityHistory] SET "
				While enumerator.MoveNext()
					' Every value this class puts in the hash is an Integer, so each pair here
					' takes the numeric branch.
					If IsNumeric(enumerator.Value) Then 'determine if the value is numeric (do not change the query if the value is numeric)
						SQL &= enumerator.Key & " = " & enumerator.Value & ", " 'field = value,
					ElseIf IsDate(enumerator.Value) Then
						If enumerator.Value = Nothing OrElse enumerator.Value = Date.MinValue Then
							SQL &= enumerator.Key & " = null, " 'set field to null because the value hasn't been specified
						Else
							SQL &= enumerator.Key & " = " & m_oDataClient.FormatDate(enumerator.Value) & ", "
						End If
					ElseIf enumerator.Key = "Notes" AndAlso enumerator.Value = "" OrElse enumerator.Value = String.Empty Then
						SQL &= enumerator.Key & " = null, " 'set field to null because the value hasn't been specified
					Else 'otherwise, the value is a string and needs to be quoted.
						SQL &= enumerator.Key & " = " & CDataClientBase.Quote(CStr(enumerator.Value)) & ", " 'field = 'value',
					End If
				End While

				SQL = SQL.Remove(SQL.Length - 2, 2) 'remove the last comma, otherwise we'ed have a syntax error in our update statement
				SQL &= " WHERE ID=" & m_iID
				m_oDataClient.ExecuteNonQuery(SQL)
				' Pending changes are dropped and the baseline is retaken, so the next checked
				' Update compares against what was just written.
				m_UpdateHash.Clear()
				m_OriginalHashCode = Me.ToString.GetHashCode
				m_bIsNew = False
				bReturn = True
			Catch ex As Exception
				Throw ex
			End Try
		End If
		Return bReturn
	End Function

	''' <summary>
	''' Only IsNew changes; the ID and field values are kept, so a following Add would insert them
	''' again as a new row.
	''' </summary>
	Public Function Delete() As Boolean Implements IDatabaseObject.Delete
		Dim bReturn As Boolean = False
		Dim SQL As String
		Try
			SQL = "DELETE FROM [CommunityActivityHistory] WHERE ID = " & m_iID
			m_oDataClient.ExecuteNonQuery(SQL)

			m_bIsNew = True
			bReturn = True
		Catch ex As Exception
			Throw ex
		End Try
		Return bReturn
	End Function

	''' <summary>
	''' Inserts every data column whatever IsNew or the pending changes say.
	''' </summary>
	Public Function Add() As Boolean Implements IDatabaseObject.Add
		Dim bReturn As Boolean = False
		Dim SQL As String
		Try
			' The column list ends with ", " like the value list, and both are trimmed the same
			' way.
			SQL = "INSERT INTO [CommunityActivityHistory] (" & _
				"ReportID, PriorityServiceAreaID, CommunityActivityID, Hours, Entities, "
			SQL = SQL.Remove(SQL.Length - 2, 2)
			' A field equal to 0 is written as Null, because Nothing for an Integer is 0. ReportID
			' 7, PriorityServiceAreaID 0, CommunityActivityID 4, Hours 10, Entities 2 gives
			' "VALUES (7, Null, 4, 10, 2)".
			SQL &= ") VALUES (" & _
				IIf(m_iReportID <> Nothing, m_iReportID, "Null") & ", " & _
				IIf(m_iPriorityServiceAreaID <> Nothing, m_iPriorityServiceAreaID, "Null") & ", " & _
				IIf(m_iCommunityActivityID <> Nothing, m_iCommunityActivityID, "Null") & ", " & _
				IIf(m_iHours <> Nothing, m_iHours, "Null") & ", " & _
				IIf(m_iEntities <> Nothing, m_iEntities, "Null") & ", " & _
			""
			SQL = SQL.Remove(SQL.Length - 2, 2) 'remove the last comma, otherwise we'ed have a syntax error in our update statement
			SQL &= ")"
			' The new record's ID is read back with the insert, so another client's new row is
			' never taken for it.
			m_iID = CInt(m_oDataClient.ExecuteInsert(SQL))

			' The row is now stored, so the object is marked as not new and the current values
			' become the baseline for the next checked Update.
			m_bIsNew = False
			m_UpdateHash.Clear()
			m_OriginalHashCode = Me.ToString.GetHashCode
			bReturn = True
		Catch ex As Exception
			Throw ex
		End Try
		Return bReturn
	End Function
End Class
''' <summary>
''' Holds IDs of CommunityActivityHistory rows and builds each object through LoadObject.
''' </summary>
Public Class cColMICommunityActivityHistory
	Inherits CollectionOnDemand(Of cMICommunityActivityHistory)
	Dim m_oDataClient As CDataClientBase
	Public Sub New(ByRef _oDataClient As CDataClientBase)
		m_oDataClient = _oDataClient
	End Sub
	''' <summary>
	''' Load's result is ignored, so an ID with no row yields a cleared object whose ID is 0.
	''' </summary>
	Protected Overrides Function LoadObject(ByVal id As Integer) As cMICommunityActivityHistory
		Dim oObj As New cMICommunityActivityHistory(m_oDataClient)
		oObj.Load(id)
		Return oObj
	End Function
	Public Function CollectAll() As Boolean
		Dim oBuildSQL As New CBuildSQL
		oBuildSQL.SQL = "SELECT [ID] FROM [CommunityActivityHistory]"
		Return Me.Collect(oBuildSQL.SQL)
	End Function

	Public Function CollectbyReportID(ByVal _ReportID As Integer) As Boolean
		Dim oBuildSQL As New CBuildSQL
		' The report ID is an Integer, so it is appended as a plain number.
		oBuildSQL.SQL = "SELECT [ID] FROM [CommunityActivityHistory] where ReportID =" & _ReportID
		Return Me.Collect(oBuildSQL.SQL)
	End Function
	Public Function CollectbyReportIDAndPriorityServiceAreaID(ByVal _ReportID As Integer, ByVal _PriorityServiceAreaID As Integer) As Boolean
		Dim oBuildSQL As New CBuildSQL
		oBuildSQL.SQL = "SELECT [ID] FROM [CommunityActivityHistory] where ReportID =" & _ReportID & " And PriorityServiceAreaID = " & _PriorityServiceAreaID
		Return Me.Collect(oBuildSQL.SQL)
	End Function
	''' <summary>
	''' Runs the query into a DataSet and registers the value in the first column of each row as an
	''' ID. Returns True when all rows were added; errors are closed off and rethrown.
	''' </summary>
	Private Function Collect(ByVal _SQL As String) As Boolean
		Dim oDS As New DataSet
		Dim oDTR As DataTableReader = Nothing
		Dim bReturn As Boolean = False
		Try
			m_oDataClient.DataAdapter(_SQL).Fill(oDS)
			' Every query passed in must select [ID] as its first column, as the Collect methods
			' above do.
			If oDS.Tables(0).Columns(0).ColumnName <> "ID" Then Throw New Exception("In collecting records for a CollectionOnDemand(Of cMICommunityActivityHistory), the primary key [ID] must be the first field found in the result set.")
			oDTR = oDS.Tables(0).CreateDataReader
			Do While oDTR.Read
				Me.AddID(CInt(oDTR(0)))
			Loop
			oDTR.Close()
			bReturn = True
		Catch ex As Exception
			If Not IsNothing(oDTR) Then oDTR.Close()
			Throw ex
		Finally
			' The DataSet is disposed on success and on failure.
			oDS.Dispose()
		End Try
		Return bReturn
	End Function
End Class
