' Maps one row of the [Work Log] table onto an object and writes it back through a
' CDataClientBase. Each public property setter stores a changed value, records it under its column
' name in an update hashtable, and raises a matching Changed event. Update turns only those
' recorded entries into an UPDATE statement, while Add writes every field in one INSERT and reads
' back the new HID. Load, Add and Update each finish by emptying the hashtable and storing a hash
' of the ToString text, and Update compares that stored hash with a freshly loaded copy to detect
' edits made elsewhere in the meantime. A replica flag makes Add and Update also set the rNew or
' rchange columns, and Update and Delete act on the row named by HID, so Load or Add has to come
' first.
Imports System.Text

Imports fenvibex.DataTools

''' <summary>
''' The members with Implements clauses are the ones reachable through IDatabaseObject; the typed
''' column properties, their events, ProjectIsClosed and EventIsClosed are reachable only through
''' cWorkLog itself.
''' </summary>
Public Class cWorkLog
    Implements IDatabaseObject

    ''' <summary>
    ''' Hash of the ToString text taken right after the last successful Load, Add or Update; Clear
    ''' sets it back to 0, and Update compares it with the hash of a fresh read of the row.
    ''' </summary>
    Dim m_OriginalHashCode As Integer = 0
    Dim m_iHID As Integer = 0
    ''' <summary>
    ''' Nothing for a Date is its minimum value, 1 January of year 1; Add writes that value as Null
    ''' and Update writes it as null, so it stands for "no date".
    ''' </summary>
    Dim m_dDate As Date = Nothing
    Dim m_iPersonID As Integer = 0
    Dim m_iProjectID As Integer = 0
    Dim m_iSiteID As Integer = 0
    Dim m_iCommunityGoalHID As Integer = 0
    ''' <summary>
    ''' Nothing for a Decimal is 0, which Add writes as Null like the zero integer columns.
    ''' </summary>
    Dim m_dHours As Decimal = Nothing
    Dim m_iMileage As Integer = 0
    ''' <summary>
    ''' An empty string here is written as null by both Add and Update, so "" and a database null
    ''' are treated alike.
    ''' </summary>
    Dim m_sNotes As String = ""
    Dim m_iUserID As Integer = 0
    Dim m_iOrganizationID As Integer = 0
    Dim m_iGrantID As Integer = 0
    Dim m_iCommunityServiceID As Integer = 0
    Dim m_iWorkLogID As Integer = 0
    Dim m_iKeywordID As Integer = 0
    Dim m_iKeywordCodeID As Integer = 0
    Dim m_bChkAdv As Boolean = False
    Dim m_bChkILS As Boolean = False
    Dim m_bChkIR As Boolean = False
    Dim m_bChkPeer As Boolean = False
    Dim m_iEventID As Integer = 0
    Dim m_iProjectGoalTaskID As Integer = 0
    Dim m_iATOutreachID As Integer = 0
    Dim m_brNew As Boolean = False
    Dim m_brchange As Boolean = False
    Dim m_bAT As Boolean = False
    ''' <summary>
    ''' Set only by the constructors; when True, Add marks the row with rNew and Update marks it
    ''' with rchange.
    ''' </summary>
    Dim m_bIsReplica As Boolean = False

    ''' <summary>
    ''' Same value as HID, so it stays 0 until Load finds a row or Add inserts one.
    ''' </summary>
    Public ReadOnly Property UniqueIdentifier As Integer Implements IDatabaseObject.UniqueIdentifier
        Get
            Return HID
        End Get
    End Property

    ''' <summary>
    ''' Discards unsaved edits by reading the row again from the database; an object whose HID is
    ''' still 0 (Nothing for an Integer) returns at once and keeps its values and pending changes.
    ''' </summary>
    Public Sub ReLoad() Implements IDatabaseObject.ReLoad
        If HID = Nothing Then
            Exit Sub
        End If

        ' HID has to be copied first because Clear zeroes m_iHID, and Load would otherwise be
        ' asked for row 0.
        Dim ilThisHID As Integer = HID
        Clear()
        Load(ilThisHID)
    End Sub

    ''' <summary>
    ''' Hashes the ToString text, so two objects whose fields print identically share a hash; this
    ''' is the value Update compares with m_OriginalHashCode when it checks a fresh copy of the row.
    ''' </summary>
    Public Overloads Function GetHashCode() As Integer Implements IDatabaseObject.GetHashCode
        Return ToString.GetHashCode
    End Function

    ''' <summary>
    ''' Each Changed event is raised only when a setter receives a value different from the stored
    ''' one, and Load raises them too while it fills the object, so handlers see a burst of events
    ''' during loading and during the constructor that sets UserID and Date.
    ''' </summary>
    Public Event DateChanged As EventHandler
    Public Event PersonIDChanged As EventHandler
    Public Event ProjectIDChanged As EventHandler
    Public Event SiteIDChanged As EventHandler
    Public Event CommunityGoalHIDChanged As EventHandler
    Public Event HoursChanged As EventHandler
    Public Event MileageChanged As EventHandler
    Public Event NotesChanged As EventHandler
    Public Event UserIDChanged As EventHandler
    Public Event OrganizationIDChanged As EventHandler
    Public Event GrantIDChanged As EventHandler
    Public Event CommunityServiceIDChanged As EventHandler
    Public Event WorkLogIDChanged As EventHandler
    Public Event KeywordIDChanged As EventHandler
    Public Event KeywordCodeIDChanged As EventHandler
    Public Event ChkAdvChanged As EventHandler
    Public Event ChkILSChanged As EventHandler
    Public Event ChkIRChanged As EventHandler
    Public Event ChkPeerChanged As EventHandler
    Public Event EventIDChanged As EventHandler
    Public Event ProjectGoalTaskIDChanged As EventHandler
    Public Event ATOutreachIDChanged As EventHandler
    Public Event rNewChanged As EventHandler
    Public Event rchangeChanged As EventHandler
    Public Event ATChanged As EventHandler

    ''' <summary>
    ''' Supplied by the constructor; every SQL statement in this class, including the date
    ''' formatting and quoting used in Add and Update, runs through it.
    ''' </summary>
    Private m_oDataClient As CDataClientBase
    ''' <summary>
    ''' Maps a column name to its newest pending value. Its keys are written verbatim into the SET
    ''' list that Update builds, so each key must be a valid column name, which is why Date and AT
    ''' carry brackets just as in the INSERT column list.
    ''' </summary>
    Private m_UpdateHash As Hashtable
    ''' <summary>
    ''' True after construction, Clear, Delete and a Load that finds no row; False after a
    ''' successful Load, Add or Update.
    ''' </summary>
    Private m_bIsNew As Boolean

    ''' <summary>
    ''' No setter exists; only Load and Add write m_iHID, so the key can't be pushed into
    ''' m_UpdateHash and Update never rewrites it.
    ''' </summary>
    Public ReadOnly Property HID() As Integer
        Get
            Return m_iHID
        End Get
    End Property

    ''' <summary>
    ''' Every column setter follows the same three steps: leave when the value is unchanged, store
    ''' it and insert or overwrite its entry in m_UpdateHash, then raise its event. Because of the
    ''' early exit, assigning the current value neither marks a change nor fires the event.
    ''' </summary>
    Public Property [Date]() As Date
        Get
            Return m_dDate
        End Get
        Set(ByVal value As Date)
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            'Set the private value.
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            If m_dDate = value Then
                Exit Property
            Else
                m_dDate = value
            End If

            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            'Set the Update hash.
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            If m_UpdateHash.ContainsKey("[Date]") Then
                m_UpdateHash.Item("[Date]") = m_dDate
            Else
                m_UpdateHash.Add("[Date]", m_dDate)
            End If

            '~~~~~~~~~~~~~~~~~~~~~~~~~
            'Raise the event.
            '~~~~~~~~~~~~~~~~~~~~~~~~~
            RaiseEvent DateChanged(Me, New EventArgs)
        End Set
    End Property

    Public Property PersonID() As Integer
        Get
            Return m_iPersonID
        End Get
        Set(ByVal value As Integer)
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            'Set the private value.
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            If m_iPersonID = value Then
                Exit Property
            Else
                m_iPersonID = value
            End If

            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            'Set the Update hash.
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            If m_UpdateHash.ContainsKey("PersonID") Then
                m_UpdateHash.Item("PersonID") = m_iPersonID
            Else
                m_UpdateHash.Add("PersonID", m_iPersonID)
            End If

            '~~~~~~~~~~~~~~~~~~~~~~~~~
            'Raise the event.
            '~~~~~~~~~~~~~~~~~~~~~~~~~
            RaiseEvent PersonIDChanged(Me, New EventArgs)
        End Set
    End Property

    Public Property ProjectID() As Integer
        Get
            Return m_iProjectID
        End Get
        Set(ByVal value As Integer)
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            'Set the private value.
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            If m_iProjectID = value Then
                Exit Property
            Else
                m_iProjectID = value
            End If

            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            'Set the Update hash.
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            If m_UpdateHash.ContainsKey("ProjectID") Then
                m_UpdateHash.Item("ProjectID") = m_iProjectID
            Else
                m_UpdateHash.Add("ProjectID", m_iProjectID)
            End If

            '~~~~~~~~~~~~~~~~~~~~~~~~~
            'Raise the event.
            '~~~~~~~~~~~~~~~~~~~~~~~~~
            RaiseEvent ProjectIDChanged(Me, New EventArgs)
        End Set
    End Property

    Public Property SiteID() As Integer
        Get
            Return m_iSiteID
        End Get
        Set(ByVal value As Integer)
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            'Set the private value.
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            If m_iSiteID = value Then
                Exit Property
            Else
                m_iSiteID = value
            End If

            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            'Set the Update hash.
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            If m_UpdateHash.ContainsKey("SiteID") Then
                m_UpdateHash.Item("SiteID") = m_iSiteID
            Else
                m_UpdateHash.Add("SiteID", m_iSiteID)
            End If

            '~~~~~~~~~~~~~~~~~~~~~~~~~
            'Raise the event.
            '~~~~~~~~~~~~~~~~~~~~~~~~~
            RaiseEvent SiteIDChanged(Me, New EventArgs)
        End Set
    End Property

    Public Property CommunityGoalHID() As Integer
        Get
            Return m_iCommunityGoalHID
        End Get
        Set(ByVal value As Integer)
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            'Set the private value.
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            If m_iCommunityGoalHID = value Then
                Exit Property
            Else
                m_iCommunityGoalHID = value
            End If

            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            'Set the Update hash.
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            If m_UpdateHash.ContainsKey("CommunityGoalHID") Then
                m_UpdateHash.Item("CommunityGoalHID") = m_iCommunityGoalHID
            Else
                m_UpdateHash.Add("CommunityGoalHID", m_iCommunityGoalHID)
            End If

            '~~~~~~~~~~~~~~~~~~~~~~~~~
            'Raise the event.
            '~~~~~~~~~~~~~~~~~~~~~~~~~
            RaiseEvent CommunityGoalHIDChanged(Me, New EventArgs)
        End Set
    End Property

    ''' <summary>
    ''' Kept as a Decimal so fractional hours survive; Update and Add both format it with the
    ''' invariant culture, so 7.5 is written as 7.5 whatever the machine's locale.
    ''' </summary>
    Public Property Hours() As Decimal
        Get
            Return m_dHours
        End Get
        Set(ByVal value As Decimal)
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            'Set the private value.
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            If m_dHours = value Then
                Exit Property
            Else
                m_dHours = value
            End If

            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            'Set the Update hash.
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            If m_UpdateHash.ContainsKey("Hours") Then
                m_UpdateHash.Item("Hours") = m_dHours
            Else
                m_UpdateHash.Add("Hours", m_dHours)
            End If

            '~~~~~~~~~~~~~~~~~~~~~~~~~
            'Raise the event.
            '~~~~~~~~~~~~~~~~~~~~~~~~~
            RaiseEvent HoursChanged(Me, New EventArgs)
        End Set
    End Property

    Public Property Mileage() As Integer
        Get
            Return m_iMileage
        End Get
        Set(ByVal value As Integer)
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            'Set the private value.
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            If m_iMileage = value Then
                Exit Property
            Else
                m_iMileage = value
            End If

            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            'Set the Update hash.
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            If m_UpdateHash.ContainsKey("Mileage") Then
                m_UpdateHash.Item("Mileage") = m_iMileage
            Else
                m_UpdateHash.Add("Mileage", m_iMileage)
            End If

            '~~~~~~~~~~~~~~~~~~~~~~~~~
            'Raise the event.
            '~~~~~~~~~~~~~~~~~~~~~~~~~
            RaiseEvent MileageChanged(Me, New EventArgs)
        End Set
    End Property

    ''' <summary>
    ''' The = comparison between strings treats Nothing and "" as equal, so assigning Nothing while
    ''' Notes is "" leaves through the early exit and records no change.
    ''' </summary>
    Public Property Notes() As String
        Get
            Return m_sNotes
        End Get
        Set(ByVal value As String)
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            'Set the private value.
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            If m_sNotes = value Then
                Exit Property
            Else
                m_sNotes = value
            End If

            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            'Set the Update hash.
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            If m_UpdateHash.ContainsKey("Notes") Then
                m_UpdateHash.Item("Notes") = m_sNotes
            Else
                m_UpdateHash.Add("Notes", m_sNotes)
            End If

            '~~~~~~~~~~~~~~~~~~~~~~~~~
            'Raise the event.
            '~~~~~~~~~~~~~~~~~~~~~~~~~
            RaiseEvent NotesChanged(Me, New EventArgs)
        End Set
    End Property

    Public Property UserID() As Integer
        Get
            Return m_iUserID
        End Get
        Set(ByVal value As Integer)
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            'Set the private value.
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            If m_iUserID = value Then
                Exit Property
            Else
                m_iUserID = value
            End If

            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            'Set the Update hash.
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            If m_UpdateHash.ContainsKey("UserID") Then
                m_UpdateHash.Item("UserID") = m_iUserID
            Else
                m_UpdateHash.Add("UserID", m_iUserID)
            End If

            '~~~~~~~~~~~~~~~~~~~~~~~~~
            'Raise the event.
            '~~~~~~~~~~~~~~~~~~~~~~~~~
            RaiseEvent UserIDChanged(Me, New EventArgs)
        End Set
    End Property

    Public Property OrganizationID() As Integer
        Get
            Return m_iOrganizationID
        End Get
        Set(ByVal value As Integer)
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            'Set the private value.
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            If m_iOrganizationID = value Then
                Exit Property
            Else
                m_iOrganizationID = value
            End If

            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            'Set the Update hash.
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            If m_UpdateHash.ContainsKey("OrganizationID") Then
                m_UpdateHash.Item("OrganizationID") = m_iOrganizationID
            Else
                m_UpdateHash.Add("OrganizationID", m_iOrganizationID)
            End If

            '~~~~~~~~~~~~~~~~~~~~~~~~~
            'Raise the event.
            '~~~~~~~~~~~~~~~~~~~~~~~~~
            RaiseEvent OrganizationIDChanged(Me, New EventArgs)
        End Set
    End Property

    Public Property GrantID() As Integer
        Get
            Return m_iGrantID
        End Get
        Set(ByVal value As Integer)
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            'Set the private value.
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            If m_iGrantID = value Then
                Exit Property
            Else
                m_iGrantID = value
            End If

            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            'Set the Update hash.
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            If m_UpdateHash.ContainsKey("GrantID") Then
                m_UpdateHash.Item("GrantID") = m_iGrantID
            Else
                m_UpdateHash.Add("GrantID", m_iGrantID)
            End If

            '~~~~~~~~~~~~~~~~~~~~~~~~~
            'Raise the event.
            '~~~~~~~~~~~~~~~~~~~~~~~~~
            RaiseEvent GrantIDChanged(Me, New EventArgs)
        End Set
    End Property

    Public Property CommunityServiceID() As Integer
        Get
            Return m_iCommunityServiceID
        End Get
        Set(ByVal value As Integer)
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            'Set the private value.
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            If m_iCommunityServiceID = value Then
                Exit Property
            Else
                m_iCommunityServiceID = value
            End If

            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            'Set the Update hash.
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            If m_UpdateHash.ContainsKey("CommunityServiceID") Then
                m_UpdateHash.Item("CommunityServiceID") = m_iCommunityServiceID
            Else
                m_UpdateHash.Add("CommunityServiceID", m_iCommunityServiceID)
            End If

            '~~~~~~~~~~~~~~~~~~~~~~~~~
            'Raise the event.
            '~~~~~~~~~~~~~~~~~~~~~~~~~
            RaiseEvent CommunityServiceIDChanged(Me, New EventArgs)
        End Set
    End Property

    Public Property WorkLogID() As Integer
        Get
            Return m_iWorkLogID
        End Get
        Set(ByVal value As Integer)
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            'Set the private value.
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            If m_iWorkLogID = value Then
                Exit Property
            Else
                m_iWorkLogID = value
            End If

            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            'Set the Update hash.
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            If m_UpdateHash.ContainsKey("WorkLogID") Then
                m_UpdateHash.Item("WorkLogID") = m_iWorkLogID
            Else
                m_UpdateHash.Add("WorkLogID", m_iWorkLogID)
            End If

            '~~~~~~~~~~~~~~~~~~~~~~~~~
            'Raise the event.
            '~~~~~~~~~~~~~~~~~~~~~~~~~
            RaiseEvent WorkLogIDChanged(Me, New EventArgs)
        End Set
    End Property

    Public Property KeywordID() As Integer
        Get
            Return m_iKeywordID
        End Get
        Set(ByVal value As Integer)
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            'Set the private value.
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            If m_iKeywordID = value Then
                Exit Property
            Else
                m_iKeywordID = value
            End If

            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            'Set the Update hash.
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            If m_UpdateHash.ContainsKey("KeywordID") Then
                m_UpdateHash.Item("KeywordID") = m_iKeywordID
            Else
                m_UpdateHash.Add("KeywordID", m_iKeywordID)
            End If

            '~~~~~~~~~~~~~~~~~~~~~~~~~
            'Raise the event.
            '~~~~~~~~~~~~~~~~~~~~~~~~~
            RaiseEvent KeywordIDChanged(Me, New EventArgs)
        End Set
    End Property

    Public Property KeywordCodeID() As Integer
        Get
            Return m_iKeywordCodeID
        End Get
        Set(ByVal value As Integer)
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            'Set the private value.
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            If m_iKeywordCodeID = value Then
                Exit Property
            Else
                m_iKeywordCodeID = value
            End If

            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            'Set the Update hash.
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            If m_UpdateHash.ContainsKey("KeywordCodeID") Then
                m_UpdateHash.Item("KeywordCodeID") = m_iKeywordCodeID
            Else
                m_UpdateHash.Add("KeywordCodeID", m_iKeywordCodeID)
            End If

            '~~~~~~~~~~~~~~~~~~~~~~~~~
            'Raise the event.
            '~~~~~~~~~~~~~~~~~~~~~~~~~
            RaiseEvent KeywordCodeIDChanged(Me, New EventArgs)
        End Set
    End Property

    Public Property ChkAdv() As Boolean
        Get
            Return m_bChkAdv
        End Get
        Set(ByVal value As Boolean)
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            'Set the private value.
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            If m_bChkAdv = value Then
                Exit Property
            Else
                m_bChkAdv = value
            End If

            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            'Set the Update hash.
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            If m_UpdateHash.ContainsKey("ChkAdv") Then
                m_UpdateHash.Item("ChkAdv") = m_bChkAdv
            Else
                m_UpdateHash.Add("ChkAdv", m_bChkAdv)
            End If

            '~~~~~~~~~~~~~~~~~~~~~~~~~
            'Raise the event.
            '~~~~~~~~~~~~~~~~~~~~~~~~~
            RaiseEvent ChkAdvChanged(Me, New EventArgs)
        End Set
    End Property

    Public Property ChkILS() As Boolean
        Get
            Return m_bChkILS
        End Get
        Set(ByVal value As Boolean)
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            'Set the private value.
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            If m_bChkILS = value Then
                Exit Property
            Else
                m_bChkILS = value
            End If

            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            'Set the Update hash.
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            If m_UpdateHash.ContainsKey("ChkILS") Then
                m_UpdateHash.Item("ChkILS") = m_bChkILS
            Else
                m_UpdateHash.Add("ChkILS", m_bChkILS)
            End If

            '~~~~~~~~~~~~~~~~~~~~~~~~~
            'Raise the event.
            '~~~~~~~~~~~~~~~~~~~~~~~~~
            RaiseEvent ChkILSChanged(Me, New EventArgs)
        End Set
    End Property

    Public Property ChkIR() As Boolean
        Get
            Return m_bChkIR
        End Get
        Set(ByVal value As Boolean)
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            'Set the private value.
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            If m_bChkIR = value Then
                Exit Property
            Else
                m_bChkIR = value
            End If

            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            'Set the Update hash.
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            If m_UpdateHash.ContainsKey("ChkIR") Then
                m_UpdateHash.Item("ChkIR") = m_bChkIR
            Else
                m_UpdateHash.Add("ChkIR", m_bChkIR)
            End If

            '~~~~~~~~~~~~~~~~~~~~~~~~~
            'Raise the event.
            '~~~~~~~~~~~~~~~~~~~~~~~~~
            RaiseEvent ChkIRChanged(Me, New EventArgs)
        End Set
    End Property

    Public Property ChkPeer() As Boolean
        Get
            Return m_bChkPeer
        End Get
        Set(ByVal value As Boolean)
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            'Set the private value.
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            If m_bChkPeer = value Then
                Exit Property
            Else
                m_bChkPeer = value
            End If

            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            'Set the Update hash.
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            If m_UpdateHash.ContainsKey("ChkPeer") Then
                m_UpdateHash.Item("ChkPeer") = m_bChkPeer
            Else
                m_UpdateHash.Add("ChkPeer", m_bChkPeer)
            End If

            '~~~~~~~~~~~~~~~~~~~~~~~~~
            'Raise the event.
            '~~~~~~~~~~~~~~~~~~~~~~~~~
            RaiseEvent ChkPeerChanged(Me, New EventArgs)
        End Set
    End Property

    Public Property EventID() As Integer
        Get
            Return m_iEventID
        End Get
        Set(ByVal value As Integer)
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            'Set the private value.
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            If m_iEventID = value Then
                Exit Property
            Else
                m_iEventID = value
            End If

            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            'Set the Update hash.
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            If m_UpdateHash.ContainsKey("EventID") Then
                m_UpdateHash.Item("EventID") = m_iEventID
            Else
                m_UpdateHash.Add("EventID", m_iEventID)
            End If

            '~~~~~~~~~~~~~~~~~~~~~~~~~
            'Raise the event.
            '~~~~~~~~~~~~~~~~~~~~~~~~~
            RaiseEvent EventIDChanged(Me, New EventArgs)
        End Set
    End Property

    Public Property ProjectGoalTaskID() As Integer
        Get
            Return m_iProjectGoalTaskID
        End Get
        Set(ByVal value As Integer)
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            'Set the private value.
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            If m_iProjectGoalTaskID = value Then
                Exit Property
            Else
                m_iProjectGoalTaskID = value
            End If

            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            'Set the Update hash.
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            If m_UpdateHash.ContainsKey("ProjectGoalTaskID") Then
                m_UpdateHash.Item("ProjectGoalTaskID") = m_iProjectGoalTaskID
            Else
                m_UpdateHash.Add("ProjectGoalTaskID", m_iProjectGoalTaskID)
            End If

            '~~~~~~~~~~~~~~~~~~~~~~~~~
            'Raise the event.
            '~~~~~~~~~~~~~~~~~~~~~~~~~
            RaiseEvent ProjectGoalTaskIDChanged(Me, New EventArgs)
        End Set
    End Property

    Public Property ATOutreachID() As Integer
        Get
            Return m_iATOutreachID
        End Get
        Set(ByVal value As Integer)
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            'Set the private value.
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            If m_iATOutreachID = value Then
                Exit Property
            Else
                m_iATOutreachID = value
            End If

            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            'Set the Update hash.
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            If m_UpdateHash.ContainsKey("ATOutreachID") Then
                m_UpdateHash.Item("ATOutreachID") = m_iATOutreachID
            Else
                m_UpdateHash.Add("ATOutreachID", m_iATOutreachID)
            End If

            '~~~~~~~~~~~~~~~~~~~~~~~~~
            'Raise the event.
            '~~~~~~~~~~~~~~~~~~~~~~~~~
            RaiseEvent ATOutreachIDChanged(Me, New EventArgs)
        End Set
    End Property

    ''' <summary>
    ''' Settable like any other column, but Add also sets it to True on a replica, and while it is
    ''' False on a replica, Update sets rchange instead.
    ''' </summary>
    Public Property rNew() As Boolean
        Get
            Return m_brNew
        End Get
        Set(ByVal value As Boolean)
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            'Set the private value.
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            If m_brNew = value Then
                Exit Property
            Else
                m_brNew = value
            End If

            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            'Set the Update hash.
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            If m_UpdateHash.ContainsKey("rNew") Then
                m_UpdateHash.Item("rNew") = m_brNew
            Else
                m_UpdateHash.Add("rNew", m_brNew)
            End If

            '~~~~~~~~~~~~~~~~~~~~~~~~~
            'Raise the event.
            '~~~~~~~~~~~~~~~~~~~~~~~~~
            RaiseEvent rNewChanged(Me, New EventArgs)
        End Set
    End Property

    ''' <summary>
    ''' Update sets this to True on a replica whose rNew is False, which places it in the same
    ''' UPDATE as the user's edits.
    ''' </summary>
    Public Property rchange() As Boolean
        Get
            Return m_brchange
        End Get
        Set(ByVal value As Boolean)
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            'Set the private value.
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            If m_brchange = value Then
                Exit Property
            Else
                m_brchange = value
            End If

            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            'Set the Update hash.
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            If m_UpdateHash.ContainsKey("rchange") Then
                m_UpdateHash.Item("rchange") = m_brchange
            Else
                m_UpdateHash.Add("rchange", m_brchange)
            End If

            '~~~~~~~~~~~~~~~~~~~~~~~~~
            'Raise the event.
            '~~~~~~~~~~~~~~~~~~~~~~~~~
            RaiseEvent rchangeChanged(Me, New EventArgs)
        End Set
    End Property

    Public Property AT() As Boolean
        Get
            Return m_bAT
        End Get
        Set(ByVal value As Boolean)
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            'Set the private value.
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            If m_bAT = value Then
                Exit Property
            Else
                m_bAT = value
            End If

            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            'Set the Update hash.
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            If m_UpdateHash.ContainsKey("[AT]") Then
                m_UpdateHash.Item("[AT]") = m_bAT
            Else
                m_UpdateHash.Add("[AT]", m_bAT)
            End If

            '~~~~~~~~~~~~~~~~~~~~~~~~~
            'Raise the event.
            '~~~~~~~~~~~~~~~~~~~~~~~~~
            RaiseEvent ATChanged(Me, New EventArgs)
        End Set
    End Property

    Public ReadOnly Property IsNew() As Boolean Implements IDatabaseObject.IsNew
        Get
            Return m_bIsNew
        End Get
    End Property

    ''' <summary>
    ''' Counts entries, not real differences from the stored row: with Hours loaded as 8, setting 7
    ''' and then 8 again leaves an "Hours" entry holding 8, so HasChanges stays True and Update
    ''' still writes Hours = 8.
    ''' </summary>
    Public ReadOnly Property HasChanges() As Boolean Implements IDatabaseObject.HasChanges
        Get
            Return (m_UpdateHash.Count <> 0)
        End Get
    End Property

    ''' <summary>
    ''' Creates an empty, new object with no pending changes; the ByRef arguments are only read and
    ''' stored, never assigned.
    ''' </summary>
    Public Sub New(ByRef _oDataClient As CDataClientBase, ByRef _bIsReplica As Boolean)
        m_oDataClient = _oDataClient
        m_UpdateHash = New Hashtable
        m_UpdateHash.Clear()
        m_bIsReplica = _bIsReplica
        m_bIsNew = True
    End Sub

    Public Sub New(ByRef _odataclient As CDataClientBase, ByRef _bIsReplica As Boolean, ByRef _UserID As Integer)
        m_oDataClient = _odataclient
        ' The hashtable must exist before the UserID and [Date] setters below run, because each
        ' setter writes into it.
        m_UpdateHash = New Hashtable
        UserID = _UserID
        ' Now() stamps the current local date and time, including the time of day.
        [Date] = Now()
        ' Emptying the hash after the two assignments keeps these defaults from counting as
        ' pending changes, so HasChanges starts False even though UserID and Date are filled.
        m_UpdateHash.Clear()
        m_bIsReplica = _bIsReplica
        m_bIsNew = True
    End Sub

    ''' <summary>
    ''' Returns True and sets IsNew False when a row with that HID exists; otherwise returns False
    ''' with the object left cleared and marked new. Database errors are passed on to the caller
    ''' after the reader has been closed.
    ''' </summary>
    Public Function Load(ByVal _HID As Integer) As Boolean Implements IDatabaseObject.Load
        Dim bRC As Boolean = False

        Dim sSQL As String
        Dim rsData As IDataReader = Nothing

        Try
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            'Clear the object.
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            Clear()

            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            'Load the record.
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            sSQL = "SELECT * FROM [Work Log] WHERE HID= " & _HID
            ' The Integer HID is concatenated into the statement text, so the query always has a
            ' numeric key such as HID= 42.
            rsData = m_oDataClient.ExecuteReader(sSQL)
            ' Only the first row returned is read; when none comes back the object keeps the
            ' cleared values from the Clear above.
            If rsData.Read Then
                '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
                'Set all object attributes to the
                'values retrieved from the db.
                '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
                If Not IsDBNull(rsData("HID")) Then
                    ' HID has no setter, so the field is written directly and no update entry is
                    ' made for the key.
                    m_iHID = rsData("HID")
                End If
                If Not IsDBNull(rsData("Date")) Then
                    ' The remaining columns go through the public setters, which puts each
                    ' non-default value into m_UpdateHash and raises its event; a column equal to
                    ' the cleared default, such as Mileage 0, hits the setter's early exit and
                    ' does neither. Values are converted implicitly from the reader's Object.
                    [Date] = rsData("Date")
                End If
                If Not IsDBNull(rsData("PersonID")) Then
                    PersonID = rsData("PersonID")
                End If
                If Not IsDBNull(rsData("ProjectID")) Then
                    ProjectID = rsData("ProjectID")
                End If
                If Not IsDBNull(rsData("SiteID")) Then
                    SiteID = rsData("SiteID")
                End If
                If Not IsDBNull(rsData("CommunityGoalHID")) Then
                    CommunityGoalHID = rsData("CommunityGoalHID")
                End If
                If Not IsDBNull(rsData("Hours")) Then
                    Hours = rsData("Hours")
                End If
                If Not IsDBNull(rsData("Mileage")) Then
                    Mileage = rsData("Mileage")
                End If
                If Not IsDBNull(rsData("Notes")) Then
                    Notes = rsData("Notes")
                End If
                If Not IsDBNull(rsData("UserID")) Then
                    UserID = rsData("UserID")
                End If
                If Not IsDBNull(rsData("OrganizationID")) Then
                    OrganizationID = rsData("OrganizationID")
                End If
                If Not IsDBNull(rsData("GrantID")) Then
                    GrantID = rsData("GrantID")
                End If
                If Not IsDBNull(rsData("CommunityServiceID")) Then
                    CommunityServiceID = rsData("CommunityServiceID")
                End If
                If Not IsDBNull(rsData("WorkLogID")) Then
                    WorkLogID = rsData("WorkLogID")
                End If
                If Not IsDBNull(rsData("KeywordID")) Then
                    KeywordID = rsData("KeywordID")
                End If
                If Not IsDBNull(rsData("KeywordCodeID")) Then
                    KeywordCodeID = rsData("KeywordCodeID")
                End If
                If Not IsDBNull(rsData("ChkAdv")) Then
                    ChkAdv = rsData("ChkAdv")
                End If
                If Not IsDBNull(rsData("ChkILS")) Then
                    ChkILS = rsData("ChkILS")
                End If
                If Not IsDBNull(rsData("ChkIR")) Then
                    ChkIR = rsData("ChkIR")
                End If
                If Not IsDBNull(rsData("ChkPeer")) Then
                    ChkPeer = rsData("ChkPeer")
                End If
                If Not IsDBNull(rsData("EventID")) Then
                    EventID = rsData("EventID")
                End If
                If Not IsDBNull(rsData("ProjectGoalTaskID")) Then
                    ProjectGoalTaskID = rsData("ProjectGoalTaskID")
                End If
                If Not IsDBNull(rsData("ATOutreachID")) Then
                    ATOutreachID = rsData("ATOutreachID")
                End If
                If Not IsDBNull(rsData("rNew")) Then
                    rNew = rsData("rNew")
                End If
                If Not IsDBNull(rsData("rchange")) Then
                    rchange = rsData("rchange")
                End If
                If Not IsDBNull(rsData("AT")) Then
                    AT = rsData("AT")
                End If

                '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
                'Clear the update hash.  Since
                'we just loaded, we shouldn't
                'have any changes yet.
                '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
                m_UpdateHash.Clear()

                '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
                'Set the original hash code.
                '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
                m_OriginalHashCode = ToString.GetHashCode

                '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
                'It was found, so mark the is new
                'flag as false.
                '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
                m_bIsNew = False

                '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
                'Everything was successful, return
                'true.
                '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
                bRC = True
            End If

        Catch ex As Exception
            ' Rethrows the same exception object, so callers receive the original exception type
            ' and message.
            Throw ex
        Finally
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            'Ensure the datareader is closed
            'and set to nothing.
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            If Not rsData Is Nothing Then
                If Not rsData.IsClosed Then
                    rsData.Close()
                End If
            End If
            rsData = Nothing
        End Try

        Return bRC
    End Function


    ''' <summary>
    ''' Every persisted field is printed here, and this text is what GetHashCode, m_OriginalHashCode
    ''' and the conflict check in Update hash; a column left out of this list would not be noticed
    ''' by that check, so any new column needs a line here too.
    ''' </summary>
    Public Overrides Function ToString() As String Implements IDatabaseObject.ToString
        Dim Builder As New StringBuilder("GARVADOR.Core::cWorkLog" & Environment.NewLine)

        Builder.Append("HID: " & HID & Environment.NewLine)
        Builder.Append("Date: " & [Date] & Environment.NewLine)
        Builder.Append("PersonID: " & PersonID & Environment.NewLine)
        Builder.Append("ProjectID: " & ProjectID & Environment.NewLine)
        Builder.Append("SiteID: " & SiteID & Environment.NewLine)
        Builder.Append("CommunityGoalHID: " & CommunityGoalHID & Environment.NewLine)
        Builder.Append("Hours: " & Hours & Environment.NewLine)
        Builder.Append("Mileage: " & Mileage & Environment.NewLine)
        Builder.Append("Notes: " & Notes & Environment.NewLine)
        Builder.Append("UserID: " & UserID & Environment.NewLine)
        Builder.Append("OrganizationID: " & OrganizationID & Environment.NewLine)
        Builder.Append("GrantID: " & GrantID & Environment.NewLine)
        Builder.Append("CommunityServiceID: " & CommunityServiceID & Environment.NewLine)
        Builder.Append("WorkLogID: " & WorkLogID & Environment.NewLine)
        Builder.Append("KeywordID: " & KeywordID & Environment.NewLine)
        Builder.Append("KeywordCodeID: " & KeywordCodeID & Environment.NewLine)
        Builder.Append("ChkAdv: " & ChkAdv & Environment.NewLine)
        Builder.Append("ChkILS: " & ChkILS & Environment.NewLine)
        Builder.Append("ChkIR: " & ChkIR & Environment.NewLine)
        Builder.Append("ChkPeer: " & ChkPeer & Environment.NewLine)
        Builder.Append("EventID: " & EventID & Environment.NewLine)
        Builder.Append("ProjectGoalTaskID: " & ProjectGoalTaskID & Environment.NewLine)
        Builder.Append("ATOutreachID: " & ATOutreachID & Environment.NewLine)
        Builder.Append("rNew: " & rNew & Environment.NewLine)
        Builder.Append("rchange: " & rchange & Environment.NewLine)
        Builder.Append("AT: " & AT & Environment.NewLine)

        Return Builder.ToString
    End Function

    ''' <summary>
    ''' Resets fields through the private variables rather than the setters, so no Changed events
    ''' fire and no update entries are created while clearing.
    ''' </summary>
    Public Sub Clear() Implements IDatabaseObject.Clear
        '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
        'Clear the UpdateHash if there are items in it.
        '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
        If m_UpdateHash.Count > 0 Then
            m_UpdateHash.Clear()
        End If
        ' Back to 0, so an Update with the difference check compares a fresh read of the row
        ' against 0 unless Load, Add or Update has stored a new snapshot since.
        m_OriginalHashCode = Nothing

        '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
        'Initialize values.
        '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
        m_iHID = 0
        ' Nothing for a Date is year 1, the value Add and Update treat as no date.
        m_dDate = Nothing
        m_iPersonID = 0
        m_iProjectID = 0
        m_iSiteID = 0
        m_iCommunityGoalHID = 0
        m_dHours = Nothing
        m_iMileage = 0
        m_sNotes = ""
        m_iUserID = 0
        m_iOrganizationID = 0
        m_iGrantID = 0
        m_iCommunityServiceID = 0
        m_iWorkLogID = 0
        m_iKeywordID = 0
        m_iKeywordCodeID = 0
        ' Nothing for a Boolean is False, the same as the initial field values.
        m_bChkAdv = Nothing
        m_bChkILS = Nothing
        m_bChkIR = Nothing
        m_bChkPeer = Nothing
        m_iEventID = 0
        m_iProjectGoalTaskID = 0
        m_iATOutreachID = 0
        m_brNew = Nothing
        m_brchange = Nothing
        m_bAT = Nothing

        '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
        'Mark the IsNew as true because we're clearing
        'values to make the object look like a new one.
        '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
        m_bIsNew = True
    End Sub

    ''' <summary>
    ''' Writes only the columns recorded in m_UpdateHash to the row with this HID and returns True;
    ''' with nothing pending it returns True without touching the database. With CheckForDifferences
    ''' left True it first reloads the row into a temporary object and throws
    ''' UnderlyingDataHasChangedException when that copy's hash differs from the snapshot, so edits
    ''' made to the row since the snapshot stop the write.
    ''' </summary>
    Public Function Update(Optional ByVal CheckForDifferences As Boolean = True) As Boolean Implements IDatabaseObject.Update
        Dim bRC As Boolean = False

        '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
        'If there aren't any changes just
        'return true.
        '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
        If HasChanges = False Then Return True

        '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
        'Check for differences.
        '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
        If CheckForDifferences = True Then
            ' The temporary object shares the data client and replica flag; only the hash of its
            ' ToString text is used, and this object's own pending edits play no part in the
            ' comparison.
            Dim oTemp As New cWorkLog(m_oDataClient, m_bIsReplica)
            oTemp.Load(HID)
            ' Example: the object loads with Hours 8, then another writer saves Hours 6; the fresh
            ' copy prints Hours: 6, its hash no longer matches the snapshot, and the exception is
            ' thrown before any SQL is built.
            If oTemp.GetHashCode <> m_OriginalHashCode Then
                Throw New UnderlyingDataHasChangedException
            End If
        End If
        Try
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            'Replication.
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            If m_bIsReplica AndAlso m_brNew = False Then
                rchange = True
            End If

            Dim sSQL As String
            ' Hashtable order is unspecified, so the columns can appear in any order in the SET
            ' list, which the UPDATE statement does not depend on.
            Dim de As IDictionaryEnumerator = m_UpdateHash.GetEnumerator
            sSQL = "UPDATE [Work Log] SET "

            Do While de.MoveNext
                ' Integers, Decimals and Booleans pass IsNumeric and are written as
                ' invariant-culture text, so Hours 7.5 becomes Hours = 7.5 and a Boolean becomes
                ' True or False; the TypeOf String test keeps text that merely looks like a number
                ' from being written unquoted.
                If Not TypeOf de.Value Is String AndAlso IsNumeric(de.Value) Then
                    sSQL &= de.Key & " = " & Convert.ToString(de.Value, System.Globalization.CultureInfo.InvariantCulture) & ", "
                ElseIf Not TypeOf de.Value Is String AndAlso IsDate(de.Value) Then
                    ' An unset date, the Date default of year 1, is written as null rather than as
                    ' that value.
                    If de.Value = Nothing OrElse de.Value = Date.MinValue Then
                        sSQL &= de.Key & " = null, "
                    Else
                        ' The data client supplies the date literal syntax, so this class does not
                        ' depend on how the database spells dates.
                        sSQL &= de.Key & " = " & m_oDataClient.FormatDate(de.Value) & ", "
                    End If
                Else
                    ' Empty strings, including Notes cleared to "", are written as null; any other
                    ' value is passed through CDataClientBase.Quote before it enters the SQL.
                    If (de.Key = "Notes" AndAlso de.Value = "") OrElse _
                        (TryCast(de.Value, String)) = String.Empty Then
                        sSQL &= de.Key & " = null, "
                    Else
                        sSQL &= de.Key & " = " & CDataClientBase.Quote(de.Value) & ", "
                    End If
                End If
            Loop

            ' Example: with only Hours pending, the text is "UPDATE [Work Log] SET Hours = 7.5, "
            ' and dropping the last two characters leaves "... SET Hours = 7.5" ready for the
            ' WHERE clause.
            sSQL = sSQL.Remove(sSQL.Length - 2, 2) 'removes ", " from the last entry.
            ' Uses m_iHID, so the statement targets the row this object was loaded from or
            ' inserted as; with HID 0 it names row 0.
            sSQL &= " WHERE HID=" & m_iHID
            m_oDataClient.ExecuteNonQuery(sSQL)

            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            'Clear the update hash.  Since
            'we just updated, we shouldn't
            'have any changes yet.
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            m_UpdateHash.Clear()

            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            'Set the original hash code.
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            m_OriginalHashCode = ToString.GetHashCode

            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            'It was updated, so mark the is new
            'flag as false.
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            m_bIsNew = False

            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            'Everything was successful, return
            'true.
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            bRC = True

        Catch ex As Exception
            Throw ex
        End Try

        Return bRC
    End Function

    ''' <summary>
    ''' Removes the row with this HID and sets IsNew True, but keeps HID, every field and any
    ''' pending entries; a later Add would insert the same values again as a new row and store its
    ''' new HID.
    ''' </summary>
    Public Function Delete() As Boolean Implements IDatabaseObject.Delete
        Dim bRC As Boolean = False

        Try
            Dim sSQL As String
            sSQL = "DELETE FROM [Work Log] WHERE HID = " & m_iHID
            m_oDataClient.ExecuteNonQuery(sSQL)

            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            'Mark the IsNew as true because the
            'record isn't in the db any more.
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            m_bIsNew = True

            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            'Everything was successful, return
            'true.
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            bRC = True

        Catch ex As Exception
            Throw ex
        End Try

        Return bRC
    End Function

    ''' <summary>
    ''' Inserts every field into [Work Log], not just the pending ones, stores the new HID, and
    ''' leaves the object with no pending changes and a fresh snapshot. Nothing here looks at IsNew,
    ''' so each call inserts another row.
    ''' </summary>
    Public Function Add() As Boolean Implements IDatabaseObject.Add
        Dim bRC As Boolean = False

        Try
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            'If it's a replica, set rNew to true.
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            If m_bIsReplica = True Then
                ' Going through the setter also puts rNew into m_UpdateHash, but that entry is
                ' cleared once the insert succeeds.
                rNew = True
            End If

            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            'Add the record to the database.
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            Dim sSQL As String
            ' The column list ends with a spare ", " that the next line removes; the VALUES built
            ' below must keep this order, one entry per column, 25 in all.
            sSQL = "INSERT INTO [Work Log] ([Date], PersonID, ProjectID, SiteID, CommunityGoalHID, " & _
             "Hours, Mileage, Notes, UserID, OrganizationID, GrantID, " & _
             "CommunityServiceID, WorkLogID, KeywordID, KeywordCodeID, ChkAdv, " & _
             "ChkILS, ChkIR, ChkPeer, EventID, ProjectGoalTaskID, " & _
             "ATOutreachID, rNew, rchange, [AT], "
            sSQL = sSQL.Remove(sSQL.Length - 2, 2)
            sSQL &= ") VALUES ("
            ' IIf evaluates both of its value arguments before choosing, so FormatDate runs even
            ' for an unset date; the test only decides which of the two results is used.
            sSQL &= IIf(m_dDate <> Nothing, m_oDataClient.FormatDate(m_dDate), "Null") & ", "
            ' Integer columns holding 0 are written as Null, so 0 can't be stored through Add:
            ' PersonID 0 becomes Null while 15 becomes 15.
            sSQL &= IIf(m_iPersonID <> 0, m_iPersonID, "Null") & ", "
            sSQL &= IIf(m_iProjectID <> 0, m_iProjectID, "Null") & ", "
            sSQL &= IIf(m_iSiteID <> 0, m_iSiteID, "Null") & ", "
            sSQL &= IIf(m_iCommunityGoalHID <> 0, m_iCommunityGoalHID, "Null") & ", "
            ' Invariant formatting keeps the decimal point a period, so 7.5 hours is written as
            ' 7.5 on any locale; 0 hours becomes Null.
            sSQL &= IIf(m_dHours <> 0, m_dHours.ToString(System.Globalization.CultureInfo.InvariantCulture), "Null") & ", "
            sSQL &= IIf(m_iMileage <> 0, m_iMileage, "Null") & ", "
            ' In VB, "" <> Nothing is False, so empty Notes become Null here, matching how Update
            ' writes an empty string.
            sSQL &= IIf(m_sNotes <> Nothing, CDataClientBase.Quote(m_sNotes), "Null") & ", "
            sSQL &= IIf(m_iUserID <> 0, m_iUserID, "Null") & ", "
            sSQL &= IIf(m_iOrganizationID <> 0, m_iOrganizationID, "Null") & ", "
            sSQL &= IIf(m_iGrantID <> 0, m_iGrantID, "Null") & ", "
            sSQL &= IIf(m_iCommunityServiceID <> 0, m_iCommunityServiceID, "Null") & ", "
            sSQL &= IIf(m_iWorkLogID <> 0, m_iWorkLogID, "Null") & ", "
            sSQL &= IIf(m_iKeywordID <> 0, m_iKeywordID, "Null") & ", "
            sSQL &= IIf(m_iKeywordCodeID <> 0, m_iKeywordCodeID, "Null") & ", "
            ' Boolean columns are never Null here: a True value is concatenated as its text, True,
            ' and a False one as 0.
            sSQL &= IIf(m_bChkAdv = True, m_bChkAdv, "0") & ", "
            sSQL &= IIf(m_bChkILS = True, m_bChkILS, "0") & ", "
            sSQL &= IIf(m_bChkIR = True, m_bChkIR, "0") & ", "
            sSQL &= IIf(m_bChkPeer = True, m_bChkPeer, "0") & ", "
            sSQL &= IIf(m_iEventID <> 0, m_iEventID, "Null") & ", "
            sSQL &= IIf(m_iProjectGoalTaskID <> 0, m_iProjectGoalTaskID, "Null") & ", "
            sSQL &= IIf(m_iATOutreachID <> 0, m_iATOutreachID, "Null") & ", "
            sSQL &= IIf(m_brNew = True, m_brNew, "0") & ", "
            sSQL &= IIf(m_brchange = True, m_brchange, "0") & ", "
            sSQL &= IIf(m_bAT = True, m_bAT, "0") & ", "
            sSQL &= ""
            ' Drops the ", " left after the AT value so the closing parenthesis follows the last
            ' value directly.
            sSQL = sSQL.Remove(sSQL.Length - 2, 2)
            sSQL &= ")"

            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            'Set the HID to the new record's
            'HID value.
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            ' HID is read-only from outside, so the new id, read back with the insert, is stored
            ' straight into the field.
            m_iHID = CType(m_oDataClient.ExecuteInsert(sSQL), Integer)

            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            'I just got added to the database,
            'so mark is as not being new.
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            m_bIsNew = False

            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            'Clear the Update hash.  We just
            'added the record, so there cannot
            'be any changes yet.
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            m_UpdateHash.Clear()

            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            'Set the original hash code.
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            m_OriginalHashCode = ToString.GetHashCode

            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            'Everything was successful, return
            'true.
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            bRC = True

        Catch ex As Exception
            Throw ex
        End Try

        Return bRC
    End Function

    ''' <summary>
    ''' Returns True when the linked project's EndDate is earlier than the current moment; a null or
    ''' non-date EndDate gives False. Example: an EndDate of yesterday yields True, one next week
    ''' yields False.
    ''' </summary>
    Public Function ProjectIsClosed() As Boolean
        Dim sSQL As String
        Dim oTemp As Object
        Dim bRC As Boolean = False

        ' ProjectID is an Integer, so IsDBNull returns False and the lookup runs for every value,
        ' 0 included.
        If IsDBNull(ProjectID) = False Then
            sSQL = "SELECT Projects.EndDate From Projects WHERE (((Projects.ProjectID)=" & ProjectID & "));"
            ' Whatever ExecuteScalar returns, only a value that IsDate accepts can lead to True; a
            ' DBNull result skips the date test.
            oTemp = m_oDataClient.ExecuteScalar(sSQL)
            If IsDBNull(oTemp) = False Then
                ' The comparison includes the time of day, so an EndDate of today at midnight
                ' already counts as past once midnight has gone by.
                If IsDate(oTemp) AndAlso CDate(oTemp) < Now() Then
                    bRC = True
                End If
            End If
        End If

        Return bRC
    End Function

    ''' <summary>
    ''' Same test as ProjectIsClosed but against the linked event's EventDate: an event dated
    ''' earlier than now counts as closed, and a null or non-date value gives False.
    ''' </summary>
    Public Function EventIsClosed() As Boolean
        Dim sSQL As String
        Dim oTemp As Object
        Dim bRC As Boolean = False

        ' EventID is an Integer, so this test passes for every value and the lookup always runs, 0
        ' included.
        If IsDBNull(EventID) = False Then
            sSQL = "SELECT Events.EventDate From Events WHERE (((Events.EventID)=" & EventID & "));"
            oTemp = m_oDataClient.ExecuteScalar(sSQL)
            If IsDBNull(oTemp) = False Then
                ' An event dated today with no time part is stored as midnight, so it already
                ' counts as closed for the rest of that day.
                If IsDate(oTemp) AndAlso CDate(oTemp) < Now() Then
                    bRC = True
                End If
            End If
        End If

        Return bRC
    End Function

End Class
