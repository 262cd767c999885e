' Maps one row of the [Domestic Status History] table onto a tracked object with load, insert,
' update and delete. Each property setter records the changed column and its new value in
' m_UpdateHash, and Update builds its SET clause from that table alone. Load, Add and Update each
' finish by saving a hash of toString as a snapshot. Update can reload the row into a fresh
' instance and compare it with that snapshot, throwing if the stored row no longer matches. When
' the replica flag is set, Add marks rows with rNew and Update marks them with rChange.
Imports System.Text
Imports fenvibex.DataTools
Public Class cDomesticStatus
       Implements IDatabaseObject
       ''' <summary>
       ''' Hash of toString taken after the last Load, Add or Update; Update compares a freshly
       ''' loaded copy against it, so it must be set before Update is called with checking on.
       ''' </summary>
       Private m_OriginalHashCode As Integer = 0
       Public ReadOnly Property UniqueIdentifier As Integer Implements IDatabaseObject.UniqueIdentifier
           Get
               Return HID
           End Get
       End Property

       ''' <summary>
       ''' Reload is skipped when HID is 0, which is what "= Nothing" means for an Int32, because an
       ''' unsaved object has no row to read.
       ''' </summary>
       Public Sub ReLoad() Implements IDatabaseObject.ReLoad
           If Me.HID = Nothing Then
               Exit Sub
           End If
           ' The key is copied first because Clear resets m_iHID to 0, and Load needs the old
           ' value.
           Dim ID As Integer = HID
           Me.Clear()
           Load(ID)
       End Sub
       ''' <summary>
       ''' Hashing the text from toString means any change to any field, HID and Notes included,
       ''' changes the hash, which is what the concurrency check in Update relies on.
       ''' </summary>
       Public Shadows Function GetHashCode() As Integer Implements IDatabaseObject.GetHashCode
           Return toString.GetHashCode()
       End Function
	''' <summary>
	''' Backing fields; Clear and the second constructor write them directly, so no events fire and
	''' nothing is queued in m_UpdateHash.
	''' </summary>
	Private m_iHID As Int32 = 0
	Private m_iPersonID As Int32 = 0
	Private m_iStatusID As Int32 = 0
	Private m_iHousehold As Int32 = 0
	Private m_dDate As DateTime = DateTime.MinValue
	Private m_sNotes As String = ""
	Private m_iUserID As Int32 = 0
	Private m_iSiteID As Int32 = 0
	Private m_bHeadOfHousehold As Boolean = False
       Private m_brNew As Boolean = False
       Private m_brChange As Boolean = False


       ''' <summary>
       ''' Set only by the constructor; it decides whether Add sets rNew and Update sets rChange.
       ''' </summary>
       Private m_bIsReplica As Boolean = False

	Public Event PersonIDChanged As EventHandler
	Public Event StatusIDChanged As EventHandler
	Public Event HouseholdChanged As EventHandler
	Public Event DateChanged As EventHandler
	Public Event NotesChanged As EventHandler
	Public Event UserIDChanged As EventHandler
	Public Event SiteIDChanged As EventHandler
	Public Event HeadOfHouseholdChanged As EventHandler
       Public Event rNewChanged As EventHandler
       Public Event rChangeChanged As EventHandler

	Public ReadOnly Property HID As Int32
		Get
			Return m_iHID
		End Get
	End Property

	''' <summary>
	''' Every setter follows the same pattern: it acts only when the value really differs, queues
	''' the column name and value for Update, then raises its change event.
	''' </summary>
	Public Property PersonID As Int32
		Get
			Return m_iPersonID
		End Get
		Set(ByVal Value As Int32)
			If m_iPersonID <> Value Then
				m_iPersonID = Value

				If m_UpdateHash.ContainsKey("PersonID") Then
					m_UpdateHash.Item("PersonID") = m_iPersonID
				Else
					m_UpdateHash.Add("PersonID", m_iPersonID)
				End If

				RaiseEvent PersonIDChanged(Me, New EventArgs)
			End If
		End Set
	End Property

	Public Property StatusID As Int32
		Get
			Return m_iStatusID
		End Get
		Set(ByVal Value As Int32)
			If m_iStatusID <> Value Then
				m_iStatusID = Value

				If m_UpdateHash.ContainsKey("StatusID") Then
					m_UpdateHash.Item("StatusID") = m_iStatusID
				Else
					m_UpdateHash.Add("StatusID", m_iStatusID)
				End If

				RaiseEvent StatusIDChanged(Me, New EventArgs)
			End If
		End Set
	End Property

	Public Property Household As Int32
		Get
			Return m_iHousehold
		End Get
		Set(ByVal Value As Int32)
			If m_iHousehold <> Value Then
				m_iHousehold = Value

				If m_UpdateHash.ContainsKey("Household") Then
					m_UpdateHash.Item("Household") = m_iHousehold
				Else
					m_UpdateHash.Add("Household", m_iHousehold)
				End If

				RaiseEvent HouseholdChanged(Me, New EventArgs)
			End If
		End Set
	End Property

	Public Property [Date] As DateTime
		Get
			Return m_dDate
		End Get
		Set(ByVal Value As DateTime)
			If m_dDate <> Value Then
				m_dDate = Value

				' The key is bracketed because Update writes keys verbatim as column names in the
				' SQL.
				If m_UpdateHash.ContainsKey("[Date]") Then
					m_UpdateHash.Item("[Date]") = m_dDate
				Else
					m_UpdateHash.Add("[Date]", m_dDate)
				End If

				RaiseEvent DateChanged(Me, New EventArgs)
			End If
		End Set
	End Property

	Public Property Notes As String
		Get
			Return m_sNotes
		End Get
		Set(ByVal Value As String)
			If m_sNotes <> Value Then
				m_sNotes = Value

				If m_UpdateHash.ContainsKey("Notes") Then
					m_UpdateHash.Item("Notes") = m_sNotes
				Else
					m_UpdateHash.Add("Notes", m_sNotes)
				End If

				RaiseEvent NotesChanged(Me, New EventArgs)
			End If
		End Set
	End Property

	Public Property UserID As Int32
		Get
			Return m_iUserID
		End Get
		Set(ByVal Value As Int32)
			If m_iUserID <> Value Then
				m_iUserID = Value

				If m_UpdateHash.ContainsKey("UserID") Then
					m_UpdateHash.Item("UserID") = m_iUserID
				Else
					m_UpdateHash.Add("UserID", m_iUserID)
				End If

				RaiseEvent UserIDChanged(Me, New EventArgs)
			End If
		End Set
	End Property

	Public Property SiteID As Int32
		Get
			Return m_iSiteID
		End Get
		Set(ByVal Value As Int32)
			If m_iSiteID <> Value Then
				m_iSiteID = Value

				If m_UpdateHash.ContainsKey("SiteID") Then
					m_UpdateHash.Item("SiteID") = m_iSiteID
				Else
					m_UpdateHash.Add("SiteID", m_iSiteID)
				End If

				RaiseEvent SiteIDChanged(Me, New EventArgs)
			End If
		End Set
	End Property

	Public Property HeadOfHousehold As Boolean
		Get
			Return m_bHeadOfHousehold
		End Get
		Set(ByVal Value As Boolean)
			If m_bHeadOfHousehold <> Value Then
				m_bHeadOfHousehold = Value

				If m_UpdateHash.ContainsKey("HeadOfHousehold") Then
					m_UpdateHash.Item("HeadOfHousehold") = m_bHeadOfHousehold
				Else
					m_UpdateHash.Add("HeadOfHousehold", m_bHeadOfHousehold)
				End If

				RaiseEvent HeadOfHouseholdChanged(Me, New EventArgs)
			End If
		End Set
	End Property

	Public Property rNew As Boolean
		Get
			Return m_brNew
		End Get
		Set(ByVal Value As Boolean)
			If m_brNew <> Value Then
				m_brNew = Value

				If m_UpdateHash.ContainsKey("rNew") Then
					m_UpdateHash.Item("rNew") = m_brNew
				Else
					m_UpdateHash.Add("rNew", m_brNew)
				End If

				RaiseEvent rNewChanged(Me, New EventArgs)
			End If
		End Set
	End Property

	Public Property rChange As Boolean
		Get
			Return m_brChange
		End Get
		Set(ByVal Value As Boolean)
			If m_brChange <> Value Then
				m_brChange = Value

				If m_UpdateHash.ContainsKey("rChange") Then
					m_UpdateHash.Item("rChange") = m_brChange
				Else
					m_UpdateHash.Add("rChange", m_brChange)
				End If

				RaiseEvent rChangeChanged(Me, New EventArgs)
			End If
		End Set
	End Property


       ''' <summary>
       ''' True for a constructed, cleared or deleted object; Load, Add and Update set it to False.
       ''' </summary>
       Public ReadOnly Property IsNew As Boolean Implements IDatabaseObject.IsNew
           Get
               Return m_bIsNew
           End Get
       End Property


#Region " Utility Class Stuff "

       ''' <summary>
       ''' Pending changes are exactly the columns queued by setters since the last Load, Add or
       ''' Update.
       ''' </summary>
       Public ReadOnly Property HasChanges As Boolean Implements IDatabaseObject.HasChanges
           Get
               Return (m_UpdateHash.Count <> 0)
           End Get
       End Property

       Private m_oDataClient As CDataClientBase

       ''' <summary>
       ''' Maps column name to new value; one entry per column, because setters overwrite an
       ''' existing key instead of adding a second one.
       ''' </summary>
       Private m_UpdateHash As Hashtable
       Private m_bIsNew As Boolean

       ''' <summary>
       ''' Starts with nothing queued and IsNew set, so Add rather than Update is the expected next
       ''' step.
       ''' </summary>
       Public Sub New(ByRef _oDataClient As CDataClientBase, ByRef _bIsReplica As Boolean)
           m_oDataClient = _oDataClient
           m_UpdateHash = New Hashtable
           m_bIsReplica = _bIsReplica
           m_bIsNew = True
       End Sub

       ''' <summary>
       ''' Values go straight into fields, so HasChanges stays False; Add still inserts them because
       ''' it reads the fields, not the queue.
       ''' </summary>
       Public Sub New(ByRef _oDataClient As CDataClientBase, ByRef _bIsReplica As Boolean, _PersonID As Int32, _Date As DateTime, _UserId As Int32)
           Me.New(_oDataClient, _bIsReplica)
           m_iUserID = _UserId
           m_dDate = _Date
           m_iPersonID = _PersonID
       End Sub

       ''' <summary>
       ''' Returns False and leaves the object cleared when no row has this HID, since Clear runs
       ''' before the query.
       ''' </summary>
       Public Function Load(ByVal _HID As Int32) As Boolean Implements IDatabaseObject.Load

           Load = False

           Dim sSQL As String
           Dim dr As IDataReader = Nothing

           Try
               Me.Clear()

               sSQL = "SELECT * FROM [Domestic Status History] WHERE HID= " & _HID
               dr = m_oDataClient.ExecuteReader(sSQL)

               If dr.Read Then

                   ' HID has no setter, so it is written to the field and never queued.
                   If Not IsDBNull(dr("HID")) Then m_iHID = dr("HID")
                   ' The other columns go through the setters, which fill m_UpdateHash; that is
                   ' why it is emptied once all the values are read.
                   If Not IsDBNull(dr("PersonID")) Then Me.PersonID = dr("PersonID")
                   If Not IsDBNull(dr("StatusID")) Then Me.StatusID = dr("StatusID")
                   If Not IsDBNull(dr("Household")) Then Me.Household = dr("Household")
                   If Not IsDBNull(dr("Date")) Then Me.Date = dr("Date")
                   If Not IsDBNull(dr("Notes")) Then Me.Notes = dr("Notes")
                   If Not IsDBNull(dr("UserID")) Then Me.UserID = dr("UserID")
                   If Not IsDBNull(dr("SiteID")) Then Me.SiteID = dr("SiteID")
                   If Not IsDBNull(dr("HeadOfHousehold")) Then Me.HeadOfHousehold = dr("HeadOfHousehold")
                   If Not IsDBNull(dr("rNew")) Then Me.rNew = dr("rNew")
                   If Not IsDBNull(dr("rChange")) Then Me.rChange = dr("rChange")

                   m_UpdateHash.Clear()
                   ' The snapshot is taken only after every column is in place, so it matches what
                   ' a later fresh Load of the same row would produce.
                   m_OriginalHashCode = toString.GetHashCode()
                   m_bIsNew = False
                   Load = True
               End If

           Catch ex As Exception
               Throw ex
           Finally
               If Not (dr Is Nothing) Then
                   If Not dr.IsClosed Then
                       dr.Close()
                   End If
                   dr = Nothing
               End If
           End Try
       End Function


       Public Overrides Function toString() As String Implements IDatabaseObject.ToString

           Dim buf As New StringBuilder("GARVADOR.Core::cDomesticStatus" & Environment.NewLine)
           buf.Append("HID: " & HID & Environment.NewLine)
           buf.Append("PersonID: " & PersonID & Environment.NewLine)
           buf.Append("StatusID: " & StatusID & Environment.NewLine)
           buf.Append("Household: " & Household & Environment.NewLine)
           buf.Append("Date: " & [Date] & Environment.NewLine)
           buf.Append("Notes: " & Notes & Environment.NewLine)
           buf.Append("UserID: " & UserID & Environment.NewLine)
           buf.Append("SiteID: " & SiteID & Environment.NewLine)
           buf.Append("HeadOfHousehold: " & HeadOfHousehold & Environment.NewLine)
           buf.Append("rNew: " & rNew & Environment.NewLine)
           buf.Append("rChange: " & rChange & Environment.NewLine)
           Return buf.ToString
       End Function


       ''' <summary>
       ''' Callers Responsibility to ensure they're not abandoning any
       ''' unsaved changes.
       ''' </summary>
       ''' <remarks></remarks>
       Public Sub Clear() Implements IDatabaseObject.Clear
           ' Clear EVERY field in the Class.
           If m_UpdateHash.Count > 0 Then m_UpdateHash.Clear()
           ' Fields are reset directly, not through setters, so clearing raises no change events.
           m_OriginalHashCode = Nothing
           m_iHID = 0
           m_iPersonID = 0
           m_iStatusID = 0
           m_iHousehold = 0
           m_dDate = Nothing
           m_sNotes = ""
           m_iUserID = 0
           m_iSiteID = 0
           m_bHeadOfHousehold = 0
           m_brNew = 0
           m_brChange = 0
           m_bIsNew = True
       End Sub

       ''' <summary>
       ''' Returns False without touching the database when nothing is queued. Passing False for
       ''' CheckForDifferences skips the extra read and overwrites whatever is stored.
       ''' </summary>
       Public Function Update(Optional ByVal CheckForDifferences As Boolean = True) As Boolean Implements IDatabaseObject.Update
           Update = False

           If Me.HasChanges = True Then
               ' Instantiate a fresh instance of this object
               ' Reload into fresh instance 
               ' Compare against this instance
               If CheckForDifferences Then
                   ' A separate instance is loaded so this object's pending values stay intact. A
                   ' deleted row loads as a cleared object whose hash differs from the snapshot,
                   ' so that case throws too.
                   Dim oCurrent As New cDomesticStatus(m_oDataClient, m_bIsReplica)
                   oCurrent.Load(HID)
                   If oCurrent.GetHashCode <> m_OriginalHashCode Then
                       Throw New UnderlyingDataHasChangedException()
                   End If
               End If

               ' Underlying data has not changed, proceed with update.
               Try

                   ' rChange is set through its property so it joins the queue and is written in
                   ' this same statement; rows still flagged rNew are left unmarked.
                   If m_bIsReplica AndAlso m_brNew = False Then
                       rChange = True
                   End If

                   Dim pairs As IDictionaryEnumerator = m_UpdateHash.GetEnumerator
                   Dim sSQL As String = "UPDATE [Domestic Status History] SET "

                   Do While pairs.MoveNext

                       ' Check for numeric first.  Since IsDate returns true for 
                       ' integers between 1 and 2958465.  Otherwise 101590 might be
                       ' misinterpretted as a date.
                       If pairs.Key <> "Notes" AndAlso IsNumeric(pairs.Value) Then
                           ' For example, queued StatusID 3 and Notes "" on HID 12 give "UPDATE
                           ' [Domestic Status History] SET StatusID = 3, Notes = null WHERE
                           ' HID=12", with the columns in whatever order the Hashtable yields
                           ' them.
                           sSQL &= pairs.Key & " = " & pairs.Value & ", "
                       ElseIf pairs.Key <> "Notes" AndAlso IsDate(pairs.Value) Then

                           ' An unset DateTime equals DateTime.MinValue, so clearing a date is
                           ' stored as null rather than as that minimum date.
                           If pairs.Value = Nothing OrElse pairs.Value = DateTime.MinValue Then
                               sSQL &= pairs.Key & " = null, "
                           Else
                               sSQL &= pairs.Key & " = " & m_oDataClient.FormatDate(pairs.Value) & ", "
                           End If

                       ElseIf (pairs.Key = "Notes" AndAlso pairs.Value = "") OrElse (TryCast(pairs.Value, String) = String.Empty) Then
                           sSQL &= pairs.Key & " = null, "
                       Else
                           sSQL &= pairs.Key & " = " & CDataClientBase.Quote(pairs.Value) & ", "
                       End If
                   Loop

                   ' Strips the trailing ", " left by the last column; the loop always adds at
                   ' least one column because HasChanges was checked.
                   sSQL = sSQL.Remove(sSQL.Length - 2, 2)
                   sSQL &= " WHERE HID=" & m_iHID

                   m_oDataClient.ExecuteNonQuery(sSQL)

                   m_UpdateHash.Clear()
                   ' A fresh snapshot lets the next Update compare against what was just written.
                   m_OriginalHashCode = toString.GetHashCode()
                   m_bIsNew = False

                   Update = True

               Catch ex As Exception
                   Throw ex
               End Try
           End If

       End Function

	''' <summary>
	''' Only the row is removed; the fields and HID are kept, and IsNew becomes True so the object
	''' reads as unsaved again.
	''' </summary>
	Public Function Delete() As Boolean Implements IDatabaseObject.Delete

		Delete = False

		Try
			Dim sSQL As String
			sSQL = "DELETE FROM [Domestic Status History] WHERE HID = " & m_iHID

			m_oDataClient.ExecuteNonQuery(sSQL)
               m_bIsNew = True
               Delete = True
		Catch ex As Exception
			Throw ex
		End Try

	End Function

	''' <summary>
	''' Every column is inserted from the current field values, whatever is queued, and the new key
	''' comes back from ExecuteInsert.
	''' </summary>
	Public Function Add() As Boolean Implements IDatabaseObject.Add

		Add = False

		Try
			If m_bIsReplica = True Then
				' Set through the property, so it is queued, but the queue is cleared after the
				' insert because the INSERT already includes it.
				rNew = True
			End If

			Dim sSQL As String
			sSQL = "INSERT INTO [Domestic Status History] (PersonID, StatusID, Household, [Date], Notes, UserID, SiteID, HeadOfHousehold, rNew, rChange, "

			' Removes the trailing ", " from the column list, so columns can be added or removed
			' without editing the join.
			sSQL = sSQL.Remove(sSQL.Length - 2, 2)
			sSQL &= ") VALUES ("

			' In VB, comparing an Int32 with Nothing means comparing with 0, so a PersonID of 0 is
			' stored as Null. IIf evaluates both branches before choosing, so the chosen text is
			' always built from the current field.
			sSQL &= IIf(m_iPersonID <> Nothing, m_iPersonID, "Null") & ", "
			sSQL &= IIf(m_iStatusID <> Nothing, m_iStatusID, "Null") & ", "
			sSQL &= IIf(m_iHousehold <> Nothing, m_iHousehold, "Null") & ", "
			' An unset date equals Nothing (DateTime.MinValue) and is inserted as Null; FormatDate
			' is still called, because IIf evaluates both arguments.
			sSQL &= IIf(m_dDate <> Nothing, m_oDataClient.FormatDate(m_dDate, False), "Null") & ", "
			' An empty string equals Nothing in this comparison, so Notes of "" is inserted as
			' Null, as it is in Update.
			sSQL &= IIf(m_sNotes <> Nothing, CDataClientBase.Quote(m_sNotes), "Null") & ", "
			sSQL &= IIf(m_iUserID <> Nothing, m_iUserID, "Null") & ", "
			sSQL &= IIf(m_iSiteID <> Nothing, m_iSiteID, "Null") & ", "
			' A False flag equals Nothing and is written as 0.
			sSQL &= IIf(m_bHeadOfHousehold <> Nothing, m_bHeadOfHousehold, "0") & ", "
			sSQL &= IIf(m_brNew <> Nothing, m_brNew, "0") & ", "
			sSQL &= IIf(m_brChange <> Nothing, m_brChange, "0") & ", "
			sSQL &= ""

			sSQL = sSQL.Remove(sSQL.Length - 2, 2)
			sSQL &= ")"

			' The record's key is read back with the insert, so another user's new row is never
			' taken for it.
			m_iHID = m_oDataClient.ExecuteInsert(sSQL)
               ' After the insert the object is in the same state as after a Load of the new row:
               ' nothing queued, snapshot taken, IsNew False.
               m_bIsNew = False
			m_UpdateHash.Clear()
               m_OriginalHashCode = toString.GetHashCode()
			Add = True

		Catch ex As Exception
			Throw ex
		End Try

       End Function

#End Region

End Class
