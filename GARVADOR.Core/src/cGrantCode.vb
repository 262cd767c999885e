''' <summary>
''' The cGrantCode object.
''' </summary>
Public Class cGrantCode
    Implements fenvibex.DataTools.IDatabaseObject

#Region "Member Variables "

    ''' <summary>
    ''' Hash of the ToString text, taken right after a load or a successful save. Update compares a
    ''' fresh copy from the database against it to detect that the row changed in between. Zero
    ''' means no snapshot has been taken yet.
    ''' </summary>
    Private m_OriginalHashCode As Integer = 0

    'Primary Key
    Private m_iGrantID As Integer = 0
    ''' <summary>
    ''' Key the row is currently stored under in the table. It stays 0 until Load, Add or Update
    ''' succeeds. Every WHERE clause uses it, so GrantID can be changed in memory while the old row
    ''' is still the one addressed.
    ''' </summary>
    Private m_iGrantIDOriginal As Integer = 0
    ''' <summary>
    ''' String fields start as "", and Add writes "" to the database as Null.
    ''' </summary>
    Private m_sGrantName As String = ""
    Private m_sGrantCode As String = ""
    Private m_sDepartmentNumber As String = ""
    Private m_sAccountingCode As String = ""
    Private m_sGrantForm As String = ""
    Private m_iProSinglesNotInFamily As Integer = 0
    Private m_iProAdultsinFamily As Integer = 0
    Private m_iProChildinFamily As Integer = 0
    Private m_iProFamily As Integer = 0
    Private m_iIncEligibleHomeless As Integer = 0
    Private m_iNumDwellingUnits As Integer = 0
    Private m_iNumBedsCurrent As Integer = 0
    Private m_iNumBedsNewEffort As Integer = 0
    Private m_iNumBedNewEffortInPlace As Integer = 0
    ''' <summary>
    ''' Nothing for a DateTime is Date.MinValue, and both Add and Update treat that value as a
    ''' database null.
    ''' </summary>
    Private m_dStartDate As DateTime = Nothing
    Private m_dEndDate As DateTime = Nothing
    Private m_bActive As Boolean = False
    

#End Region

#Region "Properties"

    ''' <summary>
    ''' Gets the GrantID
    ''' </summary>
    ''' <returns>The GrantID property value.</returns>
    Public ReadOnly Property UniqueIdentifier() As Integer Implements fenvibex.DataTools.IDatabaseObject.UniqueIdentifier
        Get
            ' Returns the stored key rather than GrantID. An unsaved object therefore reports 0,
            ' and a pending GrantID change is not visible here until Update succeeds.
            Return m_iGrantIDOriginal
        End Get
    End Property

    ''' <summary>
    ''' Reload the object using the unique identifier.
    ''' (Typically it is not a good idea to keep a updated object for long periods of time so if you want to make sure you have not already been updated just call ReLoad.)
    ''' </summary>
    Public Sub ReLoad() Implements fenvibex.DataTools.IDatabaseObject.ReLoad
        ' The integer is used as a condition: any nonzero stored key reloads the row, while 0
        ' (never saved, or just cleared) does nothing.
        If m_iGrantIDOriginal Then
            ' The key is copied first because Clear resets m_iGrantIDOriginal to 0 before Load
            ' runs.
            Dim id As Integer = m_iGrantIDOriginal
            Me.Clear()
            Me.Load(id)
        End If
    End Sub

    ''' <summary>
    ''' Hashes the ToString text, so two instances with the same stored key and the same field
    ''' values give the same number. Update relies on this when it compares a database copy with
    ''' m_OriginalHashCode.
    ''' </summary>
    Public Overloads Function GetHashCode() As Integer Implements fenvibex.DataTools.IDatabaseObject.GetHashCode
        Return Me.ToString.GetHashCode
    End Function

    ''' <summary>
    ''' Occurs when [_GrantID changed].
    ''' </summary>
    Public Event GrantIDChanged As EventHandler
    ''' <summary>
    '''  Occurs when [_GrantName changed].
    ''' </summary>
    Public Event GrantNameChanged As EventHandler
    ''' <summary>
    ''' Occurs when [_GrantCode changed].
    ''' </summary>
    Public Event GrantCodeChanged As EventHandler
    ''' <summary>
    ''' Occurs when [_DepartmentNumber changed].
    ''' </summary>
    Public Event DepartmentNumberChanged As EventHandler
    ''' <summary>
    '''  Occurs when [_AccountingCode changed].
    ''' </summary>
    Public Event AccountingCodeChanged As EventHandler
    ''' <summary>
    '''  Occurs when [_GrantForm changed].
    ''' </summary>
    Public Event GrantFormChanged As EventHandler
    ''' <summary>
    '''  Occurs when [_ProSinglesNotInFamily changed].
    ''' </summary>
    Public Event ProSinglesNotInFamilyChanged As EventHandler
    ''' <summary>
    '''  Occurs when [_ProAdultsinFamily changed].
    ''' </summary>
    Public Event ProAdultsinFamilyChanged As EventHandler
    ''' <summary>
    ''' Occurs when [_ProChildinFamily changed].
    ''' </summary>
    Public Event ProChildinFamilyChanged As EventHandler
    ''' <summary>
    '''  Occurs when [_ProFamily changed].
    ''' </summary>
    Public Event ProFamilyChanged As EventHandler
    ''' <summary>
    '''  Occurs when [_IncEligibleHomeless changed].
    ''' </summary>
    Public Event IncEligibleHomelessChanged As EventHandler
    ''' <summary>
    '''  Occurs when [_NumDwellingUnits changed].
    ''' </summary>
    Public Event NumDwellingUnitsChanged As EventHandler
    ''' <summary>
    '''  Occurs when [_NumBedsCurrent changed].
    ''' </summary>
    Public Event NumBedsCurrentChanged As EventHandler
    ''' <summary>
    ''' Occurs when [_NumBedsNewEffort changed].
    ''' </summary>
    Public Event NumBedsNewEffortChanged As EventHandler
    ''' <summary>
    '''  Occurs when [_NumBedNewEffortInPlace changed].
    ''' </summary>
    Public Event NumBedNewEffortInPlaceChanged As EventHandler
    ''' <summary>
    '''  Occurs when [_StartDate changed].
    ''' </summary>
    Public Event StartDateChanged As EventHandler
    ''' <summary>
    ''' Occurs when [_EndDate changed].
    ''' </summary>
    Public Event EndDateChanged As EventHandler
    ''' <summary>
    ''' Occurs when [_Active changed].
    ''' </summary>
    Public Event ActiveChanged As EventHandler

    ''' <summary>
    ''' The Grant's ID property.
    ''' The primary key used by the database for indexing.
    ''' </summary>
    ''' <value>A integer value.</value>
    ''' <returns>The Grant's ID property value.</returns>
    Public Property GrantID() As Integer
        Get
            Return m_iGrantID
        End Get
        Set(ByVal Value As Integer)
            ' Every setter follows this pattern. An equal value does nothing; otherwise the field
            ' changes, the update table gets the new value keyed by column name, and the matching
            ' event fires. Repeated edits overwrite a single entry, so Update writes each column
            ' once with its latest value.
            If m_iGrantID <> Value Then

                m_iGrantID = Value
                ' The key string is written verbatim into the UPDATE statement as a column name,
                ' so it must match the column in [Grant Codes].
                If m_UpdateHash.ContainsKey("GrantID") Then
                    m_UpdateHash("GrantID") = m_iGrantID
                Else
                    m_UpdateHash.Add("GrantID", m_iGrantID)
                End If
                ' The event is raised after the field and the update table are set, so handlers
                ' already read the new value.
                RaiseEvent GrantIDChanged(Me, New System.EventArgs())
            End If
        End Set
    End Property
    ''' <summary>
    ''' The Grant's Name property.
    ''' </summary>
    ''' <value>A string value.</value>
    ''' <returns>The Grant's Name property value.</returns>
    Public Property GrantName() As String
        Get
            Return m_sGrantName
        End Get
        Set(ByVal Value As String)
            ' VB string comparison treats Nothing and "" as equal, so switching between them
            ' records no change.
            If m_sGrantName <> Value Then

                m_sGrantName = Value
                If m_UpdateHash.ContainsKey("GrantName") Then
                    m_UpdateHash("GrantName") = m_sGrantName
                Else
                    m_UpdateHash.Add("GrantName", m_sGrantName)
                End If
                RaiseEvent GrantNameChanged(Me, New System.EventArgs())
            End If
        End Set
    End Property
    ''' <summary>
    ''' The Grant's Code property.
    ''' </summary>
    ''' <value>A string value.</value>
    ''' <returns>The Grant's Code property value.</returns>
    Public Property GrantCode() As String
        Get
            Return m_sGrantCode
        End Get
        Set(ByVal Value As String)
            If m_sGrantCode <> Value Then

                m_sGrantCode = Value
                If m_UpdateHash.ContainsKey("GrantCode") Then
                    m_UpdateHash("GrantCode") = m_sGrantCode
                Else
                    m_UpdateHash.Add("GrantCode", m_sGrantCode)
                End If
                RaiseEvent GrantCodeChanged(Me, New System.EventArgs())
            End If
        End Set
    End Property
    ''' <summary>
    ''' The Grant's DepartmentNumber property.
    ''' </summary>
    ''' <value>A string value.</value>
    ''' <returns>The Grant's DepartmentNumber property value.</returns>
    Public Property DepartmentNumber() As String
        Get
            Return m_sDepartmentNumber
        End Get
        Set(ByVal Value As String)
            If m_sDepartmentNumber <> Value Then

                m_sDepartmentNumber = Value
                If m_UpdateHash.ContainsKey("DepartmentNumber") Then
                    m_UpdateHash("DepartmentNumber") = m_sDepartmentNumber
                Else
                    m_UpdateHash.Add("DepartmentNumber", m_sDepartmentNumber)
                End If
                RaiseEvent DepartmentNumberChanged(Me, New System.EventArgs())
            End If
        End Set
    End Property
    ''' <summary>
    ''' The Grant's AccountingCode property.
    ''' </summary>
    ''' <value>A string value.</value>
    ''' <returns>The Grant's AccountingCode property value.</returns>
    Public Property AccountingCode() As String
        Get
            Return m_sAccountingCode
        End Get
        Set(ByVal Value As String)
            If m_sAccountingCode <> Value Then

                m_sAccountingCode = Value
                If m_UpdateHash.ContainsKey("AccountingCode") Then
                    m_UpdateHash("AccountingCode") = m_sAccountingCode
                Else
                    m_UpdateHash.Add("AccountingCode", m_sAccountingCode)
                End If
                RaiseEvent AccountingCodeChanged(Me, New System.EventArgs())
            End If
        End Set
    End Property
    ''' <summary>
    ''' The Grant's GrantForm property.
    ''' </summary>
    ''' <value>A string value.</value>
    ''' <returns>The Grant's GrantForm property value.</returns>
    Public Property GrantForm() As String
        Get
            Return m_sGrantForm
        End Get
        Set(ByVal Value As String)
            If m_sGrantForm <> Value Then

                m_sGrantForm = Value
                If m_UpdateHash.ContainsKey("GrantForm") Then
                    m_UpdateHash("GrantForm") = m_sGrantForm
                Else
                    m_UpdateHash.Add("GrantForm", m_sGrantForm)
                End If
                RaiseEvent GrantFormChanged(Me, New System.EventArgs())
            End If
        End Set
    End Property
    ''' <summary>
    ''' The Grant's ProSinglesNotInFamily property.
    ''' </summary>
    ''' <value>An integer value.</value>
    ''' <returns>The Grant's ProSinglesNotInFamily property value.</returns>
    Public Property ProSinglesNotInFamily() As Integer
        Get
            Return m_iProSinglesNotInFamily
        End Get
        Set(ByVal Value As Integer)
            ' A change to 0 is recorded, and Update writes it as the number 0 through its numeric
            ' branch, whereas Add writes a 0 count as Null.
            If m_iProSinglesNotInFamily <> Value Then

                m_iProSinglesNotInFamily = Value
                If m_UpdateHash.ContainsKey("ProSinglesNotInFamily") Then
                    m_UpdateHash("ProSinglesNotInFamily") = m_iProSinglesNotInFamily
                Else
                    m_UpdateHash.Add("ProSinglesNotInFamily", m_iProSinglesNotInFamily)
                End If
                RaiseEvent ProSinglesNotInFamilyChanged(Me, New System.EventArgs())
            End If
        End Set
    End Property
    ''' <summary>
    ''' The Grant's ProAdultsinFamily property.
    ''' </summary>
    ''' <value>An integer value.</value>
    ''' <returns>The Grant's ProAdultsinFamily property value.</returns>
    Public Property ProAdultsinFamily() As Integer
        Get
            Return m_iProAdultsinFamily
        End Get
        Set(ByVal Value As Integer)
            If m_iProAdultsinFamily <> Value Then

                m_iProAdultsinFamily = Value
                If m_UpdateHash.ContainsKey("ProAdultsinFamily") Then
                    m_UpdateHash("ProAdultsinFamily") = m_iProAdultsinFamily
                Else
                    m_UpdateHash.Add("ProAdultsinFamily", m_iProAdultsinFamily)
                End If
                RaiseEvent ProAdultsinFamilyChanged(Me, New System.EventArgs())
            End If
        End Set
    End Property
    ''' <summary>
    ''' The Grant's ProChildinFamily property.
    ''' </summary>
    ''' <value>An integer value.</value>
    ''' <returns>The Grant's ProChildinFamily property value.</returns>
    Public Property ProChildinFamily() As Integer
        Get
            Return m_iProChildinFamily
        End Get
        Set(ByVal Value As Integer)
            If m_iProChildinFamily <> Value Then

                m_iProChildinFamily = Value
                If m_UpdateHash.ContainsKey("ProChildinFamily") Then
                    m_UpdateHash("ProChildinFamily") = m_iProChildinFamily
                Else
                    m_UpdateHash.Add("ProChildinFamily", m_iProChildinFamily)
                End If
                RaiseEvent ProChildinFamilyChanged(Me, New System.EventArgs())
            End If
        End Set
    End Property
    ''' <summary>
    ''' The Grant's ProFamily property.
    ''' </summary>
    ''' <value>An integer value.</value>
    ''' <returns>The Grant's ProFamily property value.</returns>
    Public Property ProFamily() As Integer
        Get
            Return m_iProFamily
        End Get
        Set(ByVal Value As Integer)
            If m_iProFamily <> Value Then

                m_iProFamily = Value
                If m_UpdateHash.ContainsKey("ProFamily") Then
                    m_UpdateHash("ProFamily") = m_iProFamily
                Else
                    m_UpdateHash.Add("ProFamily", m_iProFamily)
                End If
                RaiseEvent ProFamilyChanged(Me, New System.EventArgs())
            End If
        End Set
    End Property
    ''' <summary>
    ''' The Grant's IncEligibleHomeless property.
    ''' </summary>
    ''' <value>An integer value.</value>
    ''' <returns>The Grant's IncEligibleHomeless property value.</returns>
    Public Property IncEligibleHomeless() As Integer
        Get
            Return m_iIncEligibleHomeless
        End Get
        Set(ByVal Value As Integer)
            If m_iIncEligibleHomeless <> Value Then

                m_iIncEligibleHomeless = Value
                If m_UpdateHash.ContainsKey("IncEligibleHomeless") Then
                    m_UpdateHash("IncEligibleHomeless") = m_iIncEligibleHomeless
                Else
                    m_UpdateHash.Add("IncEligibleHomeless", m_iIncEligibleHomeless)
                End If
                RaiseEvent IncEligibleHomelessChanged(Me, New System.EventArgs())
            End If
        End Set
    End Property
    ''' <summary>
    ''' The Grant's NumDwellingUnits property.
    ''' </summary>
    ''' <value>An integer value.</value>
    ''' <returns>The Grant's NumDwellingUnits property value.</returns>
    Public Property NumDwellingUnits() As Integer
        Get
            Return m_iNumDwellingUnits
        End Get
        Set(ByVal Value As Integer)
            If m_iNumDwellingUnits <> Value Then

                m_iNumDwellingUnits = Value
                If m_UpdateHash.ContainsKey("NumDwellingUnits") Then
                    m_UpdateHash("NumDwellingUnits") = m_iNumDwellingUnits
                Else
                    m_UpdateHash.Add("NumDwellingUnits", m_iNumDwellingUnits)
                End If
                RaiseEvent NumDwellingUnitsChanged(Me, New System.EventArgs())
            End If
        End Set
    End Property
    ''' <summary>
    ''' The Grant's NumBedsCurrent property.
    ''' </summary>
    ''' <value>An integer value.</value>
    ''' <returns>The Grant's NumBedsCurrent property value.</returns>
    Public Property NumBedsCurrent() As Integer
        Get
            Return m_iNumBedsCurrent
        End Get
        Set(ByVal Value As Integer)
            If m_iNumBedsCurrent <> Value Then

                m_iNumBedsCurrent = Value
                If m_UpdateHash.ContainsKey("NumBedsCurrent") Then
                    m_UpdateHash("NumBedsCurrent") = m_iNumBedsCurrent
                Else
                    m_UpdateHash.Add("NumBedsCurrent", m_iNumBedsCurrent)
                End If
                RaiseEvent NumBedsCurrentChanged(Me, New System.EventArgs())
            End If
        End Set
    End Property
    ''' <summary>
    ''' The Grant's NumBedsNewEffort property.
    ''' </summary>
    ''' <value>An integer value.</value>
    ''' <returns>The Grant's NumBedsNewEffort property value.</returns>
    Public Property NumBedsNewEffort() As Integer
        Get
            Return m_iNumBedsNewEffort
        End Get
        Set(ByVal Value As Integer)
            If m_iNumBedsNewEffort <> Value Then

                m_iNumBedsNewEffort = Value
                If m_UpdateHash.ContainsKey("NumBedsNewEffort") Then
                    m_UpdateHash("NumBedsNewEffort") = m_iNumBedsNewEffort
                Else
                    m_UpdateHash.Add("NumBedsNewEffort", m_iNumBedsNewEffort)
                End If
                RaiseEvent NumBedsNewEffortChanged(Me, New System.EventArgs())
            End If
        End Set
    End Property
    ''' <summary>
    ''' The Grant's NumBedNewEffortInPlace property.
    ''' </summary>
    ''' <value>An integer value.</value>
    ''' <returns>The Grant's NumBedNewEffortInPlace property value.</returns>
    Public Property NumBedNewEffortInPlace() As Integer
        Get
            Return m_iNumBedNewEffortInPlace
        End Get
        Set(ByVal Value As Integer)
            If m_iNumBedNewEffortInPlace <> Value Then

                m_iNumBedNewEffortInPlace = Value
                If m_UpdateHash.ContainsKey("NumBedNewEffortInPlace") Then
                    m_UpdateHash("NumBedNewEffortInPlace") = m_iNumBedNewEffortInPlace
                Else
                    m_UpdateHash.Add("NumBedNewEffortInPlace", m_iNumBedNewEffortInPlace)
                End If
                RaiseEvent NumBedNewEffortInPlaceChanged(Me, New System.EventArgs())
            End If
        End Set
    End Property
    ''' <summary>
    ''' The Grant's StartDate property.
    ''' </summary>
    ''' <value>A DateTime value.</value>
    ''' <returns>The Grant's StartDate property value.</returns>
    Public Property StartDate() As DateTime
        Get
            Return m_dStartDate
        End Get
        Set(ByVal Value As DateTime)
            ' Date.Compare returns zero only for identical ticks, so the same day with a different
            ' time of day counts as a change.
            If Date.Compare(m_dStartDate, Value) <> 0 Then

                m_dStartDate = Value
                If m_UpdateHash.ContainsKey("StartDate") Then
                    m_UpdateHash("StartDate") = m_dStartDate
                Else
                    m_UpdateHash.Add("StartDate", m_dStartDate)
                End If
                RaiseEvent StartDateChanged(Me, New System.EventArgs())
            End If
        End Set
    End Property
    ''' <summary>
    ''' The Grant's EndDate property.
    ''' </summary>
    ''' <value>A DateTime value.</value>
    ''' <returns>The Grant's EndDate property value.</returns>
    Public Property EndDate() As DateTime
        Get
            Return m_dEndDate
        End Get
        Set(ByVal Value As DateTime)
            ' Setting Nothing records Date.MinValue, which Update turns into a null column.
            If Date.Compare(m_dEndDate, Value) <> 0 Then

                m_dEndDate = Value
                If m_UpdateHash.ContainsKey("EndDate") Then
                    m_UpdateHash("EndDate") = m_dEndDate
                Else
                    m_UpdateHash.Add("EndDate", m_dEndDate)
                End If
                RaiseEvent EndDateChanged(Me, New System.EventArgs())
            End If
        End Set
    End Property
    ''' <summary>
    ''' The Grant's Active property.
    ''' </summary>
    ''' <value>A Boolean value.</value>
    ''' <returns>The Grant's Active property value.</returns>
    Public Property Active() As Boolean
        Get
            Return m_bActive
        End Get
        Set(ByVal value As Boolean)
            If m_bActive <> value Then

                m_bActive = value
                If m_UpdateHash.ContainsKey("Active") Then
                    m_UpdateHash("Active") = m_bActive
                Else
                    m_UpdateHash.Add("Active", m_bActive)
                End If
                RaiseEvent ActiveChanged(Me, New System.EventArgs())
            End If
        End Set
    End Property

#End Region

#Region "Member Variables "

    ''' <summary>
    ''' The database client used to access the data.
    ''' </summary>
    Private m_oDataClient As fenvibex.DataTools.CDataClientBase
    ''' <summary>
    ''' Used to keep track of the changes made.
    ''' </summary>
    Private m_UpdateHash As Hashtable
    ''' <summary>
    ''' Used to determine whether or not this instance has been added to the system.
    ''' </summary>
    Private m_bIsNew As Boolean

    ''' <summary>
    ''' True after construction, Clear or Delete, and False once Load, Add or Update has succeeded.
    ''' Add sets it False whatever row count the insert reports.
    ''' </summary>
    Public ReadOnly Property IsNew() As Boolean Implements fenvibex.DataTools.IDatabaseObject.IsNew
        Get
            Return m_bIsNew
        End Get
    End Property

    Public ReadOnly Property HasChanges() As Boolean Implements fenvibex.DataTools.IDatabaseObject.HasChanges
        Get
            ' Count is converted to Boolean: no pending changes gives False, and any entry gives
            ' True.
            Return m_UpdateHash.Count
        End Get
    End Property

#End Region

#Region "Constructors"

    ''' <summary>
    ''' Constructor parameters that specify the database client class to use.
    ''' </summary>
    ''' <param name="_oDataClient">The database client.</param>
    Public Sub New(ByRef _oDataClient As fenvibex.DataTools.CDataClientBase)
        ' The same client is also handed to the copy that Update creates for its conflict check.
        m_oDataClient = _oDataClient
        m_UpdateHash = New Hashtable()

        m_bIsNew = True
        ' GetNewID queries the table at once, so the data client must already be usable. The id
        ' goes only into the field and not into the update table, so it is not a pending change.
        m_iGrantID = GetNewID()
        ' Stays 0 so the object counts as unsaved, with UniqueIdentifier 0, until Load or Add
        ' succeeds.
        m_iGrantIDOriginal = 0
    End Sub

#End Region

#Region "Methods"

    ''' <summary>
    ''' Loads the specified _ grant ID.
    ''' </summary>
    ''' <param name="_GrantID">The _ grant ID.</param>
    Public Function Load(ByVal _GrantID As Integer) As Boolean Implements fenvibex.DataTools.IDatabaseObject.Load

        Dim b_ReturnValue As Boolean = False
        Dim s_DBQuery As String
        Dim dr As System.Data.IDataReader = Nothing

        Try
            'Clear the object
            Me.Clear()

            ' The integer parameter is concatenated directly; for example, 12 gives "SELECT * FROM
            ' [Grant Codes] WHERE GrantID = 12".
            s_DBQuery = "SELECT * FROM [Grant Codes] WHERE GrantID = " & _GrantID
            dr = m_oDataClient.ExecuteReader(s_DBQuery)

            ' Only the first row is read. If none comes back, the object stays cleared, IsNew
            ' stays True and Load returns False.
            If dr.Read Then
                ' The key is assigned to the field, bypassing the setter, so it never enters the
                ' update table. Each column below goes through its property instead, which raises
                ' the changed event and fills the update table. Null columns keep the defaults set
                ' by Clear.
                If (Not IsDBNull(dr.Item("GrantID"))) Then m_iGrantID = dr.Item("GrantID")
                ' The stored key is set as soon as the row is found, so ToString and
                ' UniqueIdentifier reflect the loaded row.
                m_iGrantIDOriginal = m_iGrantID
                If (Not IsDBNull(dr.Item("GrantName"))) Then GrantName = dr.Item("GrantName")
                If (Not IsDBNull(dr.Item("GrantCode"))) Then GrantCode = dr.Item("GrantCode")
                If (Not IsDBNull(dr.Item("DepartmentNumber"))) Then DepartmentNumber = dr.Item("DepartmentNumber")
                If (Not IsDBNull(dr.Item("AccountingCode"))) Then AccountingCode = dr.Item("AccountingCode")
                If (Not IsDBNull(dr.Item("GrantForm"))) Then GrantForm = dr.Item("GrantForm")
                If (Not IsDBNull(dr.Item("ProSinglesNotInFamily"))) Then ProSinglesNotInFamily = dr.Item("ProSinglesNotInFamily")
                If (Not IsDBNull(dr.Item("ProAdultsinFamily"))) Then ProAdultsinFamily = dr.Item("ProAdultsinFamily")
                If (Not IsDBNull(dr.Item("ProChildinFamily"))) Then ProChildinFamily = dr.Item("ProChildinFamily")
                If (Not IsDBNull(dr.Item("ProFamily"))) Then ProFamily = dr.Item("ProFamily")
                If (Not IsDBNull(dr.Item("IncEligibleHomeless"))) Then IncEligibleHomeless = dr.Item("IncEligibleHomeless")
                If (Not IsDBNull(dr.Item("NumDwellingUnits"))) Then NumDwellingUnits = dr.Item("NumDwellingUnits")
                If (Not IsDBNull(dr.Item("NumBedsCurrent"))) Then NumBedsCurrent = dr.Item("NumBedsCurrent")
                If (Not IsDBNull(dr.Item("NumBedsNewEffort"))) Then NumBedsNewEffort = dr.Item("NumBedsNewEffort")
                If (Not IsDBNull(dr.Item("NumBedNewEffortInPlace"))) Then NumBedNewEffortInPlace = dr.Item("NumBedNewEffortInPlace")
                If (Not IsDBNull(dr.Item("StartDate"))) Then StartDate = dr.Item("StartDate")
                If (Not IsDBNull(dr.Item("EndDate"))) Then EndDate = dr.Item("EndDate")
                If (Not IsDBNull(dr.Item("Active"))) Then Active = dr.Item("Active")


                ' The entries the setters added above describe loaded data, not user edits, so
                ' they are discarded here. Without this, HasChanges would be True right after
                ' every load.
                m_UpdateHash.Clear()
                ' The snapshot is taken after every field is set, because Update later checks the
                ' database copy against it.
                m_OriginalHashCode = ToString.GetHashCode
                m_bIsNew = False
                b_ReturnValue = True
            End If

        Catch Exception As Exception
            Throw Exception
        Finally
            ' Runs on success and on exception, so the reader is closed even when a column lookup
            ' throws.
            If Not dr Is Nothing Then
                If Not dr.IsClosed Then
                    dr.Close()
                End If
            End If
            dr = Nothing
        End Try

        Return b_ReturnValue

    End Function
    Public Overrides Function ToString() As String Implements fenvibex.DataTools.IDatabaseObject.ToString
        ' The text starts with the type name and has one line per field, each ending with a
        ' newline.
        Dim sb As New System.Text.StringBuilder("GARVADOR.Core::cGrantCode" & Environment.NewLine)

        ' Uses the stored key rather than GrantID, so a pending GrantID change does not alter the
        ' hash and the snapshot stays comparable with a freshly loaded copy. Any field added to
        ' the class must also be appended here, or the conflict check will not see changes to it.
        sb.Append("GrantID: " & m_iGrantIDOriginal & Environment.NewLine)
        sb.Append("GrantName: " & GrantName & Environment.NewLine)
        sb.Append("GrantCode: " & GrantCode & Environment.NewLine)
        sb.Append("DepartmentNumber: " & DepartmentNumber & Environment.NewLine)
        sb.Append("AccountingCode: " & AccountingCode & Environment.NewLine)
        sb.Append("GrantForm: " & GrantForm & Environment.NewLine)
        sb.Append("ProSinglesNotInFamily: " & ProSinglesNotInFamily & Environment.NewLine)
        sb.Append("ProAdultsinFamily: " & ProAdultsinFamily & Environment.NewLine)
        sb.Append("ProChildinFamily: " & ProChildinFamily & Environment.NewLine)
        sb.Append("ProFamily: " & ProFamily & Environment.NewLine)
        sb.Append("IncEligibleHomeless: " & IncEligibleHomeless & Environment.NewLine)
        sb.Append("NumDwellingUnits: " & NumDwellingUnits & Environment.NewLine)
        sb.Append("NumBedsCurrent: " & NumBedsCurrent & Environment.NewLine)
        sb.Append("NumBedsNewEffort: " & NumBedsNewEffort & Environment.NewLine)
        sb.Append("NumBedNewEffortInPlace: " & NumBedNewEffortInPlace & Environment.NewLine)
        sb.Append("StartDate: " & StartDate & Environment.NewLine)
        sb.Append("EndDate: " & EndDate & Environment.NewLine)
        sb.Append("Active: " & Active & Environment.NewLine)

        Return sb.ToString()

    End Function

    ''' <summary>
    ''' Clears this instance.
    ''' </summary>
    Public Sub Clear() Implements fenvibex.DataTools.IDatabaseObject.Clear

        ' The count check only skips clearing an empty table; the result is the same either way.
        If m_UpdateHash.Count > 0 Then
            m_UpdateHash.Clear()
        End If

        ' Fields are assigned directly rather than through the properties, so no changed events
        ' fire and nothing is recorded as a pending change.
        m_OriginalHashCode = 0
        m_iGrantID = 0
        m_iGrantIDOriginal = 0
        m_sGrantName = ""
        m_sGrantCode = ""
        m_sDepartmentNumber = ""
        m_sAccountingCode = ""
        m_sGrantForm = ""
        m_iProSinglesNotInFamily = 0
        m_iProAdultsinFamily = 0
        m_iProChildinFamily = 0
        m_iProFamily = 0
        m_iIncEligibleHomeless = 0
        m_iNumDwellingUnits = 0
        m_iNumBedsCurrent = 0
        m_iNumBedsNewEffort = 0
        m_iNumBedNewEffortInPlace = 0
        m_dStartDate = Nothing
        m_dEndDate = Nothing
        m_bActive = False

        ' After Clear the object is treated as unsaved: HasChanges is False and UniqueIdentifier
        ' is 0 until Load or Add succeeds.
        m_bIsNew = True


    End Sub


    ''' <summary>
    ''' Updates this instance.
    ''' </summary>
    ''' <param name="CheckForDifferences">if set to <c>true</c> [check for differences].</param>
    Public Function Update(Optional ByVal CheckForDifferences As Boolean = True) As Boolean Implements fenvibex.DataTools.IDatabaseObject.Update
        Dim b_ReturnValue As Boolean = False

        ' With no pending changes, nothing is sent and False is returned, even though the object
        ' matches the database.
        If HasChanges Then

            If CheckForDifferences Then
                ' The copy uses the same data client. Its constructor also queries a new id, which
                ' is not used here.
                Dim dbCopy As New cGrantCode(m_oDataClient)
                ' If no row exists under the stored key, Load returns False and the check is
                ' skipped, so the UPDATE below then affects 0 rows.
                If dbCopy.Load(m_iGrantIDOriginal) Then
                    ' Both hashes come from ToString, so any field difference between the database
                    ' row and the snapshot from the last load or save aborts the update before
                    ' anything is written.
                    If dbCopy.GetHashCode() <> m_OriginalHashCode Then Throw New fenvibex.DataTools.UnderlyingDataHasChangedException
                End If
            End If

            Dim s_DBQuery As String

            Try

                ' Hashtable enumeration order is unspecified, which does not matter because the
                ' SET assignments are independent of each other.
                Dim iterator As IDictionaryEnumerator = m_UpdateHash.GetEnumerator()

                s_DBQuery = "UPDATE [Grant Codes] SET "
                While (iterator.MoveNext)

                    ' Numbers go in unquoted. The String test keeps numeric-looking text, such as
                    ' a department number "0042", on the quoted path.
                    If IsNumeric(iterator.Value) AndAlso Not TypeOf iterator.Value Is String Then
                        s_DBQuery &= iterator.Key & " = " & iterator.Value & ", "
                    ElseIf IsDate(iterator.Value) Then
                        ' Both Nothing and Date.MinValue write null, matching how Add treats a
                        ' default date.
                        If iterator.Value = Nothing OrElse iterator.Value = Date.MinValue Then
                            s_DBQuery &= iterator.Key & " = null, "
                        Else
                            ' Any other date is rendered by the data client's FormatDate.
                            s_DBQuery &= iterator.Key & " = " & m_oDataClient.FormatDate(iterator.Value) & ", "
                        End If
                    ElseIf CBool(iterator.Key = "Notes") AndAlso CBool(iterator.Value = "") OrElse (TryCast(iterator.Value, String) = String.Empty) Then
                        'Treat empty strings as null.
                        s_DBQuery &= iterator.Key & " = null, "
                    Else
                        ' Every remaining value is passed through Quote before it is concatenated.
                        s_DBQuery &= iterator.Key & " = " & fenvibex.DataTools.CDataClientBase.Quote(iterator.Value) & ", "
                    End If
                End While

                'Remove last two letters
                s_DBQuery = s_DBQuery.Remove(s_DBQuery.Length - 2, 2)
                ' Example: a pending GrantName change on stored key 12 yields "UPDATE [Grant
                ' Codes] SET GrantName = <quoted name> WHERE GrantID = 12" once the trailing ", "
                ' is removed.
                s_DBQuery &= " WHERE GrantID = " & m_iGrantIDOriginal
                Dim count As Integer = m_oDataClient.ExecuteNonQuery(s_DBQuery)

                ' Only when exactly one row was changed does the stored key move to the new
                ' GrantID. With 0 rows affected the pending changes are kept and False is
                ' returned.
                If count = 1 Then
                    m_iGrantIDOriginal = m_iGrantID

                    m_UpdateHash.Clear()
                    ' The snapshot is refreshed so the next Update compares against the state just
                    ' saved.
                    m_OriginalHashCode = ToString().GetHashCode()
                    m_bIsNew = False
                    b_ReturnValue = True
                End If

            Catch Exception As Exception
                'Throw the exception to any one interested
                Throw Exception
            End Try

        End If

        Return b_ReturnValue
    End Function


    ''' <summary>
    ''' Deletes this instance.
    ''' </summary>
    Public Function Delete() As Boolean Implements fenvibex.DataTools.IDatabaseObject.Delete

        Dim b_ReturnValue As Boolean = False
        Dim s_DBQuery As String

        Try

            ' Targets the stored key; an object that was never saved has key 0 and deletes only
            ' rows whose GrantID is 0, if any exist.
            s_DBQuery = "DELETE FROM [Grant Codes] WHERE GrantID = " & m_iGrantIDOriginal
            ' The affected row count is not checked, so True is returned even when nothing was
            ' deleted.
            m_oDataClient.ExecuteNonQuery(s_DBQuery)
            ' Only IsNew changes. Field values, the stored key and pending changes are kept, so a
            ' later Add can insert the same data again.
            m_bIsNew = True
            b_ReturnValue = True

        Catch Exception As Exception
            Throw Exception
        End Try

        Return b_ReturnValue


    End Function

    ''' <summary>
    ''' Adds this instance.
    ''' </summary>
    Public Function Add() As Boolean Implements fenvibex.DataTools.IDatabaseObject.Add

        Dim b_ReturnValue As Boolean = False
        Dim s_DBQuery As String

        Try

            ' A zero id, or one already taken, is replaced by a fresh Max+1. For example, with ids
            ' up to 41 in the table and GrantID 7 already used, the row is inserted as 42.
            If m_iGrantID = 0 OrElse GrantIDExists(m_oDataClient, Me.GrantID) Then
                m_iGrantID = GetNewID()
            End If

            ' The column list ends with ", " so the next line can strip it the same way the values
            ' list is stripped later.
            s_DBQuery = "INSERT INTO [Grant Codes] (GrantID, GrantName, GrantCode, DepartmentNumber, AccountingCode, GrantForm, ProSinglesNotInFamily, ProAdultsinFamily, ProChildinFamily, ProFamily, IncEligibleHomeless, NumDwellingUnits, NumBedsCurrent, NumBedsNewEffort, NumBedNewEffortInPlace, StartDate, EndDate, Active, "
            s_DBQuery = s_DBQuery.Remove(s_DBQuery.Length - 2, 2)

            ' Values follow the eighteen columns in the same order and must be kept aligned with
            ' them. Empty strings compare equal to Nothing and become Null. Integers act as
            ' conditions, so a count of 0 becomes Null while 5 stays 5. A date equal to
            ' Date.MinValue becomes Null. False for Active writes 0. IIf evaluates both branches,
            ' so Quote and FormatDate run even when Null is chosen.
            s_DBQuery &= ") VALUES (" & m_iGrantID.ToString & ", " & _
                              IIf(m_sGrantName <> Nothing, fenvibex.DataTools.CDataClientBase.Quote(m_sGrantName), "Null") & ", " & _
                              IIf(m_sGrantCode <> Nothing, fenvibex.DataTools.CDataClientBase.Quote(m_sGrantCode), "Null") & ", " & _
                              IIf(m_sDepartmentNumber <> Nothing, fenvibex.DataTools.CDataClientBase.Quote(m_sDepartmentNumber), "Null") & ", " & _
                              IIf(m_sAccountingCode <> Nothing, fenvibex.DataTools.CDataClientBase.Quote(m_sAccountingCode), "Null") & ", " & _
                              IIf(m_sGrantForm <> Nothing, fenvibex.DataTools.CDataClientBase.Quote(m_sGrantForm), "Null") & ", " & _
                              IIf(m_iProSinglesNotInFamily, m_iProSinglesNotInFamily, "Null") & ", " & _
                              IIf(m_iProAdultsinFamily, m_iProAdultsinFamily, "Null") & ", " & _
                              IIf(m_iProChildinFamily, m_iProChildinFamily, "Null") & ", " & _
                              IIf(m_iProFamily, m_iProFamily, "Null") & ", " & _
                              IIf(m_iIncEligibleHomeless, m_iIncEligibleHomeless, "Null") & ", " & _
                              IIf(m_iNumDwellingUnits, m_iNumDwellingUnits, "Null") & ", " & _
                              IIf(m_iNumBedsCurrent, m_iNumBedsCurrent, "Null") & ", " & _
                              IIf(m_iNumBedsNewEffort, m_iNumBedsNewEffort, "Null") & ", " & _
                              IIf(m_iNumBedNewEffortInPlace, m_iNumBedNewEffortInPlace, "Null") & ", " & _
                              IIf(Date.Compare(m_dStartDate, Nothing), m_oDataClient.FormatDate(m_dStartDate, False), "Null") & ", " & _
                              IIf(Date.Compare(m_dEndDate, Nothing), m_oDataClient.FormatDate(m_dEndDate, False), "Null") & ", " & _
                              IIf(m_bActive, m_bActive, "0") & ", " & _
                              ""

            ' Strips the ", " left after the last value, then the list is closed.
            s_DBQuery = s_DBQuery.Remove(s_DBQuery.Length - 2, 2)
            s_DBQuery &= ")"

            Dim count As Integer = m_oDataClient.ExecuteNonQuery(s_DBQuery)
            ' Only a reported single-row insert moves the stored key; otherwise UniqueIdentifier
            ' keeps its previous value.
            If count = 1 Then
                m_iGrantIDOriginal = m_iGrantID
            End If
            ' IsNew, the pending changes and the snapshot are reset, and True is returned,
            ' whatever row count the insert reported.
            m_bIsNew = False

            m_UpdateHash.Clear()
            m_OriginalHashCode = ToString().GetHashCode()

            b_ReturnValue = True

        Catch Exception As Exception
            Throw Exception

        End Try

        Return b_ReturnValue

    End Function

    ''' <summary>
    ''' Determines whether the specified grant ID exists.
    ''' </summary>
    ''' <param name="_DataClient">The data client.</param>
    ''' <param name="_id">The _id.</param>
    Public Shared Function GrantIDExists(ByRef _DataClient As fenvibex.DataTools.CDataClientBase, ByVal _id As Integer) As Boolean
        ' Counting returns a single number regardless of how many rows match; a DBNull result is
        ' handled as 0.
        Dim o_ReturnValue As Object = _DataClient.ExecuteScalar("select count(GrantID) from [Grant Codes] where GrantID = " & _id.ToString)
        If IsDBNull(o_ReturnValue) Then o_ReturnValue = 0
        ' Converting to Int64 accepts whichever integer type the scalar comes back as.
        Return Convert.ToInt64(o_ReturnValue) > 0
    End Function

    ''' <summary>
    ''' Gets the new ID.
    ''' </summary>
    Private Function GetNewID() As Integer
        ' On an empty table Max is null and is replaced by 0, so the first id is 1. With ids up to
        ' 41 the next is 42.
        Dim o_ReturnValue As Object = m_oDataClient.ExecuteScalar("select Max(GrantID) from [Grant Codes]")
        If IsDBNull(o_ReturnValue) Then o_ReturnValue = 0
        ' The id is computed at call time and not reserved, so two objects created before either
        ' is added get the same value; Add checks again with GrantIDExists.
        Return Convert.ToInt32(o_ReturnValue) + 1
    End Function

    ''' <summary>
    ''' Gets the grant names.
    ''' </summary>
    ''' <param name="_DataClient">The data client.</param>
    ''' <param name="_sGrantIDs">The s grant I ds.</param>
    Public Shared Function GetGrantNames(ByRef _DataClient As fenvibex.DataTools.CDataClientBase, ByVal _sGrantIDs As String) As String
        ' Returns the matching names joined by commas, or "" when no usable id is given.
        Dim s_ReturnValue As String = String.Empty
        Dim s_SafeIDs As String = String.Empty
        If _sGrantIDs IsNot Nothing Then
            ' Each part is trimmed of spaces and single quotes and kept only if it parses as an
            ' integer. For example, " 3,'7',x" becomes "3,7", and only numbers reach the query.
            For Each s_Part As String In _sGrantIDs.Split(","c)
                Dim i_ID As Integer
                If Integer.TryParse(s_Part.Trim().Trim("'"c), i_ID) Then s_SafeIDs &= i_ID.ToString() & ","
            Next
        End If
        ' With no valid ids, no query is run.
        If s_SafeIDs.Length = 0 Then Return s_ReturnValue
        ' Drops the trailing comma left by the loop above.
        s_SafeIDs = s_SafeIDs.Remove(s_SafeIDs.Length - 1, 1)
        Dim s_Query As String = "select GrantName from [Grant Codes] where GrantID in (" & s_SafeIDs & ")"
        Dim ds_Data As New DataSet
        _DataClient.DataAdapter(s_Query).Fill(ds_Data)
        ' Names come in whatever order the database returns them, since the query has no ORDER BY.
        ' Ids that match no row are simply absent from the result.
        For Each dr As DataRow In ds_Data.Tables(0).Rows
            s_ReturnValue &= dr("GrantName") & ","
        Next
        ' Removes the trailing comma; an empty result stays "".
        If s_ReturnValue.Length > 0 Then s_ReturnValue = s_ReturnValue.Remove(s_ReturnValue.Length - 1, 1)
        ds_Data = Nothing
        Return s_ReturnValue
    End Function


#End Region

End Class
