' Holds one row of the [People-Referrals-Orgs Junction] table in memory and reads, inserts,
' updates and deletes it through the supplied data client. Each property setter records a changed
' value in m_UpdateHash, so HasChanges and Update work only from fields touched since the last
' Load, Add or Update. Each of those three calls empties that table and stores the ToString hash
' in m_OriginalHashCode. Update compares that stored hash with a fresh read of the same row to
' detect changes made elsewhere. On a replica, Add sets rNew and Update sets rChange on records
' not flagged new.
Imports System.Text
Imports fenvibex.DataTools

Public Class cReferralStaff
	Implements IDatabaseObject

	Public ReadOnly Property UniqueIdentifier() As Integer Implements fenvibex.DataTools.IDatabaseObject.UniqueIdentifier
		Get
			Return PKID
		End Get
	End Property
	Public Sub ReLoad() Implements fenvibex.DataTools.IDatabaseObject.ReLoad
		' A PKID of Nothing means 0, so an unsaved record is not reloaded. The key is copied first
		' because Clear resets it.
		If PKID <> Nothing Then
			Dim iPKID As Integer = PKID
			Clear()
			Load(iPKID)
		End If
	End Sub
	
	''' <summary>
	''' The hash comes from the ToString text, so two records with equal field values hash alike.
	''' Update relies on this to compare a fresh copy with m_OriginalHashCode.
	''' </summary>
	Public Overloads Function GetHashCode() As Integer Implements fenvibex.DataTools.IDatabaseObject.GetHashCode
		Return Me.ToString.GetHashCode
	End Function

       ''' <summary>
       ''' Snapshot of the ToString hash taken after each Load, Add and Update. Update uses it as
       ''' the baseline for its concurrency check.
       ''' </summary>
       Private m_OriginalHashCode As Integer = 0

       Private m_iHID As Int32 = 0
       Private m_iPersonID As Int32 = 0
       Private m_dRequestDate As DateTime = Nothing
       Private m_dEndDate As DateTime = Nothing
       Private m_brNew As Boolean = False

       Private m_brChange As Boolean = False

       Private m_iPKID As Int32 = 0
       Public Event HIDChanged As EventHandler
       Public Event PersonIDChanged As EventHandler
       Public Event OrganizationIDChanged As EventHandler
       Public Event RequestDateChanged As EventHandler
       Public Event EndDateChanged As EventHandler
       Public Event rNewChanged As EventHandler
       Public Event rChangeChanged As EventHandler
       Private m_oDataClient As CDataClientBase
       ''' <summary>
       ''' Maps column name to new value for each field set since the last Load, Add or Update.
       ''' Update turns exactly these entries into the SET list.
       ''' </summary>
       Private m_UpdateHash As Hashtable
       Private m_bIsReplica As Boolean = False
       Private m_bIsNew As Boolean
       Public Property HID() As Int32
           Get
               Return m_iHID
           End Get
           Set(value As Int32)
               ' An unchanged value is ignored, so setting a field to its current value neither
               ' marks the record changed nor raises the event. The same pattern is repeated by
               ' every writable property below.
               If m_iHID <> value Then
                   m_iHID = value
                   If m_UpdateHash.ContainsKey("HID") Then
                       m_UpdateHash.Item("HID") = m_iHID
                   Else
                       m_UpdateHash.Add("HID", m_iHID)
                   End If
                   RaiseEvent HIDChanged(Me, New EventArgs)

               End If

           End Set
       End Property
       Public Property PersonID() As Int32
           Get
               Return m_iPersonID
           End Get
           Set(value As Int32)
               If m_iPersonID <> value Then
                   m_iPersonID = value
                   If m_UpdateHash.ContainsKey("PersonID") Then
                       m_UpdateHash.Item("PersonID") = m_iPersonID
                   Else
                       m_UpdateHash.Add("PersonID", m_iPersonID)
                   End If
                   RaiseEvent PersonIDChanged(Me, New EventArgs)
               End If

           End Set
       End Property

       Public Property RequestDate() As DateTime
           Get
               Return m_dRequestDate
           End Get
           Set(value As DateTime)
               If m_dRequestDate <> value Then
                   m_dRequestDate = value
                   If m_UpdateHash.ContainsKey("RequestDate") Then
                       m_UpdateHash.Item("RequestDate") = m_dRequestDate
                   Else
                       m_UpdateHash.Add("RequestDate", m_dRequestDate)
                   End If
                   RaiseEvent RequestDateChanged(Me, New EventArgs)
               End If
           End Set
       End Property

       Public Property EndDate() As DateTime
           Get
               Return m_dEndDate
           End Get
           Set(value As DateTime)
               If m_dEndDate <> value Then
                   m_dEndDate = value
                   If m_UpdateHash.ContainsKey("EndDate") Then
                       m_UpdateHash.Item("EndDate") = m_dEndDate
                   Else
                       m_UpdateHash.Add("EndDate", m_dEndDate)
                   End If
                   RaiseEvent EndDateChanged(Me, New EventArgs)
               End If
           End Set
       End Property
       '/// <datafield>rNew</datafield>
       Public Property rNew() As Boolean
           Get
               Return m_brNew
           End Get
           Set(value As Boolean)
               If m_brNew <> value Then
                   m_brNew = value
                   If m_UpdateHash.ContainsKey("rNew") Then
                       m_UpdateHash.Item("rNew") = m_brNew
                   Else
                       m_UpdateHash.Add("rNew", m_brNew)
                   End If
                   RaiseEvent rNewChanged(Me, New EventArgs)
               End If
           End Set
       End Property


       '/// <datafield>rChange</datafield>
       Public Property rChange() As Boolean
           Get
               Return m_brChange
           End Get
           Set(value As Boolean)
               If m_brChange <> value Then
                   m_brChange = value
                   If m_UpdateHash.ContainsKey("rChange") Then
                       m_UpdateHash.Item("rChange") = m_brChange
                   Else
                       m_UpdateHash.Add("rChange", m_brChange)
                   End If
                   RaiseEvent rChangeChanged(Me, New EventArgs)
               End If
           End Set
       End Property


       '/// <datafield>PKID</datafield>
       Public ReadOnly Property PKID() As Int32
           Get
               Return m_iPKID
           End Get
       End Property

       '/// <datafield>IsNew</datafield>
       Public ReadOnly Property IsNew() As Boolean Implements fenvibex.DataTools.IDatabaseObject.IsNew
           Get
               Return m_bIsNew
           End Get
       End Property

       '/// <datafield>HasChanges</datafield>
       Public ReadOnly Property HasChanges() As Boolean Implements fenvibex.DataTools.IDatabaseObject.HasChanges
           Get
               Return m_UpdateHash.Count <> 0
           End Get
       End Property

       Public Sub New(ByRef _oDataClient As CDataClientBase, ByRef _bIsReplica As Boolean)
		' set the database transaction object
		m_oDataClient = _oDataClient
		' create our hash table for identifying updated data fields
		m_UpdateHash = New Hashtable
		' Set the replica flag.
		m_bIsReplica = _bIsReplica
		' by default, we are a new object
		m_bIsNew = True
	End Sub


	''' <summary>
	''' Writes the field directly, not through the property, so the HID does not count as a pending
	''' change. HasChanges stays False until another field is set.
	''' </summary>
	Public Sub New(ByRef _oDataClient As CDataClientBase, ByRef _bIsReplica As Boolean, ByVal _HID As Integer)
		Me.New(_oDataClient, _bIsReplica)
		m_iHID = _HID
	End Sub

	''' <summary>
	''' Returns False and leaves the record cleared and new when no row has the key. Clear runs
	''' first so that the setters below see default values.
	''' </summary>
	Public Function Load(ByVal _PKID As Int32) As Boolean Implements IDatabaseObject.Load
		Dim bResult As Boolean = False
		Dim sSQL As String
		Dim oDataReader As IDataReader = Nothing

		Try
			Clear()
			sSQL = "SELECT * FROM [People-Referrals-Orgs Junction] WHERE PKID= " & _PKID

			oDataReader = m_oDataClient.ExecuteReader(sSQL)

			If oDataReader.Read Then

				' Values go through the property setters, so they fill m_UpdateHash and raise
				' change events. A column that is null, or equal to the cleared default, keeps its
				' default value.
				If Not IsDBNull(oDataReader("HID")) Then HID = oDataReader("HID")

				If Not IsDBNull(oDataReader("PersonID")) Then PersonID = oDataReader("PersonID")

				If Not IsDBNull(oDataReader("RequestDate")) Then RequestDate = oDataReader("RequestDate")
				If Not IsDBNull(oDataReader("EndDate")) Then EndDate = oDataReader("EndDate")

				If Not IsDBNull(oDataReader("rNew")) Then rNew = oDataReader("rNew")
				If Not IsDBNull(oDataReader("rChange")) Then rChange = oDataReader("rChange")

				If Not IsDBNull(oDataReader("PKID")) Then m_iPKID = oDataReader("PKID")

				' Discards the entries the setters just added, so a freshly loaded record reports
				' no changes. The snapshot is then taken from the loaded values.
				m_UpdateHash.Clear()
				m_OriginalHashCode = Me.ToString.GetHashCode
				m_bIsNew = False

				bResult = True

			End If

		Catch ex As Exception

			Throw ex
		Finally

			If oDataReader IsNot Nothing Then

				If Not oDataReader.IsClosed Then oDataReader.Close()
			End If
               oDataReader = Nothing

           End Try

		Return bResult

	End Function


	''' <summary>
	''' Builds one labelled line per field, including PKID, and ends with a newline. GetHashCode and
	''' the concurrency snapshot depend on this exact text, so changing the format changes every
	''' stored hash.
	''' </summary>
	Public Overrides Function toString() As String Implements IDatabaseObject.ToString

           Dim s As StringBuilder = New StringBuilder("GARVADOR.Core::cReferralStaff" & System.Environment.NewLine)

           s.Append("HID: " & HID & System.Environment.NewLine)
           s.Append("PersonID: " & PersonID & System.Environment.NewLine)

           s.Append("RequestDate: " & RequestDate & System.Environment.NewLine)
           s.Append("EndDate: " & EndDate & System.Environment.NewLine)

           s.Append("rNew: " & rNew & System.Environment.NewLine)
           s.Append("rChange: " & rChange & System.Environment.NewLine)

           s.Append("PKID: " & PKID & System.Environment.NewLine)

           Return s.ToString

       End Function

       ''' <summary>
       ''' Numeric fields become 0, the dates Date.MinValue and the flags False. The record is
       ''' marked new, and pending changes and the snapshot are dropped.
       ''' </summary>
       Public Sub Clear() Implements IDatabaseObject.Clear

           If m_UpdateHash.Count > 0 Then m_UpdateHash.Clear()

           m_OriginalHashCode = Nothing

           m_iHID = Nothing
           m_iPersonID = Nothing
           m_dRequestDate = Nothing
           m_dEndDate = Nothing
           m_brNew = Nothing

           m_brChange = Nothing

           m_iPKID = Nothing

           m_bIsNew = True
       End Sub

       ''' <summary>
       ''' Returns False without touching the database when nothing has been set since the last load
       ''' or save.
       ''' </summary>
       Public Overloads Function Update(Optional CheckForDifferences As Boolean = True) As Boolean Implements fenvibex.DataTools.IDatabaseObject.Update
           Dim bResult As Boolean = False

           If HasChanges Then

               If CheckForDifferences Then

                   ' Re-reads the row by PKID and compares its hash with the snapshot. A row
                   ' changed by someone else since it was loaded raises
                   ' UnderlyingDataHasChangedException before anything is written.
                   Dim o As cReferralStaff = New cReferralStaff(m_oDataClient, m_bIsReplica)
                   o.Load(Me.PKID)

                   If o.GetHashCode <> m_OriginalHashCode Then _
					Throw New UnderlyingDataHasChangedException
               End If

               ' On a replica, setting rChange here, before the enumerator is created, puts it
               ' into m_UpdateHash so it is written with this update. Records already flagged rNew
               ' are left alone.
               Try
                   ' Set the change flag before updating.
                   If m_bIsReplica AndAlso Not m_brNew Then rChange = True

                   Dim sSQL As String
                   Dim oEnumerator As IDictionaryEnumerator = m_UpdateHash.GetEnumerator

                   sSQL = "UPDATE [People-Referrals-Orgs Junction] SET "

                   While oEnumerator.MoveNext

                       ' Numbers are written bare. Dates equal to Nothing or MinValue, and empty
                       ' strings, become SQL null. Other dates go through FormatDate and other
                       ' values through Quote.
                       If IsNumeric(oEnumerator.Value) Then
                           sSQL &= oEnumerator.Key & " = " & oEnumerator.Value & ", "
                       ElseIf IsDate(oEnumerator.Value) Then
                           If oEnumerator.Value = Nothing OrElse oEnumerator.Value = Date.MinValue Then
                               sSQL &= oEnumerator.Key & " = null, "
                           Else
                               sSQL &= oEnumerator.Key & " = " & m_oDataClient.FormatDate(oEnumerator.Value) & ", "

                           End If
                       ElseIf (oEnumerator.Key = "Notes" AndAlso oEnumerator.Value = "") OrElse TryCast(oEnumerator.Value, String) = String.Empty Then
                           sSQL &= oEnumerator.Key & " = null, "
                       Else
                           sSQL &= oEnumerator.Key & " = " & CDataClientBase.Quote(oEnumerator.Value) & ", "
                       End If
                   End While
                   ' Drops the trailing ", " left by the last SET entry. HasChanges guarantees
                   ' there is at least one entry.
                   sSQL = sSQL.Remove(sSQL.Length - 2, 2)
                   sSQL &= " WHERE PKID=" & m_iPKID

                   m_oDataClient.ExecuteNonQuery(sSQL)

                   m_UpdateHash.Clear()

                   m_OriginalHashCode = Me.ToString.GetHashCode

                   m_bIsNew = False

                   bResult = True

               Catch ex As Exception

                   Throw ex

               End Try

           End If

           Return bResult

       End Function

	''' <summary>
	''' Deletes by the current PKID and marks the record new, but its field values and PKID stay as
	''' they were.
	''' </summary>
	Public Function Delete() As Boolean Implements IDatabaseObject.Delete
		Dim bResult As Boolean = False

		Try
			Dim sSQL As String
			sSQL = "DELETE FROM [People-Referrals-Orgs Junction] WHERE PKID = " & m_iPKID
			m_oDataClient.ExecuteNonQuery(sSQL)
			m_bIsNew = True

			bResult = True

		Catch ex As Exception

			Throw ex
		End Try

		Return bResult
	End Function

	''' <summary>
	''' The replica flag is set before the checks and the insert, so the inserted row carries rNew =
	''' True.
	''' </summary>
	Public Function Add() As Boolean Implements IDatabaseObject.Add
		Dim bResult As Boolean = False


		Try
			' Set the new flag if this is a replica.
			If m_bIsReplica Then rNew = True

			' You can't save the Referral to Staff without a PersonID

			If m_iPersonID = 0 Then Throw New Exception("You must set the PersonID before saving a new Referral to Staff.")
			' A PersonID or HID of 0 counts as unset and stops the insert before any SQL is sent.
			If m_iHID = 0 Then Throw New Exception("You must set the HID before saving a new Referral to Staff.")

			Dim sSQL As String
			sSQL = "INSERT INTO [People-Referrals-Orgs Junction] (HID, PersonID, RequestDate, EndDate, rNew, rChange, "

			' Trims the trailing ", " from the column list. Every value below is likewise followed
			' by ", ", and the last one is trimmed the same way before the closing bracket.
			sSQL = sSQL.Remove(sSQL.Length - 2, 2)

			sSQL &= ") VALUES ("

               ' A zero key or a default date becomes the literal Null. The dates go through
               ' FormatDate.
               sSQL &= IIf(m_iHID <> Nothing, m_iHID, "Null") & ", "
               sSQL &= IIf(m_iPersonID <> Nothing, m_iPersonID, "Null") & ", "
               sSQL &= IIf(m_dRequestDate <> Nothing, m_oDataClient.FormatDate(m_dRequestDate), "Null") & ", "
               sSQL &= IIf(m_dEndDate <> Nothing, m_oDataClient.FormatDate(m_dEndDate), "Null") & ", "
               ' A false flag writes the literal 0.
               sSQL &= IIf(m_brNew AndAlso m_brNew = True, m_brNew, "0") & ", "
               sSQL &= IIf(m_brChange AndAlso m_brChange = True, m_brChange, "0") & ", "
			sSQL &= ""
			sSQL = sSQL.Remove(sSQL.Length - 2, 2)
			sSQL = sSQL & ")"

			' The new key is read back with the insert.
			m_iPKID = m_oDataClient.ExecuteInsert(sSQL)

			' The new key returned by ExecuteInsert is kept in m_iPKID, so later Update and Delete
			' calls target the inserted row.
			m_bIsNew = False
			m_UpdateHash.Clear()

			' The snapshot is taken after the key is stored, because ToString includes PKID and
			' Update compares against a fresh load of that row.
			m_OriginalHashCode = Me.ToString.GetHashCode

			bResult = True

		Catch ex As Exception

			Throw ex

		End Try

		Return bResult
	End Function


   End Class
