' Maps one row of the Events table onto an object that tracks its own edits, together with the
' event's goal and project link rows. Each property setter records the new value in m_UpdateHash
' under its column name and raises a per-field Changed event. Update builds an UPDATE from only
' those pending entries, while Add inserts every field and reads back the new ID. Load and each
' save take a ToString-based hash as a snapshot, and Update compares a freshly loaded copy against
' it to detect concurrent edits. Goal and project links are fetched lazily and, after Add or
' Update, rewritten wholesale inside a transaction.
Imports fenvibex.DataTools
Imports System.Text

Public Class cEvent
    Implements IDatabaseObject


#Region "Event Declarations"

    Public Event GoalIDChanged As EventHandler
    Public Event EventNameChanged As EventHandler
    Public Event EventTypeIDChanged As EventHandler
    Public Event EventDescChanged As EventHandler
    Public Event EventDateChanged As EventHandler
    Public Event EventDateObjectChanged As EventHandler
    Public Event NotesChanged As EventHandler
    Public Event UserIDChanged As EventHandler
    Public Event CommunityGoalIDChanged As EventHandler
    Public Event GrantIDChanged As EventHandler

    Public Event GoalsChanged As EventHandler
    Public Event ProjectsChanged As EventHandler

#End Region '#Region "Event Declarations"

#Region "Member Variable Declarations"

    ''' <summary>
    ''' Hash of ToString taken after a successful Load, Update or Add. Update compares a freshly
    ''' loaded copy's hash against it, and Clear resets it to 0.
    ''' </summary>
    Private m_OriginalHashCode As Integer = 0

    Private m_iEventID As Integer = 0
    Private m_iGoalID As Integer = 0
    Private m_sEventName As String = ""
    Private m_iEventTypeID As Integer = 0
    Private m_sEventDesc As String = ""
    ''' <summary>
    ''' Nothing here is Date.MinValue, which the class treats as "no date": EventDateObject returns
    ''' DBNull for it, and both Add and Update write it as null.
    ''' </summary>
    Private m_dEventDate As Date = Nothing
    Private m_sNotes As String = ""
    Private m_iUserID As Integer = 0
    Private m_iCommunityGoalID As Integer = 0
    Private m_iGrantID As Integer = 0


    ''' <summary>
    ''' Stays Nothing until the Goals property is first read, so Add and Update rewrite goal links
    ''' only for an instance whose table was fetched.
    ''' </summary>
    Private m_dsGoals As DataSet
    Private m_dsProjects As DataSet

    Private m_oDataClient As CDataClientBase
    ''' <summary>
    ''' Maps a column name to its pending value for each field set since the last load or save. The
    ''' keys are pasted into the UPDATE statement as column names, so they must match the Events
    ''' columns exactly.
    ''' </summary>
    Private m_UpdateHash As Hashtable

    ''' <summary>
    ''' True after construction, Clear or Delete. False only after Load finds a row, or after Update
    ''' or Add succeeds.
    ''' </summary>
    Private m_bIsNew As Boolean

#End Region '#Region "Member Variable Declarations"

#Region "Public Properties"
    Public ReadOnly Property UniqueIdentifier As Integer Implements IDatabaseObject.UniqueIdentifier
        Get
            Return Me.EventID
        End Get
    End Property
    Public ReadOnly Property EventID As Integer

        Get
            Return m_iEventID
        End Get
    End Property

    ''' <summary>
    ''' The ID is saved first because Clear sets it to 0. An unsaved object, whose ID is 0, is left
    ''' untouched.
    ''' </summary>
    Public Sub ReLoad() Implements IDatabaseObject.ReLoad
        If (EventID <> 0) Then
            Dim intProviderID As Integer = EventID
            Clear()
            Load(intProviderID)
        End If
    End Sub

    ''' <summary>
    ''' Built from ToString, so two instances with equal field values give equal hashes, which is
    ''' what the concurrency check relies on. Because this is Shadows rather than Overrides, a call
    ''' made through an Object reference reaches Object.GetHashCode instead.
    ''' </summary>
    Public Shadows Function GetHashCode() As Integer Implements IDatabaseObject.GetHashCode
        Return ToString.GetHashCode
    End Function

    Public Property GoalID As Integer
        Get
            Return m_iGoalID
        End Get
	    Set(ByVal Value As Integer)
		    ' Every setter follows this pattern: act only on a real change, store the value,
		    ' record or overwrite its pending entry, then raise the event. Setting a field back to
		    ' its loaded value leaves the entry in place. For example, EventName "A" set to "B"
		    ' and then back to "A" still leaves EventName="A" pending, so HasChanges stays True.
		    ' Setters need m_UpdateHash, which the constructor creates.
		    If (m_iGoalID <> Value) Then
			    m_iGoalID = Value
			    If (m_UpdateHash.ContainsKey("GoalID")) Then
				    m_UpdateHash("GoalID") = m_iGoalID
			    Else
				    m_UpdateHash.Add("GoalID", m_iGoalID)
			    End If
			    RaiseEvent GoalIDChanged(Me, New EventArgs())
		    End If
	    End Set
    End Property

    Public Property EventName As String
        Get
            Return m_sEventName
        End Get
        Set(ByVal Value As String)
            ' VB string <> treats Nothing and "" as equal, so assigning Nothing to an empty name
            ' is not counted as a change.
            If (m_sEventName <> Value) Then
                m_sEventName = Value
                If (m_UpdateHash.ContainsKey("EventName")) Then
                    m_UpdateHash("EventName") = m_sEventName
                Else
                    m_UpdateHash.Add("EventName", m_sEventName)
                End If
                RaiseEvent EventNameChanged(Me, New EventArgs())
            End If
        End Set
    End Property

    Public Property EventTypeID As Integer
        Get
            Return m_iEventTypeID
        End Get
        Set(ByVal Value As Integer)
            If (m_iEventTypeID <> Value) Then
                m_iEventTypeID = Value
                If (m_UpdateHash.ContainsKey("EventTypeID")) Then
                    m_UpdateHash("EventTypeID") = m_iEventTypeID
                Else
                    m_UpdateHash.Add("EventTypeID", m_iEventTypeID)
                End If
                RaiseEvent EventTypeIDChanged(Me, New EventArgs())
            End If
        End Set
    End Property

    Public Property EventDesc As String
        Get
            Return m_sEventDesc
        End Get
        Set(ByVal Value As String)
            If (m_sEventDesc <> Value) Then
                m_sEventDesc = Value
                If (m_UpdateHash.ContainsKey("EventDesc")) Then
                    m_UpdateHash("EventDesc") = m_sEventDesc
                Else
                    m_UpdateHash.Add("EventDesc", m_sEventDesc)
                End If
                RaiseEvent EventDescChanged(Me, New EventArgs())
            End If
        End Set
    End Property

    Public Property EventDate As Date
        Get
            Return m_dEventDate
        End Get
        Set(ByVal Value As Date)
            If (m_dEventDate.CompareTo(Value) <> 0) Then
                m_dEventDate = Value
                If (m_UpdateHash.ContainsKey("EventDate")) Then
                    m_UpdateHash("EventDate") = m_dEventDate
                Else
                    m_UpdateHash.Add("EventDate", m_dEventDate)
                End If
                RaiseEvent EventDateChanged(Me, New EventArgs())
                ' Both events fire because EventDateObject is a view over the same field.
                RaiseEvent EventDateObjectChanged(Me, New EventArgs())
            End If
        End Set
    End Property

    ''' <summary>
    ''' Bridges the no-date value and database nulls. Date.MinValue reads as DBNull.Value, and
    ''' DBNull written in becomes Date.MinValue. Any value that is neither DBNull nor a Date,
    ''' Nothing included, is silently ignored.
    ''' </summary>
    Public Property EventDateObject As Object
        Get
            If (m_dEventDate.CompareTo(Nothing) = 0) Then
                Return DBNull.Value
            Else
                Return m_dEventDate
            End If
        End Get
        Set(ByVal Value As Object)
            If (IsDBNull(Value)) Then
                Me.EventDate = Nothing
            ElseIf (TypeOf (Value) Is Date) Then
                Me.EventDate = Value
            End If
        End Set
    End Property

    Public Property Notes As String
        Get
            Return m_sNotes
        End Get
        Set(ByVal Value As String)
            If (m_sNotes <> Value) Then
                m_sNotes = Value
                If (m_UpdateHash.ContainsKey("Notes")) Then
                    m_UpdateHash("Notes") = m_sNotes
                Else
                    m_UpdateHash.Add("Notes", m_sNotes)
                End If
                RaiseEvent NotesChanged(Me, New EventArgs())
            End If
        End Set
    End Property

    Public Property UserID As Integer
        Get
            Return m_iUserID
        End Get
        Set(ByVal Value As Integer)
            If (m_iUserID <> Value) Then
                m_iUserID = Value
                If (m_UpdateHash.ContainsKey("UserID")) Then
                    m_UpdateHash("UserID") = m_iUserID
                Else
                    m_UpdateHash.Add("UserID", m_iUserID)
                End If
                RaiseEvent UserIDChanged(Me, New EventArgs())
            End If
        End Set
    End Property

    Public Property CommunityGoalID As Integer
        Get
            Return m_iCommunityGoalID
        End Get
        Set(ByVal Value As Integer)
            If (m_iCommunityGoalID <> Value) Then
                m_iCommunityGoalID = Value
                If (m_UpdateHash.ContainsKey("CommunityGoalID")) Then
                    m_UpdateHash("CommunityGoalID") = m_iCommunityGoalID
                Else
                    m_UpdateHash.Add("CommunityGoalID", m_iCommunityGoalID)
                End If
                RaiseEvent CommunityGoalIDChanged(Me, New EventArgs())
            End If
        End Set
    End Property

    Public Property GrantID As Integer
        Get
            Return m_iGrantID
        End Get
        Set(ByVal Value As Integer)
            If (m_iGrantID <> Value) Then
                m_iGrantID = Value
                If (m_UpdateHash.ContainsKey("GrantID")) Then
                    m_UpdateHash("GrantID") = m_iGrantID
                Else
                    m_UpdateHash.Add("GrantID", m_iGrantID)
                End If
                RaiseEvent GrantIDChanged(Me, New EventArgs())
            End If
        End Set
    End Property

    Public ReadOnly Property IsNew As Boolean Implements IDatabaseObject.IsNew

        Get
            Return m_bIsNew
        End Get
    End Property
    ''' <summary>
    ''' Counts only pending field changes. Update separately checks the goal and project datasets
    ''' for edits.
    ''' </summary>
    Public ReadOnly Property HasChanges As Boolean Implements IDatabaseObject.HasChanges
        Get
            Return (m_UpdateHash.Count <> 0)
        End Get
    End Property

    Public ReadOnly Property Goals() As DataTable
        Get
            ' Fetches on first access, or again after Clear or a dispose has dropped the cached
            ' set. Returns Nothing when no table could be filled, for example when there is no
            ' data client.
            If (m_dsGoals Is Nothing OrElse m_dsGoals.Tables.Count = 0) Then GetGoals()
            If (m_dsGoals IsNot Nothing AndAlso m_dsGoals.Tables.Count > 0) Then
                Return m_dsGoals.Tables(0)
            Else
                Return Nothing
            End If
        End Get
    End Property

    Public ReadOnly Property Projects() As DataTable
        Get
            If (m_dsProjects Is Nothing OrElse m_dsProjects.Tables.Count = 0) Then GetProjects()
            If (m_dsProjects IsNot Nothing AndAlso m_dsProjects.Tables.Count > 0) Then
                Return m_dsProjects.Tables(0)
            Else
                Return Nothing
            End If
        End Get
    End Property

#End Region '#Region "Public Properties"

#Region "Public Methods"

    ''' <summary>
    ''' Both optional defaults equal the type's Nothing value (0 and Date.MinValue), so omitting
    ''' them keeps the field defaults. The values go straight into fields, bypassing the setters, so
    ''' they raise no events, add no pending entries, and reach the database only through Add, which
    ''' writes every field.
    ''' </summary>
    Public Sub New(ByRef _oDataClient As CDataClientBase, Optional _UserID As Integer = Nothing, Optional _DefaultEventDate As Date = #12:00:00 AM#)
        m_oDataClient = _oDataClient
        m_UpdateHash = New Hashtable()
        m_bIsNew = True

        If _UserID <> Nothing Then
            m_iUserID = _UserID
        End If
        If _DefaultEventDate <> Nothing Then
            m_dEventDate = _DefaultEventDate
        End If

    End Sub

    ''' <summary>
    ''' Returns False and leaves a cleared object with IsNew True when no row has this ID. The
    ''' integer ID is concatenated into the SQL.
    ''' </summary>
    Public Function Load(_EventID As Integer) As Boolean Implements IDatabaseObject.Load
        Dim blnReturn As Boolean = False
        Dim strSQL As String
        Dim oDR As IDataReader = Nothing

        Try
            Clear()

            strSQL = "SELECT * FROM [Events] WHERE EventID= " & _EventID
            oDR = m_oDataClient.ExecuteReader(strSQL)

			If (oDR.Read()) Then
                ' EventID is read-only, so it is written to its field directly. The other columns
                ' go through the setters, which raises their Changed events. A column that is NULL
                ' is skipped and keeps Clear's default of 0, "" or Date.MinValue.
                If Not IsDBNull(oDR("EventID")) Then m_iEventID = oDR("EventID")
                If Not IsDBNull(oDR("GoalID")) Then Me.GoalID = oDR("GoalID")
                If Not IsDBNull(oDR("EventName")) Then Me.EventName = oDR("EventName")
                If Not IsDBNull(oDR("EventTypeID")) Then Me.EventTypeID = oDR("EventTypeID")
                If Not IsDBNull(oDR("EventDesc")) Then Me.EventDesc = oDR("EventDesc")
                If Not IsDBNull(oDR("EventDate")) Then Me.EventDate = oDR("EventDate")
                If Not IsDBNull(oDR("Notes")) Then Me.Notes = oDR("Notes")
                If Not IsDBNull(oDR("UserID")) Then Me.UserID = oDR("UserID")
                If Not IsDBNull(oDR("CommunityGoalID")) Then Me.CommunityGoalID = oDR("CommunityGoalID")
                If Not IsDBNull(oDR("GrantID")) Then Me.GrantID = oDR("GrantID")

				' Discards the entries the setters just recorded, so freshly loaded values do not
				' count as user edits.
				m_UpdateHash.Clear()
                m_OriginalHashCode = ToString.GetHashCode
				m_bIsNew = False

				blnReturn = True
			End If

        Catch ex As Exception
            Throw ex
        Finally
			' Closes the reader whether a row was found, none was found, or the read threw.
			If (oDR IsNot Nothing AndAlso oDR.IsClosed = False) Then oDR.Close()
			oDR = Nothing
		End Try

		Return blnReturn
	End Function


    ''' <summary>
    ''' Also serves as the basis of GetHashCode, so only the fields listed here take part in the
    ''' concurrency check. Goal and project links are not included. EventDate is formatted with the
    ''' current culture.
    ''' </summary>
    Public Overrides Function ToString() As String Implements IDatabaseObject.ToString
        Dim sb As New StringBuilder("GARVADOR.Core::cEvent" & Environment.NewLine)

        sb.Append("EventID: " & EventID & Environment.NewLine)
        sb.Append("GoalID: " & GoalID & Environment.NewLine)
        sb.Append("EventName: " & EventName & Environment.NewLine)
        sb.Append("EventTypeID: " & EventTypeID & Environment.NewLine)
        sb.Append("EventDesc: " & EventDesc & Environment.NewLine)
        sb.Append("EventDate: " & EventDate & Environment.NewLine)
        sb.Append("Notes: " & Notes & Environment.NewLine)
        sb.Append("UserID: " & UserID & Environment.NewLine)
        sb.Append("CommunityGoalID: " & CommunityGoalID & Environment.NewLine)
        sb.Append("GrantID: " & GrantID & Environment.NewLine)
        Return sb.ToString
    End Function

    ''' <summary>
    ''' Writes the fields directly, so no Changed events fire and nothing is recorded as pending. It
    ''' also disposes the cached link datasets, so the next Goals or Projects read fetches them
    ''' again.
    ''' </summary>
    Public Sub Clear() Implements IDatabaseObject.Clear
        If (m_UpdateHash.Count > 0) Then m_UpdateHash.Clear()

        m_OriginalHashCode = Nothing

		m_iEventID = 0
		m_iGoalID = 0
		m_sEventName = ""
		m_iEventTypeID = 0
		m_sEventDesc = ""
		m_dEventDate = Nothing
		m_sNotes = ""
		m_iUserID = 0
		m_iCommunityGoalID = 0
		m_iGrantID = 0


        If (m_dsGoals IsNot Nothing) Then m_dsGoals.Dispose()
        m_dsGoals = Nothing
        If (m_dsProjects IsNot Nothing) Then m_dsProjects.Dispose()
        m_dsProjects = Nothing

        m_bIsNew = True
    End Sub


    ''' <summary>
    ''' Does nothing and returns False unless there are pending field edits or either fetched link
    ''' table has uncommitted changes. With CheckForDifferences, the row is reloaded into a
    ''' temporary instance. If its ToString hash differs from the stored snapshot,
    ''' UnderlyingDataHasChangedException is thrown before anything is written.
    ''' </summary>
    Public Function Update(Optional CheckForDifferences As Boolean = True) As Boolean Implements IDatabaseObject.Update

        Dim blnReturn As Boolean = False
        If (Me.HasChanges OrElse (m_dsGoals IsNot Nothing AndAlso m_dsGoals.HasChanges()) OrElse (m_dsProjects IsNot Nothing AndAlso m_dsProjects.HasChanges())) Then
            If CheckForDifferences Then
                Dim TempData As New cEvent(m_oDataClient)
                TempData.Load(EventID)
                If TempData.GetHashCode() <> m_OriginalHashCode Then Throw New UnderlyingDataHasChangedException()
            End If

            Try
                Dim strSQL As String
                ' The pending entries are enumerated in Hashtable order, which is not defined. For
                ' example, {GoalID: 5, EventName: "", EventDate: Date.MinValue} on event 12 gives
                ' "UPDATE [Events] SET GoalID = 5, EventName = null, EventDate = null WHERE
                ' EventID=12", with the clauses in any order.
                Dim oReader As IDictionaryEnumerator = m_UpdateHash.GetEnumerator
                strSQL = "UPDATE [Events] SET "
                While (oReader.MoveNext)
                    ' Integers are written bare. Dates go through FormatDate, and strings through
                    ' Quote.
                    If (TypeOf oReader.Value Is Integer) Then
                        strSQL = strSQL & oReader.Key & " = " & oReader.Value & ", "
                    ElseIf (TypeOf oReader.Value Is Date) Then
                        ' Both tests match Date.MinValue, the class's no-date value, which is
                        ' stored as null.
                        If (oReader.Value = Nothing OrElse oReader.Value = #12:00:00 AM#) Then
                            strSQL = strSQL & oReader.Key & " = null, "
                        Else
                            strSQL = strSQL & oReader.Key & " = " & m_oDataClient.FormatDate(oReader.Value) & ", "
                        End If
                    Else
                        ' An empty string in any column, Notes included, is written as null rather
                        ' than as an empty quoted string.
                        If (oReader.Key = "Notes" AndAlso oReader.Value = "") OrElse
                           TryCast(oReader.Value, String) = String.Empty Then
                            strSQL = strSQL & oReader.Key & " = null, "
                        Else
                            strSQL = strSQL & oReader.Key & " = " & CDataClientBase.Quote(oReader.Value) & ", "
                        End If
                    End If
                End While
                ' A changed column leaves a trailing ", " to drop here. With no changed column the
                ' statement is not run.
                strSQL = strSQL.Remove(strSQL.Length - 2, 2)

                strSQL = strSQL & " WHERE EventID=" & m_iEventID

                ' With only link tables changed, the hash is empty, so the trimmed statement is
                ' built but not executed.
                If (m_UpdateHash.Count > 0) Then m_oDataClient.ExecuteNonQuery(strSQL)

                m_UpdateHash.Clear()
                ' Refreshes the snapshot so the next Update compares against the values just
                ' written.
                m_OriginalHashCode = ToString.GetHashCode
                m_bIsNew = False

                ' Goal and project links are saved only from here, so they are written only when
                ' a field or a link table has changed.
                UpdateGoals()
                UpdateProjects()
                blnReturn = True

            Catch ex As Exception
                Throw ex
            End Try
        End If
        Return blnReturn
    End Function

    ''' <summary>
    ''' Removes the link rows before the event row, so no goal or project link is left pointing at a
    ''' missing event. The in-memory fields, EventID included, are kept, and IsNew becomes True.
    ''' </summary>
    Public Function Delete() As Boolean Implements IDatabaseObject.Delete
        Dim blnReturn As Boolean = False

        Try
            Dim strSQL As String = "DELETE FROM [Goals-Events] WHERE EventID = " & EventID.ToString
            m_oDataClient.ExecuteNonQuery(strSQL)

            strSQL = "DELETE FROM [Projects-Events] WHERE EventID = " & EventID.ToString
            m_oDataClient.ExecuteNonQuery(strSQL)

            strSQL = "DELETE FROM [Events] WHERE EventID = " & m_iEventID
            m_oDataClient.ExecuteNonQuery(strSQL)

            m_bIsNew = True

            blnReturn = True
        Catch ex As Exception
            Throw ex
        End Try

        Return blnReturn
    End Function

    Public Function Add() As Boolean Implements IDatabaseObject.Add
        Dim blnReturn As Boolean = False

        Try
            Dim strSQL As String
            ' Add writes every field, not just the pending ones. This first trim removes the
            ' trailing ", " from the column list.
            strSQL = "INSERT INTO [Events] (GoalID, EventName, EventTypeID, EventDesc, EventDate, Notes, UserID, CommunityGoalID, GrantID, "

            strSQL = strSQL.Remove(strSQL.Length - 2, 2)
            ' Zero integers, empty strings and Date.MinValue are all written as Null. For example,
            ' GoalID 3 with everything else empty gives "VALUES (3, Null, Null, Null, Null, Null,
            ' Null, Null, Null)". IIf evaluates both branches, so Quote and FormatDate run even
            ' when Null is chosen.
            strSQL = strSQL & ") VALUES (" & IIf(m_iGoalID <> Nothing, m_iGoalID, "Null") & ", " & IIf(m_sEventName <> Nothing, CDataClientBase.Quote(m_sEventName), "Null") & ", " & IIf(m_iEventTypeID <> Nothing, m_iEventTypeID, "Null") & ", " & IIf(m_sEventDesc <> Nothing, CDataClientBase.Quote(m_sEventDesc), "Null") & ", " & IIf(m_dEventDate.CompareTo(Nothing) <> 0, m_oDataClient.FormatDate(m_dEventDate, False), "Null") & ", " & IIf(m_sNotes <> Nothing, CDataClientBase.Quote(m_sNotes), "Null") & ", " & IIf(m_iUserID <> Nothing, m_iUserID, "Null") & ", " & IIf(m_iCommunityGoalID <> Nothing, m_iCommunityGoalID, "Null") & ", " & IIf(m_iGrantID <> Nothing, m_iGrantID, "Null") & ", "

            strSQL = strSQL.Remove(strSQL.Length - 2, 2)
            strSQL = strSQL & ")"
            ' The new row's ID is read back with the insert.
            m_iEventID = m_oDataClient.ExecuteInsert(strSQL)

            ' Leaves the object in the same state as after a successful Load: not new, nothing
            ' pending, and a fresh snapshot.
            m_bIsNew = False
            m_UpdateHash.Clear()
            m_OriginalHashCode = ToString.GetHashCode

            ' Run after the insert because the link rows need the new EventID. Links edited on the
            ' table fetched while the object was new are saved here.
            UpdateGoals()
            UpdateProjects()

            blnReturn = True
        Catch ex As Exception
            Throw ex
        End Try
        Return blnReturn
    End Function

#End Region '#Region "Public Methods"

#Region "Private Methods"

    ''' <summary>
    ''' Requires a saved ID and a fetched table. It replaces every goal link for this event: delete
    ''' all, then insert one row per non-null GoalID in the table returned by SelectDTDistinct. For
    ''' example, rows 4, 7 and null give one DELETE and two INSERTs. A failure rolls back and
    ''' rethrows.
    ''' </summary>
    Private Sub UpdateGoals()
        If (EventID > 0 AndAlso m_dsGoals IsNot Nothing AndAlso m_dsGoals.Tables.Count <> 0) Then
            Try
                Dim dtGoals As DataTable = CDataClientBase.SelectDTDistinct(m_dsGoals.Tables(0), "GoalID")
                Dim strSQL As String = Nothing

                m_oDataClient.BeginTransaction()

                m_oDataClient.ExecuteNonQuery("DELETE FROM [Goals-Events] WHERE EventID = " & EventID)

                If dtGoals.Rows.Count > 0 Then
                    For Each dr As DataRow In dtGoals.Rows
                        If Not (IsDBNull(dr!GoalID)) Then
                            strSQL = "INSERT INTO [Goals-Events] (GoalID, EventID) " &
                                        "VALUES (" & dr!GoalID & ", " & EventID & ")"

                            m_oDataClient.ExecuteNonQuery(strSQL)
                        End If
                    Next
                End If
                ' Commits only if the transaction is still open on the data client.
                If (m_oDataClient.TransactionIsOpen()) Then m_oDataClient.CommitTransaction()

                ' Refetching replaces the edited dataset, which clears its HasChanges and raises
                ' GoalsChanged. A GoalID with no matching [Community Goal History].HID is inserted
                ' but drops out of the refetched table, because of the inner join.
                GetGoals()
            Catch ex As Exception
                If (m_oDataClient.TransactionIsOpen()) Then m_oDataClient.RollBackTransaction()
                Throw ex
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Same replace-all scheme as UpdateGoals, applied to [Projects-Events] and ProjectID, with the
    ''' same rollback on failure.
    ''' </summary>
    Private Sub UpdateProjects()
        If (EventID > 0 AndAlso m_dsProjects IsNot Nothing AndAlso m_dsProjects.Tables.Count <> 0) Then
            Try
                Dim dtProjects As DataTable = CDataClientBase.SelectDTDistinct(m_dsProjects.Tables(0), "ProjectID")
                Dim strSQL As String = Nothing

                m_oDataClient.BeginTransaction()

                m_oDataClient.ExecuteNonQuery("DELETE FROM [Projects-Events] WHERE EventID = " & EventID)

                If dtProjects.Rows.Count > 0 Then
                    For Each dr As DataRow In dtProjects.Rows
                        If Not (IsDBNull(dr!ProjectID)) Then
                            strSQL = "INSERT INTO [Projects-Events] (ProjectID, EventID) " &
                                        "VALUES (" & dr!ProjectID & ", " & EventID & ")"

                            m_oDataClient.ExecuteNonQuery(strSQL)
                        End If
                    Next
                End If
                If (m_oDataClient.TransactionIsOpen()) Then m_oDataClient.CommitTransaction()

                ' After the refetch, only ProjectIDs that also exist in [Projects] appear, because
                ' of the inner join.
                GetProjects()
            Catch ex As Exception
                If (m_oDataClient.TransactionIsOpen()) Then m_oDataClient.RollBackTransaction()
                Throw ex
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Disposes any cached set first. With no data client the field is left as Nothing, which Goals
    ''' reports as Nothing. Only link rows whose GoalID matches a [Community Goal History].HID are
    ''' returned.
    ''' </summary>
    Private Sub GetGoals()
        If (m_dsGoals IsNot Nothing) Then m_dsGoals.Dispose()
        m_dsGoals = Nothing

        If (m_oDataClient IsNot Nothing) Then
            Dim oBS As New CBuildSQL
            oBS.SQL = "Select [Goals-Events].GoalID from [Goals-Events] INNER JOIN [Community Goal History] ON ([Goals-Events].GoalID = [Community Goal History].HID)"

            If (IsNew = True) Then
                ' A new event has no ID yet, so 0=1 matches no row but still yields a table with
                ' the GoalID column. Callers can add rows to it before Add saves them.
                oBS.AddItem("0=1")
            Else
                oBS.AddItem("[Goals-Events].EventID = " & EventID)
            End If

            m_dsGoals = New DataSet
            m_oDataClient.DataAdapter(oBS.SQL).Fill(m_dsGoals)

            ' The table is named after the current ID, so a table fetched while the object was new
            ' is named "Goals0".
            m_dsGoals.Tables(0).TableName = "Goals" & EventID.ToString

            RaiseEvent GoalsChanged(Me, New EventArgs())
        End If
    End Sub

    ''' <summary>
    ''' Mirrors GetGoals for project links. Only ProjectIDs present in [Projects] are returned, the
    ''' 0=1 condition gives new events an empty table, and the table name carries the current
    ''' EventID.
    ''' </summary>
    Private Sub GetProjects()
        If (m_dsProjects IsNot Nothing) Then m_dsProjects.Dispose()
        m_dsProjects = Nothing

        If (m_oDataClient IsNot Nothing) Then
            Dim oBS As New CBuildSQL
            oBS.SQL = "Select [Projects-Events].ProjectID from [Projects-Events] INNER JOIN [Projects] ON ([Projects-Events].ProjectID = [Projects].ProjectID)"

            If (IsNew = True) Then
                oBS.AddItem("0=1")
            Else
                oBS.AddItem("[Projects-Events].EventID = " & EventID)
            End If

            m_dsProjects = New DataSet
            m_oDataClient.DataAdapter(oBS.SQL).Fill(m_dsProjects)

            m_dsProjects.Tables(0).TableName = "Projects" & EventID.ToString

            RaiseEvent ProjectsChanged(Me, New EventArgs())
        End If
    End Sub

#End Region '#Region "Private Methods"

End Class
