' Maps one row of the [Consumer Goal History] table onto an object. Load reads a row by HID, the
' property setters record each changed column in m_UpdateHash, and Update, Add and Delete turn
' that state into UPDATE, INSERT and DELETE statements run through the shared data client. After
' each successful Load, Add or Update, the hash table is emptied and a hash of ToString is stored
' in m_OriginalHashCode, so only later edits count as pending. Update can reload the same row into
' a second instance and compare hashes to detect edits made elsewhere since that snapshot. When
' constructed as a replica, Add flags the row with rNew and Update flags it with rchange.
Option Explicit On

Imports System.Text
Imports fenvibex.DataTools


Public Class cConsumerGoalHistory
	Implements IDatabaseObject	

#Region " Private Members "

	''' <summary>
	''' Hash of ToString taken right after the last Load, Add or Update, and zero after Clear.
	''' Update compares a freshly reloaded copy of the row against it.
	''' </summary>
	Private m_OriginalHashCode As Integer = 0
	''' <summary>
	''' Primary key, set only by Load and Add, so zero means the object has no row yet. ReLoad
	''' treats zero as nothing to reload.
	''' </summary>
	Private m_iHID As Integer = 0 
	Private m_iAchievementID As Integer = 0 
	Private m_iPersonID As Integer = 0 
	Private m_iStandardGoalID As Integer = 0 
	''' <summary>
	''' Date fields default to Date.MinValue, which is what Nothing means for a Date. Add and Update
	''' write that default as SQL null.
	''' </summary>
	Private m_dGoalStartDate As Date = Nothing 
	Private m_dGoalEndDate As Date = Nothing 
	Private m_dGoalFinishDate As Date = Nothing 
	''' <summary>
	''' String fields default to empty, and both Add and Update store an empty string as SQL null.
	''' </summary>
	Private m_sNotes As String = "" 
	Private m_sOutcome As String = "" 
	Private m_iOutcomeScore As Integer = 0 
	Private m_sConsumerActivity As String = "" 
	Private m_sConsumerProgress As String = "" 
	Private m_sStaffActivity As String = "" 
	Private m_iGrantID As Integer = 0 
	Private m_iUserID As Integer = 0 
	Private m_iSiteID As Integer = 0 
	Private m_brNew As Boolean = False 
	Private m_brchange As Boolean = False 
	Private m_bAT As Boolean = False 
	Private m_iAccessCode As Integer = 0 

	''' <summary>
	''' Fixed at construction. When True, Add sets rNew, and Update sets rchange before the SQL is
	''' built.
	''' </summary>
	Private m_bIsReplica As Boolean = False

#End Region

#Region " IDatabaseObject Interface "

	''' <summary>
	''' Raised whenever HID receives a value: in Load once the key column is read, and in Add once
	''' the inserted id comes back.
	''' </summary>
	Public Event UniqueIdentifierChanged(ByVal sender As Object, ByVal e As System.EventArgs)

	Public ReadOnly Property UniqueIdentifier() As Integer Implements IDatabaseObject.UniqueIdentifier
		Get
			Return Me.HID
		End Get
	End Property

	''' <summary>
	''' Discards local edits by clearing the object and loading the stored row again with the same
	''' key.
	''' </summary>
	Public Sub ReLoad() Implements IDatabaseObject.ReLoad
			If Me.HID = Nothing Then Exit Sub

			' HID is copied first because Clear resets m_iHID to zero.
			Dim iID As Integer = Me.HID
			Me.Clear()
			Me.Load(iID)
	End Sub

	''' <summary>
	''' Supplied by the constructor and passed on to the test instance that Update builds.
	''' </summary>
	Private m_oDataClient As CDataClientBase
	
	''' <summary>
	''' Maps each column name to the latest value of every property changed since the last Load,
	''' Add, Update or Clear. Update pastes the keys verbatim as SQL column names, which is why AT
	''' is stored as [AT]. A value set back to its original stays in the table, so HasChanges stays
	''' True.
	''' </summary>
	Private m_UpdateHash As Hashtable 

#End Region

#Region " GetHashCode "

	''' <summary>
	''' Shadows the object-identity hash with one computed from ToString, so two instances holding
	''' the same field values give the same number. Update relies on this to compare a reloaded copy
	''' with m_OriginalHashCode.
	''' </summary>
	Public Shadows Function GetHashCode() As Integer Implements IDatabaseObject.GetHashCode
		Return ToString().GetHashCode()
	End Function

#End Region

#Region "Events"
	''' <summary>
	''' Each event is raised by its setter only when the new value differs from the stored one, and
	''' that includes the setter calls Load makes while reading a row.
	''' </summary>
	Public Event AchievementIDChanged As EventHandler
	Public Event PersonIDChanged As EventHandler
	Public Event StandardGoalIDChanged As EventHandler
	Public Event GoalStartDateChanged As EventHandler
	Public Event GoalEndDateChanged As EventHandler
	Public Event GoalFinishDateChanged As EventHandler
	Public Event NotesChanged As EventHandler
	Public Event OutcomeChanged As EventHandler
	Public Event OutcomeScoreChanged As EventHandler
	Public Event ConsumerActivityChanged As EventHandler
	Public Event ConsumerProgressChanged As EventHandler
	Public Event StaffActivityChanged As EventHandler
	Public Event GrantIDChanged As EventHandler
	Public Event UserIDChanged As EventHandler
	Public Event SiteIDChanged As EventHandler
	Public Event rNewChanged As EventHandler
	Public Event rchangeChanged As EventHandler
	Public Event ATChanged As EventHandler
	Public Event AccessCodeChanged As EventHandler
#End Region

#Region " Public Properties "

    Public ReadOnly Property HID() As Integer 
        Get
            Return Me.m_iHID
        End Get
    End Property
    
    ''' <summary>
    ''' Every setter below follows this pattern: ignore an equal value, store the new one, add or
    ''' overwrite the column's entry in m_UpdateHash and raise the matching event. For example,
    ''' setting 5 over 0 records AchievementID=5, and setting 7 afterwards replaces it, so Update
    ''' writes only 7.
    ''' </summary>
    Public Property AchievementID() As Integer 
        Get
            Return Me.m_iAchievementID 
        End Get
        Set(ByVal value As Integer)
            If Not Me.m_iAchievementID = value Then
                Me.m_iAchievementID = value

                If m_UpdateHash.ContainsKey("AchievementID") Then
                    m_UpdateHash.Item("AchievementID") = m_iAchievementID
                Else
                    m_UpdateHash.Add("AchievementID", m_iAchievementID) 
                End If

                RaiseEvent AchievementIDChanged(Me, New System.EventArgs())
            End If
        End Set
    End Property
    
    Public Property PersonID() As Integer 
        Get
            Return Me.m_iPersonID 
        End Get
        Set(ByVal value As Integer)
            If Not Me.m_iPersonID = value Then
                Me.m_iPersonID = value

                If m_UpdateHash.ContainsKey("PersonID") Then
                    m_UpdateHash.Item("PersonID") = m_iPersonID
                Else
                    m_UpdateHash.Add("PersonID", m_iPersonID) 
                End If

                RaiseEvent PersonIDChanged(Me, New System.EventArgs())
            End If
        End Set
    End Property
    
    Public Property StandardGoalID() As Integer 
        Get
            Return Me.m_iStandardGoalID 
        End Get
        Set(ByVal value As Integer)
            If Not Me.m_iStandardGoalID = value Then
                Me.m_iStandardGoalID = value

                If m_UpdateHash.ContainsKey("StandardGoalID") Then
                    m_UpdateHash.Item("StandardGoalID") = m_iStandardGoalID
                Else
                    m_UpdateHash.Add("StandardGoalID", m_iStandardGoalID) 
                End If

                RaiseEvent StandardGoalIDChanged(Me, New System.EventArgs())
            End If
        End Set
    End Property
    
    ''' <summary>
    ''' For Date values, Nothing and Date.MinValue compare equal, so assigning Nothing to an unset
    ''' date records nothing.
    ''' </summary>
    Public Property GoalStartDate() As Date 
        Get
            Return Me.m_dGoalStartDate 
        End Get
        Set(ByVal value As Date)
            If Not Me.m_dGoalStartDate = value Then
                Me.m_dGoalStartDate = value

                If m_UpdateHash.ContainsKey("GoalStartDate") Then
                    m_UpdateHash.Item("GoalStartDate") = m_dGoalStartDate
                Else
                    m_UpdateHash.Add("GoalStartDate", m_dGoalStartDate) 
                End If

                RaiseEvent GoalStartDateChanged(Me, New System.EventArgs())
            End If
        End Set
    End Property
    
    Public Property GoalEndDate() As Date 
        Get
            Return Me.m_dGoalEndDate 
        End Get
        Set(ByVal value As Date)
            If Not Me.m_dGoalEndDate = value Then
                Me.m_dGoalEndDate = value

                If m_UpdateHash.ContainsKey("GoalEndDate") Then
                    m_UpdateHash.Item("GoalEndDate") = m_dGoalEndDate
                Else
                    m_UpdateHash.Add("GoalEndDate", m_dGoalEndDate) 
                End If

                RaiseEvent GoalEndDateChanged(Me, New System.EventArgs())
            End If
        End Set
    End Property
    
    Public Property GoalFinishDate() As Date 
        Get
            Return Me.m_dGoalFinishDate 
        End Get
        Set(ByVal value As Date)
            If Not Me.m_dGoalFinishDate = value Then
                Me.m_dGoalFinishDate = value

                If m_UpdateHash.ContainsKey("GoalFinishDate") Then
                    m_UpdateHash.Item("GoalFinishDate") = m_dGoalFinishDate
                Else
                    m_UpdateHash.Add("GoalFinishDate", m_dGoalFinishDate) 
                End If

                RaiseEvent GoalFinishDateChanged(Me, New System.EventArgs())
            End If
        End Set
    End Property
    
    ''' <summary>
    ''' VB string comparison treats Nothing as equal to the empty default, so assigning Nothing here
    ''' records no change either.
    ''' </summary>
    Public Property Notes() As String 
        Get
            Return Me.m_sNotes 
        End Get
        Set(ByVal value As String)
            If Not Me.m_sNotes = value Then
                Me.m_sNotes = value

                If m_UpdateHash.ContainsKey("Notes") Then
                    m_UpdateHash.Item("Notes") = m_sNotes
                Else
                    m_UpdateHash.Add("Notes", m_sNotes) 
                End If

                RaiseEvent NotesChanged(Me, New System.EventArgs())
            End If
        End Set
    End Property
    
    Public Property Outcome() As String 
        Get
            Return Me.m_sOutcome 
        End Get
        Set(ByVal value As String)
            If Not Me.m_sOutcome = value Then
                Me.m_sOutcome = value

                If m_UpdateHash.ContainsKey("Outcome") Then
                    m_UpdateHash.Item("Outcome") = m_sOutcome
                Else
                    m_UpdateHash.Add("Outcome", m_sOutcome) 
                End If

                RaiseEvent OutcomeChanged(Me, New System.EventArgs())
            End If
        End Set
    End Property
    
    Public Property OutcomeScore() As Integer 
        Get
            Return Me.m_iOutcomeScore 
        End Get
        Set(ByVal value As Integer)
            If Not Me.m_iOutcomeScore = value Then
                Me.m_iOutcomeScore = value

                If m_UpdateHash.ContainsKey("OutcomeScore") Then
                    m_UpdateHash.Item("OutcomeScore") = m_iOutcomeScore
                Else
                    m_UpdateHash.Add("OutcomeScore", m_iOutcomeScore) 
                End If

                RaiseEvent OutcomeScoreChanged(Me, New System.EventArgs())
            End If
        End Set
    End Property
    
    Public Property ConsumerActivity() As String 
        Get
            Return Me.m_sConsumerActivity 
        End Get
        Set(ByVal value As String)
            If Not Me.m_sConsumerActivity = value Then
                Me.m_sConsumerActivity = value

                If m_UpdateHash.ContainsKey("ConsumerActivity") Then
                    m_UpdateHash.Item("ConsumerActivity") = m_sConsumerActivity
                Else
                    m_UpdateHash.Add("ConsumerActivity", m_sConsumerActivity) 
                End If

                RaiseEvent ConsumerActivityChanged(Me, New System.EventArgs())
            End If
        End Set
    End Property
    
    Public Property ConsumerProgress() As String 
        Get
            Return Me.m_sConsumerProgress 
        End Get
        Set(ByVal value As String)
            If Not Me.m_sConsumerProgress = value Then
                Me.m_sConsumerProgress = value

                If m_UpdateHash.ContainsKey("ConsumerProgress") Then
                    m_UpdateHash.Item("ConsumerProgress") = m_sConsumerProgress
                Else
                    m_UpdateHash.Add("ConsumerProgress", m_sConsumerProgress) 
                End If

                RaiseEvent ConsumerProgressChanged(Me, New System.EventArgs())
            End If
        End Set
    End Property
    
    Public Property StaffActivity() As String 
        Get
            Return Me.m_sStaffActivity 
        End Get
        Set(ByVal value As String)
            If Not Me.m_sStaffActivity = value Then
                Me.m_sStaffActivity = value

                If m_UpdateHash.ContainsKey("StaffActivity") Then
                    m_UpdateHash.Item("StaffActivity") = m_sStaffActivity
                Else
                    m_UpdateHash.Add("StaffActivity", m_sStaffActivity) 
                End If

                RaiseEvent StaffActivityChanged(Me, New System.EventArgs())
            End If
        End Set
    End Property
    
    Public Property GrantID() As Integer 
        Get
            Return Me.m_iGrantID 
        End Get
        Set(ByVal value As Integer)
            If Not Me.m_iGrantID = value Then
                Me.m_iGrantID = value

                If m_UpdateHash.ContainsKey("GrantID") Then
                    m_UpdateHash.Item("GrantID") = m_iGrantID
                Else
                    m_UpdateHash.Add("GrantID", m_iGrantID) 
                End If

                RaiseEvent GrantIDChanged(Me, New System.EventArgs())
            End If
        End Set
    End Property
    
    Public Property UserID() As Integer 
        Get
            Return Me.m_iUserID 
        End Get
        Set(ByVal value As Integer)
            If Not Me.m_iUserID = value Then
                Me.m_iUserID = value

                If m_UpdateHash.ContainsKey("UserID") Then
                    m_UpdateHash.Item("UserID") = m_iUserID
                Else
                    m_UpdateHash.Add("UserID", m_iUserID) 
                End If

                RaiseEvent UserIDChanged(Me, New System.EventArgs())
            End If
        End Set
    End Property
    
    Public Property SiteID() As Integer 
        Get
            Return Me.m_iSiteID 
        End Get
        Set(ByVal value As Integer)
            If Not Me.m_iSiteID = value Then
                Me.m_iSiteID = value

                If m_UpdateHash.ContainsKey("SiteID") Then
                    m_UpdateHash.Item("SiteID") = m_iSiteID
                Else
                    m_UpdateHash.Add("SiteID", m_iSiteID) 
                End If

                RaiseEvent SiteIDChanged(Me, New System.EventArgs())
            End If
        End Set
    End Property
    
    ''' <summary>
    ''' Set to True by Add when the object is a replica.
    ''' </summary>
    Public Property rNew() As Boolean 
        Get
            Return Me.m_brNew 
        End Get
        Set(ByVal value As Boolean)
            If Not Me.m_brNew = value Then
                Me.m_brNew = value

                If m_UpdateHash.ContainsKey("rNew") Then
                    m_UpdateHash.Item("rNew") = m_brNew
                Else
                    m_UpdateHash.Add("rNew", m_brNew) 
                End If

                RaiseEvent rNewChanged(Me, New System.EventArgs())
            End If
        End Set
    End Property
    
    ''' <summary>
    ''' Set to True by Update for a replica whose rNew is False.
    ''' </summary>
    Public Property rchange() As Boolean 
        Get
            Return Me.m_brchange 
        End Get
        Set(ByVal value As Boolean)
            If Not Me.m_brchange = value Then
                Me.m_brchange = value

                If m_UpdateHash.ContainsKey("rchange") Then
                    m_UpdateHash.Item("rchange") = m_brchange
                Else
                    m_UpdateHash.Add("rchange", m_brchange) 
                End If

                RaiseEvent rchangeChanged(Me, New System.EventArgs())
            End If
        End Set
    End Property
    
    ''' <summary>
    ''' Recorded under the bracketed key [AT] so that Update can paste the key straight into the SET
    ''' clause, while Load reads the column from the reader as AT.
    ''' </summary>
    Public Property AT() As Boolean 
        Get
            Return Me.m_bAT 
        End Get
        Set(ByVal value As Boolean)
            If Not Me.m_bAT = value Then
                Me.m_bAT = value

                If m_UpdateHash.ContainsKey("[AT]") Then
                    m_UpdateHash.Item("[AT]") = m_bAT
                Else
                    m_UpdateHash.Add("[AT]", m_bAT) 
                End If

                RaiseEvent ATChanged(Me, New System.EventArgs())
            End If
        End Set
    End Property
    
    Public Property AccessCode() As Integer 
        Get
            Return Me.m_iAccessCode 
        End Get
        Set(ByVal value As Integer)
            If Not Me.m_iAccessCode = value Then
                Me.m_iAccessCode = value

                If m_UpdateHash.ContainsKey("AccessCode") Then
                    m_UpdateHash.Item("AccessCode") = m_iAccessCode
                Else
                    m_UpdateHash.Add("AccessCode", m_iAccessCode) 
                End If

                RaiseEvent AccessCodeChanged(Me, New System.EventArgs())
            End If
        End Set
    End Property
    
#End Region

#Region " NewAddPatch "

	''' <summary>
	''' True from construction, Clear and Delete until a Load finds a row or an Add or Update
	''' succeeds.
	''' </summary>
	Private m_bIsNew As Boolean

	Public ReadOnly Property IsNew() As Boolean Implements IDatabaseObject.IsNew
		Get
			Return m_bIsNew
		End Get
	End Property

	''' <summary>
	''' True once any setter has recorded a value. When this is False, Update returns False without
	''' touching the database.
	''' </summary>
	Public ReadOnly Property HasChanges() As Boolean Implements IDatabaseObject.HasChanges
		Get
			Return (m_UpdateHash.Count <> 0)
		End Get
	End Property

#End Region

#Region " Construction "

	''' <summary>
	''' m_UpdateHash must be created here because every setter writes to it. The optional PersonID
	''' and UserID go straight into the fields, bypassing the setters, so they do not make
	''' HasChanges True and reach the database only through Add, which reads the fields. A zero or
	''' negative value leaves the default of 0.
	''' </summary>
	Sub New(ByRef _oDataClient As CDataClientBase, ByRef _bIsReplica As Boolean, Optional ByVal _PersonID As Integer = 0, Optional ByVal _UserID As Integer = 0)
		m_oDataClient = _oDataClient
		m_UpdateHash = New Hashtable
		m_bIsReplica = _bIsReplica

		m_bIsNew = True

		If _UserID > 0 Then
			m_iUserID = _UserID
		End If
		If _PersonID > 0 Then
			m_iPersonID = _PersonID
		End If
	End Sub

	''' <summary>
	''' Clears the object, selects the row whose HID equals _HID and copies each non-null column in.
	''' If no row matches, it returns False and leaves the object cleared with IsNew True. The
	''' reader is closed in Finally whether or not reading throws.
	''' </summary>
	Public Function Load(ByVal _HID As Integer) As Boolean Implements IDatabaseObject.Load
		Dim bLoaded As Boolean = False

		Dim sSQL As String
		Dim dr As IDataReader = Nothing

		Try
			Me.Clear()

			sSQL = "SELECT * " & _
				"FROM [Consumer Goal History] " & _
					"WHERE HID= " & _HID

			dr = m_oDataClient.ExecuteReader(sSQL)

			If dr.Read Then

				' HID is read-only, so it is written to the field directly. The event follows at
				' once, before the other columns are read.
				If Not IsDBNull(dr("HID")) Then m_iHID = CType(dr("HID"), Integer)

				RaiseEvent UniqueIdentifierChanged(Me, New System.EventArgs())

				' Columns are assigned through the setters, so each non-default value lands in
				' m_UpdateHash and raises its event. A null column keeps the cleared default; for
				' example, a null GoalEndDate stays Date.MinValue.
				If Not IsDBNull(dr("AchievementID")) Then Me.AchievementID = CType(dr("AchievementID"), Integer)
				If Not IsDBNull(dr("PersonID")) Then Me.PersonID = CType(dr("PersonID"), Integer)
				If Not IsDBNull(dr("StandardGoalID")) Then Me.StandardGoalID = CType(dr("StandardGoalID"), Integer)
				If Not IsDBNull(dr("GoalStartDate")) Then Me.GoalStartDate = CType(dr("GoalStartDate"), Date)
				If Not IsDBNull(dr("GoalEndDate")) Then Me.GoalEndDate = CType(dr("GoalEndDate"), Date)
				If Not IsDBNull(dr("GoalFinishDate")) Then Me.GoalFinishDate = CType(dr("GoalFinishDate"), Date)
				If Not IsDBNull(dr("Notes")) Then Me.Notes = CType(dr("Notes"), String)
				If Not IsDBNull(dr("Outcome")) Then Me.Outcome = CType(dr("Outcome"), String)
				If Not IsDBNull(dr("OutcomeScore")) Then Me.OutcomeScore = CType(dr("OutcomeScore"), Integer)
				If Not IsDBNull(dr("ConsumerActivity")) Then Me.ConsumerActivity = CType(dr("ConsumerActivity"), String)
				If Not IsDBNull(dr("ConsumerProgress")) Then Me.ConsumerProgress = CType(dr("ConsumerProgress"), String)
				If Not IsDBNull(dr("StaffActivity")) Then Me.StaffActivity = CType(dr("StaffActivity"), String)
				If Not IsDBNull(dr("GrantID")) Then Me.GrantID = CType(dr("GrantID"), Integer)
				If Not IsDBNull(dr("UserID")) Then Me.UserID = CType(dr("UserID"), Integer)
				If Not IsDBNull(dr("SiteID")) Then Me.SiteID = CType(dr("SiteID"), Integer)
				If Not IsDBNull(dr("rNew")) Then Me.rNew = CType(dr("rNew"), Boolean)
				If Not IsDBNull(dr("rchange")) Then Me.rchange = CType(dr("rchange"), Boolean)
				If Not IsDBNull(dr("AT")) Then Me.AT = CType(dr("AT"), Boolean)
				If Not IsDBNull(dr("AccessCode")) Then Me.AccessCode = CType(dr("AccessCode"), Integer)

				' Emptied only after all the setters have run, so a freshly loaded object reports
				' no changes. The snapshot is then taken from the loaded values.
				m_UpdateHash.Clear()
				m_OriginalHashCode = ToString().GetHashCode()
				m_bIsNew = False

				bLoaded = True
			End If

		Catch ex As Exception
			Throw ex
		Finally
			If Not dr Is Nothing AndAlso Not dr.IsClosed Then dr.Close()
			dr = Nothing
		End Try

		Return bLoaded
	End Function

#End Region

#Region " ToString "

	''' <summary>
	''' Writes one line per field under the class name. This text is the input to GetHashCode and to
	''' every m_OriginalHashCode snapshot, so a field left out here would be invisible to the
	''' conflict check in Update.
	''' </summary>
	Public Overrides Function ToString() As String Implements IDatabaseObject.ToString
		Dim sb As New StringBuilder("GARVADOR.Core::cConsumerGoalHistory" & System.Environment.NewLine)

		sb.Append("HID: " & Me.HID & System.Environment.NewLine)
		sb.Append("AchievementID: " & Me.AchievementID & System.Environment.NewLine)
		sb.Append("PersonID: " & Me.PersonID & System.Environment.NewLine)
		sb.Append("StandardGoalID: " & Me.StandardGoalID & System.Environment.NewLine)
		sb.Append("GoalStartDate: " & Me.GoalStartDate & System.Environment.NewLine)
		sb.Append("GoalEndDate: " & Me.GoalEndDate & System.Environment.NewLine)
		sb.Append("GoalFinishDate: " & Me.GoalFinishDate & System.Environment.NewLine)
		sb.Append("Notes: " & Me.Notes & System.Environment.NewLine)
		sb.Append("Outcome: " & Me.Outcome & System.Environment.NewLine)
		sb.Append("OutcomeScore: " & Me.OutcomeScore & System.Environment.NewLine)
		sb.Append("ConsumerActivity: " & Me.ConsumerActivity & System.Environment.NewLine)
		sb.Append("ConsumerProgress: " & Me.ConsumerProgress & System.Environment.NewLine)
		sb.Append("StaffActivity: " & Me.StaffActivity & System.Environment.NewLine)
		sb.Append("GrantID: " & Me.GrantID & System.Environment.NewLine)
		sb.Append("UserID: " & Me.UserID & System.Environment.NewLine)
		sb.Append("SiteID: " & Me.SiteID & System.Environment.NewLine)
		sb.Append("rNew: " & Me.rNew & System.Environment.NewLine)
		sb.Append("rchange: " & Me.rchange & System.Environment.NewLine)
		sb.Append("AT: " & Me.AT & System.Environment.NewLine)
		sb.Append("AccessCode: " & Me.AccessCode & System.Environment.NewLine)

		Return sb.ToString
	End Function

#End Region

#Region " Clear "

	''' <summary>
	''' Writes the fields directly, so no change events fire and nothing is recorded. The data
	''' client and the replica flag are kept, and IsNew becomes True.
	''' </summary>
	Public Sub Clear() Implements IDatabaseObject.Clear
		If m_UpdateHash.Count > 0 Then m_UpdateHash.Clear()

		m_OriginalHashCode = 0
		m_iHID = 0
		m_iAchievementID = 0
		m_iPersonID = 0
		m_iStandardGoalID = 0
		m_dGoalStartDate = Nothing
		m_dGoalEndDate = Nothing
		m_dGoalFinishDate = Nothing
		m_sNotes = ""
		m_sOutcome = ""
		m_iOutcomeScore = 0
		m_sConsumerActivity = ""
		m_sConsumerProgress = ""
		m_sStaffActivity = ""
		m_iGrantID = 0
		m_iUserID = 0
		m_iSiteID = 0
		m_brNew = False
		m_brchange = False
		m_bAT = False
		m_iAccessCode = 0
		m_bIsNew = True

	End Sub

#End Region

#Region " Update "

	''' <summary>
	''' Writes only the columns recorded in m_UpdateHash to the row with the current HID. If nothing
	''' is pending, it returns False without a reload or any SQL. When CheckForDifferences is False,
	''' the conflict check is skipped.
	''' </summary>
	Public Function Update(Optional ByVal CheckForDifferences As Boolean = True) As Boolean Implements IDatabaseObject.Update

		Dim bUpdated As Boolean = False

		If Not HasChanges Then Return bUpdated

		If CheckForDifferences Then
			' A second instance on the same data client loads the current row, and its hash is
			' compared with the snapshot this object took when it last synced. For example, if the
			' stored Outcome was changed elsewhere, the reloaded ToString differs, the hashes
			' differ and UnderlyingDataHasChangedException is thrown before anything is written.
			Dim oTest As New cConsumerGoalHistory(m_oDataClient, m_bIsReplica)

			oTest.Load(HID)

			If Not oTest.GetHashCode = m_OriginalHashCode Then
				Throw New UnderlyingDataHasChangedException

			ElseIf oTest.HasChanges Then
				' Load empties the copy's hash table, so pending edits on the reloaded copy also
				' lead to a refusal with the same exception.
				Throw New UnderlyingDataHasChangedException

			End If
		End If

		Try

			' History Override 
			If m_bIsReplica Then
				' Setting rchange through the property adds it to m_UpdateHash. This has to happen
				' before the enumerator is taken below, because a Hashtable cannot be modified
				' while it is being enumerated. A row still flagged rNew keeps that flag instead.
				If Not m_brNew Then	'only flag if it's not new
					rchange = True
				End If
			End If

			Dim sSQL As String
			' Hashtable enumeration does not follow insertion order, so the columns appear in the
			' SET list in no fixed order. Each entry ends with ", ".
			Dim ide As IDictionaryEnumerator = m_UpdateHash.GetEnumerator()

			sSQL = "UPDATE [Consumer Goal History] " & _
				"SET "

			While ide.MoveNext
				' Non-string numeric values are written bare; for example, OutcomeScore 3 gives
				' "OutcomeScore = 3, ". Strings are excluded so that text such as "12" still goes
				' down the quoting branch.
				If Not TypeOf ide.Value Is String AndAlso IsNumeric(ide.Value) Then
					sSQL &= ide.Key & " = " & ide.Value & ", "
				ElseIf TypeOf ide.Value Is Date Then
					' An unset date becomes null; for example, resetting GoalFinishDate writes
					' "GoalFinishDate = null, ". Any other date goes through the client's
					' FormatDate.
					If ide.Value = Nothing OrElse ide.Value = Date.MinValue Then
						sSQL &= ide.Key & " = null, "
					Else
						sSQL &= ide.Key & " = " & m_oDataClient.FormatDate(ide.Value) & ", "
					End If
				Else
					' Any empty string, Notes included, is written as null. Other strings pass
					' through CDataClientBase.Quote.
					If (IIf(ide.Key = "Notes" AndAlso ide.Value = "", True, False) OrElse IIf(CType(ide.Value, String) = String.Empty, True, False)) Then
						sSQL &= ide.Key & " = null, "
					Else
						sSQL &= ide.Key & " = " & CDataClientBase.Quote(ide.Value) & ", "
					End If
				End If
			End While

			' Drops the ", " after the last entry. HasChanges guaranteed at least one entry, so
			' there is always a separator to drop. For example, pending OutcomeScore 3 and Notes
			' "" on HID 42 give "UPDATE [Consumer Goal History] SET OutcomeScore = 3, Notes = null
			' WHERE HID=42", with the two assignments in either order.
			sSQL = sSQL.Remove(sSQL.Length - 2, 2)

			sSQL &= " WHERE HID=" & Me.m_iHID

			m_oDataClient.ExecuteNonQuery(sSQL)

			' Resyncs after the write: pending edits are cleared and a new snapshot is taken, so
			' the next conflict check compares against what was just written.
			m_UpdateHash.Clear()
			m_OriginalHashCode = Me.ToString().GetHashCode()
			m_bIsNew = False
			bUpdated = True

		Catch ex As Exception
			Throw ex
		End Try

		Return bUpdated
	End Function

#End Region

#Region " Delete "

	''' <summary>
	''' Deletes by the current m_iHID and marks the object as new. The field values, the HID and any
	''' pending edits are kept, so a following Add would insert them again as a new row.
	''' </summary>
	Public Function Delete() As Boolean Implements IDatabaseObject.Delete
		Dim bDeleted As Boolean = False

		Try
			Dim sSQL As String

			sSQL = "DELETE " & _
				"FROM [Consumer Goal History] " & _
					"WHERE HID = " & m_iHID

			m_oDataClient.ExecuteNonQuery(sSQL)

			m_bIsNew = True

			bDeleted = True

		Catch ex As Exception
			Throw ex
		End Try

		Return bDeleted
	End Function

#End Region

#Region " Add "

	''' <summary>
	''' Inserts every field, not just those in m_UpdateHash, and does not check IsNew, so each call
	''' inserts another row. A replica flags the row with rNew first, through the setter.
	''' </summary>
	Public Function Add() As Boolean Implements IDatabaseObject.Add
		Dim bAdded As Boolean = False

		Try
			' History Override 
			If m_bIsReplica Then rNew = True

			Dim sSQL As String

			' The column list ends with ", " so that the Remove below can strip it, the same
			' trailing-separator pattern used for the values.
			sSQL = "INSERT INTO [Consumer Goal History] " & _
			"(AchievementID, PersonID, StandardGoalID, GoalStartDate, GoalEndDate, GoalFinishDate, Notes, Outcome, OutcomeScore, ConsumerActivity, ConsumerProgress, StaffActivity, GrantID, UserID, SiteID, rNew, rchange, [AT], AccessCode, "
			sSQL = sSQL.Remove(sSQL.Length - 2, 2)
			' Each default maps to SQL null: in VB, an Integer compared with Nothing compares with
			' 0, a String matches "", and a Date matches Date.MinValue. For example, PersonID 0
			' gives Null, PersonID 17 gives 17 and Notes "" gives Null. The three flags write 0
			' when False. IIf evaluates both branches, so FormatDate runs even for unset dates.
			sSQL &= ") VALUES (" & _
			IIf(m_iAchievementID <> Nothing, m_iAchievementID, "Null") & ", " & _
			IIf(m_iPersonID <> Nothing, m_iPersonID, "Null") & ", " & _
			IIf(m_iStandardGoalID <> Nothing, m_iStandardGoalID, "Null") & ", " & _
			IIf(m_dGoalStartDate <> Nothing, m_oDataClient.FormatDate(m_dGoalStartDate, False), "Null") & ", " & _
			IIf(m_dGoalEndDate <> Nothing, m_oDataClient.FormatDate(m_dGoalEndDate, False), "Null") & ", " & _
			IIf(m_dGoalFinishDate <> Nothing, m_oDataClient.FormatDate(m_dGoalFinishDate, False), "Null") & ", " & _
			IIf(m_sNotes <> Nothing, CDataClientBase.Quote(m_sNotes), "Null") & ", " & _
			IIf(m_sOutcome <> Nothing, CDataClientBase.Quote(m_sOutcome), "Null") & ", " & _
			IIf(m_iOutcomeScore <> Nothing, m_iOutcomeScore, "Null") & ", " & _
			IIf(m_sConsumerActivity <> Nothing, CDataClientBase.Quote(m_sConsumerActivity), "Null") & ", " & _
			IIf(m_sConsumerProgress <> Nothing, CDataClientBase.Quote(m_sConsumerProgress), "Null") & ", " & _
			IIf(m_sStaffActivity <> Nothing, CDataClientBase.Quote(m_sStaffActivity), "Null") & ", " & _
			IIf(m_iGrantID <> Nothing, m_iGrantID, "Null") & ", " & _
			IIf(m_iUserID <> Nothing, m_iUserID, "Null") & ", " & _
			IIf(m_iSiteID <> Nothing, m_iSiteID, "Null") & ", " & _
			IIf(m_brNew <> Nothing, m_brNew, "0") & ", " & _
			IIf(m_brchange <> Nothing, m_brchange, "0") & ", " & _
			IIf(m_bAT <> Nothing, m_bAT, "0") & ", " & _
			IIf(m_iAccessCode <> Nothing, m_iAccessCode, "Null") & ", " & _
			""

			' Removes the ", " left after AccessCode; the final empty string adds nothing after
			' it.
			sSQL = sSQL.Remove(sSQL.Length - 2, 2)

			sSQL &= ")"

			' The id of the row just inserted is read back with the insert.
			m_iHID = CInt(m_oDataClient.ExecuteInsert(sSQL))
			' Raised after the new key is stored. The pending edits, including the rNew flag a
			' replica set above, are then cleared and the snapshot is retaken from the inserted
			' values.
			RaiseEvent UniqueIdentifierChanged(Me, New System.EventArgs())
			m_UpdateHash.Clear()
			m_OriginalHashCode = Me.ToString().GetHashCode()
			m_bIsNew = False

			bAdded = True

		Catch ex As Exception
			Throw ex
		End Try

		Return bAdded
	End Function

#End Region

End Class
