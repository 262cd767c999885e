' Maps one row of the [Employment History] table onto an object that loads itself by HID, tracks
' which columns were edited and writes them back as SQL text, sent through a data client passed in
' at construction. Each property setter stores the new value, records it under its column name in
' m_UpdateHash and raises a matching Changed event. Update turns only those recorded entries into
' an UPDATE statement, while Add inserts every column. Load, Add and a successful Update clear the
' pending entries and keep a hash of ToString as a snapshot of the stored row. Update can reload
' the row and compare hashes, so it refuses to write over a row that changed since that snapshot.
' Replica instances also set the rNew or rChange flags before writing.
Option Explicit On

Imports fenvibex.DataTools
Imports fenvibex.DataTools.StringFormatting


''' <summary>
''' The members marked Implements IDatabaseObject are the ones reached through that interface. The
''' rest of the public surface is the column properties and their Changed events.
''' </summary>
Public Class cEmploymentHistory
	Implements fenvibex.DataTools.IDatabaseObject

	''' <summary>
	''' Hash of the ToString text, taken when the object last matched the stored row: after Load,
	''' after Add, or after a successful Update. Update compares a freshly loaded copy against it.
	''' It is 0 for a new object and after Clear.
	''' </summary>
	Private m_OriginalHashCode As Integer = 0

    ''' <summary>
    ''' Nothing on a value type gives that type's default, so the integer, decimal and Boolean
    ''' fields start at 0 or False and the dates at the default Date. Add treats these defaults as
    ''' "no value": it writes Null for them, or 0 for Booleans, so an integer or decimal that really
    ''' is 0 is inserted as Null.
    ''' </summary>
    Private m_iHID As Integer = Nothing
    Private m_iPersonID As Integer = Nothing
    Private m_iEmploymentID As Integer = Nothing
    Private m_dFromDate As Date = Nothing
    Private m_dToDate As Date = Nothing
    ''' <summary>
    ''' String fields start as empty text. Both Add and Update write empty text as Null rather than
    ''' as an empty string.
    ''' </summary>
    Private m_sNotes As String = ""
    Private m_iUserID As Integer = Nothing
    Private m_sJobTitle As String = ""
    Private m_sTTY As String = ""
    Private m_sCompanyName As String = ""
    Private m_sCompanyContact As String = ""
    Private m_sCompanyPhone As String = ""
    Private m_sExtension As String = ""
    Private m_sCompanyFax As String = ""
    Private m_sCompanyAddress As String = ""
    Private m_sCompanyCity As String = ""
    Private m_iCompanyState As Integer = Nothing
    Private m_sCompanyZip As String = ""
    Private m_sEmail As String = ""
    Private m_bJobCoaching As Boolean = Nothing
    Private m_dWeeklySalary As Decimal = Nothing
    Private m_dHourlyRate As Decimal = Nothing
    Private m_sDOT_Code As String = ""
    Private m_iAvgHoursWkd As Integer = Nothing
    Private m_iGrantId As Integer = Nothing
    Private m_iDOLCodeID As Integer = Nothing
    Private m_bSixMos As Boolean = Nothing
    Private m_dAvgWagePrior As Decimal = Nothing
    Private m_bDislocated As Boolean = Nothing
    Private m_iStatusID As Integer = Nothing
    Private m_bTicketToWork As Boolean = Nothing
    Private m_bPursueEduc As Boolean = Nothing
    Private m_iSiteID As Integer = Nothing
    ''' <summary>
    ''' Replication flags. Add sets rNew on replica instances. Update sets rChange on replica rows
    ''' whose rNew is False. Either way the flag goes out in the same statement as the data it
    ''' marks.
    ''' </summary>
    Private m_brNew As Boolean = Nothing
    Private m_brChange As Boolean = Nothing

    ''' <summary>
    ''' Set only by the constructors. It decides whether Add and Update touch rNew and rChange, and
    ''' it is handed on to the temporary copies that Update and Add create for comparison.
    ''' </summary>
    Private m_bIsReplica As Boolean = Nothing

    ''' <summary>
    ''' One Changed event per editable column, raised by its setter only when the value really
    ''' differs. Load assigns through the setters, so loading a row raises the event for every
    ''' non-null column whose value differs from the cleared default.
    ''' </summary>
    Public Event PersonIDChanged As System.EventHandler
    Public Event EmploymentIDChanged As System.EventHandler
    Public Event FromDateChanged As System.EventHandler
    Public Event ToDateChanged As System.EventHandler
    Public Event NotesChanged As System.EventHandler
    Public Event UserIDChanged As System.EventHandler
    Public Event JobTitleChanged As System.EventHandler
    Public Event TTYChanged As System.EventHandler
    Public Event CompanyNameChanged As System.EventHandler
    Public Event CompanyContactChanged As System.EventHandler
    Public Event CompanyPhoneChanged As System.EventHandler
    Public Event ExtensionChanged As System.EventHandler
    Public Event CompanyFaxChanged As System.EventHandler
    Public Event CompanyAddressChanged As System.EventHandler
    Public Event CompanyCityChanged As System.EventHandler
    Public Event CompanyStateChanged As System.EventHandler
    Public Event CompanyZipChanged As System.EventHandler
    Public Event EmailChanged As System.EventHandler
    Public Event JobCoachingChanged As System.EventHandler
    Public Event WeeklySalaryChanged As System.EventHandler
    Public Event HourlyRateChanged As System.EventHandler
    Public Event DOT_CodeChanged As System.EventHandler
    Public Event AvgHoursWkdChanged As System.EventHandler
    Public Event GrantIdChanged As System.EventHandler
    Public Event DOLCodeIDChanged As System.EventHandler
    Public Event SixMosChanged As System.EventHandler
    Public Event AvgWagePriorChanged As System.EventHandler
    Public Event DislocatedChanged As System.EventHandler
    Public Event StatusIDChanged As System.EventHandler
    Public Event TicketToWorkChanged As System.EventHandler
    Public Event PursueEducChanged As System.EventHandler
    Public Event SiteIDChanged As System.EventHandler
    Public Event rNewChanged As System.EventHandler
    Public Event rChangeChanged As System.EventHandler

    'Allows a singleton datalcient class to be passed in
    'to save resources. 
    Private m_oDataClient As fenvibex.DataTools.CDataClientBase

    'Dictionary for the properties that have changed
    'and need to be updated in the database.
    Private m_UpdateHash As Hashtable

    'is new
    Private m_bIsNew As Boolean

    'IDatabaseObject (needed for cache) 
    Public ReadOnly Property UniqueIdentifier() As Integer Implements fenvibex.DataTools.IDatabaseObject.UniqueIdentifier
        Get
            ' Returns 0 until the row has been loaded or inserted, because only Load and Add
            ' assign HID. Clear resets it to 0.
            Return Me.HID
        End Get
    End Property

    'Reverts the cEmploymentHistory to the state it was in when it was loaded from database.
    Public Sub ReLoad() Implements IDatabaseObject.ReLoad
        ' A never-saved object has HID 0 and is left untouched. Otherwise the key is copied first,
        ' because Clear wipes m_iHID, and then the row is read again, dropping every pending edit.
        ' If the row is gone, Load fails and the object stays cleared and marked new.
        If Me.HID <> Nothing Then
            Dim iHID As Integer = Me.HID
            Me.Clear()
            Me.Load(iHID)
        End If
    End Sub

    ''' <summary>
    ''' Hashes the ToString text, so two instances with identical column values and HID get the same
    ''' code; the concurrency check in Update relies on this. It is declared Overloads rather than
    ''' Overrides, so a call through an Object reference, such as a Hashtable key lookup, still
    ''' reaches Object.GetHashCode.
    ''' </summary>
    Public Overloads Function GetHashCode() As Integer Implements fenvibex.DataTools.IDatabaseObject.GetHashCode
        Return Me.ToString.GetHashCode
    End Function

    ''' <summary>
    ''' Read-only because the key comes from the database: Load takes it from the row and Add takes
    ''' it from the insert.
    ''' </summary>
    Public ReadOnly Property HID As Integer
        Get
            Return m_iHID
        End Get
    End Property

    Public Property PersonID As Integer
        Get
            Return m_iPersonID
        End Get
        Set(ByVal Value As Integer)
            ' Every setter follows this pattern: skip if unchanged, store the value, upsert the
            ' column name and value into m_UpdateHash, then raise the event. The hash keeps only
            ' the latest value per key. Setting PersonID from 5 to 8 and then back to 5 leaves one
            ' entry, PersonID = 5, so HasChanges stays True and Update rewrites the same value.
            If m_iPersonID <> Value Then
                m_iPersonID = Value
                If Me.m_UpdateHash.ContainsKey("PersonID") Then
                    Me.m_UpdateHash("PersonID") = m_iPersonID
                Else
                    Me.m_UpdateHash.Add("PersonID", m_iPersonID)
                End If
                ' The event is raised after the hash is updated, so a handler that reads
                ' HasChanges already sees this edit.
                RaiseEvent PersonIDChanged(Me, New System.EventArgs())
            End If
        End Set
    End Property

    Public Property EmploymentID As Integer
        Get
            Return m_iEmploymentID
        End Get
        Set(ByVal Value As Integer)
            ' Like PersonID, an integer key. Setting it to 0 is recorded and written as 0 by
            ' Update, but an object still holding 0 when Add runs inserts Null.
            If m_iEmploymentID <> Value Then
                m_iEmploymentID = Value
                If Me.m_UpdateHash.ContainsKey("EmploymentID") Then
                    Me.m_UpdateHash("EmploymentID") = m_iEmploymentID
                Else
                    Me.m_UpdateHash.Add("EmploymentID", m_iEmploymentID)
                End If
                RaiseEvent EmploymentIDChanged(Me, New System.EventArgs())
            End If
        End Set
    End Property

    Public Property FromDate As Date
        Get
            Return m_dFromDate
        End Get
        Set(ByVal Value As Date)
            ' Date comparison uses the full value including the time, so assigning the same day
            ' with a different time of day counts as a change and is recorded.
            If m_dFromDate <> Value Then
                m_dFromDate = Value
                If Me.m_UpdateHash.ContainsKey("FromDate") Then
                    Me.m_UpdateHash("FromDate") = m_dFromDate
                Else
                    Me.m_UpdateHash.Add("FromDate", m_dFromDate)
                End If
                RaiseEvent FromDateChanged(Me, New System.EventArgs())
            End If
        End Set
    End Property

    Public Property ToDate As Date
        Get
            Return m_dToDate
        End Get
        Set(ByVal Value As Date)
            ' Assigning the default Date is recorded like any other value. Update writes a default
            ' Date as null, which is how a stored ToDate can be cleared.
            If m_dToDate <> Value Then
                m_dToDate = Value
                If Me.m_UpdateHash.ContainsKey("ToDate") Then
                    Me.m_UpdateHash("ToDate") = m_dToDate
                Else
                    Me.m_UpdateHash.Add("ToDate", m_dToDate)
                End If
                RaiseEvent ToDateChanged(Me, New System.EventArgs())
            End If
        End Set
    End Property

    Public Property Notes As String
        Get
            Return m_sNotes
        End Get
        Set(ByVal Value As String)
            ' VB string comparison treats Nothing and empty text as equal, so assigning Nothing to
            ' an empty Notes records nothing. Once a real edit to empty text is recorded, Update
            ' writes it as null.
            If m_sNotes <> Value Then
                m_sNotes = Value
                If Me.m_UpdateHash.ContainsKey("Notes") Then
                    Me.m_UpdateHash("Notes") = m_sNotes
                Else
                    Me.m_UpdateHash.Add("Notes", m_sNotes)
                End If
                RaiseEvent NotesChanged(Me, New System.EventArgs())
            End If
        End Set
    End Property

    Public Property UserID As Integer
        Get
            Return m_iUserID
        End Get
        Set(ByVal Value As Integer)
            ' UserID is also set by the second constructor, which clears the resulting hash entry
            ' so the value is not reported as a pending change.
            If m_iUserID <> Value Then
                m_iUserID = Value
                If Me.m_UpdateHash.ContainsKey("UserID") Then
                    Me.m_UpdateHash("UserID") = m_iUserID
                Else
                    Me.m_UpdateHash.Add("UserID", m_iUserID)
                End If
                RaiseEvent UserIDChanged(Me, New System.EventArgs())
            End If
        End Set
    End Property

    Public Property JobTitle As String
        Get
            Return m_sJobTitle
        End Get
        Set(ByVal Value As String)
            If m_sJobTitle <> Value Then
                m_sJobTitle = Value
                If Me.m_UpdateHash.ContainsKey("JobTitle") Then
                    Me.m_UpdateHash("JobTitle") = m_sJobTitle
                Else
                    Me.m_UpdateHash.Add("JobTitle", m_sJobTitle)
                End If
                RaiseEvent JobTitleChanged(Me, New System.EventArgs())
            End If
        End Set
    End Property

    Public Property TTY As String
        Get
            Return m_sTTY
        End Get
        Set(ByVal Value As String)
            ' Load passes the stored text through MakeNumeric before assigning it here, and does
            ' the same for CompanyPhone, Extension and CompanyFax. What this property holds after
            ' a load can therefore differ from the raw column text.
            If m_sTTY <> Value Then
                m_sTTY = Value
                If Me.m_UpdateHash.ContainsKey("TTY") Then
                    Me.m_UpdateHash("TTY") = m_sTTY
                Else
                    Me.m_UpdateHash.Add("TTY", m_sTTY)
                End If
                RaiseEvent TTYChanged(Me, New System.EventArgs())
            End If
        End Set
    End Property

    Public Property CompanyName As String
        Get
            Return m_sCompanyName
        End Get
        Set(ByVal Value As String)
            ' Because the setter compares before recording, re-entering the same company name
            ' leaves HasChanges and the events untouched.
            If m_sCompanyName <> Value Then
                m_sCompanyName = Value
                If Me.m_UpdateHash.ContainsKey("CompanyName") Then
                    Me.m_UpdateHash("CompanyName") = m_sCompanyName
                Else
                    Me.m_UpdateHash.Add("CompanyName", m_sCompanyName)
                End If
                RaiseEvent CompanyNameChanged(Me, New System.EventArgs())
            End If
        End Set
    End Property

    Public Property CompanyContact As String
        Get
            Return m_sCompanyContact
        End Get
        Set(ByVal Value As String)
            If m_sCompanyContact <> Value Then
                m_sCompanyContact = Value
                If Me.m_UpdateHash.ContainsKey("CompanyContact") Then
                    Me.m_UpdateHash("CompanyContact") = m_sCompanyContact
                Else
                    Me.m_UpdateHash.Add("CompanyContact", m_sCompanyContact)
                End If
                RaiseEvent CompanyContactChanged(Me, New System.EventArgs())
            End If
        End Set
    End Property

    Public Property CompanyPhone As String
        Get
            Return m_sCompanyPhone
        End Get
        Set(ByVal Value As String)
            If m_sCompanyPhone <> Value Then
                m_sCompanyPhone = Value
                If Me.m_UpdateHash.ContainsKey("CompanyPhone") Then
                    Me.m_UpdateHash("CompanyPhone") = m_sCompanyPhone
                Else
                    Me.m_UpdateHash.Add("CompanyPhone", m_sCompanyPhone)
                End If
                RaiseEvent CompanyPhoneChanged(Me, New System.EventArgs())
            End If
        End Set
    End Property

    Public Property Extension As String
        Get
            Return m_sExtension
        End Get
        Set(ByVal Value As String)
            If m_sExtension <> Value Then
                m_sExtension = Value
                If Me.m_UpdateHash.ContainsKey("Extension") Then
                    Me.m_UpdateHash("Extension") = m_sExtension
                Else
                    Me.m_UpdateHash.Add("Extension", m_sExtension)
                End If
                RaiseEvent ExtensionChanged(Me, New System.EventArgs())
            End If
        End Set
    End Property

    Public Property CompanyFax As String
        Get
            Return m_sCompanyFax
        End Get
        Set(ByVal Value As String)
            If m_sCompanyFax <> Value Then
                m_sCompanyFax = Value
                If Me.m_UpdateHash.ContainsKey("CompanyFax") Then
                    Me.m_UpdateHash("CompanyFax") = m_sCompanyFax
                Else
                    Me.m_UpdateHash.Add("CompanyFax", m_sCompanyFax)
                End If
                RaiseEvent CompanyFaxChanged(Me, New System.EventArgs())
            End If
        End Set
    End Property

    Public Property CompanyAddress As String
        Get
            Return m_sCompanyAddress
        End Get
        Set(ByVal Value As String)
            If m_sCompanyAddress <> Value Then
                m_sCompanyAddress = Value
                If Me.m_UpdateHash.ContainsKey("CompanyAddress") Then
                    Me.m_UpdateHash("CompanyAddress") = m_sCompanyAddress
                Else
                    Me.m_UpdateHash.Add("CompanyAddress", m_sCompanyAddress)
                End If
                RaiseEvent CompanyAddressChanged(Me, New System.EventArgs())
            End If
        End Set
    End Property

    Public Property CompanyCity As String
        Get
            Return m_sCompanyCity
        End Get
        Set(ByVal Value As String)
            If m_sCompanyCity <> Value Then
                m_sCompanyCity = Value
                If Me.m_UpdateHash.ContainsKey("CompanyCity") Then
                    Me.m_UpdateHash("CompanyCity") = m_sCompanyCity
                Else
                    Me.m_UpdateHash.Add("CompanyCity", m_sCompanyCity)
                End If
                RaiseEvent CompanyCityChanged(Me, New System.EventArgs())
            End If
        End Set
    End Property

    Public Property CompanyState As Integer
        Get
            Return m_iCompanyState
        End Get
        Set(ByVal Value As Integer)
            ' Held as an integer and written unquoted by Update. Add writes Null while it is still
            ' 0.
            If m_iCompanyState <> Value Then
                m_iCompanyState = Value
                If Me.m_UpdateHash.ContainsKey("CompanyState") Then
                    Me.m_UpdateHash("CompanyState") = m_iCompanyState
                Else
                    Me.m_UpdateHash.Add("CompanyState", m_iCompanyState)
                End If
                RaiseEvent CompanyStateChanged(Me, New System.EventArgs())
            End If
        End Set
    End Property

    Public Property CompanyZip As String
        Get
            Return m_sCompanyZip
        End Get
        Set(ByVal Value As String)
            ' Held as text, so leading zeros are kept. Update and Add pass it through
            ' CDataClientBase.Quote.
            If m_sCompanyZip <> Value Then
                m_sCompanyZip = Value
                If Me.m_UpdateHash.ContainsKey("CompanyZip") Then
                    Me.m_UpdateHash("CompanyZip") = m_sCompanyZip
                Else
                    Me.m_UpdateHash.Add("CompanyZip", m_sCompanyZip)
                End If
                RaiseEvent CompanyZipChanged(Me, New System.EventArgs())
            End If
        End Set
    End Property

    Public Property Email As String
        Get
            Return m_sEmail
        End Get
        Set(ByVal Value As String)
            If m_sEmail <> Value Then
                m_sEmail = Value
                If Me.m_UpdateHash.ContainsKey("Email") Then
                    Me.m_UpdateHash("Email") = m_sEmail
                Else
                    Me.m_UpdateHash.Add("Email", m_sEmail)
                End If
                RaiseEvent EmailChanged(Me, New System.EventArgs())
            End If
        End Set
    End Property

    Public Property JobCoaching As Boolean
        Get
            Return m_bJobCoaching
        End Get
        Set(ByVal Value As Boolean)
            ' Booleans start False, so setting False on a fresh or cleared object records nothing.
            ' Add writes 0 for a False value either way.
            If m_bJobCoaching <> Value Then
                m_bJobCoaching = Value
                If Me.m_UpdateHash.ContainsKey("JobCoaching") Then
                    Me.m_UpdateHash("JobCoaching") = m_bJobCoaching
                Else
                    Me.m_UpdateHash.Add("JobCoaching", m_bJobCoaching)
                End If
                RaiseEvent JobCoachingChanged(Me, New System.EventArgs())
            End If
        End Set
    End Property

    Public Property WeeklySalary As Decimal
        Get
            Return m_dWeeklySalary
        End Get
        Set(ByVal Value As Decimal)
            ' Update formats decimals with the invariant culture, so 312.5 is written as 312.5
            ' even where the local culture uses a comma as the decimal separator.
            If m_dWeeklySalary <> Value Then
                m_dWeeklySalary = Value
                If Me.m_UpdateHash.ContainsKey("WeeklySalary") Then
                    Me.m_UpdateHash("WeeklySalary") = m_dWeeklySalary
                Else
                    Me.m_UpdateHash.Add("WeeklySalary", m_dWeeklySalary)
                End If
                RaiseEvent WeeklySalaryChanged(Me, New System.EventArgs())
            End If
        End Set
    End Property

    Public Property HourlyRate As Decimal
        Get
            Return m_dHourlyRate
        End Get
        Set(ByVal Value As Decimal)
            If m_dHourlyRate <> Value Then
                m_dHourlyRate = Value
                If Me.m_UpdateHash.ContainsKey("HourlyRate") Then
                    Me.m_UpdateHash("HourlyRate") = m_dHourlyRate
                Else
                    Me.m_UpdateHash.Add("HourlyRate", m_dHourlyRate)
                End If
                RaiseEvent HourlyRateChanged(Me, New System.EventArgs())
            End If
        End Set
    End Property

    Public Property DOT_Code As String
        Get
            Return m_sDOT_Code
        End Get
        Set(ByVal Value As String)
            If m_sDOT_Code <> Value Then
                m_sDOT_Code = Value
                ' The hash key carries square brackets because the column name contains a space.
                ' Update pastes keys into the SQL exactly as they are, so the brackets are what
                ' make the statement read [DOT Code] = .... Load reads the same column as "DOT
                ' Code" without brackets, since that is a reader field name.
                If Me.m_UpdateHash.ContainsKey("[DOT Code]") Then
                    Me.m_UpdateHash("[DOT Code]") = m_sDOT_Code
                Else
                    Me.m_UpdateHash.Add("[DOT Code]", m_sDOT_Code)
                End If
                RaiseEvent DOT_CodeChanged(Me, New System.EventArgs())
            End If
        End Set
    End Property

    Public Property AvgHoursWkd As Integer
        Get
            Return m_iAvgHoursWkd
        End Get
        Set(ByVal Value As Integer)
            ' Integer column. Like the other numeric setters, it records 0 as a real value, which
            ' Update writes as 0.
            If m_iAvgHoursWkd <> Value Then
                m_iAvgHoursWkd = Value
                If Me.m_UpdateHash.ContainsKey("AvgHoursWkd") Then
                    Me.m_UpdateHash("AvgHoursWkd") = m_iAvgHoursWkd
                Else
                    Me.m_UpdateHash.Add("AvgHoursWkd", m_iAvgHoursWkd)
                End If
                RaiseEvent AvgHoursWkdChanged(Me, New System.EventArgs())
            End If
        End Set
    End Property

    Public Property GrantId As Integer
        Get
            Return m_iGrantId
        End Get
        Set(ByVal Value As Integer)
            If m_iGrantId <> Value Then
                m_iGrantId = Value
                If Me.m_UpdateHash.ContainsKey("GrantId") Then
                    Me.m_UpdateHash("GrantId") = m_iGrantId
                Else
                    Me.m_UpdateHash.Add("GrantId", m_iGrantId)
                End If
                RaiseEvent GrantIdChanged(Me, New System.EventArgs())
            End If
        End Set
    End Property

    Public Property DOLCodeID As Integer
        Get
            Return m_iDOLCodeID
        End Get
        Set(ByVal Value As Integer)
            If m_iDOLCodeID <> Value Then
                m_iDOLCodeID = Value
                If Me.m_UpdateHash.ContainsKey("DOLCodeID") Then
                    Me.m_UpdateHash("DOLCodeID") = m_iDOLCodeID
                Else
                    Me.m_UpdateHash.Add("DOLCodeID", m_iDOLCodeID)
                End If
                RaiseEvent DOLCodeIDChanged(Me, New System.EventArgs())
            End If
        End Set
    End Property

    Public Property SixMos As Boolean
        Get
            Return m_bSixMos
        End Get
        Set(ByVal Value As Boolean)
            If m_bSixMos <> Value Then
                m_bSixMos = Value
                If Me.m_UpdateHash.ContainsKey("SixMos") Then
                    Me.m_UpdateHash("SixMos") = m_bSixMos
                Else
                    Me.m_UpdateHash.Add("SixMos", m_bSixMos)
                End If
                RaiseEvent SixMosChanged(Me, New System.EventArgs())
            End If
        End Set
    End Property

    Public Property AvgWagePrior As Decimal
        Get
            Return m_dAvgWagePrior
        End Get
        Set(ByVal Value As Decimal)
            ' Decimal column. It shares the invariant-culture formatting in Update and the
            ' 0-becomes-Null rule in Add.
            If m_dAvgWagePrior <> Value Then
                m_dAvgWagePrior = Value
                If Me.m_UpdateHash.ContainsKey("AvgWagePrior") Then
                    Me.m_UpdateHash("AvgWagePrior") = m_dAvgWagePrior
                Else
                    Me.m_UpdateHash.Add("AvgWagePrior", m_dAvgWagePrior)
                End If
                RaiseEvent AvgWagePriorChanged(Me, New System.EventArgs())
            End If
        End Set
    End Property

    Public Property Dislocated As Boolean
        Get
            Return m_bDislocated
        End Get
        Set(ByVal Value As Boolean)
            If m_bDislocated <> Value Then
                m_bDislocated = Value
                If Me.m_UpdateHash.ContainsKey("Dislocated") Then
                    Me.m_UpdateHash("Dislocated") = m_bDislocated
                Else
                    Me.m_UpdateHash.Add("Dislocated", m_bDislocated)
                End If
                RaiseEvent DislocatedChanged(Me, New System.EventArgs())
            End If
        End Set
    End Property

    Public Property StatusID As Integer
        Get
            Return m_iStatusID
        End Get
        Set(ByVal Value As Integer)
            If m_iStatusID <> Value Then
                m_iStatusID = Value
                If Me.m_UpdateHash.ContainsKey("StatusID") Then
                    Me.m_UpdateHash("StatusID") = m_iStatusID
                Else
                    Me.m_UpdateHash.Add("StatusID", m_iStatusID)
                End If
                RaiseEvent StatusIDChanged(Me, New System.EventArgs())
            End If
        End Set
    End Property

    Public Property TicketToWork As Boolean
        Get
            Return m_bTicketToWork
        End Get
        Set(ByVal Value As Boolean)
            If m_bTicketToWork <> Value Then
                m_bTicketToWork = Value
                If Me.m_UpdateHash.ContainsKey("TicketToWork") Then
                    Me.m_UpdateHash("TicketToWork") = m_bTicketToWork
                Else
                    Me.m_UpdateHash.Add("TicketToWork", m_bTicketToWork)
                End If
                RaiseEvent TicketToWorkChanged(Me, New System.EventArgs())
            End If
        End Set
    End Property

    Public Property PursueEduc As Boolean
        Get
            Return m_bPursueEduc
        End Get
        Set(ByVal Value As Boolean)
            If m_bPursueEduc <> Value Then
                m_bPursueEduc = Value
                If Me.m_UpdateHash.ContainsKey("PursueEduc") Then
                    Me.m_UpdateHash("PursueEduc") = m_bPursueEduc
                Else
                    Me.m_UpdateHash.Add("PursueEduc", m_bPursueEduc)
                End If
                RaiseEvent PursueEducChanged(Me, New System.EventArgs())
            End If
        End Set
    End Property

    Public Property SiteID As Integer
        Get
            Return m_iSiteID
        End Get
        Set(ByVal Value As Integer)
            If m_iSiteID <> Value Then
                m_iSiteID = Value
                If Me.m_UpdateHash.ContainsKey("SiteID") Then
                    Me.m_UpdateHash("SiteID") = m_iSiteID
                Else
                    Me.m_UpdateHash.Add("SiteID", m_iSiteID)
                End If
                RaiseEvent SiteIDChanged(Me, New System.EventArgs())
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
                If Me.m_UpdateHash.ContainsKey("rNew") Then
                    Me.m_UpdateHash("rNew") = m_brNew
                Else
                    Me.m_UpdateHash.Add("rNew", m_brNew)
                End If
                RaiseEvent rNewChanged(Me, New System.EventArgs())
            End If
        End Set
    End Property

    Public Property rChange As Boolean
        Get
            Return m_brChange
        End Get
        Set(ByVal Value As Boolean)
            ' When Update sets this on a replica row, the assignment goes through this setter, so
            ' the flag joins m_UpdateHash before the UPDATE text is built. If it is already True,
            ' no entry is added; the other pending edits still carry the statement.
            If m_brChange <> Value Then
                m_brChange = Value
                If Me.m_UpdateHash.ContainsKey("rChange") Then
                    Me.m_UpdateHash("rChange") = m_brChange
                Else
                    Me.m_UpdateHash.Add("rChange", m_brChange)
                End If
                RaiseEvent rChangeChanged(Me, New System.EventArgs())
            End If
        End Set
    End Property

    'IDatabaseObject (needed for cache)
    Public ReadOnly Property IsNew As Boolean Implements fenvibex.DataTools.IDatabaseObject.IsNew
        Get
            ' True after construction, Clear and Delete. False after a successful Load, Add or
            ' Update. A Load that finds no row leaves it True, because Load calls Clear first.
            Return m_bIsNew
        End Get
    End Property

    'Returns whether the object has changes not yet saved to
    'the database.
    Public ReadOnly Property HasChanges As Boolean Implements fenvibex.DataTools.IDatabaseObject.HasChanges
        Get
            ' Count compared with Nothing means a comparison with 0. This turns True as soon as
            ' any setter records an entry and stays True until Load, Add or a successful Update
            ' clears the hash.
            Return (m_UpdateHash.Count <> Nothing)
        End Get
    End Property

    Public Sub New(ByRef _oDataClient As fenvibex.DataTools.CDataClientBase, ByRef _bIsReplica As Boolean)
        ' The data client is only stored here. Every later query, including those made by the
        ' temporary copies in Update and Add, goes through this same instance.
        m_oDataClient = _oDataClient
        m_UpdateHash = New Hashtable()
        m_bIsReplica = _bIsReplica
        m_bIsNew = True
        m_UpdateHash.Clear()
    End Sub

    'Overloaded constructor inserts key fields
    Public Sub New(ByRef _oDataClient As fenvibex.DataTools.CDataClientBase, ByRef _bIsReplica As Boolean, _iPersonID As Integer, _iUserID As Integer)
        m_oDataClient = _oDataClient
        ' The hash must exist before PersonID and UserID are assigned below, since their setters
        ' write into it.
        m_UpdateHash = New Hashtable()
        ' Assigned through the setters, which record them and raise events that no handler can
        ' have subscribed to yet. Add still inserts these values because it writes every field,
        ' not only the recorded ones.
        Me.PersonID = _iPersonID
        Me.UserID = _iUserID
        m_bIsReplica = _bIsReplica
        m_bIsNew = True
        ' Clearing after the assignments leaves HasChanges False, so Update does nothing until
        ' another property is set.
        m_UpdateHash.Clear()
    End Sub


    'Load row from database based on primary key.
    Public Function Load(ByVal _HID As Integer) As Boolean Implements IDatabaseObject.Load
        ' Returns False when no row has this HID, leaving the object cleared and new. Database
        ' errors propagate to the caller.
        Load = False
        Dim sSQL As String
        Dim oReader As IDataReader = Nothing
        Try
            ' Clear runs first so that columns which are NULL in the row keep their empty defaults
            ' instead of values from a previously loaded record.
            Clear()

            ' _HID is an Integer, so the concatenated criterion can only be a number.
            sSQL = "SELECT * FROM [Employment History] WHERE HID= " & _HID
            oReader = Me.m_oDataClient.ExecuteReader(sSQL)

            If oReader.Read Then
                ' HID is written to the field because the property is read-only. The other columns
                ' go through their setters, which fill m_UpdateHash and raise events until the
                ' hash is cleared below.
                If Not IsDBNull(oReader("HID")) Then m_iHID = CInt(oReader("HID"))
                If Not IsDBNull(oReader("PersonID")) Then Me.PersonID = CInt(oReader("PersonID"))
                If Not IsDBNull(oReader("EmploymentID")) Then Me.EmploymentID = CInt(oReader("EmploymentID"))
                If Not IsDBNull(oReader("FromDate")) Then Me.FromDate = CDate(oReader("FromDate"))
                If Not IsDBNull(oReader("ToDate")) Then Me.ToDate = CDate(oReader("ToDate"))
                If Not IsDBNull(oReader("Notes")) Then Me.Notes = CStr(oReader("Notes"))
                If Not IsDBNull(oReader("UserID")) Then Me.UserID = CInt(oReader("UserID"))
                If Not IsDBNull(oReader("JobTitle")) Then Me.JobTitle = CStr(oReader("JobTitle"))
                If Not IsDBNull(oReader("TTY")) Then Me.TTY = MakeNumeric(CStr(oReader("TTY")))
                If Not IsDBNull(oReader("CompanyName")) Then Me.CompanyName = CStr(oReader("CompanyName"))
                If Not IsDBNull(oReader("CompanyContact")) Then Me.CompanyContact = CStr(oReader("CompanyContact"))
                If Not IsDBNull(oReader("CompanyPhone")) Then Me.CompanyPhone = MakeNumeric(CStr(oReader("CompanyPhone")))
                If Not IsDBNull(oReader("Extension")) Then Me.Extension = MakeNumeric(CStr(oReader("Extension")))
                If Not IsDBNull(oReader("CompanyFax")) Then Me.CompanyFax = MakeNumeric(CStr(oReader("CompanyFax")))
                If Not IsDBNull(oReader("CompanyAddress")) Then Me.CompanyAddress = CStr(oReader("CompanyAddress"))
                If Not IsDBNull(oReader("CompanyCity")) Then Me.CompanyCity = CStr(oReader("CompanyCity"))
                If Not IsDBNull(oReader("CompanyState")) Then Me.CompanyState = CInt(oReader("CompanyState"))
                If Not IsDBNull(oReader("CompanyZip")) Then Me.CompanyZip = CStr(oReader("CompanyZip"))
                If Not IsDBNull(oReader("Email")) Then Me.Email = CStr(oReader("Email"))
                If Not IsDBNull(oReader("JobCoaching")) Then Me.JobCoaching = CBool(oReader("JobCoaching"))
                If Not IsDBNull(oReader("WeeklySalary")) Then Me.WeeklySalary = CDec(oReader("WeeklySalary"))
                If Not IsDBNull(oReader("HourlyRate")) Then Me.HourlyRate = CDec(oReader("HourlyRate"))
                If Not IsDBNull(oReader("DOT Code")) Then Me.DOT_Code = CStr(oReader("DOT Code"))
                If Not IsDBNull(oReader("AvgHoursWkd")) Then Me.AvgHoursWkd = CInt(oReader("AvgHoursWkd"))
                If Not IsDBNull(oReader("GrantId")) Then Me.GrantId = CInt(oReader("GrantId"))
                If Not IsDBNull(oReader("DOLCodeID")) Then Me.DOLCodeID = CInt(oReader("DOLCodeID"))
                If Not IsDBNull(oReader("SixMos")) Then Me.SixMos = CBool(oReader("SixMos"))
                If Not IsDBNull(oReader("AvgWagePrior")) Then Me.AvgWagePrior = CDec(oReader("AvgWagePrior"))
                If Not IsDBNull(oReader("Dislocated")) Then Me.Dislocated = CBool(oReader("Dislocated"))
                If Not IsDBNull(oReader("StatusID")) Then Me.StatusID = CInt(oReader("StatusID"))
                If Not IsDBNull(oReader("TicketToWork")) Then Me.TicketToWork = CBool(oReader("TicketToWork"))
                If Not IsDBNull(oReader("PursueEduc")) Then Me.PursueEduc = CBool(oReader("PursueEduc"))
                If Not IsDBNull(oReader("SiteID")) Then Me.SiteID = CInt(oReader("SiteID"))
                If Not IsDBNull(oReader("rNew")) Then Me.rNew = CBool(oReader("rNew"))
                If Not IsDBNull(oReader("rChange")) Then Me.rChange = CBool(oReader("rChange"))

                ' Clearing after all assignments turns the loaded values into the baseline with no
                ' pending changes.
                m_UpdateHash.Clear()
                ' The snapshot is taken only now, from the fully populated object, so a later Load
                ' of the same unchanged row produces the same hash.
                m_OriginalHashCode = Me.ToString.GetHashCode
                m_bIsNew = False
                Load = True
            End If
        Catch exc As Exception
            Throw exc
        Finally
            ' Runs on success, on an empty result and on error, so no open reader is left behind
            ' when Load returns or throws.
            If oReader IsNot Nothing AndAlso Not oReader.IsClosed Then oReader.Close()
            oReader = Nothing
        End Try
    End Function

    Public Overrides Function ToString() As String Implements fenvibex.DataTools.IDatabaseObject.ToString
        ' Lists every column in a fixed order. GetHashCode and the concurrency snapshot are built
        ' from this text, so a column added to the class must also be appended here; otherwise
        ' changes to that column made by others would go unnoticed by Update.
        Dim sString As New System.Text.StringBuilder("GARVADOR.Core::cEmploymentHistory" & System.Environment.NewLine)
        ' HID is included, so two rows with equal columns but different keys produce different
        ' text and hashes.
        sString.Append("HID: " & Me.HID & System.Environment.NewLine)
        sString.Append("PersonID: " & Me.PersonID & System.Environment.NewLine)
        sString.Append("EmploymentID: " & Me.EmploymentID & System.Environment.NewLine)
        ' Dates and decimals use the current culture's default formatting. Both sides of the
        ' Update check are formatted in the same process, so they match for equal values.
        sString.Append("FromDate: " & Me.FromDate & System.Environment.NewLine)
        sString.Append("ToDate: " & Me.ToDate & System.Environment.NewLine)
        sString.Append("Notes: " & Me.Notes & System.Environment.NewLine)
        sString.Append("UserID: " & Me.UserID & System.Environment.NewLine)
        sString.Append("JobTitle: " & Me.JobTitle & System.Environment.NewLine)
        sString.Append("TTY: " & Me.TTY & System.Environment.NewLine)
        sString.Append("CompanyName: " & Me.CompanyName & System.Environment.NewLine)
        sString.Append("CompanyContact: " & Me.CompanyContact & System.Environment.NewLine)
        sString.Append("CompanyPhone: " & Me.CompanyPhone & System.Environment.NewLine)
        sString.Append("Extension: " & Me.Extension & System.Environment.NewLine)
        sString.Append("CompanyFax: " & Me.CompanyFax & System.Environment.NewLine)
        sString.Append("CompanyAddress: " & Me.CompanyAddress & System.Environment.NewLine)
        sString.Append("CompanyCity: " & Me.CompanyCity & System.Environment.NewLine)
        sString.Append("CompanyState: " & Me.CompanyState & System.Environment.NewLine)
        sString.Append("CompanyZip: " & Me.CompanyZip & System.Environment.NewLine)
        sString.Append("Email: " & Me.Email & System.Environment.NewLine)
        sString.Append("JobCoaching: " & Me.JobCoaching & System.Environment.NewLine)
        sString.Append("WeeklySalary: " & Me.WeeklySalary & System.Environment.NewLine)
        sString.Append("HourlyRate: " & Me.HourlyRate & System.Environment.NewLine)
        sString.Append("DOT Code: " & Me.DOT_Code & System.Environment.NewLine)
        sString.Append("AvgHoursWkd: " & Me.AvgHoursWkd & System.Environment.NewLine)
        sString.Append("GrantId: " & Me.GrantId & System.Environment.NewLine)
        sString.Append("DOLCodeID: " & Me.DOLCodeID & System.Environment.NewLine)
        sString.Append("SixMos: " & Me.SixMos & System.Environment.NewLine)
        sString.Append("AvgWagePrior: " & Me.AvgWagePrior & System.Environment.NewLine)
        sString.Append("Dislocated: " & Me.Dislocated & System.Environment.NewLine)
        sString.Append("StatusID: " & Me.StatusID & System.Environment.NewLine)
        sString.Append("TicketToWork: " & Me.TicketToWork & System.Environment.NewLine)
        sString.Append("PursueEduc: " & Me.PursueEduc & System.Environment.NewLine)
        sString.Append("SiteID: " & Me.SiteID & System.Environment.NewLine)
        sString.Append("rNew: " & Me.rNew & System.Environment.NewLine)
        sString.Append("rChange: " & Me.rChange & System.Environment.NewLine)
        Return sString.ToString
    End Function

    ''' <summary>
    ''' Resets every field directly rather than through the setters, so no Changed events fire and
    ''' nothing is recorded. HID becomes 0, which makes ReLoad do nothing until a new Load or Add.
    ''' </summary>
    Public Sub Clear() Implements IDatabaseObject.Clear
        If m_UpdateHash.Count > 0 Then m_UpdateHash.Clear()

        m_OriginalHashCode = Nothing

        m_iHID = Nothing
        m_iPersonID = Nothing
        m_iEmploymentID = Nothing
        m_dFromDate = Nothing
        m_dToDate = Nothing
        m_sNotes = ""
        m_iUserID = Nothing
        m_sJobTitle = ""
        m_sTTY = ""
        m_sCompanyName = ""
        m_sCompanyContact = ""
        m_sCompanyPhone = ""
        m_sExtension = ""
        m_sCompanyFax = ""
        m_sCompanyAddress = ""
        m_sCompanyCity = ""
        m_iCompanyState = Nothing
        m_sCompanyZip = ""
        m_sEmail = ""
        m_bJobCoaching = Nothing
        m_dWeeklySalary = Nothing
        m_dHourlyRate = Nothing
        m_sDOT_Code = ""
        m_iAvgHoursWkd = Nothing
        m_iGrantId = Nothing
        m_iDOLCodeID = Nothing
        m_bSixMos = Nothing
        m_dAvgWagePrior = Nothing
        m_bDislocated = Nothing
        m_iStatusID = Nothing
        m_bTicketToWork = Nothing
        m_bPursueEduc = Nothing
        m_iSiteID = Nothing
        m_brNew = Nothing
        m_brChange = Nothing

        m_bIsNew = True
    End Sub

    'Writes the changed attributes to the database as an update of the existing row.
    'Returns true if successful.
    Public Function Update(Optional ByVal CheckForDifferences As Boolean = True) As Boolean Implements IDatabaseObject.Update
        ' Returns False without touching the database when nothing is pending.
        Update = False
        If HasChanges Then
            ' With CheckForDifferences, a second instance loads the current row and its hash is
            ' compared with the snapshot. Example: after Load the snapshot is H. If someone else
            ' then saves a new JobTitle, the fresh copy's text, and so its hash, differ from H,
            ' and the exception is thrown before anything is written. Pass False to skip the
            ' check.
            If CheckForDifferences Then
                Dim oInstance As New cEmploymentHistory(m_oDataClient, m_bIsReplica)
                oInstance.Load(m_iHID)
                If oInstance.GetHashCode <> m_OriginalHashCode Then
                    Throw New fenvibex.DataTools.UnderlyingDataHasChangedException()
                End If
            End If
            Try
                ' This runs after the check and before the SQL is built. On a replica row not yet
                ' flagged as new, the rChange flag is therefore written by this same statement. It
                ' stays set on the object even if the write below fails.
                If (m_bIsReplica = True) AndAlso (m_brNew = False) Then rChange = True

                Dim sSQL As String
                ' Hashtable enumeration order is not defined, so the SET list can come out in any
                ' order. Each entry is a separate assignment, so the order does not matter.
                Dim enumerator As System.Collections.IDictionaryEnumerator = m_UpdateHash.GetEnumerator()
                sSQL = "UPDATE [Employment History] SET "
                While enumerator.MoveNext
                    ' The value's runtime type picks the SQL form. Example: Notes "" gives Notes =
                    ' null, JobTitle "Clerk" gives JobTitle = the text returned by Quote, and
                    ' HourlyRate 12.5 gives HourlyRate = 12.5.
                    If TypeOf enumerator.Value Is String Then
                        If CStr(enumerator.Value) = String.Empty Then
                            sSQL = sSQL & enumerator.Key & " = null, "
                        Else
                            sSQL = sSQL & enumerator.Key & " = " & CDataClientBase.Quote(CStr(enumerator.Value)) & ", "
                        End If
                    ElseIf IsNumeric(enumerator.Value) Then
                        ' Integers and decimals are written unquoted with the invariant culture.
                        ' Unlike in Add, a value of 0 is written here as 0, not null.
                        sSQL = sSQL & enumerator.Key & " = " & Convert.ToString(enumerator.Value, System.Globalization.CultureInfo.InvariantCulture) & ", "
                    ElseIf IsDate(enumerator.Value) Then
                        ' A default Date is written as null; any other date goes through the data
                        ' client's FormatDate.
                        If (enumerator.Value = Nothing) OrElse (enumerator.Value = CType(Nothing, Date)) Then
                            sSQL = sSQL & enumerator.Key & " = null, "
                        Else
                            sSQL = sSQL & enumerator.Key & " = " & m_oDataClient.FormatDate(enumerator.Value) & ", "
                        End If
                    ElseIf (enumerator.Key = "Notes" AndAlso enumerator.Value = "") OrElse TryCast(enumerator.Value, String) = String.Empty Then
                        sSQL = sSQL & enumerator.Key & " = null, "
                    Else
                        sSQL = sSQL & enumerator.Key & " = " & CDataClientBase.Quote(CStr(enumerator.Value)) & ", "
                    End If
                End While
                ' Drops the final ", " left by the loop. The hash cannot be empty here because
                ' HasChanges was checked above.
                sSQL = sSQL.Remove(sSQL.Length - 2, 2)
                ' The HID from the last Load or Add identifies the row to change.
                sSQL = sSQL & " WHERE HID=" & m_iHID
                m_oDataClient.ExecuteNonQuery(sSQL)

                ' Once written, the pending changes are dropped and the snapshot is retaken from
                ' the stored row as Load presents it. A later Update then compares the row against
                ' the values just saved. If no row exists, the changes are kept and False is returned.
                Dim oSaved As New cEmploymentHistory(m_oDataClient, m_bIsReplica)
                If Not oSaved.Load(m_iHID) Then Exit Function
                m_UpdateHash.Clear()
                m_OriginalHashCode = oSaved.GetHashCode

                ' A successful Update also marks the object as not new.
                m_bIsNew = False

                Update = True
            Catch exc As Exception
                Throw exc
            End Try
        End If
    End Function

    'Deletes row from database using the primary key as criteria.
    'Returns true if successful.
    Public Function Delete() As Boolean Implements IDatabaseObject.Delete
        ' Deletes by the current HID but keeps every field value, HID included, and leaves
        ' m_UpdateHash as it was. Only IsNew turns True, so a later Add would insert the same
        ' values as a new row with a new HID.
        Delete = False
        Try
            Dim sSQL As String
            ' HID is an Integer, so the statement holds only a number. An object that was never
            ' saved still has HID 0, and the statement targets HID = 0.
            sSQL = "DELETE FROM [Employment History] WHERE HID = " & m_iHID
            m_oDataClient.ExecuteNonQuery(sSQL)
            m_bIsNew = True
            Delete = True
        Catch exc As Exception
            Throw exc
        End Try
    End Function

    'Writes the attributes as a new row in the database regardless if
    'it's an update to an existing instance or a new instance.
    'Returns true if successful.
    Public Function Add() As Boolean Implements IDatabaseObject.Add
        ' Inserts every column, not only those in m_UpdateHash, so it works for objects built with
        ' either constructor and never loaded.
        Add = False
        Try
            ' Set through the setter before the SQL is built, so the INSERT below carries rNew as
            ' True for replicas.
            If (m_bIsReplica = True) Then rNew = True

            Dim sSQL As String
            ' HID is left out of the column list. The database supplies it, and it is read back
            ' with the insert.
            sSQL = "INSERT INTO [Employment History] (" & _
                "PersonID, " & _
                "EmploymentID, " & _
                "FromDate, " & _
                "ToDate, " & _
                "Notes, " & _
                "UserID, " & _
                "JobTitle, " & _
                "TTY, " & _
                "CompanyName, " & _
                "CompanyContact, " & _
                "CompanyPhone, " & _
                "Extension, " & _
                "CompanyFax, " & _
                "CompanyAddress, " & _
                "CompanyCity, " & _
                "CompanyState, " & _
                "CompanyZip, " & _
                "Email, " & _
                "JobCoaching, " & _
                "WeeklySalary, " & _
                "HourlyRate, " & _
                "[DOT Code], " & _
                "AvgHoursWkd, " & _
                "GrantId, " & _
                "DOLCodeID, " & _
                "SixMos, " & _
                "AvgWagePrior, " & _
                "Dislocated, " & _
                "StatusID, " & _
                "TicketToWork, " & _
                "PursueEduc, " & _
                "SiteID, " & _
                "rNew, " & _
                "rChange, " & _
                ""
            ' The column list here and the VALUES list below must stay in the same order, one
            ' value per column. Both end with a trailing ", " that is cut off here and at the
            ' matching Remove after VALUES.
            sSQL = sSQL.Remove(sSQL.Length - 2, 2)
            ' Each value is chosen by IIf against the field's default: 0, empty text, the default
            ' Date and a zero decimal become Null, and False becomes 0. Example: GrantId 0 gives
            ' Null, GrantId 7 gives 7, and HourlyRate 12.5 gives 12.5 through the invariant
            ' culture. IIf evaluates both of its branches, so Quote and FormatDate run even when
            ' Null is the one chosen.
            sSQL = sSQL & ") " & _
                "VALUES (" & _
                IIf(m_iPersonID <> Nothing, m_iPersonID, "Null") & ", " & _
                IIf(m_iEmploymentID <> Nothing, m_iEmploymentID, "Null") & ", " & _
                IIf(m_dFromDate <> Nothing, m_oDataClient.FormatDate(m_dFromDate, False), "Null") & ", " & _
                IIf(m_dToDate <> Nothing, m_oDataClient.FormatDate(m_dToDate, False), "Null") & ", " & _
                IIf(m_sNotes <> Nothing, CDataClientBase.Quote(m_sNotes), "Null") & ", " & _
                IIf(m_iUserID <> Nothing, m_iUserID, "Null") & ", " & _
                IIf(m_sJobTitle <> Nothing, CDataClientBase.Quote(m_sJobTitle), "Null") & ", " & _
                IIf(m_sTTY <> Nothing, CDataClientBase.Quote(m_sTTY), "Null") & ", " & _
                IIf(m_sCompanyName <> Nothing, CDataClientBase.Quote(m_sCompanyName), "Null") & ", " & _
                IIf(m_sCompanyContact <> Nothing, CDataClientBase.Quote(m_sCompanyContact), "Null") & ", " & _
                IIf(m_sCompanyPhone <> Nothing, CDataClientBase.Quote(m_sCompanyPhone), "Null") & ", " & _
                IIf(m_sExtension <> Nothing, CDataClientBase.Quote(m_sExtension), "Null") & ", " & _
                IIf(m_sCompanyFax <> Nothing, CDataClientBase.Quote(m_sCompanyFax), "Null") & ", " & _
                IIf(m_sCompanyAddress <> Nothing, CDataClientBase.Quote(m_sCompanyAddress), "Null") & ", " & _
                IIf(m_sCompanyCity <> Nothing, CDataClientBase.Quote(m_sCompanyCity), "Null") & ", " & _
                IIf(m_iCompanyState <> Nothing, m_iCompanyState, "Null") & ", " & _
                IIf(m_sCompanyZip <> Nothing, CDataClientBase.Quote(m_sCompanyZip), "Null") & ", " & _
                IIf(m_sEmail <> Nothing, CDataClientBase.Quote(m_sEmail), "Null") & ", " & _
                IIf(m_bJobCoaching <> Nothing, m_bJobCoaching, "0") & ", " & _
                IIf(m_dWeeklySalary <> Nothing, Convert.ToString(m_dWeeklySalary, System.Globalization.CultureInfo.InvariantCulture), "Null") & ", " & _
                IIf(m_dHourlyRate <> Nothing, Convert.ToString(m_dHourlyRate, System.Globalization.CultureInfo.InvariantCulture), "Null") & ", " & _
                IIf(m_sDOT_Code <> Nothing, CDataClientBase.Quote(m_sDOT_Code), "Null") & ", " & _
                IIf(m_iAvgHoursWkd <> Nothing, m_iAvgHoursWkd, "Null") & ", " & _
                IIf(m_iGrantId <> Nothing, m_iGrantId, "Null") & ", " & _
                IIf(m_iDOLCodeID <> Nothing, m_iDOLCodeID, "Null") & ", " & _
                IIf(m_bSixMos <> Nothing, m_bSixMos, "0") & ", " & _
                IIf(m_dAvgWagePrior <> Nothing, Convert.ToString(m_dAvgWagePrior, System.Globalization.CultureInfo.InvariantCulture), "Null") & ", " & _
                IIf(m_bDislocated <> Nothing, m_bDislocated, "0") & ", " & _
                IIf(m_iStatusID <> Nothing, m_iStatusID, "Null") & ", " & _
                IIf(m_bTicketToWork <> Nothing, m_bTicketToWork, "0") & ", " & _
                IIf(m_bPursueEduc <> Nothing, m_bPursueEduc, "0") & ", " & _
                IIf(m_iSiteID <> Nothing, m_iSiteID, "Null") & ", " & _
                IIf(m_brNew <> Nothing, m_brNew, "0") & ", " & _
                IIf(m_brChange <> Nothing, m_brChange, "0") & ", " & _
                ""
            sSQL = sSQL.Remove(sSQL.Length - 2, 2)
            ' Closes the VALUES list after its trailing separator has been removed.
            sSQL = sSQL & ")"
            ' m_iHID is read back with the insert, so another user's new row is never taken for it.
            m_iHID = CInt(m_oDataClient.ExecuteInsert(sSQL))

            ' Set only after the insert has returned a key. If the insert throws, IsNew and HID
            ' keep their earlier values.
            m_bIsNew = False

            ' A successful insert leaves no pending changes and a fresh snapshot, taken from the stored
            ' row as Load presents it, so an Update that follows compares against the inserted values.
            Dim oSaved As New cEmploymentHistory(m_oDataClient, m_bIsReplica)
            ' The result of Load is not checked here, unlike in Update. The snapshot below is
            ' simply the hash of whatever this copy holds afterwards.
            oSaved.Load(m_iHID)
            m_UpdateHash.Clear()
            m_OriginalHashCode = oSaved.GetHashCode

            Add = True
        Catch exc As Exception
            Throw exc
        End Try
    End Function

End Class
