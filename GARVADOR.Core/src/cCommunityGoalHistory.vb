' Maps one row of the [Community Goal History] table to an object, along with the project and
' event IDs linked to it through [Goals-Projects] and [Goals-Events]. Load fills the fields
' through the property setters and then empties the change table. After that, each setter that
' really changes a value records its column name and new value in m_UpdateHash and raises its
' Changed event. Update turns only those recorded columns into an UPDATE statement, while Add
' writes every field into an INSERT and keeps the HID the data client returns. Both then rewrite
' the link tables, but only if the Projects or Events table has been read, and a hash of ToString
' taken after each load or save lets Update refuse to overwrite a row changed elsewhere.
Option Explicit On
Imports System
Imports System.Data
Imports System.Data.oledb
Imports System.Text.StringBuilder
Imports vb = Microsoft.VisualBasic
Imports fenvibex.DataTools

Public Class cCommunityGoalHistory
Implements fenvibex.DataTools.IDatabaseObject
    ''' <summary>
    ''' Hash of the ToString text taken after the last Load, Update or Add. Update compares a
    ''' freshly loaded copy against it to spot changes made elsewhere. It is 0 after Clear.
    ''' </summary>
    Private m_OriginalHashCode As Integer = 0
    ''' <summary>
    ''' Key of the row. Only Load and Add set it, so it has no setter and never enters the change
    ''' table.
    ''' </summary>
    Private m_iHID As Integer = 0
    Private m_iGoalID As Integer = 0
    Private m_iIssueID As Integer = 0
    Private m_iActivityID As Integer = 0
    Private m_sGoalName As String = ""
    Private m_dGoalStartDate As Date = Date.MinValue
    Private m_dGoalEndDate As Date = Date.MinValue
    Private m_dGoalFinishDate As Date = Date.MinValue
    Private m_iGrantID As Integer = 0
    Private m_iATOutreachID As Integer = 0
    Private m_sNotes As String = ""
    Private m_sObjectives As String = ""
    Private m_sOutcomes As String = ""
    Private m_iOutcomeScore As Integer = 0
    Private m_bAT As Boolean = False
    Private m_iUserID As Integer = 0
    Private m_iSiteID As Integer = 0
    ''' <summary>
    ''' Add sets rNew when the object was built with the replica flag. Update then sets rChange, but
    ''' only on rows whose rNew is False.
    ''' </summary>
    Private m_brNew As Boolean = False
    Private m_brChange As Boolean = False
    ''' <summary>
    ''' Replica flag from the constructor, also handed to the comparison copy that Update builds.
    ''' </summary>
    Private m_bIsReplica As Boolean = False

    ''' <summary>
    ''' The HID is the identifier the interface exposes. It is 0 until Load finds a row or Add
    ''' inserts one.
    ''' </summary>
    Public ReadOnly Property UniqueIdentifier As Integer Implements IDatabaseObject.UniqueIdentifier
        Get
            UniqueIdentifier = HID
        End Get
    End Property

    ''' <summary>
    ''' Re-reads the current row and throws away unsaved edits. Does nothing while HID is 0, that
    ''' is, before the first successful Load or Add.
    ''' </summary>
    Public Shadows Sub ReLoad() Implements IDatabaseObject.ReLoad
        If Not Me.HID = 0 Then
            ' HID is saved first because Clear sets it back to 0.
            Dim iID As Integer = HID
            Clear()
            Load(iID)
        End If
    End Sub
    ''' <summary>
    ''' The hash comes from the full ToString text, so two objects with equal field values hash
    ''' alike. Update relies on this to compare its snapshot with a freshly loaded copy.
    ''' </summary>
    Public Shadows Function GetHashCode() As Integer Implements IDatabaseObject.GetHashCode
        Return Me.ToString().GetHashCode()
    End Function

    ''' <summary>
    ''' Each Changed event fires from its setter only when the value really changes, including while
    ''' Load copies a row in.
    ''' </summary>
    Public Event GoalIDChanged As EventHandler
    Public Event IssueIDChanged As EventHandler
    Public Event ActivityIDChanged As EventHandler
    Public Event GoalNameChanged As EventHandler
    Public Event GoalStartDateChanged As EventHandler
    Public Event GoalEndDateChanged As EventHandler
    Public Event GoalFinishDateChanged As EventHandler
    Public Event GrantIDChanged As EventHandler
    Public Event ATOutreachIDChanged As EventHandler
    Public Event NotesChanged As EventHandler
    Public Event ObjectivesChanged As EventHandler
    Public Event OutcomesChanged As EventHandler
    Public Event OutcomeScoreChanged As EventHandler
    Public Event ATChanged As EventHandler
    Public Event UserIDChanged As EventHandler
    Public Event SiteIDChanged As EventHandler
    Public Event rNewChanged As EventHandler
    Public Event rChangeChanged As EventHandler
    Public ReadOnly Property HID As Integer
        Get
            HID = m_iHID
        End Get
    End Property
    ''' <summary>
    ''' Every data property follows this pattern. A value equal to the current one is ignored.
    ''' Otherwise it is stored, the column name and value go into m_UpdateHash, and the matching
    ''' event is raised. A later change to the same column overwrites the earlier entry, so Update
    ''' writes only the latest value.
    ''' </summary>
    Public Property GoalID As Integer
        Get
            GoalID = m_iGoalID
        End Get
        Set(ByVal Value As Integer)
            If Not m_iGoalID = Value Then
                m_iGoalID = Value
                If m_UpdateHash.ContainsKey("GoalID") Then
                    m_UpdateHash("GoalID") = m_iGoalID
                Else
                    m_UpdateHash.Add("GoalID", m_iGoalID)
                End If
                RaiseEvent GoalIDChanged(Me, New System.EventArgs)
            End If
        End Set
    End Property
    Public Property IssueID As Integer
        Get
            IssueID = m_iIssueID
        End Get
        Set(ByVal Value As Integer)
            If Not m_iIssueID = Value Then
                m_iIssueID = Value
                If m_UpdateHash.ContainsKey("IssueID") Then
                    m_UpdateHash("IssueID") = m_iIssueID
                Else
                    m_UpdateHash.Add("IssueID", m_iIssueID)
                End If
                RaiseEvent IssueIDChanged(Me, New System.EventArgs)
            End If
        End Set
    End Property
    Public Property ActivityID As Integer
        Get
            ActivityID = m_iActivityID
        End Get
        Set(ByVal Value As Integer)
            If Not m_iActivityID = Value Then
                m_iActivityID = Value
                If m_UpdateHash.ContainsKey("ActivityID") Then
                    m_UpdateHash("ActivityID") = m_iActivityID
                Else
                    m_UpdateHash.Add("ActivityID", m_iActivityID)
                End If
                RaiseEvent ActivityIDChanged(Me, New System.EventArgs)
            End If
        End Set
    End Property
    Public Property GoalName As String
        Get
            GoalName = m_sGoalName
        End Get
        Set(ByVal Value As String)
            If Not m_sGoalName = Value Then
                m_sGoalName = Value
                If m_UpdateHash.ContainsKey("GoalName") Then
                    m_UpdateHash("GoalName") = m_sGoalName
                Else
                    m_UpdateHash.Add("GoalName", m_sGoalName)
                End If
                RaiseEvent GoalNameChanged(Me, New System.EventArgs)
            End If
        End Set
    End Property
    Public Property GoalStartDate As Date
        Get
            GoalStartDate = m_dGoalStartDate
        End Get
        Set(ByVal Value As Date)
            If Not m_dGoalStartDate = Value Then
                m_dGoalStartDate = Value
                If m_UpdateHash.ContainsKey("GoalStartDate") Then
                    m_UpdateHash("GoalStartDate") = m_dGoalStartDate
                Else
                    m_UpdateHash.Add("GoalStartDate", m_dGoalStartDate)
                End If
                RaiseEvent GoalStartDateChanged(Me, New System.EventArgs)
            End If
        End Set
    End Property
    Public Property GoalEndDate As Date
        Get
            GoalEndDate = m_dGoalEndDate
        End Get
        Set(ByVal Value As Date)
            If Not m_dGoalEndDate = Value Then
                m_dGoalEndDate = Value
                If m_UpdateHash.ContainsKey("GoalEndDate") Then
                    m_UpdateHash("GoalEndDate") = m_dGoalEndDate
                Else
                    m_UpdateHash.Add("GoalEndDate", m_dGoalEndDate)
                End If
                RaiseEvent GoalEndDateChanged(Me, New System.EventArgs)
            End If
        End Set
    End Property
    Public Property GoalFinishDate As Date
        Get
            GoalFinishDate = m_dGoalFinishDate
        End Get
        Set(ByVal Value As Date)
            If Not m_dGoalFinishDate = Value Then
                m_dGoalFinishDate = Value
                If m_UpdateHash.ContainsKey("GoalFinishDate") Then
                    m_UpdateHash("GoalFinishDate") = m_dGoalFinishDate
                Else
                    m_UpdateHash.Add("GoalFinishDate", m_dGoalFinishDate)
                End If
                RaiseEvent GoalFinishDateChanged(Me, New System.EventArgs)
            End If
        End Set
    End Property
    Public Property GrantID As Integer
        Get
            GrantID = m_iGrantID
        End Get
        Set(ByVal Value As Integer)
            If Not m_iGrantID = Value Then
                m_iGrantID = Value
                If m_UpdateHash.ContainsKey("GrantID") Then
                    m_UpdateHash("GrantID") = m_iGrantID
                Else
                    m_UpdateHash.Add("GrantID", m_iGrantID)
                End If
                RaiseEvent GrantIDChanged(Me, New System.EventArgs)
            End If
        End Set
    End Property
    Public Property ATOutreachID As Integer
        Get
            ATOutreachID = m_iATOutreachID
        End Get
        Set(ByVal Value As Integer)
            If Not m_iATOutreachID = Value Then
                m_iATOutreachID = Value
                If m_UpdateHash.ContainsKey("ATOutreachID") Then
                    m_UpdateHash("ATOutreachID") = m_iATOutreachID
                Else
                    m_UpdateHash.Add("ATOutreachID", m_iATOutreachID)
                End If
                RaiseEvent ATOutreachIDChanged(Me, New System.EventArgs)
            End If
        End Set
    End Property
    Public Property Notes As String
        Get
            Notes = m_sNotes
        End Get
        Set(ByVal Value As String)
            If Not m_sNotes = Value Then
                m_sNotes = Value
                If m_UpdateHash.ContainsKey("Notes") Then
                    m_UpdateHash("Notes") = m_sNotes
                Else
                    m_UpdateHash.Add("Notes", m_sNotes)
                End If
                RaiseEvent NotesChanged(Me, New System.EventArgs)
            End If
        End Set
    End Property
    Public Property Objectives As String
        Get
            Objectives = m_sObjectives
        End Get
        Set(ByVal Value As String)
            If Not m_sObjectives = Value Then
                m_sObjectives = Value
                If m_UpdateHash.ContainsKey("Objectives") Then
                    m_UpdateHash("Objectives") = m_sObjectives
                Else
                    m_UpdateHash.Add("Objectives", m_sObjectives)
                End If
                RaiseEvent ObjectivesChanged(Me, New System.EventArgs)
            End If
        End Set
    End Property
    Public Property Outcomes As String
        Get
            Outcomes = m_sOutcomes
        End Get
        Set(ByVal Value As String)
            If Not m_sOutcomes = Value Then
                m_sOutcomes = Value
                If m_UpdateHash.ContainsKey("Outcomes") Then
                    m_UpdateHash("Outcomes") = m_sOutcomes
                Else
                    m_UpdateHash.Add("Outcomes", m_sOutcomes)
                End If
                RaiseEvent OutcomesChanged(Me, New System.EventArgs)
            End If
        End Set
    End Property
    Public Property OutcomeScore As Integer
        Get
            OutcomeScore = m_iOutcomeScore
        End Get
        Set(ByVal Value As Integer)
            If Not m_iOutcomeScore = Value Then
                m_iOutcomeScore = Value
                If m_UpdateHash.ContainsKey("OutcomeScore") Then
                    m_UpdateHash("OutcomeScore") = m_iOutcomeScore
                Else
                    m_UpdateHash.Add("OutcomeScore", m_iOutcomeScore)
                End If
                RaiseEvent OutcomeScoreChanged(Me, New System.EventArgs)
            End If
        End Set
    End Property
    Public Property AT As Boolean
        Get
            AT = m_bAT
        End Get
        Set(ByVal Value As Boolean)
            If Not m_bAT = Value Then
                m_bAT = Value
                ' The key is used as-is as the column name in Update's SET clause, so it carries
                ' the same brackets Add uses for [AT].
                If m_UpdateHash.ContainsKey("[AT]") Then
                    m_UpdateHash("[AT]") = m_bAT
                Else
                    m_UpdateHash.Add("[AT]", m_bAT)
                End If
                RaiseEvent ATChanged(Me, New System.EventArgs)
            End If
        End Set
    End Property
    Public Property UserID As Integer
        Get
            UserID = m_iUserID
        End Get
        Set(ByVal Value As Integer)
            If Not m_iUserID = Value Then
                m_iUserID = Value
                If m_UpdateHash.ContainsKey("UserID") Then
                    m_UpdateHash("UserID") = m_iUserID
                Else
                    m_UpdateHash.Add("UserID", m_iUserID)
                End If
                RaiseEvent UserIDChanged(Me, New System.EventArgs)
            End If
        End Set
    End Property
    Public Property SiteID As Integer
        Get
            SiteID = m_iSiteID
        End Get
        Set(ByVal Value As Integer)
            If Not m_iSiteID = Value Then
                m_iSiteID = Value
                If m_UpdateHash.ContainsKey("SiteID") Then
                    m_UpdateHash("SiteID") = m_iSiteID
                Else
                    m_UpdateHash.Add("SiteID", m_iSiteID)
                End If
                RaiseEvent SiteIDChanged(Me, New System.EventArgs)
            End If
        End Set
    End Property
    Public Property rNew As Boolean
        Get
            rNew = m_brNew
        End Get
        Set(ByVal Value As Boolean)
            If Not m_brNew = Value Then
                m_brNew = Value
                If m_UpdateHash.ContainsKey("rNew") Then
                    m_UpdateHash("rNew") = m_brNew
                Else
                    m_UpdateHash.Add("rNew", m_brNew)
                End If
                RaiseEvent rNewChanged(Me, New System.EventArgs)
            End If
        End Set
    End Property
    Public Property rChange As Boolean
        Get
            rChange = m_brChange
        End Get
        Set(ByVal Value As Boolean)
            If Not m_brChange = Value Then
                m_brChange = Value
                If m_UpdateHash.ContainsKey("rChange") Then
                    m_UpdateHash("rChange") = m_brChange
                Else
                    m_UpdateHash.Add("rChange", m_brChange)
                End If
                RaiseEvent rChangeChanged(Me, New System.EventArgs)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Link tables cached by GetProjects and GetEvents. Each holds one table named Projects or
    ''' Events followed by the HID it was read for, which Load checks before keeping it.
    ''' </summary>
    Private m_dsProjects As DataSet
    Public Event ProjectsChanged As EventHandler
    Private m_dsEvents As DataSet
    Public Event EventsChanged As EventHandler
    ''' <summary>
    ''' The one data client used for every statement here; it is also passed to the comparison copy
    ''' in Update.
    ''' </summary>
    Private m_oDataClient As CDataClientBase
    ''' <summary>
    ''' Maps column name to new value for every column changed since the last load or save. Its
    ''' Count drives HasChanges, and its entries become the SET clause in Update.
    ''' </summary>
    Private m_UpdateHash As Hashtable
    ''' <summary>
    ''' True until Load finds a row or Add inserts one, and again after Clear or Delete. GetProjects
    ''' and GetEvents read it to decide whether to query by HID.
    ''' </summary>
    Private m_bIsNew As Boolean
    Public ReadOnly Property IsNew As Boolean Implements IDatabaseObject.IsNew
        Get
            IsNew = m_bIsNew
        End Get
    End Property
    Public ReadOnly Property HasChanges As Boolean Implements IDatabaseObject.HasChanges
        Get
            HasChanges = m_UpdateHash.Count <> 0
        End Get
    End Property
    Public ReadOnly Property Projects As DataTable
        Get
            ' The table is read on first access. It stays Nothing when no data client was given,
            ' because GetProjects then reads nothing.
            If m_dsProjects Is Nothing OrElse m_dsProjects.Tables.Count = 0 Then GetProjects()
            If Not m_dsProjects Is Nothing AndAlso m_dsProjects.Tables.Count > 0 Then Return m_dsProjects.Tables(0) Else Return Nothing
        End Get
    End Property
    Public ReadOnly Property Events As DataTable
        Get
            ' Same on-demand read as Projects, over the event link table.
            If m_dsEvents Is Nothing OrElse m_dsEvents.Tables.Count = 0 Then GetEvents()
            If Not m_dsEvents Is Nothing AndAlso m_dsEvents.Tables.Count > 0 Then Return m_dsEvents.Tables(0) Else Return Nothing
        End Get
    End Property
    ''' <summary>
    ''' The data client is kept for all later calls. UserID goes straight into the field, not the
    ''' change table, so Add writes it but a later Update does not unless the property is set.
    ''' </summary>
    Public Sub New(ByRef _oDataClient As CDataClientBase, ByRef _bIsReplica As Boolean, Optional ByVal UserID As Integer = 0)
        MyBase.New()
        m_oDataClient = _oDataClient
        m_UpdateHash = New System.Collections.Hashtable
        m_bIsReplica = _bIsReplica
        m_bIsNew = True 'so projects don't try to load i.e. if on goals form and goal isn't saved. Would be nice when no project selected to reflect that on goals form.
        m_iUserID = UserID
    End Sub

    ''' <summary>
    ''' Returns False, leaving the object cleared, when no row has the given HID. Database errors
    ''' are rethrown after the reader is closed.
    ''' </summary>
    Public Function Load(ByVal _HID As Integer) As Boolean Implements IDatabaseObject.Load
        Dim bReturn As Boolean = False
        Dim strSQL As String
        Dim oDR As IDataReader = Nothing
        Try
            ' Clear also marks the object new, so IsNew stays True if no row is found.
            Clear()
            ' Link tables read for another record (or before the first Load) are dropped.
            If m_dsProjects IsNot Nothing AndAlso Not m_dsProjects.Tables.Contains("Projects" & _HID) Then m_dsProjects = Nothing
            If m_dsEvents IsNot Nothing AndAlso Not m_dsEvents.Tables.Contains("Events" & _HID) Then m_dsEvents = Nothing
            ' The key is an Integer, so it is joined straight into the SQL text.
            strSQL = "SELECT * FROM [Community Goal History] WHERE HID = " & CStr(_HID)
            oDR = m_oDataClient.ExecuteReader(strSQL)
            ' Only the first row returned is used.
            If oDR.Read() Then
                ' HID is written to the field because it has no setter. The other columns go
                ' through their setters and raise Changed events as they are copied in. DBNull
                ' columns are skipped and keep the cleared default: 0, an empty string,
                ' Date.MinValue or False.
                If Not vb.IsDBNull(oDR.Item("HID")) Then
                    m_iHID = CInt(oDR.Item("HID"))
                End If
                If Not vb.IsDBNull(oDR.Item("GoalID")) Then
                    Me.GoalID = CInt(oDR.Item("GoalID"))
                End If
                If Not vb.IsDBNull(oDR.Item("IssueID")) Then
                    Me.IssueID = CInt(oDR.Item("IssueID"))
                End If
                If Not vb.IsDBNull(oDR.Item("ActivityID")) Then
                    Me.ActivityID = CInt(oDR.Item("ActivityID"))
                End If
                If Not vb.IsDBNull(oDR.Item("GoalName")) Then
                    Me.GoalName = CStr(oDR.Item("GoalName"))
                End If
                If Not vb.IsDBNull(oDR.Item("GoalStartDate")) Then
                    Me.GoalStartDate = CDate(oDR.Item("GoalStartDate"))
                End If
                If Not vb.IsDBNull(oDR.Item("GoalEndDate")) Then
                    Me.GoalEndDate = CDate(oDR.Item("GoalEndDate"))
                End If
                If Not vb.IsDBNull(oDR.Item("GoalFinishDate")) Then
                    Me.GoalFinishDate = CDate(oDR.Item("GoalFinishDate"))
                End If
                If Not vb.IsDBNull(oDR.Item("GrantID")) Then
                    Me.GrantID = CInt(oDR.Item("GrantID"))
                End If
                If Not vb.IsDBNull(oDR.Item("ATOutreachID")) Then
                    Me.ATOutreachID = CInt(oDR.Item("ATOutreachID"))
                End If
                If Not vb.IsDBNull(oDR.Item("Notes")) Then
                    Me.Notes = CStr(oDR.Item("Notes"))
                End If
                If Not vb.IsDBNull(oDR.Item("Objectives")) Then
                    Me.Objectives = CStr(oDR.Item("Objectives"))
                End If
                If Not vb.IsDBNull(oDR.Item("Outcomes")) Then
                    Me.Outcomes = CStr(oDR.Item("Outcomes"))
                End If
                If Not vb.IsDBNull(oDR.Item("OutcomeScore")) Then
                    Me.OutcomeScore = CInt(oDR.Item("OutcomeScore"))
                End If
                If Not vb.IsDBNull(oDR.Item("AT")) Then
                    Me.AT = CBool(oDR.Item("AT"))
                End If
                If Not vb.IsDBNull(oDR.Item("UserID")) Then
                    Me.UserID = CInt(oDR.Item("UserID"))
                End If
                If Not vb.IsDBNull(oDR.Item("SiteID")) Then
                    Me.SiteID = CInt(oDR.Item("SiteID"))
                End If
                If Not vb.IsDBNull(oDR.Item("rNew")) Then
                    Me.rNew = CBool(oDR.Item("rNew"))
                End If
                If Not vb.IsDBNull(oDR.Item("rChange")) Then
                    Me.rChange = CBool(oDR.Item("rChange"))
                End If
                ' The setters above put every loaded column into the change table. Emptying it
                ' here makes a freshly loaded object report no changes.
                m_UpdateHash.Clear()
                ' The snapshot is taken after all fields are set, so it matches what a fresh Load
                ' of the same unchanged row hashes to in Update.
                m_OriginalHashCode = Me.ToString().GetHashCode()
                Me.m_bIsNew = False
                bReturn = True
            End If
        Catch oEx As Exception
            Throw oEx
        Finally
            ' The reader is closed whether the read and conversions succeeded or threw.
            If oDR IsNot Nothing AndAlso Not oDR.IsClosed Then oDR.Close()
            oDR = Nothing
        End Try
        Load = bReturn
    End Function

    ''' <summary>
    ''' Lists every column as a name: value line. Besides display, this text feeds GetHashCode, so
    ''' adding a field here changes what Update treats as a conflicting change.
    ''' </summary>
    Public Overrides Function ToString() As String Implements IDatabaseObject.ToString
        Dim sb As New System.Text.StringBuilder("GARVADOR.Core::cCommunityGoalHistory" & System.Environment.NewLine)
        sb.Append("HID: " & HID & Environment.NewLine)
        sb.Append("GoalID: " & Me.GoalID & Environment.NewLine)
        sb.Append("IssueID: " & Me.IssueID & Environment.NewLine)
        sb.Append("ActivityID: " & Me.ActivityID & Environment.NewLine)
        sb.Append("GoalName: " & Me.GoalName & Environment.NewLine)
        sb.Append("GoalStartDate: " & Me.GoalStartDate & Environment.NewLine)
        sb.Append("GoalEndDate: " & Me.GoalEndDate & Environment.NewLine)
        sb.Append("GoalFinishDate: " & Me.GoalFinishDate & Environment.NewLine)
        sb.Append("GrantID: " & Me.GrantID & Environment.NewLine)
        sb.Append("ATOutreachID: " & Me.ATOutreachID & Environment.NewLine)
        sb.Append("Notes: " & Me.Notes & Environment.NewLine)
        sb.Append("Objectives: " & Me.Objectives & Environment.NewLine)
        sb.Append("Outcomes: " & Me.Outcomes & Environment.NewLine)
        sb.Append("OutcomeScore: " & Me.OutcomeScore & Environment.NewLine)
        sb.Append("AT: " & Me.AT & Environment.NewLine)
        sb.Append("UserID: " & Me.UserID & Environment.NewLine)
        sb.Append("SiteID: " & Me.SiteID & Environment.NewLine)
        sb.Append("rNew: " & Me.rNew & Environment.NewLine)
        sb.Append("rChange: " & Me.rChange & Environment.NewLine)
        Return (sb.ToString)
    End Function

    ''' <summary>
    ''' Resets the fields directly rather than through the setters, so no Changed events fire and
    ''' nothing is recorded as a change. The cached link tables are kept; Load decides whether to
    ''' drop them.
    ''' </summary>
    Public Sub Clear() Implements IDatabaseObject.Clear
        If (m_UpdateHash.Count > 0) Then m_UpdateHash.Clear()
        m_OriginalHashCode = 0
        m_iHID = 0
        m_iGoalID = 0
        m_iIssueID = 0
        m_iActivityID = 0
        m_sGoalName = ""
        m_dGoalStartDate = Date.MinValue
        m_dGoalEndDate = Date.MinValue
        m_dGoalFinishDate = Date.MinValue
        m_iGrantID = 0
        m_iATOutreachID = 0
        m_sNotes = ""
        m_sObjectives = ""
        m_sOutcomes = ""
        m_iOutcomeScore = 0
        m_bAT = False
        m_iUserID = 0
        m_iSiteID = 0
        m_brNew = False
        m_brChange = False
        ' Marked new again, so the next GetProjects or GetEvents returns an empty table instead of
        ' querying by HID.
        m_bIsNew = True
    End Sub

    ''' <summary>
    ''' Returns True only when there were changes to write, but the link tables are saved either
    ''' way. With CheckForDifferences, it throws UnderlyingDataHasChangedException before writing
    ''' anything if the stored row no longer matches the snapshot.
    ''' </summary>
    Public Function Update(Optional ByVal CheckForDifferences As Boolean = True) As Boolean Implements IDatabaseObject.Update
        Dim bReturn As Boolean = False
        Dim sSQL As String = ""
        Dim FieldValue As Object
        Dim ItemsEnum As System.Collections.IDictionaryEnumerator
        Dim sKey As String
        Try
            If Me.HasChanges Then
                If CheckForDifferences Then
                    'Have some other user or process changed the UnderlyingData?  Then problem!
                    Dim oCurrent As New cCommunityGoalHistory(m_oDataClient, m_bIsReplica)
                    ' If the row is gone, Load leaves the copy cleared with HID 0. Its text then
                    ' differs from the snapshot of a loaded row, so the update is refused.
                    oCurrent.Load(Me.HID)
                    If oCurrent.GetHashCode() <> m_OriginalHashCode Then Throw (New UnderlyingDataHasChangedException)
                End If
                ' This must come before the enumerator is taken. Setting rChange through its
                ' property adds it to the change table, so it is written in this same statement.
                ' Rows flagged rNew keep rChange as it is.
                If m_bIsReplica AndAlso Not m_brNew Then Me.rChange = True
                ItemsEnum = m_UpdateHash.GetEnumerator()
                sSQL = "UPDATE [Community Goal History] SET "
                ' Hashtable order is not defined, so the SET clause lists the columns in no fixed
                ' order. Each value is rendered by its type.
                Do While ItemsEnum.MoveNext()
                    sKey = CStr(ItemsEnum.Key)
                    FieldValue = ItemsEnum.Value
                    ' Integers and Booleans take this branch, and CStr writes a Boolean as True or
                    ' False. A string that looks numeric, such as a GoalName of "42", is kept out
                    ' by the String test and quoted below.
                    If Not TypeOf FieldValue Is String AndAlso IsNumeric(FieldValue) Then
                        sSQL &= sKey & " = " & CStr(FieldValue) & ", "
                    ElseIf TypeOf FieldValue Is Date Then
                        ' Date.MinValue is the cleared default, so it becomes NULL rather than a
                        ' real date.
                        If FieldValue = Nothing OrElse FieldValue = Date.MinValue Then
                            sSQL &= sKey & " = null, "
                        Else
                            sSQL &= sKey & " = " & m_oDataClient.FormatDate(FieldValue) & ", "
                        End If
                    ElseIf (sKey = "Notes" AndAlso FieldValue = "") OrElse TryCast(FieldValue, String) = String.Empty Then
                        sSQL &= sKey & " = null, "
                    Else
                        ' All other strings go through CDataClientBase.Quote to become SQL
                        ' literals.
                        sSQL &= sKey & " = " & CDataClientBase.Quote(CStr(FieldValue)) & ", "
                    End If
                Loop
                ' Removes the trailing comma and space. HasChanges guarantees at least one column
                ' was appended.
                sSQL = sSQL.Remove(sSQL.Length - 2, 2)
                sSQL &= " WHERE HID=" & CStr(m_iHID)
                m_oDataClient.ExecuteNonQuery(sSQL)
                ' After the write, the object is in step with the row: nothing is pending, and a
                ' new snapshot is ready for the next conflict check.
                m_UpdateHash.Clear()
                m_OriginalHashCode = Me.ToString().GetHashCode()
                Me.m_bIsNew = False
                bReturn = True
            End If
            ' Link tables are written even when no field changed, so editing only the Projects or
            ' Events table and calling Update still saves it.
            UpdateProjects()
            UpdateEvents()
        Catch oEx As Exception
            Throw oEx
        End Try
        Update = bReturn
    End Function

#Region "Update Projects and Events"
    ''' <summary>
    ''' Replaces every [Goals-Projects] row for this goal with the ProjectIDs in the cached table.
    ''' It is skipped until the object has an HID and the Projects table has been read, so the links
    ''' of a record whose list was never read are left alone.
    ''' </summary>
    Private Sub UpdateProjects()

        If Me.HID > 0 AndAlso Not m_dsProjects Is Nothing _
        AndAlso Not m_dsProjects.Tables.Count = 0 Then

            Dim rows As DataTable
            Try
                rows = CDataClientBase.SelectDTDistinct(m_dsProjects.Tables(0), {"ProjectID"})

                ' The delete and the inserts share one transaction, so a failed insert rolls back
                ' the delete and the old links survive.
                m_oDataClient.BeginTransaction()

                'First, delete all existing rows    
                m_oDataClient.ExecuteNonQuery("DELETE FROM [Goals-Projects] WHERE GoalID = " & HID)

                'Then insert the new ones
                If rows.Rows.Count > 0 Then
                    For Each dataRow As DataRow In rows.Rows
                        Dim ProjectSQL As String
                        ' Rows whose ProjectID is DBNull are not inserted.
                        If Not vb.IsDBNull(dataRow.Item("ProjectID")) Then
                            ProjectSQL = "INSERT INTO [Goals-Projects] (GoalID, ProjectID) " & _
                            "VALUES (" & HID & ", " & dataRow.Item("ProjectID") & ")"
                            m_oDataClient.ExecuteNonQuery(ProjectSQL)
                        End If
                    Next
                End If

                If m_oDataClient.TransactionIsOpen Then m_oDataClient.CommitTransaction()

                GetProjects() 're-get projects to incorporate changes to dataset. If project deleted, doesn't pick up on GUI.

            Catch ex As Exception
                ' Rolls back only if the transaction is still open, then rethrows to the caller of
                ' Update or Add.
                If m_oDataClient.TransactionIsOpen Then m_oDataClient.RollBackTransaction()
                Throw ex
            End Try

        End If

    End Sub

    ''' <summary>
    ''' Mirror of UpdateProjects for [Goals-Events] and EventID, with the same guards, transaction
    ''' and reload.
    ''' </summary>
    Private Sub UpdateEvents()

        If Me.HID > 0 AndAlso Not m_dsEvents Is Nothing _
        AndAlso Not m_dsEvents.Tables.Count = 0 Then

            Dim rows As DataTable

            Try
                rows = CDataClientBase.SelectDTDistinct(m_dsEvents.Tables(0), {"EventID"})

                m_oDataClient.BeginTransaction()

                'First, delete all existing rows    
                m_oDataClient.ExecuteNonQuery("DELETE FROM [Goals-Events] WHERE GoalID = " & HID)

                'Then insert the new ones
                If rows.Rows.Count > 0 Then
                    For Each dataRow As DataRow In rows.Rows
                        Dim EventSQL As String
                        If Not vb.IsDBNull(dataRow.Item("EventID")) Then
                            EventSQL = "INSERT INTO [Goals-Events] (GoalID, EventID) " & _
                            "VALUES (" & HID & ", " & dataRow.Item("EventID") & ")"
                            m_oDataClient.ExecuteNonQuery(EventSQL)
                        End If
                    Next
                End If

                If m_oDataClient.TransactionIsOpen Then m_oDataClient.CommitTransaction()

                GetEvents() 're-get events to incorporate changes to dataset. If event deleted, doesn't pick up on GUI.

            Catch ex As Exception
                If m_oDataClient.TransactionIsOpen Then m_oDataClient.RollBackTransaction()
                Throw ex
            End Try

        End If

    End Sub
    ''' <summary>
    ''' Reads this goal's project IDs into a new DataSet, disposing any earlier one, and raises
    ''' ProjectsChanged. Because of the inner join, only IDs that still exist in [Projects] are
    ''' returned.
    ''' </summary>
    Private Sub GetProjects()

        If Not m_dsProjects Is Nothing Then
            m_dsProjects.Dispose()
        End If
        m_dsProjects = CType(Nothing, DataSet)

        If Not m_oDataClient Is Nothing Then
            Dim sbSQL As New CBuildSQL
            sbSQL.SQL = "Select [Goals-Projects].ProjectID from [Goals-Projects] " & _
                "Inner Join [Projects] on ([Goals-Projects].projectID = Projects.ProjectID) "
            ' A new object has no HID yet, so the always-false 0=1 condition yields an empty table
            ' with the ProjectID column. Rows added to it are saved by Add once the HID is known.
            If Me.IsNew Then
                sbSQL.AddItem("0=1")
            Else
                sbSQL.AddItem("[Goals-Projects].GoalID = " & Me.HID.ToString())
            End If

            m_dsProjects = New DataSet
            m_oDataClient.DataAdapter(sbSQL.SQL).Fill(m_dsProjects)
            ' The name carries the HID the table was read for, and Load drops the cache when
            ' loading a different HID. For example, after reading HID 7 the table is Projects7,
            ' and Load(9) discards it.
            m_dsProjects.Tables(0).TableName = "Projects" & Me.HID.ToString()
            RaiseEvent ProjectsChanged(Me, New System.EventArgs)
        End If

    End Sub

    ''' <summary>
    ''' Same as GetProjects but for [Goals-Events]. The join to Events lists only events that still
    ''' exist.
    ''' </summary>
    Private Sub GetEvents()

        If Not m_dsEvents Is Nothing Then
            m_dsEvents.Dispose()
        End If
        m_dsEvents = CType(Nothing, DataSet)

        If Not m_oDataClient Is Nothing Then
            Dim sbSQL As New CBuildSQL
            sbSQL.SQL = "Select [Goals-Events].EventID from [Goals-Events] " & _
                "Inner Join Events on ([Goals-Events].EventID = Events.EventID) "
            If Me.IsNew Then
                sbSQL.AddItem("0=1")
            Else
                sbSQL.AddItem("[Goals-Events].GoalID = " & Me.HID.ToString())
            End If

            m_dsEvents = New DataSet
            m_oDataClient.DataAdapter(sbSQL.SQL).Fill(m_dsEvents)
            m_dsEvents.Tables(0).TableName = "Events" & Me.HID.ToString()
            RaiseEvent EventsChanged(Me, New System.EventArgs)
        End If

    End Sub
#End Region      'Update Projects and Events
  
    ''' <summary>
    ''' Removes the row and then its project and event links, using three separate statements, and
    ''' rethrows any error. The fields and HID are kept; only IsNew is set back to True.
    ''' </summary>
    Public Shadows Function Delete() As Boolean Implements IDatabaseObject.Delete
        ' Assigns the function's return value, since VB names are case-insensitive.
        delete = False

        Dim sSQL As String
        Try
            sSQL = "DELETE FROM [Community Goal History] WHERE HID = " & m_iHID
            m_oDataClient.ExecuteNonQuery(sSQL)

            sSQL = "Delete from [Goals-Projects] where GoalID = " & m_iHID
            m_oDataClient.ExecuteNonQuery(sSQL)
            sSQL = "Delete from [Goals-Events] where GoalID = " & m_iHID
            m_oDataClient.ExecuteNonQuery(sSQL)

            m_bIsNew = True
            delete = True
        Catch oEx As Exception
            Throw oEx
        End Try


    End Function

    ''' <summary>
    ''' Inserts every field, not just the changed ones, so all values set before Add are written,
    ''' including UserID from the constructor. It then stores the new HID and saves any link tables
    ''' read so far.
    ''' </summary>
    Public Function Add() As Boolean Implements IDatabaseObject.Add

        Dim bReturn As Boolean = False
        Dim sSQL As String
        Try
            ' Set through the property so the field is True when the INSERT below reads it.
            If m_bIsReplica Then
                Me.rNew = True
            End If
            sSQL = "INSERT INTO [Community Goal History] (GoalID, IssueID, ActivityID, GoalName, GoalStartDate, GoalEndDate, GoalFinishDate, GrantID, ATOutreachID, Notes, Objectives, Outcomes, OutcomeScore, [AT], UserID, SiteID, rNew, rChange, "
            ' Drops the comma and space after rChange before the column list is closed.
            sSQL = sSQL.Remove(sSQL.Length - 2, 2)
            sSQL &= ") VALUES ("
            ' Zero, empty and Date.MinValue defaults become Null. For example, GoalID 0 gives Null
            ' and GoalID 12 gives 12. IIf evaluates both branches, so Quote and FormatDate run
            ' even when Null is chosen.
            sSQL &= CType(IIf(m_iGoalID <> 0, m_iGoalID, "Null"), String) & ", "
            sSQL &= CType(IIf(m_iIssueID <> 0, m_iIssueID, "Null"), String) & ", "
            sSQL &= CType(IIf(m_iActivityID <> 0, m_iActivityID, "Null"), String) & ", "
            ' Comparing a String with Nothing treats Nothing as empty, so an empty GoalName also
            ' yields Null.
            sSQL &= CType(IIf(m_sGoalName <> Nothing, CDataClientBase.Quote(m_sGoalName), "Null"), String) & ", "
            sSQL &= CType(IIf(m_dGoalStartDate <> Date.MinValue, m_oDataClient.FormatDate(m_dGoalStartDate, False), "Null"), String) & ", "
            sSQL &= CType(IIf(m_dGoalEndDate <> Date.MinValue, m_oDataClient.FormatDate(m_dGoalEndDate, False), "Null"), String) & ", "
            sSQL &= CType(IIf(m_dGoalFinishDate <> Date.MinValue, m_oDataClient.FormatDate(m_dGoalFinishDate, False), "Null"), String) & ", "
            sSQL &= CType(IIf(m_iGrantID <> 0, m_iGrantID, "Null"), String) & ", "
            sSQL &= CType(IIf(m_iATOutreachID <> 0, m_iATOutreachID, "Null"), String) & ", "
            sSQL &= CType(IIf(m_sNotes <> Nothing, CDataClientBase.Quote(m_sNotes), "Null"), String) & ", "
            sSQL &= CType(IIf(m_sObjectives <> Nothing, CDataClientBase.Quote(m_sObjectives), "Null"), String) & ", "
            sSQL &= CType(IIf(m_sOutcomes <> Nothing, CDataClientBase.Quote(m_sOutcomes), "Null"), String) & ", "
            sSQL &= CType(IIf(m_iOutcomeScore <> 0, m_iOutcomeScore, "Null"), String) & ", "
            ' A True Boolean is converted to the text True, and False is written as 0.
            sSQL &= CType(IIf(m_bAT, m_bAT, "0"), String) & ", "
            sSQL &= CType(IIf(m_iUserID <> 0, m_iUserID, "Null"), String) & ", "
            sSQL &= CType(IIf(m_iSiteID <> 0, m_iSiteID, "Null"), String) & ", "
            sSQL &= CType(IIf(m_brNew, m_brNew, "0"), String) & ", "
            sSQL &= CType(IIf(m_brChange, m_brChange, "0"), String) & ", "
            sSQL &= ""
            ' Removes the comma and space after the last value.
            sSQL = sSQL.Remove(sSQL.Length - 2, 2)
            sSQL &= ")"
            ' The new HID is read back with the insert, so another user's new row is never taken for it.
            m_iHID = CType(m_oDataClient.ExecuteInsert(sSQL), Integer)
            m_bIsNew = False

            ' The inserted values are now the stored ones, so pending changes are dropped and the
            ' snapshot is taken for the next Update.
            m_UpdateHash.Clear()
            m_OriginalHashCode = Me.ToString().GetHashCode()

            bReturn = True

            ' This runs after HID is set, because UpdateProjects and UpdateEvents do nothing while
            ' HID is 0.
            UpdateProjects()
            UpdateEvents()

        Catch oEx As Exception
            Throw oEx
        End Try
        Add = bReturn

    End Function

End Class
