' Represents one row of the People table, holding its columns in private fields and lazily loading
' child collections keyed by the person's ID. Load clears the object, reads the row through the
' data client and pushes each non-null column through its property. Those property setters record
' changed values in m_UpdateHash. CheckHousingHistory reads that hash to decide whether the loaded
' address needs a housing-history record. Only after that check is the hash emptied and a
' hash-code snapshot taken, so the object starts out unchanged. LoadBySSN resolves an SSN to a
' single PersonID and then delegates to Load.
Imports fenvibex.DataTools

Partial Public Class cPerson
    Implements IDatabaseObject

    ''' <summary>
    ''' Snapshot of ToString().GetHashCode() taken at the end of a successful Load, giving a
    ''' baseline for the state as read from the database.
    ''' </summary>
    Dim m_OriginalHashCode As Integer = 0

    ''' <summary>
    ''' Set only by Load, directly on the field, so reading the ID never adds an entry to
    ''' m_UpdateHash.
    ''' </summary>
    Dim m_iPersonID As Integer = 0
    Dim m_sFirstName As String = ""
    Dim m_sLastName As String = ""
    Dim m_sAddress As String = ""
    Dim m_sAddress2 As String = ""
    Dim m_sCity As String = ""
    Dim m_iStateID As Integer = 0
    Dim m_sZipCode As String = ""
    Dim m_sZip9 As String = ""
    Dim m_iCountyID As Integer = 0
    ''' <summary>
    ''' Fields with the m_b prefix are Integers behind Boolean properties; assigning True stores -1
    ''' and False stores 0, per VB conversion rules.
    ''' </summary>
    Dim m_bEZFlag As Integer = 0
    Dim m_sWorkPhone As String = ""
    Dim m_sExtension As String = ""
    Dim m_sTTY As String = ""
    Dim m_sFax As String = ""
    Dim m_sCellPhone As String = ""
    Dim m_sHomePhone As String = ""
    Dim m_sEmail As String = ""
    Dim m_sSSN As String = ""
    Dim m_iGender As Integer = 0
    Dim m_iOrganizationID As Integer = 0
    Dim m_iPositionID As Integer = 0
    Dim m_iContactID As Integer = 0
    ''' <summary>
    ''' Unlike the other numeric fields, this one starts at Integer.MinValue instead of 0.
    ''' </summary>
    Dim m_iDisabilityID As Integer = Integer.MinValue
    Dim m_bSevere As Integer = 0
    Dim m_bHispanic As Integer = 0
    Dim m_iCommFormatID As Integer = 0
    Dim m_bVeteran As Integer = 0
    Dim m_bVoter As Integer = 0
    Dim m_sNotes As String = ""
    Dim m_sFNCODE As String = ""
    Dim m_bEmployedFlag As Integer = 0
    Dim m_iUserID As Integer = 0
    Dim m_iSiteID As Integer = 0
    Dim m_bILPCheck As Integer = 0
    Dim m_bILPWaiver As Integer = 0
    Dim m_bEnglishP As Integer = 0
    Dim m_iSpecialLanguageID As Integer = 0
    Dim m_iTitleID As Integer = 0
    Dim m_iNewPID As Integer = 0
    Dim m_brNew As Integer = 0
    Dim m_brChange As Integer = 0
    Dim m_iUpdateCounter As Integer = 0
    Dim m_bEstimatedDOB As Integer = 0
    Dim m_bcHomeless As Integer = 0
    Dim m_bADP As Integer = 0

    ''' <summary>
    ''' The getter converts the stored Integer back to Boolean, so any nonzero value reads as True.
    ''' </summary>
    Public Property EstimatedDOB As Boolean
        Get
            Return m_bEstimatedDOB
        End Get
        Set(ByVal Value As Boolean)
            ' The comparison runs between an Integer and a Boolean, so True compares as -1.
            ' Setting the current value again changes nothing, records nothing and raises no
            ' event.
            If Not m_bEstimatedDOB = Value Then
                m_bEstimatedDOB = Value
                ' m_UpdateHash keeps at most one entry per property name; a repeated change
                ' overwrites the pending value instead of adding a duplicate key.
                If m_UpdateHash.ContainsKey("EstimatedDOB") Then
                    ' The hash receives the Integer field, not the Boolean argument, so setting
                    ' True stores -1 here.
                    m_UpdateHash.Item("EstimatedDOB") = m_bEstimatedDOB
                Else
                    m_UpdateHash.Add("EstimatedDOB", m_bEstimatedDOB)
                End If
                ' The event is raised only after both the field and m_UpdateHash hold the new
                ' value, so handlers see consistent state.
                RaiseEvent EstimatedDOBChanged(Me, New EventArgs)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Follows the same pattern as EstimatedDOB: update the Integer field, record the value under
    ''' the key "cHomeless", then raise the change event.
    ''' </summary>
    Public Property cHomeless As Boolean
        Get
            Return m_bcHomeless
        End Get
        Set(ByVal Value As Boolean)
            If Not m_bcHomeless = Value Then
                m_bcHomeless = Value
                If m_UpdateHash.ContainsKey("cHomeless") Then
                    m_UpdateHash.Item("cHomeless") = m_bcHomeless
                Else
                    m_UpdateHash.Add("cHomeless", m_bcHomeless)
                End If
                RaiseEvent cHomelessChanged(Me, New EventArgs)
            End If
        End Set
    End Property
    ''' <summary>
    ''' False once Load has found a row; the lazy collection getters below use it to decide whether
    ''' to query by PersonID.
    ''' </summary>
    Public ReadOnly Property IsNew As Boolean Implements IDatabaseObject.IsNew
        Get
            Return m_bIsNew
        End Get
    End Property
    Public ReadOnly Property HasChanges As Boolean Implements IDatabaseObject.HasChanges
        Get
            ' Any pending entry in m_UpdateHash counts as a change, so the result is True exactly
            ' when the hash is non-empty. After Load, the hash starts out empty.
            Dim bChanges As Boolean = (Me.m_UpdateHash.Count > 0)
            If bChanges Then
                Dim oEnumerator As IEnumerator = Me.m_UpdateHash.Keys.GetEnumerator
                While oEnumerator.MoveNext
                    Dim sKey As String = oEnumerator.Current
                End While
            End If
            Return bChanges
        End Get
    End Property

#Region "Collections referencing this Person"
    ''' <summary>
    ''' Each collection property builds its collection on first access with the same data client and
    ''' replica flag. It fills the collection only for a loaded person with a positive ID, and
    ''' caches it, so later calls return the same instance without querying again.
    ''' </summary>
    Public ReadOnly Property Goals() As cColConsumerGoalHistory
        Get
            ' For a new person the getter caches an empty collection, and later reads keep
            ' returning that same collection until the field is reset to Nothing.
            If m_Goals Is Nothing Then
                m_Goals = New cColConsumerGoalHistory(Me.m_oDataClient, Me.m_bIsReplica)
                If Not Me.IsNew AndAlso Me.PersonID > 0 Then
                    Me.m_Goals.CollectByPersonID(Me.PersonID)
                End If
            End If
            Return Me.m_Goals
        End Get
    End Property
    Public ReadOnly Property Referrals() As cColReferral
        Get
            If m_Referrals Is Nothing Then
                m_Referrals = New cColReferral(Me.m_oDataClient, Me.m_bIsReplica)
                If Not Me.IsNew AndAlso Me.PersonID > 0 Then
                    Me.m_Referrals.CollectByPersonID(Me.PersonID)
                End If
            End If
            Return Me.m_Referrals
        End Get
    End Property
    Public ReadOnly Property EducationHistory() As cColEducationHistory
        Get
            If m_EducationHistory Is Nothing Then
                m_EducationHistory = New cColEducationHistory(Me.m_oDataClient, Me.m_bIsReplica)
                If Not Me.IsNew AndAlso Me.PersonID > 0 Then
                    Me.m_EducationHistory.CollectByPersonID(Me.PersonID)
                End If
            End If
            Return Me.m_EducationHistory
        End Get
    End Property
    ''' <summary>
    ''' CheckHousingHistory sets this field to Nothing after adding a record, so the next access
    ''' here rebuilds the collection and reloads it from the database.
    ''' </summary>
    Public ReadOnly Property HousingHistory() As cColHousingHistory
        Get
            If m_HousingHistory Is Nothing Then
                m_HousingHistory = New cColHousingHistory(Me.m_oDataClient, Me.m_bIsReplica)
                If Not Me.IsNew AndAlso Me.PersonID > 0 Then
                    Me.m_HousingHistory.CollectByPersonID(Me.PersonID)
                End If
            End If
            Return Me.m_HousingHistory
        End Get
    End Property
    Public ReadOnly Property CaseNotes() As cColConsumerHistory
        Get
            If m_CaseNotes Is Nothing Then
                m_CaseNotes = New cColConsumerHistory(Me.m_oDataClient, Me.m_bIsReplica)
                If Not Me.IsNew AndAlso Me.PersonID > 0 Then
                    Me.m_CaseNotes.CollectByPersonID(Me.PersonID)
                End If
            End If
            Return Me.m_CaseNotes
        End Get
    End Property
    Public ReadOnly Property EmploymentHistory() As cColEmploymentHistory
        Get
            If m_EmploymentHistory Is Nothing Then
                m_EmploymentHistory = New cColEmploymentHistory(Me.m_oDataClient, Me.m_bIsReplica)
                If Not Me.IsNew AndAlso Me.PersonID > 0 Then
                    Me.m_EmploymentHistory.CollectByPersonID(Me.PersonID)
                End If
            End If
            Return Me.m_EmploymentHistory
        End Get
    End Property
    Public ReadOnly Property IncomeHistory() As cColIncomeHistory
        Get
            If m_IncomeHistory Is Nothing Then
                m_IncomeHistory = New cColIncomeHistory(Me.m_oDataClient, Me.m_bIsReplica)
                If Not Me.IsNew AndAlso Me.PersonID > 0 Then
                    Me.m_IncomeHistory.CollectByPersonID(Me.PersonID)
                End If
            End If
            Return Me.m_IncomeHistory
        End Get
    End Property
    Public ReadOnly Property DomesticStatus() As cColDomesticStatus
        Get
            If m_DomesticStatus Is Nothing Then
                m_DomesticStatus = New cColDomesticStatus(Me.m_oDataClient, Me.m_bIsReplica)
                If Not Me.IsNew AndAlso Me.PersonID > 0 Then
                    Me.m_DomesticStatus.CollectByPersonID(Me.PersonID)
                End If
            End If
            Return Me.m_DomesticStatus
        End Get
    End Property
    Public ReadOnly Property InsuranceHistory() As cColInsuranceHistory
        Get
            If m_InsuranceHistory Is Nothing Then
                m_InsuranceHistory = New cColInsuranceHistory(Me.m_oDataClient, Me.m_bIsReplica)
                If Not Me.IsNew AndAlso Me.PersonID > 0 Then
                    Me.m_InsuranceHistory.CollectByPersonID(Me.PersonID)
                End If
            End If
            Return Me.m_InsuranceHistory
        End Get
    End Property
    Public ReadOnly Property VRHistory() As cColVRHistory
        Get
            If m_VRHistory Is Nothing Then
                m_VRHistory = New cColVRHistory(Me.m_oDataClient, Me.m_bIsReplica)
                If Not Me.IsNew AndAlso Me.PersonID > 0 Then
                    Me.m_VRHistory.CollectByPersonID(Me.PersonID)
                End If
            End If
            Return Me.m_VRHistory
        End Get
    End Property
    Public ReadOnly Property AttendantHistory() As cColAttendantHistory
        Get
            If m_AttendantHistory Is Nothing Then
                m_AttendantHistory = New cColAttendantHistory(Me.m_oDataClient, Me.m_bIsReplica)
                If Not Me.IsNew AndAlso Me.PersonID > 0 Then
                    Me.m_AttendantHistory.CollectByPersonID(Me.PersonID)
                End If
            End If
            Return Me.m_AttendantHistory
        End Get
    End Property
    Public ReadOnly Property TransportationHistory() As cColTransportationHistory
        Get
            If m_TransportationHistory Is Nothing Then
                m_TransportationHistory = New cColTransportationHistory(Me.m_oDataClient, Me.m_bIsReplica)
                If Not Me.IsNew AndAlso Me.PersonID > 0 Then
                    Me.m_TransportationHistory.CollectByPersonID(Me.PersonID)
                End If
            End If
            Return Me.m_TransportationHistory
        End Get
    End Property
    ''' <summary>
    ''' Unlike the collection properties, this getter retries GetKeywords whenever the cached
    ''' DataSet is Nothing or has no tables, not just the first time.
    ''' </summary>
    Public ReadOnly Property Keywords As DataTable
        Get
            If m_dsKeywords Is Nothing OrElse m_dsKeywords.Tables.Count = 0 Then Call GetKeywords()
            ' The check is repeated after the fetch because GetKeywords may leave the DataSet
            ' empty; in that case the caller gets Nothing rather than an exception.
            If Not (m_dsKeywords Is Nothing) AndAlso m_dsKeywords.Tables.Count > 0 Then
                Return m_dsKeywords.Tables(0)
            Else
                Return Nothing
            End If
        End Get
    End Property
    ''' <summary>
    ''' Mirrors Keywords: it fetches through GetMailingLists when nothing usable is cached, returns
    ''' the first table, and otherwise returns Nothing.
    ''' </summary>
    Public ReadOnly Property MailingLists As DataTable
        Get
            If m_dsMailingLists Is Nothing OrElse m_dsMailingLists.Tables.Count = 0 Then Call GetMailingLists()
            If Not (m_dsMailingLists Is Nothing) AndAlso m_dsMailingLists.Tables.Count > 0 Then
                Return m_dsMailingLists.Tables(0)
            Else
                Return Nothing
            End If
        End Get
    End Property
    ''' <summary>
    ''' The backing field is named m_AssisEquip rather than after the property, but it follows the
    ''' same lazy load-once pattern as the other collections.
    ''' </summary>
    Public ReadOnly Property AssistanceEquipment() As cColAssisEquipment
        Get
            If m_AssisEquip Is Nothing Then
                m_AssisEquip = New cColAssisEquipment(Me.m_oDataClient, Me.m_bIsReplica)
                If Not Me.IsNew AndAlso Me.PersonID > 0 Then
                    Me.m_AssisEquip.CollectByPersonID(Me.PersonID)
                End If
            End If
            Return Me.m_AssisEquip
        End Get
    End Property
#End Region

    ''' <summary>
    ''' The data client and replica flag are stored here and handed to every child collection and
    ''' housing-history record this object creates.
    ''' </summary>
    Public Sub New(ByRef _oDataClient As CDataClientBase, ByRef _bIsReplica As Boolean)
        MyBase.New()
        Me.m_oDataClient = _oDataClient
        Me.m_bIsReplica = _bIsReplica
        ' The hash must exist before any property setter runs, because setters write into it
        ' unconditionally.
        Me.m_UpdateHash = New Hashtable
        ' Every new person starts with the IandR contact type; Load overwrites it only when the
        ' ContactID column is non-null.
        m_iContactID = Constants.ContactTypes.IandR
    End Sub
    ''' <summary>
    ''' Returns True only when a row with the given ID exists. With no match the object stays in its
    ''' cleared state and the result is False. Database errors propagate to the caller, and the
    ''' reader is closed either way.
    ''' </summary>
    Public Function Load(ByVal _PersonID As Integer) As Boolean Implements IDatabaseObject.Load
        Dim bReturn As Boolean = False
        Dim sql As String
        Dim reader As IDataReader = Nothing
        Try
            ' Clearing first keeps values from a previously loaded person from surviving in
            ' columns that are NULL in this row.
            Me.Clear()
            ' The ID is an Integer, so concatenating it cannot inject text; for example, 42 yields
            ' "SELECT * FROM People WHERE PersonID=42".
            sql = "SELECT * FROM People WHERE PersonID=" & _PersonID
            reader = Me.m_oDataClient.ExecuteReader(sql)
            If reader.Read Then
                If Not IsDBNull(reader("PersonID")) Then Me.m_iPersonID = CInt(reader("PersonID"))
                ' Raised as soon as the ID is known, before the other columns are assigned.
                RaiseEvent UniqueIdentifierChanged(Me, New EventArgs)

                ' Columns go through the public properties rather than the fields, so every
                ' non-null value passes through its setter logic. Columns that are NULL keep the
                ' defaults left by Clear.
                If Not IsDBNull(reader("FirstName")) Then FirstName = CStr(reader("FirstName"))
                If Not IsDBNull(reader("LastName")) Then LastName = CStr(reader("LastName"))
                If Not IsDBNull(reader("Address")) Then Address = CStr(reader("Address"))
                If Not IsDBNull(reader("Address2")) Then Address2 = CStr(reader("Address2"))
                If Not IsDBNull(reader("City")) Then City = CStr(reader("City"))
                If Not IsDBNull(reader("StateID")) Then StateID = CInt(reader("StateID"))
                If Not IsDBNull(reader("ZipCode")) Then ZipCode = CStr(reader("ZipCode"))
                If Not IsDBNull(reader("Zip9")) Then Zip9 = CStr(reader("Zip9"))
                If Not IsDBNull(reader("CountyID")) Then CountyID = CInt(reader("CountyID"))
                If Not IsDBNull(reader("EZFlag")) Then EZFlag = CBool(reader("EZFlag"))
                ' Phone-type columns and the SSN are passed through MakeNumeric before assignment,
                ' so the object holds them in that normalized form rather than as stored.
                If Not IsDBNull(reader("WorkPhone")) Then WorkPhone = StringFormatting.MakeNumeric(CStr(reader("WorkPhone")))
                If Not IsDBNull(reader("Extension")) Then Extension = StringFormatting.MakeNumeric(CStr(reader("Extension")))
                If Not IsDBNull(reader("TTY")) Then TTY = StringFormatting.MakeNumeric(CStr(reader("TTY")))
                If Not IsDBNull(reader("Fax")) Then Fax = StringFormatting.MakeNumeric(CStr(reader("Fax")))
                If Not IsDBNull(reader("CellPhone")) Then CellPhone = StringFormatting.MakeNumeric(CStr(reader("CellPhone")))
                If Not IsDBNull(reader("HomePhone")) Then HomePhone = StringFormatting.MakeNumeric(CStr(reader("HomePhone")))
                If Not IsDBNull(reader("Email")) Then Email = CStr(reader("Email"))
                If Not IsDBNull(reader("SSN")) Then SSN = StringFormatting.MakeNumeric(CStr(reader("SSN")))
                If Not IsDBNull(reader("DOB")) Then DOB = CDate(reader("DOB"))
                If Not IsDBNull(reader("Gender")) Then Gender = CInt(reader("Gender"))
                If Not IsDBNull(reader("OrganizationID")) Then OrganizationID = CInt(reader("OrganizationID"))
                If Not IsDBNull(reader("PositionID")) Then PositionID = CInt(reader("PositionID"))
                If Not IsDBNull(reader("ContactID")) Then ContactID = CInt(reader("ContactID"))
                If Not IsDBNull(reader("DisabilityID")) Then DisabilityID = CInt(reader("DisabilityID"))
                If Not IsDBNull(reader("Severe")) Then Severe = CBool(reader("Severe"))
                If Not IsDBNull(reader("EthnicID")) Then EthnicID = CInt(reader("EthnicID"))
                If Not IsDBNull(reader("Hispanic")) Then Hispanic = CBool(reader("Hispanic"))
                If Not IsDBNull(reader("CommFormatID")) Then CommFormatID = CInt(reader("CommFormatID"))
                If Not IsDBNull(reader("Veteran")) Then Veteran = CBool(reader("Veteran"))
                If Not IsDBNull(reader("Voter")) Then Voter = CBool(reader("Voter"))
                If Not IsDBNull(reader("Notes")) Then Notes = CStr(reader("Notes"))
                If Not IsDBNull(reader("FNCode")) Then FNCode = CStr(reader("FNCode"))
                If Not IsDBNull(reader("EmployedFlag")) Then EmployedFlag = CBool(reader("EmployedFlag"))
                If Not IsDBNull(reader("UserID")) Then UserID = CInt(reader("UserID"))
                If Not IsDBNull(reader("SiteID")) Then SiteID = CInt(reader("SiteID"))
                If Not IsDBNull(reader("ILPCheck")) Then ILPCheck = CBool(reader("ILPCheck"))
                If Not IsDBNull(reader("ILPWaiver")) Then ILPWaiver = CBool(reader("ILPWaiver"))
                If Not IsDBNull(reader("EnglishP")) Then EnglishP = CBool(reader("EnglishP"))
                If Not IsDBNull(reader("SpecialLanguageID")) Then SpecialLanguageID = CInt(reader("SpecialLanguageID"))
                If Not IsDBNull(reader("TitleID")) Then TitleID = CInt(reader("TitleID"))
                If Not IsDBNull(reader("NewPID")) Then NewPID = CInt(reader("NewPID"))
                If Not IsDBNull(reader("rNew")) Then rNew = CBool(reader("rNew"))
                If Not IsDBNull(reader("rChange")) Then rChange = CBool(reader("rChange"))
                If Not IsDBNull(reader("UpdateCounter")) Then UpdateCounter = CInt(reader("UpdateCounter"))
                If Not IsDBNull(reader("EstimatedDOB")) Then EstimatedDOB = CBool(reader("EstimatedDOB"))
                If Not IsDBNull(reader("cHomeless")) Then cHomeless = CBool(reader("cHomeless"))
                ' This call must come before m_UpdateHash.Clear. It detects whether the address
                ' properties were assigned during this load by looking for their keys in the hash,
                ' and that evidence is gone once the hash is cleared.
                Call CheckHousingHistory()
                ' Clearing here discards the entries the load itself created, so HasChanges is
                ' False immediately after a successful Load.
                Me.m_UpdateHash.Clear()
                ' The snapshot is taken after every column is assigned and the hash is cleared, so
                ' it reflects the fully loaded state.
                Me.m_OriginalHashCode = Me.ToString.GetHashCode()
                m_bIsNew = False

                bReturn = True
            End If
        Catch oExcept As Exception
            ' Exceptions are passed on unchanged; the Finally block still closes the reader first.
            Throw oExcept
        Finally
            ' The reader is Nothing if ExecuteReader threw, so it is tested before the IsClosed
            ' check.
            If reader IsNot Nothing Then
                If Not reader.IsClosed Then
                    reader.Close()
                End If
            End If
            reader = Nothing
        End Try
        Return bReturn
    End Function
    ''' <summary>
    ''' Loads a person only when the SSN matches exactly one row. Zero matches or duplicates return
    ''' False without calling Load, so the object is left as it was.
    ''' </summary>
    Public Function LoadBySSN(ByVal _SSN As String) As Boolean
        ' The SSN is quoted through the data client's Quote helper before being concatenated into
        ' both queries below.
        Dim sSSN As String = CDataClientBase.Quote(_SSN)
        Dim sql As String = "Select Count(PersonID) from People where SSN = " & sSSN
        Dim oVal As Object = m_oDataClient.ExecuteScalar(sql)
        ' Counting first rules out ambiguity. For example, a count of 2 returns False instead of
        ' loading whichever row the second query happens to return.
        If Not IsDBNull(oVal) AndAlso Convert.ToInt32(oVal) = 1 Then
            sql = "Select PersonID from People where SSN = " & sSSN
            Dim oIDVal As Object = m_oDataClient.ExecuteScalar(sql)
            If Not IsDBNull(oIDVal) Then
                ' The result is whatever Load returns, including False if the row disappears
                ' between the two queries.
                Return Load(CInt(oIDVal))
            Else
                Return False
            End If
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Ensures the address just loaded appears in housing history. If it is missing, a record is
    ''' inserted immediately through Add, so a plain Load can write to the database.
    ''' </summary>
    Private Sub CheckHousingHistory()
        ' This runs only for a person with a positive ID, and only when at least one of Address,
        ' City, StateID or ZipCode was recorded in m_UpdateHash during the load. Address2, Zip9
        ' and CountyID alone do not trigger it.
        If Me.PersonID > 0 AndAlso (m_UpdateHash.Contains("Address") OrElse m_UpdateHash.Contains("City") OrElse m_UpdateHash.Contains("StateID") OrElse m_UpdateHash.Contains("ZipCode")) Then
            If cColHousingHistory.RecordExists(Me.m_oDataClient, Me.PersonID, Me.Address, Me.City, Me.StateID, Me.ZipCode) Then
                ' All good
            Else
                ' Add a placeholder.
                m_HousingHistory = Nothing
                ' The record is built with the same client, replica flag, person and user as this
                ' person, so it is written through the same connection.
                Dim oNew As New cHousingHistory(Me.m_oDataClient, Me.m_bIsReplica, Me.PersonID, Me.UserID)
                With oNew
                    .PersonID = Me.PersonID
                    ' The record is stamped with the current time, not with any date taken from
                    ' the person row.
                    .Date = Date.Now
                    ' Only Address is trimmed; the other fields are copied as they are.
                    ' RecordExists was given the untrimmed Address, so a value with surrounding
                    ' spaces may fail the lookup yet be stored trimmed.
                    .Address = Me.Address.Trim
                    .Address2 = Me.Address2
                    .City = Me.City
                    .StateID = Me.StateID
                    .ZipCode = Me.ZipCode
                    .Zip9 = Me.Zip9
                    .CountyID = Me.CountyID
                    .EZFlag = Me.EZFlag
                    .UserID = Me.UserID
                    ' The record's rNew flag follows this object's replica flag rather than the
                    ' person's own rNew column.
                    .rNew = Me.m_bIsReplica
                    Call .Add()
                End With
            End If
        End If
    End Sub

End Class
