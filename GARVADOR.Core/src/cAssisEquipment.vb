' Maps one row of the [People-Assistance Junction] table onto an object with load, insert, update
' and delete operations, following the IDatabaseObject contract. Each public property setter
' records the new value in m_UpdateHash, keyed by column name, and raises a matching change event,
' so Update writes only the columns that changed. Load, Add and Update save a hash of the ToString
' snapshot. Update compares that hash with a freshly loaded copy to detect changes made underneath
' it by someone else. In replica mode, Add and Update also set the rNew and rChange flags before
' writing.
Imports fenvibex.DataTools

Public Class cAssisEquipment
    Implements IDatabaseObject
    ''' <summary>
    ''' Hash of the ToString text taken right after Load, Add or Update; Update compares it with a
    ''' fresh copy of the row, and Clear resets it to 0.
    ''' </summary>
    Private m_OriginalHashCode As Integer = 0
    ''' <summary>
    ''' Primary key of the row; set only by Load and Add, so no setter exists and it never enters
    ''' m_UpdateHash.
    ''' </summary>
    Private m_iHID As Integer = 0
    Private m_iPersonID As Integer = 0
    Private m_iAssistanceID As Integer = 0
    Private m_sOtherAssistance As String = ""
    Private m_iAssistanceLoan As Integer = 0
    ''' <summary>
    ''' Date fields use Nothing, which is the same value as #12:00:00 AM#, to mean "no date"; Add
    ''' and Update write that value as SQL null.
    ''' </summary>
    Private m_dAssisLoanDate As Date = Nothing
    Private m_dAssisDueDate As Date = Nothing
    Private m_dAssisReturnDate As Date = Nothing
    Private m_iInventoryNumber As Integer = 0
    Private m_sNotes As String = ""
    Private m_iGrantID As Integer = 0
    Private m_iSiteID As Integer = 0
    Private m_brNew As Boolean = False
    Private m_brChange As Boolean = False
    Private m_iUserID As Integer = 0
    ''' <summary>
    ''' Set once by the constructors; when True, Add marks the row rNew and Update marks existing
    ''' rows rChange.
    ''' </summary>
    Private m_bIsReplica As Boolean = False
    Private m_oDataClient As CDataClientBase
    ''' <summary>
    ''' Pending column changes, keyed by the exact column names used in the UPDATE statement; it
    ''' must be created before any property setter runs.
    ''' </summary>
    Private m_UpdateHash As Hashtable
    ''' <summary>
    ''' True until a row has been loaded or inserted; Clear and Delete set it back to True.
    ''' </summary>
    Private m_bIsNew As Boolean
    ''' <summary>
    '''  A unique identifier for the object. In this case the PrimaryKey.
    ''' </summary>
    Public ReadOnly Property UniqueIdentifier As Integer Implements IDatabaseObject.UniqueIdentifier
        Get
            ' Same value as HID, so an unsaved object reports 0.
            Return HID
        End Get
    End Property
    ''' <summary>
    ''' Refresh object to the database
    ''' </summary>
    Public Sub ReLoad() Implements IDatabaseObject.ReLoad
        ' Without a saved key there is no row to re-read, so an unsaved object is left untouched.
        If HID <> 0 Then
            ' The key is copied first because Clear zeroes m_iHID, and Load would otherwise be
            ' called with 0.
            Dim iSaveHID As Integer = HID
            Clear()
            Load(iSaveHID)
        End If
    End Sub
    ''' <summary>
    ''' Get Hash Code
    ''' </summary>
    Public Function GetHashCode() As Integer Implements IDatabaseObject.GetHashCode
        ' Hashes the ToString text, so two objects with equal field values give equal codes;
        ' Update relies on this to compare a fresh copy with m_OriginalHashCode.
        Return Me.ToString.GetHashCode
    End Function
    ''' <summary>
    ''' One event exists per settable property, and each is raised only when its setter sees a value
    ''' different from the current one.
    ''' </summary>
    Public Event PersonIDChanged As EventHandler
    Public Event AssistanceIDChanged As EventHandler
    Public Event OtherAssistanceChanged As EventHandler
    Public Event AssistanceLoanChanged As EventHandler
    Public Event AssisLoanDateChanged As EventHandler
    Public Event AssisDueDateChanged As EventHandler
    Public Event AssisReturnDateChanged As EventHandler
    Public Event InventoryNumberChanged As EventHandler
    Public Event NotesChanged As EventHandler
    Public Event GrantIDChanged As EventHandler
    Public Event SiteIDChanged As EventHandler
    Public Event rNewChanged As EventHandler
    Public Event rChangeChanged As EventHandler
    Public Event UserIDChanged As EventHandler

    Public ReadOnly Property HID As Integer
        Get
            Return m_iHID
        End Get
    End Property
    Public Property PersonID As Integer
        Get
            Return m_iPersonID
        End Get
        Set(value As Integer)
            ' Assigning the current value does nothing, so it neither adds a hash entry nor raises
            ' the event.
            If (m_iPersonID <> value) Then
                m_iPersonID = value
                ' An entry that already exists is overwritten rather than added again; for
                ' example, PersonID 5→7→5 leaves PersonID=5 pending and HasChanges stays True.
                If m_UpdateHash.ContainsKey("PersonID") Then
                    m_UpdateHash.Item("PersonID") = m_iPersonID
                Else
                    m_UpdateHash.Add("PersonID", m_iPersonID)
                End If
                RaiseEvent PersonIDChanged(Me, New EventArgs)
            End If
        End Set
    End Property
    Public Property AssistanceID As Integer
        Get
            Return m_iAssistanceID
        End Get
        Set(value As Integer)
            If (m_iAssistanceID <> value) Then
                m_iAssistanceID = value
                If m_UpdateHash.ContainsKey("AssistanceID") Then
                    m_UpdateHash.Item("AssistanceID") = m_iAssistanceID
                Else
                    m_UpdateHash.Add("AssistanceID", m_iAssistanceID)
                End If
                RaiseEvent AssistanceIDChanged(Me, New EventArgs)
            End If
        End Set
    End Property
    Public Property OtherAssistance As String
        Get
            Return m_sOtherAssistance
        End Get
        Set(value As String)
            ' Strings compare with VB semantics, where Nothing equals "", so changing "" to
            ' Nothing counts as no change.
            If (m_sOtherAssistance <> value) Then
                m_sOtherAssistance = value
                If m_UpdateHash.ContainsKey("OtherAssistance") Then
                    m_UpdateHash.Item("OtherAssistance") = m_sOtherAssistance
                Else
                    m_UpdateHash.Add("OtherAssistance", m_sOtherAssistance)
                End If
                RaiseEvent OtherAssistanceChanged(Me, New EventArgs)
            End If
        End Set
    End Property
    Public Property AssistanceLoan As Integer
        Get
            Return m_iAssistanceLoan
        End Get
        Set(value As Integer)
            If (m_iAssistanceLoan <> value) Then
                m_iAssistanceLoan = value
                If m_UpdateHash.ContainsKey("AssistanceLoan") Then
                    m_UpdateHash.Item("AssistanceLoan") = m_iAssistanceLoan
                Else
                    m_UpdateHash.Add("AssistanceLoan", m_iAssistanceLoan)
                End If
                RaiseEvent AssistanceLoanChanged(Me, New EventArgs)
            End If
        End Set
    End Property
    Public Property AssisLoanDate As Date
        Get
            Return m_dAssisLoanDate
        End Get
        Set(value As Date)
            ' Clearing a date means assigning Nothing; Update then writes null for it.
            If (m_dAssisLoanDate <> value) Then
                m_dAssisLoanDate = value
                If m_UpdateHash.ContainsKey("AssisLoanDate") Then
                    m_UpdateHash.Item("AssisLoanDate") = m_dAssisLoanDate
                Else
                    m_UpdateHash.Add("AssisLoanDate", m_dAssisLoanDate)
                End If
                RaiseEvent AssisLoanDateChanged(Me, New EventArgs)
            End If
        End Set
    End Property
    Public Property AssisDueDate As Date
        Get
            Return m_dAssisDueDate
        End Get
        Set(value As Date)
            If (m_dAssisDueDate <> value) Then
                m_dAssisDueDate = value
                If m_UpdateHash.ContainsKey("AssisDueDate") Then
                    m_UpdateHash.Item("AssisDueDate") = m_dAssisDueDate
                Else
                    m_UpdateHash.Add("AssisDueDate", m_dAssisDueDate)
                End If
                RaiseEvent AssisDueDateChanged(Me, New EventArgs)
            End If
        End Set
    End Property
    Public Property AssisReturnDate As Date
        Get
            Return m_dAssisReturnDate
        End Get
        Set(value As Date)
            If (m_dAssisReturnDate <> value) Then
                m_dAssisReturnDate = value
                If m_UpdateHash.ContainsKey("AssisReturnDate") Then
                    m_UpdateHash.Item("AssisReturnDate") = m_dAssisReturnDate
                Else
                    m_UpdateHash.Add("AssisReturnDate", m_dAssisReturnDate)
                End If
                RaiseEvent AssisReturnDateChanged(Me, New EventArgs)
            End If
        End Set
    End Property
    Public Property InventoryNumber As Integer
        Get
            Return m_iInventoryNumber
        End Get
        Set(value As Integer)
            If (m_iInventoryNumber <> value) Then
                m_iInventoryNumber = value
                If m_UpdateHash.ContainsKey("InventoryNumber") Then
                    m_UpdateHash.Item("InventoryNumber") = m_iInventoryNumber
                Else
                    m_UpdateHash.Add("InventoryNumber", m_iInventoryNumber)
                End If
                RaiseEvent InventoryNumberChanged(Me, New EventArgs)
            End If
        End Set
    End Property
    Public Property Notes As String
        Get
            Return m_sNotes
        End Get
        Set(value As String)
            If (m_sNotes <> value) Then
                m_sNotes = value
                If m_UpdateHash.ContainsKey("Notes") Then
                    m_UpdateHash.Item("Notes") = m_sNotes
                Else
                    m_UpdateHash.Add("Notes", m_sNotes)
                End If
                RaiseEvent NotesChanged(Me, New EventArgs)
            End If
        End Set
    End Property
    Public Property GrantID As Integer
        Get
            Return m_iGrantID
        End Get
        Set(value As Integer)
            If (m_iGrantID <> value) Then
                m_iGrantID = value
                If m_UpdateHash.ContainsKey("GrantID") Then
                    m_UpdateHash.Item("GrantID") = m_iGrantID
                Else
                    m_UpdateHash.Add("GrantID", m_iGrantID)
                End If
                RaiseEvent GrantIDChanged(Me, New EventArgs)
            End If
        End Set
    End Property
    Public Property SiteID As Integer
        Get
            Return m_iSiteID
        End Get
        Set(value As Integer)
            If (m_iSiteID <> value) Then
                m_iSiteID = value
                If m_UpdateHash.ContainsKey("SiteID") Then
                    m_UpdateHash.Item("SiteID") = m_iSiteID
                Else
                    m_UpdateHash.Add("SiteID", m_iSiteID)
                End If
                RaiseEvent SiteIDChanged(Me, New EventArgs)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Replica flag; Add sets it to True in replica mode, and Update checks it before setting
    ''' rChange.
    ''' </summary>
    Public Property rNew As Boolean
        Get
            Return m_brNew
        End Get
        Set(value As Boolean)
            If (m_brNew <> value) Then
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
    ''' <summary>
    ''' Replica flag; Update sets it to True for rows not marked rNew, which also puts it into the
    ''' pending changes being written.
    ''' </summary>
    Public Property rChange As Boolean
        Get
            Return m_brChange
        End Get
        Set(value As Boolean)
            If (m_brChange <> value) Then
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
    Public Property UserID As Integer
        Get
            Return m_iUserID
        End Get
        Set(value As Integer)
            If (m_iUserID <> value) Then
                m_iUserID = value
                If m_UpdateHash.ContainsKey("UserID") Then
                    m_UpdateHash.Item("UserID") = m_iUserID
                Else
                    m_UpdateHash.Add("UserID", m_iUserID)
                End If
                RaiseEvent UserIDChanged(Me, New EventArgs)
            End If
        End Set
    End Property
    Public ReadOnly Property IsNew As Boolean Implements IDatabaseObject.IsNew
        Get
            Return m_bIsNew
        End Get
    End Property
    Public ReadOnly Property HasChanges As Boolean Implements IDatabaseObject.HasChanges
        Get
            ' True once any setter has changed a value since the last Load, Add, Update or
            ' constructor; Update writes nothing while this is False.
            Return m_UpdateHash.Count <> 0
        End Get
    End Property

#Region "Constructors"

    ''' <summary>
    ''' Creates an empty, unsaved object; m_UpdateHash is created here because every setter needs
    ''' it.
    ''' </summary>
    Public Sub New(ByRef _oDataClient As CDataClientBase, ByRef _bIsReplica As Boolean)
        m_oDataClient = _oDataClient
        m_UpdateHash = New Hashtable
        m_bIsReplica = _bIsReplica
        m_bIsNew = True
    End Sub
    Public Sub New(ByRef _oDataClient As CDataClientBase, ByRef _bIsReplica As Boolean, _
                   _PersonID As Integer, _UserID As Integer)
        m_oDataClient = _oDataClient
        ' The hash has to exist before the PersonID and UserID setters below run.
        m_UpdateHash = New Hashtable
        ' Goes through the setters so the fields are set, and the setters also raise their events,
        ' though no handler can be attached yet.
        PersonID = _PersonID
        UserID = _UserID
        m_bIsReplica = _bIsReplica
        m_bIsNew = True
        ' Drops the entries the two setters just added, so the starting values do not count as
        ' pending changes.
        m_UpdateHash.Clear()
    End Sub

#End Region

    ''' <summary>
    '''  Retrieval Routine
    ''' </summary>
    ''' <param name="_HID">The value of the object's identifier</param>
    ''' <returns>True if successful, otherwise an exception will be thrown</returns>
    Public Function Load(_HID As Integer) As Boolean Implements IDatabaseObject.Load
        Dim bSuccess As Boolean = False
        Dim sCommand As String
        Dim oReader As IDataReader = Nothing
        Try
            ' Resets everything first, so when no row matches, the object is left empty with IsNew
            ' True and the function returns False.
            Clear()
            ' The key is an Integer, so the concatenated text is always a plain number.
            sCommand = "SELECT * FROM [People-Assistance Junction] WHERE HID= " & _HID
            oReader = m_oDataClient.ExecuteReader(sCommand)
            If oReader.Read Then
                If Not IsDBNull(oReader("HID")) Then
                    ' HID is written to the field directly because the property is read-only.
                    m_iHID = CInt(oReader("HID"))
                End If
                If Not IsDBNull(oReader("PersonID")) Then
                    ' Each column goes through its setter, which also fills m_UpdateHash and
                    ' raises the event; NULL columns keep the defaults Clear set.
                    PersonID = CInt(oReader("PersonID"))
                End If
                If Not IsDBNull(oReader("AssistanceID")) Then
                    AssistanceID = CInt(oReader("AssistanceID"))
                End If
                If Not IsDBNull(oReader("OtherAssistance")) Then
                    OtherAssistance = CStr(oReader("OtherAssistance"))
                End If
                If Not IsDBNull(oReader("AssistanceLoan")) Then
                    AssistanceLoan = CInt(oReader("AssistanceLoan"))
                End If
                If Not IsDBNull(oReader("AssisLoanDate")) Then
                    AssisLoanDate = CDate(oReader("AssisLoanDate"))
                End If
                If Not IsDBNull(oReader("AssisDueDate")) Then
                    AssisDueDate = CDate(oReader("AssisDueDate"))
                End If
                If Not IsDBNull(oReader("AssisReturnDate")) Then
                    AssisReturnDate = CDate(oReader("AssisReturnDate"))
                End If
                If Not IsDBNull(oReader("InventoryNumber")) Then
                    InventoryNumber = CInt(oReader("InventoryNumber"))
                End If
                If Not IsDBNull(oReader("Notes")) Then
                    Notes = CStr(oReader("Notes"))
                End If
                If Not IsDBNull(oReader("GrantID")) Then
                    GrantID = CInt(oReader("GrantID"))
                End If
                If Not IsDBNull(oReader("SiteID")) Then
                    SiteID = CInt(oReader("SiteID"))
                End If
                If Not IsDBNull(oReader("rNew")) Then
                    rNew = CBool(oReader("rNew"))
                End If
                If Not IsDBNull(oReader("rChange")) Then
                    rChange = CBool(oReader("rChange"))
                End If
                If Not IsDBNull(oReader("UserID")) Then
                    UserID = CInt(oReader("UserID"))
                End If
                ' Removes the entries the setters added while loading, so a freshly loaded object
                ' reports HasChanges False.
                m_UpdateHash.Clear()
                ' Snapshot of the row as loaded; Update checks later that the database still
                ' matches it.
                m_OriginalHashCode = Me.ToString.GetHashCode
                m_bIsNew = False
                bSuccess = True
            End If
        Catch ex As Exception
            Throw ex
        Finally
            ' The reader is closed on success, on a missing row and on an exception alike.
            If oReader IsNot Nothing AndAlso Not oReader.IsClosed Then
                oReader.Close()
            End If
            oReader = Nothing
        End Try
        Return bSuccess
    End Function
    ''' <summary>
    ''' Lists every field, one per line; GetHashCode and the change check in Update depend on it, so
    ''' a field left out here is not covered by that check.
    ''' </summary>
    Public Overrides Function ToString() As String Implements IDatabaseObject.ToString
        Dim sBuilder As New Text.StringBuilder("GARVADOR.Core::cAssisEquipment" & Environment.NewLine)
        sBuilder.Append("HID: " & CStr(HID) & Environment.NewLine)
        sBuilder.Append("PersonID: " & CStr(PersonID) & Environment.NewLine)
        sBuilder.Append("AssistanceID: " & CStr(AssistanceID) & Environment.NewLine)
        sBuilder.Append("OtherAssistance: " & OtherAssistance & Environment.NewLine)
        sBuilder.Append("AssistanceLoan: " & CStr(AssistanceLoan) & Environment.NewLine)
        ' CStr turns an unset date into the text for #12:00:00 AM#, so unset dates still compare
        ' consistently.
        sBuilder.Append("AssisLoanDate: " & CStr(AssisLoanDate) & Environment.NewLine)
        sBuilder.Append("AssisDueDate: " & CStr(AssisDueDate) & Environment.NewLine)
        sBuilder.Append("AssisReturnDate: " & CStr(AssisReturnDate) & Environment.NewLine)
        sBuilder.Append("InventoryNumber: " & CStr(InventoryNumber) & Environment.NewLine)
        sBuilder.Append("Notes: " & Notes & Environment.NewLine)
        sBuilder.Append("GrantID: " & CStr(GrantID) & Environment.NewLine)
        sBuilder.Append("SiteID: " & CStr(SiteID) & Environment.NewLine)
        sBuilder.Append("rNew: " & CStr(rNew) & Environment.NewLine)
        sBuilder.Append("rChange: " & CStr(rChange) & Environment.NewLine)
        sBuilder.Append("UserID: " & CStr(UserID) & Environment.NewLine)
        Return sBuilder.ToString
    End Function
    'Make sure all these variables get set to their default values
    Public Sub Clear() Implements IDatabaseObject.Clear
        ' Fields below are written directly, not through setters, so Clear raises no events and
        ' leaves no pending changes.
        If m_UpdateHash.Count > 0 Then
            m_UpdateHash.Clear()
        End If
        m_OriginalHashCode = 0
        m_iHID = 0
        m_iPersonID = 0
        m_iAssistanceID = 0
        m_sOtherAssistance = ""
        m_iAssistanceLoan = 0
        m_dAssisLoanDate = Nothing
        m_dAssisDueDate = Nothing
        m_dAssisReturnDate = Nothing
        m_iInventoryNumber = 0
        m_sNotes = ""
        m_iGrantID = 0
        m_iSiteID = 0
        m_brNew = False
        m_brChange = False
        m_iUserID = 0
        ' A cleared object counts as unsaved again, even though it may have been loaded before.
        m_bIsNew = True
    End Sub

#Region "Persistence"

    'This returns True or False depending on the success of the routine
    'You can throw an exception here as well.
    ''' <summary>
    '''  Update Routine
    ''' </summary>
    ''' <remarks>Update only the difference</remarks>
    Public Function Update(Optional CheckForDifferences As Boolean = True) As Boolean Implements fenvibex.DataTools.IDatabaseObject.Update
        Dim bSuccess As Boolean = False
        ' With no pending changes the database is not touched and the result is False.
        If HasChanges Then
            ' If we should check for differences then load a new copy of this object
            ' get it's hash code and compare it to our original hash code.
            If CheckForDifferences Then
                ' Loads a second copy of the same row so its current state can be compared with
                ' the snapshot taken at load time.
                Dim oNewData As New cAssisEquipment(m_oDataClient, m_bIsReplica)
                oNewData.Load(HID)
                ' Any field that differs from the snapshot changes the hashed text; for example,
                ' another writer editing Notes makes the hashes differ and the update is refused.
                If oNewData.GetHashCode <> m_OriginalHashCode Then
                    Throw New UnderlyingDataHasChangedException
                End If
            End If
            'update this object since the underlying data has not changed
            Try
                If m_bIsReplica Then
                    ' Only rows not already marked new are flagged as changed; setting rChange
                    ' here adds it to m_UpdateHash, so the flag is written with this statement.
                    If m_brNew = False Then
                        rChange = True
                    End If
                End If
                Dim oEnum As IDictionaryEnumerator
                Dim sCommand As String
                ' Hashtable enumeration order is not fixed, so the order of columns in the SET
                ' list can vary between calls.
                oEnum = m_UpdateHash.GetEnumerator
                sCommand = "UPDATE [People-Assistance Junction] SET "
                While oEnum.MoveNext
                    ' The String check stops a numeric-looking text such as "42" from being
                    ' written unquoted; real numbers go in as raw literals.
                    If IsNumeric(oEnum.Value) AndAlso Not TypeOf oEnum.Value Is String Then
                        sCommand &= oEnum.Key & " = " & oEnum.Value & ", "
                    ElseIf TypeOf oEnum.Value Is Date Then
                        ' Nothing and #12:00:00 AM# are the same Date value, and either one
                        ' becomes SQL null.
                        If oEnum.Value = Nothing OrElse oEnum.Value = #12:00:00 AM# Then
                            sCommand &= oEnum.Key & " = null, "
                        Else
                            sCommand &= oEnum.Key & " = " & m_oDataClient.FormatDate(oEnum.Value) & ", "
                        End If
                    ElseIf (oEnum.Key = "Notes" AndAlso oEnum.Value = "") OrElse (TryCast(oEnum.Value, String) = String.Empty) Then
                        sCommand &= oEnum.Key & " = null, "
                    Else
                        ' Any other value goes through CDataClientBase.Quote before being placed
                        ' in the statement.
                        sCommand &= oEnum.Key & " = " & CDataClientBase.Quote(oEnum.Value) & ", "
                    End If
                End While
                ' Removes the ", " left after the last column; HasChanges guarantees at least one
                ' column was added. Example: PersonID 5 and empty Notes give "SET PersonID = 5,
                ' Notes = null WHERE HID=12".
                sCommand = sCommand.Remove(sCommand.Length - 2, 2)
                sCommand &= " WHERE HID=" & m_iHID
                m_oDataClient.ExecuteNonQuery(sCommand)
                ' After a successful write the object counts as freshly loaded again: nothing
                ' pending, a new snapshot, and not new.
                m_UpdateHash.Clear()
                m_OriginalHashCode = Me.ToString.GetHashCode
                m_bIsNew = False
                bSuccess = True
            Catch ex As Exception
                Throw ex
            End Try
        End If

        Return bSuccess
    End Function

    'This returns True or False depending on the success of the routine
    'You can throw an exception here as well.
    ''' <summary>
    '''  Delete Routine
    ''' </summary>
    ''' <remarks>This function will delete only one record at a time</remarks>
    Public Function Delete() As Boolean Implements fenvibex.DataTools.IDatabaseObject.Delete
        Dim bSuccess As Boolean = False
        Try
            Dim sCommand As String
            ' The WHERE clause uses m_iHID as it stands, whether or not the object was ever loaded
            ' or inserted.
            sCommand = "DELETE FROM [People-Assistance Junction] WHERE HID = " & m_iHID
            m_oDataClient.ExecuteNonQuery(sCommand)
            ' The fields, including HID, are kept; only IsNew goes back to True.
            m_bIsNew = True
            bSuccess = True
        Catch ex As Exception
            Throw ex
        End Try
        Return bSuccess
    End Function

    'This returns True or False depending on the success of the routine
    'You can throw an exception here as well.
    ''' <summary>
    '''  Insert Routine
    ''' </summary>
    ''' <remarks>This function will insert only one record at a time</remarks>
    Public Function Add() As Boolean Implements fenvibex.DataTools.IDatabaseObject.Add
        Dim bSuccess As Boolean = False
        Try
            If m_bIsReplica Then
                ' The setter marks the flag so the insert writes it; the pending entry is cleared
                ' again after the insert.
                rNew = True
            End If
            Dim sCommand As String
            sCommand = "INSERT INTO [People-Assistance Junction] (PersonID, AssistanceID, OtherAssistance, AssistanceLoan, AssisLoanDate, AssisDueDate, AssisReturnDate, InventoryNumber, Notes, GrantID, SiteID, rNew, rChange, UserID, "
            ' Removes the trailing ", " from the column list before the VALUES part is added.
            sCommand = sCommand.Remove(sCommand.Length - 2, 2)
            sCommand &= ") VALUES ("
            ' IIf always evaluates both branches; 0 for an integer means "not set" and becomes
            ' Null.
            sCommand &= IIf(m_iPersonID <> 0, m_iPersonID, "Null") & ", "
            sCommand &= IIf(m_iAssistanceID <> 0, m_iAssistanceID, "Null") & ", "
            ' Comparing with Nothing uses VB string semantics, so an empty string also counts as
            ' not set and becomes Null.
            sCommand &= IIf(m_sOtherAssistance <> Nothing, CDataClientBase.Quote(m_sOtherAssistance), "Null") & ", "
            sCommand &= IIf(m_iAssistanceLoan <> 0, m_iAssistanceLoan, "Null") & ", "
            ' Unset dates equal #12:00:00 AM# and become Null; others are formatted by the data
            ' client, which is also called for unset dates because IIf evaluates both sides.
            sCommand &= IIf(m_dAssisLoanDate <> #12:00:00 AM#, m_oDataClient.FormatDate(m_dAssisLoanDate, False), "Null") & ", "
            sCommand &= IIf(m_dAssisDueDate <> #12:00:00 AM#, m_oDataClient.FormatDate(m_dAssisDueDate, False), "Null") & ", "
            sCommand &= IIf(m_dAssisReturnDate <> #12:00:00 AM#, m_oDataClient.FormatDate(m_dAssisReturnDate, False), "Null") & ", "
            sCommand &= IIf(m_iInventoryNumber <> 0, m_iInventoryNumber, "Null") & ", "
            sCommand &= IIf(m_sNotes <> Nothing, CDataClientBase.Quote(m_sNotes), "Null") & ", "
            sCommand &= IIf(m_iGrantID <> 0, m_iGrantID, "Null") & ", "
            sCommand &= IIf(m_iSiteID <> 0, m_iSiteID, "Null") & ", "
            ' A False flag is written as 0; the boolean columns are never Null.
            sCommand &= IIf(m_brNew = True, m_brNew, "0") & ", "
            sCommand &= IIf(m_brChange = True, m_brChange, "0") & ", "
            sCommand &= IIf(m_iUserID <> 0, m_iUserID, "Null") & ", "
            sCommand &= ""
            ' Remove last " ,"
            sCommand = sCommand.Remove(sCommand.Length - 2, 2)
            sCommand &= ")"
            ' Get the HID of the inserted object with the insert so that the *next* save will
            ' update and not insert
            ' HID must be set here, because Update and Delete use it in their WHERE clauses.
            ' Without it they would target HID 0.
            m_iHID = CInt(m_oDataClient.ExecuteInsert(sCommand))
            ' After the insert the object behaves like a loaded one: not new, nothing pending, and
            ' a snapshot for the next Update to check against.
            m_bIsNew = False
            m_UpdateHash.Clear()
            m_OriginalHashCode = Me.ToString.GetHashCode
            bSuccess = True
        Catch ex As Exception
            Throw ex
        End Try
        Return bSuccess
    End Function

#End Region

End Class
