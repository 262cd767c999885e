' Keeps one row of the [Housing History] table in memory and moves it to and from the database
' through a CDataClientBase. Each property setter records a changed value in m_UpdateHash under
' its column name and raises that field's event. Update turns the hash into an UPDATE statement,
' while Add inserts every field and reads back the generated HID. Load fills the fields through
' the setters, then clears the hash and stores a hash code of ToString as a snapshot, which Update
' can compare against before it writes. After Add or Update, UpdatePeopleTable copies the address
' onto the person's [People] row when this row is that person's newest.
Imports fenvibex.DataTools
Imports System.Text

Public Class cHousingHistory
    Implements IDatabaseObject

#Region " Class Data "
    'All of the data represented by this object is kept in memory to avoid 
    'repetitivie database calls.
    Private m_OriginalHashCode As Integer = 0
    ''' <summary>
    ''' Zero means no row has been loaded or inserted yet. ReLoad skips its work on zero, and only
    ''' Load, Add and Clear assign this field.
    ''' </summary>
    Private m_iHID As Integer = 0
    Private m_iPersonID As Integer = 0
    Private m_iHousingID As Integer = 0
    Private m_iAccessibilityCode As Integer = 0
    Private m_dDate As DateTime = DateTime.MinValue
    Private m_sAddress As String = ""
    Private m_sAddress2 As String = ""
    Private m_sCity As String = ""
    Private m_iStateID As Integer = 0
    Private m_sZipCode As String = ""
    Private m_sZip9 As String = ""
    Private m_iCountyID As Integer = 0
    ''' <summary>
    ''' Held as an Integer even though EZFlag exposes it as a Boolean, so each get and set converts.
    ''' In VB, True converts to -1.
    ''' </summary>
    Private m_bEZFlag As Integer = 0
    Private m_sNotes As String = ""
    Private m_iUserID As Integer = 0
    Private m_iSiteID As Integer = 0
    ''' <summary>
    ''' These two flags are set by code only when m_bIsReplica is True: Add sets rNew, and Update
    ''' sets rChange.
    ''' </summary>
    Private m_brNew As Boolean = False
    Private m_brChange As Boolean = False
    ''' <summary>
    ''' Set only by the constructor. Update passes it on to the temporary copy that it loads for its
    ''' difference check.
    ''' </summary>
    Private m_bIsReplica As Boolean = False
#End Region

#Region " Implementation of IUniqueInteger "
    ''' <summary>
    ''' Returns HID, so this is zero until Load finds a row or Add inserts one.
    ''' </summary>
    ReadOnly Property UniqueIdentifier() As Integer Implements IDatabaseObject.UniqueIdentifier
        Get
            Return HID
        End Get
    End Property

    'Request to reload the record into memory.
    Public Sub ReLoad() Implements IDatabaseObject.ReLoad
        ' With HID zero there is no row to read back, so nothing happens and the fields keep their
        ' current values.
        If Me.HID <> 0 Then
            ' The id is copied first because Clear resets m_iHID to zero before Load runs.
            Dim TempHID As Integer = Me.HID
            Clear()
            Load(TempHID)
        End If
    End Sub

    ''' <summary>
    ''' Hashes the ToString text, so two objects with identical field values, HID included, give the
    ''' same code. Update compares this code on a freshly loaded copy against m_OriginalHashCode.
    ''' </summary>
    Public Shadows Function GetHashCode() As Integer Implements IDatabaseObject.GetHashCode
        Return Me.ToString.GetHashCode
    End Function

#End Region

    ''' <summary>
    ''' Each event fires only when its setter sees a real change. Load also fires them for every
    ''' non-null column that differs from the cleared default, because it assigns through the
    ''' setters.
    ''' </summary>
    Public Event PersonIDChanged As EventHandler
    Public Event HousingIDChanged As EventHandler
    Public Event AccessibilityCodeChanged As EventHandler
    Public Event DateChanged As EventHandler
    Public Event AddressChanged As EventHandler
    Public Event Address2Changed As EventHandler
    Public Event CityChanged As EventHandler
    Public Event StateIDChanged As EventHandler
    Public Event ZipCodeChanged As EventHandler
    Public Event Zip9Changed As EventHandler
    Public Event CountyIDChanged As EventHandler
    Public Event EZFlagChanged As EventHandler
    Public Event NotesChanged As EventHandler
    Public Event UserIDChanged As EventHandler
    Public Event SiteIDChanged As EventHandler
    Public Event rNewChanged As EventHandler
    Public Event rChangeChanged As EventHandler

    ''' <summary>
    ''' There is no setter, so callers cannot change the id that Update and Delete use in their
    ''' WHERE clauses.
    ''' </summary>
    ReadOnly Property HID() As Integer
        Get
            Return m_iHID
        End Get
    End Property

    ''' <summary>
    ''' The equality test means that assigning the current value leaves m_UpdateHash and HasChanges
    ''' untouched. Setting 0 to 5 and then to 7 leaves one entry, "PersonID" = 7, which Update
    ''' writes as "PersonID = 7".
    ''' </summary>
    Property PersonID() As Integer
        Get
            Return m_iPersonID
        End Get

        Set(ByVal Value As Integer)
            If Not (m_iPersonID = Value) Then
                m_iPersonID = Value
                If m_UpdateHash.ContainsKey("PersonID") Then
                    m_UpdateHash("PersonID") = m_iPersonID
                Else
                    m_UpdateHash.Add("PersonID", m_iPersonID)
                End If
                RaiseEvent PersonIDChanged(Me, New System.EventArgs)
            End If
        End Set
    End Property

    Property HousingID() As Integer
        Get
            Return m_iHousingID
        End Get

        Set(ByVal Value As Integer)
            If Not (m_iHousingID = Value) Then
                m_iHousingID = Value
                If m_UpdateHash.ContainsKey("HousingID") Then
                    m_UpdateHash("HousingID") = m_iHousingID
                Else
                    m_UpdateHash.Add("HousingID", m_iHousingID)
                End If
                RaiseEvent HousingIDChanged(Me, New System.EventArgs)
            End If
        End Set
    End Property

    Property AccessibilityCode() As Integer
        Get
            Return m_iAccessibilityCode
        End Get

        Set(ByVal Value As Integer)
            If Not (m_iAccessibilityCode = Value) Then
                m_iAccessibilityCode = Value
                If m_UpdateHash.ContainsKey("AccessibilityCode") Then
                    m_UpdateHash("AccessibilityCode") = m_iAccessibilityCode
                Else
                    m_UpdateHash.Add("AccessibilityCode", m_iAccessibilityCode)
                End If
                RaiseEvent AccessibilityCodeChanged(Me, New System.EventArgs)
            End If
        End Set
    End Property

    ''' <summary>
    ''' The key keeps its brackets because Update writes hash keys into the SET clause exactly as
    ''' stored, and this matches the [Date] in Add's column list.
    ''' </summary>
    Property [Date]() As DateTime
        Get
            Return m_dDate
        End Get

        Set(ByVal Value As DateTime)
            If Not (m_dDate = Value) Then
                m_dDate = Value
                If m_UpdateHash.ContainsKey("[Date]") Then
                    m_UpdateHash("[Date]") = m_dDate
                Else
                    m_UpdateHash.Add("[Date]", m_dDate)
                End If
                RaiseEvent DateChanged(Me, New System.EventArgs)
            End If
        End Set
    End Property

    ''' <summary>
    ''' VB's string = treats Nothing and "" as equal, so replacing "" with Nothing is not seen as a
    ''' change and is not queued.
    ''' </summary>
    Property Address() As String
        Get
            Return m_sAddress
        End Get

        Set(ByVal Value As String)
            If Not (m_sAddress = Value) Then
                m_sAddress = Value
                If m_UpdateHash.ContainsKey("Address") Then
                    m_UpdateHash("Address") = m_sAddress
                Else
                    m_UpdateHash.Add("Address", m_sAddress)
                End If
                RaiseEvent AddressChanged(Me, New System.EventArgs)
            End If
        End Set
    End Property

    Property Address2() As String
        Get
            Return m_sAddress2
        End Get

        Set(ByVal Value As String)
            If Not (m_sAddress2 = Value) Then
                m_sAddress2 = Value
                If m_UpdateHash.ContainsKey("Address2") Then
                    m_UpdateHash("Address2") = m_sAddress2
                Else
                    m_UpdateHash.Add("Address2", m_sAddress2)
                End If
                RaiseEvent Address2Changed(Me, New System.EventArgs)
            End If
        End Set
    End Property

    Property City() As String
        Get
            Return m_sCity
        End Get

        Set(ByVal Value As String)
            If Not (m_sCity = Value) Then
                m_sCity = Value
                If m_UpdateHash.ContainsKey("City") Then
                    m_UpdateHash("City") = m_sCity
                Else
                    m_UpdateHash.Add("City", m_sCity)
                End If
                RaiseEvent CityChanged(Me, New System.EventArgs)
            End If
        End Set
    End Property

    Property StateID() As Integer
        Get
            Return m_iStateID
        End Get

        Set(ByVal Value As Integer)
            If Not (m_iStateID = Value) Then
                m_iStateID = Value
                If m_UpdateHash.ContainsKey("StateID") Then
                    m_UpdateHash("StateID") = m_iStateID
                Else
                    m_UpdateHash.Add("StateID", m_iStateID)
                End If
                RaiseEvent StateIDChanged(Me, New System.EventArgs)
            End If
        End Set
    End Property

    Property ZipCode() As String
        Get
            Return m_sZipCode
        End Get

        Set(ByVal Value As String)
            If Not (m_sZipCode = Value) Then
                m_sZipCode = Value
                If m_UpdateHash.ContainsKey("ZipCode") Then
                    m_UpdateHash("ZipCode") = m_sZipCode
                Else
                    m_UpdateHash.Add("ZipCode", m_sZipCode)
                End If
                RaiseEvent ZipCodeChanged(Me, New System.EventArgs)
            End If
        End Set
    End Property

    Property Zip9() As String
        Get
            Return m_sZip9
        End Get

        Set(ByVal Value As String)
            If Not (m_sZip9 = Value) Then
                m_sZip9 = Value
                If m_UpdateHash.ContainsKey("Zip9") Then
                    m_UpdateHash("Zip9") = m_sZip9
                Else
                    m_UpdateHash.Add("Zip9", m_sZip9)
                End If
                RaiseEvent Zip9Changed(Me, New System.EventArgs)
            End If
        End Set
    End Property

    Property CountyID() As Integer
        Get
            Return m_iCountyID
        End Get

        Set(ByVal Value As Integer)
            If Not (m_iCountyID = Value) Then
                m_iCountyID = Value
                If m_UpdateHash.ContainsKey("CountyID") Then
                    m_UpdateHash("CountyID") = m_iCountyID
                Else
                    m_UpdateHash.Add("CountyID", m_iCountyID)
                End If
                RaiseEvent CountyIDChanged(Me, New System.EventArgs)
            End If
        End Set
    End Property

    ''' <summary>
    ''' The hash receives the Integer field rather than the Boolean value, so Update takes its
    ''' numeric branch for this key.
    ''' </summary>
    Property EZFlag() As Boolean
        Get
            Return m_bEZFlag
        End Get

        Set(ByVal Value As Boolean)
            If Not (m_bEZFlag = Value) Then
                m_bEZFlag = Value
                If m_UpdateHash.ContainsKey("EZFlag") Then
                    m_UpdateHash("EZFlag") = m_bEZFlag
                Else
                    m_UpdateHash.Add("EZFlag", m_bEZFlag)
                End If
                RaiseEvent EZFlagChanged(Me, New System.EventArgs)
            End If
        End Set
    End Property

    Property Notes() As String
        Get
            Return m_sNotes
        End Get

        Set(ByVal Value As String)
            If Not (m_sNotes = Value) Then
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

    Property UserID() As Integer
        Get
            Return m_iUserID
        End Get

        Set(ByVal Value As Integer)
            If Not (m_iUserID = Value) Then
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

    Property SiteID() As Integer
        Get
            Return m_iSiteID
        End Get

        Set(ByVal Value As Integer)
            If Not (m_iSiteID = Value) Then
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

    ''' <summary>
    ''' Add writes this flag into the INSERT, and Update reads it to decide whether to set rChange.
    ''' </summary>
    Property rNew() As Boolean
        Get
            Return m_brNew
        End Get

        Set(ByVal Value As Boolean)
            If Not (m_brNew = Value) Then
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

    Property rChange() As Boolean
        Get
            Return m_brChange
        End Get

        Set(ByVal Value As Boolean)
            If Not (m_brChange = Value) Then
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

#Region " Implementation of IDatabaseObject "
    ''' <summary>
    ''' The same client is handed to the temporary copy in Update, so both objects read through one
    ''' connection source.
    ''' </summary>
    Private m_oDataClient As CDataClientBase
    ''' <summary>
    ''' Maps a column name to its pending value. HasChanges is True exactly while it holds entries,
    ''' and Load, Clear, Add and a successful Update empty it.
    ''' </summary>
    Private m_UpdateHash As System.Collections.Hashtable
    ''' <summary>
    ''' True after construction, Clear and Delete. False once Load finds a row, or once Add or
    ''' Update succeeds.
    ''' </summary>
    Private m_bIsNew As Boolean

    ReadOnly Property IsNew() As Boolean Implements IDatabaseObject.IsNew
        Get
            Return m_bIsNew
        End Get
    End Property

    ReadOnly Property HasChanges() As Boolean Implements IDatabaseObject.HasChanges
        Get
            Return m_UpdateHash.Count <> 0
        End Get
    End Property
#End Region

    ''' <summary>
    ''' The ids go straight into the fields, not through the setters, so they raise no events, enter
    ''' no hash entry, and leave HasChanges False. Values of zero or below leave the field at 0.
    ''' </summary>
    Public Sub New(ByRef _oDataClient As CDataClientBase, ByRef _bIsReplica As Boolean, Optional ByVal _PersonID As Integer = 0, Optional ByVal _UserID As Integer = 0)
        m_oDataClient = _oDataClient
        m_UpdateHash = New System.Collections.Hashtable()
        m_bIsReplica = _bIsReplica
        m_bIsNew = True

        If _UserID > 0 Then m_iUserID = _UserID
        If _PersonID > 0 Then m_iPersonID = _PersonID
    End Sub

    ''' <summary>
    ''' Returns True only when a row with this HID exists. Because Clear runs first, a missing row
    ''' leaves the object empty and new, and the method returns False.
    ''' </summary>
    Public Function Load(ByVal _HID As Integer) As Boolean Implements IDatabaseObject.Load
        Dim bRetVal As Boolean = False
        Dim DataString As String
        Dim reader As IDataReader = Nothing
        Try
            Clear()
            DataString = "SELECT * FROM [Housing History] WHERE HID= " & _HID
            reader = m_oDataClient.ExecuteReader(DataString)
            If reader.Read Then
                ' HID has no setter, so the field is assigned directly. Columns that read as
                ' DBNull keep the defaults that Clear set.
                If Not IsDBNull(reader("HID")) Then m_iHID = CType(reader("HID"), Integer)
                If Not IsDBNull(reader("PersonID")) Then PersonID = CType(reader("PersonID"), Integer)
                If Not IsDBNull(reader("HousingID")) Then HousingID = CType(reader("HousingID"), Integer)
                If Not IsDBNull(reader("AccessibilityCode")) Then AccessibilityCode = CType(reader("AccessibilityCode"), Integer)
                If Not IsDBNull(reader("Date")) Then [Date] = CType(reader("Date"), DateTime)
                If Not IsDBNull(reader("Address")) Then Address = CType(reader("Address"), String)
                If Not IsDBNull(reader("Address2")) Then Address2 = CType(reader("Address2"), String)
                If Not IsDBNull(reader("City")) Then City = CType(reader("City"), String)
                If Not IsDBNull(reader("StateID")) Then StateID = CType(reader("StateID"), Integer)
                If Not IsDBNull(reader("ZipCode")) Then ZipCode = CType(reader("ZipCode"), String)
                If Not IsDBNull(reader("Zip9")) Then Zip9 = CType(reader("Zip9"), String)
                If Not IsDBNull(reader("CountyID")) Then CountyID = CType(reader("CountyID"), Integer)
                If Not IsDBNull(reader("EZFlag")) Then EZFlag = CType(reader("EZFlag"), Boolean)
                If Not IsDBNull(reader("Notes")) Then Notes = CType(reader("Notes"), String)
                If Not IsDBNull(reader("UserID")) Then UserID = CType(reader("UserID"), Integer)
                If Not IsDBNull(reader("SiteID")) Then SiteID = CType(reader("SiteID"), Integer)
                If Not IsDBNull(reader("rNew")) Then rNew = CType(reader("rNew"), Boolean)
                If Not IsDBNull(reader("rChange")) Then rChange = CType(reader("rChange"), Boolean)

                'Assume that the Load populates every field publicly available in this class.
                'Therefore, clear out the update hash since there cannot be any changes at
                'this point.
                m_UpdateHash.Clear()
                ' This snapshot is what Update's difference check compares against, so it must be
                ' taken after every field is filled.
                m_OriginalHashCode = Me.ToString.GetHashCode
                m_bIsNew = False

                bRetVal = True
            End If

        Catch ex As Exception
            ' Any error is rethrown to the caller. The Finally block still closes the reader on
            ' both the success and the failure path.
            Throw ex
        Finally
            ' The reader is still Nothing if ExecuteReader threw before returning one.
            If Not reader Is Nothing Then
                If Not reader.IsClosed Then
                    reader.Close()
                End If
            End If
            reader = Nothing
        End Try

        Return bRetVal
    End Function

    ''' <summary>
    ''' Builds one line per field. Because GetHashCode and the snapshots hash this text, a field
    ''' left out of it would not take part in change detection.
    ''' </summary>
    Public Overrides Function ToString() As String Implements IDatabaseObject.ToString
        Dim strRet As New StringBuilder("GARVADOR.Core::cHousingHistory" & System.Environment.NewLine)
        strRet.Append("HID: " & HID & System.Environment.NewLine)
        strRet.Append("PersonID: " & PersonID & System.Environment.NewLine)
        strRet.Append("HousingID: " & HousingID & System.Environment.NewLine)
        strRet.Append("AccessibilityCode: " & AccessibilityCode & System.Environment.NewLine)
        strRet.Append("Date: " & [Date] & System.Environment.NewLine)
        strRet.Append("Address: " & [Address] & System.Environment.NewLine)
        strRet.Append("Address2: " & [Address2] & System.Environment.NewLine)
        strRet.Append("City: " & [City] & System.Environment.NewLine)
        strRet.Append("StateID: " & StateID & System.Environment.NewLine)
        strRet.Append("ZipCode: " & ZipCode & System.Environment.NewLine)
        strRet.Append("Zip9: " & Zip9 & System.Environment.NewLine)
        strRet.Append("CountyID: " & CountyID & System.Environment.NewLine)
        strRet.Append("EZFlag: " & EZFlag & System.Environment.NewLine)
        strRet.Append("Notes: " & Notes & System.Environment.NewLine)
        strRet.Append("UserID: " & UserID & System.Environment.NewLine)
        strRet.Append("SiteID: " & SiteID & System.Environment.NewLine)
        strRet.Append("rNew: " & rNew & System.Environment.NewLine)
        strRet.Append("rChange: " & rChange & System.Environment.NewLine)
        Return strRet.ToString
    End Function

    ''' <summary>
    ''' Fields are reset directly rather than through the setters, so no events fire and the update
    ''' hash stays empty. The object is also marked new again.
    ''' </summary>
    Public Sub Clear() Implements IDatabaseObject.Clear
        'Clear the update hash first.
        If m_UpdateHash.Count > 0 Then m_UpdateHash.Clear()

        'All of the data represented by this object is kept in memory to avoid 
        'repetitivie database calls.
        m_OriginalHashCode = 0
        m_iHID = 0
        m_iPersonID = 0
        m_iHousingID = 0
        m_iAccessibilityCode = 0
        m_dDate = DateTime.MinValue
        m_sAddress = ""
        m_sAddress2 = ""
        m_sCity = ""
        m_iStateID = 0
        m_sZipCode = ""
        m_sZip9 = ""
        m_iCountyID = 0
        m_bEZFlag = 0
        m_sNotes = ""
        m_iUserID = 0
        m_iSiteID = 0
        m_brNew = False
        m_brChange = False
        m_bIsNew = True

    End Sub

    ''' <summary>
    ''' Returns True without touching the database when no setter has queued a change since the last
    ''' Load, Add or Update.
    ''' </summary>
    Public Function Update(Optional ByVal CheckForDifferences As Boolean = True) As Boolean Implements IDatabaseObject.Update
        Dim bRetVal As Boolean = False
        Dim DataString As String
        Dim enumerator As IDictionaryEnumerator

        If Not HasChanges Then Return True

        ' Reloads the row into a separate object and compares hash codes, throwing before any SQL
        ' runs if another writer changed it. A deleted row leaves the copy with HID 0, so its text
        ' differs and the exception is thrown too. Passing False skips the check.
        If CheckForDifferences Then
            Dim oTempPerson As New cHousingHistory(m_oDataClient, m_bIsReplica)
            oTempPerson.Load(Me.HID)
            If oTempPerson.GetHashCode <> m_OriginalHashCode Then
                Throw New UnderlyingDataHasChangedException
            End If
        End If

        Try
            'Mark the record as changed if it was marked as New or Changed before.
            If m_bIsReplica AndAlso m_brNew = False Then rChange = True

            ' The enumerator is taken after the rChange assignment above, so that queued flag is
            ' written in the same statement.
            enumerator = m_UpdateHash.GetEnumerator
            DataString = "UPDATE [Housing History] SET "
            While (enumerator.MoveNext)
                'If the data type is numeric, add the value directly.
                If Not TypeOf enumerator.Value Is String AndAlso IsNumeric(enumerator.Value) Then
                    ' Non-string values that IsNumeric accepts are written unquoted. For example,
                    ' CountyID = 3 appends "CountyID = 3, ".
                    DataString = DataString & enumerator.Key & " = " & enumerator.Value & ", "
                ElseIf TypeOf enumerator.Value Is Date Then
                    'If the data is a date and the value is a minimum date value,
                    'then set the value to null.
                    If enumerator.Value = Nothing OrElse enumerator.Value = DateTime.MinValue Then
                        ' DateTime.MinValue is what Nothing means for a Date, and it is written as
                        ' null. This mirrors Add, which inserts Null for MinValue.
                        DataString = DataString & enumerator.Key & " = null, "
                    Else
                        ' The client's FormatDate supplies the date literal for whatever database
                        ' it targets.
                        DataString = DataString & enumerator.Key & " = " & m_oDataClient.FormatDate(enumerator.Value) & ", "
                    End If
                ElseIf (enumerator.Key = "Notes" AndAlso enumerator.Value = "") OrElse (TypeOf enumerator.Value Is String AndAlso CType(enumerator.Value, String) = String.Empty) Then
                    'An empty string is stored as null.
                    DataString = DataString & enumerator.Key & " = null, "
                Else
                    ' Any remaining value is quoted by CDataClientBase.Quote, which covers
                    ' non-empty strings.
                    DataString = DataString & enumerator.Key & " = " & CDataClientBase.Quote(enumerator.Value) & ", "
                End If
            End While
            ' Drops the trailing ", " after the last pair. At least one pair exists because
            ' HasChanges was checked above. For example, "SET City = 'X', " becomes "SET City =
            ' 'X'" before " WHERE HID=12" is appended.
            DataString = DataString.Remove(DataString.Length - 2, 2)
            DataString = DataString & " WHERE HID=" & m_iHID
            m_oDataClient.ExecuteNonQuery(DataString)
            ' Clearing the hash and retaking the snapshot only after the statement runs means that
            ' a failed write keeps the pending changes for a retry.
            m_UpdateHash.Clear()
            m_OriginalHashCode = Me.ToString.GetHashCode
            'Do any people table updates that need to happen.
            UpdatePeopleTable()
            'If people updating works - the HID field is updated, set the new flag to false. 
            m_bIsNew = False
            bRetVal = True
            
        Catch ex As Exception
            ' Errors from UPDATE or UpdatePeopleTable reach the caller. If UpdatePeopleTable
            ' throws, the row is already written and the hash is already cleared.
            Throw ex

        End Try

        Return bRetVal
    End Function

    ''' <summary>
    ''' Removes the row only. The fields, including HID, keep their values, and the object is marked
    ''' new so that a later Add would insert it again under a fresh id.
    ''' </summary>
    Public Function Delete() As Boolean Implements IDatabaseObject.Delete
        Dim bRetVal As Boolean = False
        Dim SQLString As String
        Try
            SQLString = "DELETE FROM [Housing History] WHERE HID = " & m_iHID
            m_oDataClient.ExecuteNonQuery(SQLString)
            m_bIsNew = True
            bRetVal = True
            
        Catch ex As Exception
            Throw ex

        End Try

        Return bRetVal
    End Function

    ''' <summary>
    ''' Inserts every field regardless of m_UpdateHash, so a newly constructed object with no
    ''' pending changes can still be added.
    ''' </summary>
    Public Function Add() As Boolean Implements IDatabaseObject.Add
        Dim bRetVal As Boolean = False
        Dim DataString As String
        Try
            'Mark this record as New because it resides only in SQL Compact
            'on the device, therefore we wouldn't want a replication event to actually remove
            'this object before it gets to SQL Server Express.
            If m_bIsReplica Then rNew = True

            ' The order of the values appended below must match this column list one for one. The
            ' trailing ", " is trimmed on the next line.
            DataString = "INSERT INTO [Housing History] (PersonID, HousingID, AccessibilityCode, [Date], Address, Address2, City, StateID, ZipCode, Zip9, CountyID, EZFlag, Notes, UserID, SiteID, rNew, rChange, "
            DataString = DataString.Remove(DataString.Length - 2, 2)
            DataString = DataString & ") VALUES ("
            ' A zero id becomes Null. IIf evaluates both branches, so Quote and FormatDate in the
            ' lines below run even when "Null" is chosen.
            DataString = DataString & IIf(m_iPersonID <> 0, m_iPersonID, "Null") & ", "
            DataString = DataString & IIf(m_iHousingID <> 0, m_iHousingID, "Null") & ", "
            DataString = DataString & IIf(m_iAccessibilityCode <> 0, m_iAccessibilityCode, "Null") & ", "
            ' MinValue, the default left by the constructor and Clear, is stored as Null instead
            ' of as a date.
            DataString = DataString & IIf(m_dDate <> DateTime.MinValue, m_oDataClient.FormatDate(m_dDate), "Null") & ", "
            ' In VB, "" equals Nothing, so an empty address string is inserted as Null rather than
            ' as ''.
            DataString = DataString & IIf(m_sAddress <> Nothing, CDataClientBase.Quote(m_sAddress), "Null") & ", "
            DataString = DataString & IIf(m_sAddress2 <> Nothing, CDataClientBase.Quote(m_sAddress2), "Null") & ", "
            DataString = DataString & IIf(m_sCity <> Nothing, CDataClientBase.Quote(m_sCity), "Null") & ", "
            DataString = DataString & IIf(m_iStateID <> 0, m_iStateID, "Null") & ", "
            DataString = DataString & IIf(m_sZipCode <> Nothing, CDataClientBase.Quote(m_sZipCode), "Null") & ", "
            DataString = DataString & IIf(m_sZip9 <> Nothing, CDataClientBase.Quote(m_sZip9), "Null") & ", "
            DataString = DataString & IIf(m_iCountyID <> 0, m_iCountyID, "Null") & ", "
            ' EZFlag is the one field that gets "0" instead of Null when it is unset.
            DataString = DataString & IIf(m_bEZFlag <> 0, m_bEZFlag, "0") & ", "
            DataString = DataString & IIf(m_sNotes <> Nothing, CDataClientBase.Quote(m_sNotes), "Null") & ", "
            DataString = DataString & IIf(m_iUserID <> 0, m_iUserID, "Null") & ", "
            DataString = DataString & IIf(m_iSiteID <> 0, m_iSiteID, "Null") & ", "
            ' The replica flags also fall back to "0" when False.
            DataString = DataString & IIf(m_brNew, m_brNew, "0") & ", "
            DataString = DataString & IIf(m_brChange, m_brChange, "0") & ", "
            DataString = DataString & ""
            ' Removes the ", " left after the last value before the list is closed.
            DataString = DataString.Remove(DataString.Length - 2, 2)
            DataString = DataString & ")"
            'Get the auto increment ID with the insert.
            ' HID must be set before the snapshot and before UpdatePeopleTable, which compares it
            ' with the newest row for the person.
            m_iHID = CType(m_oDataClient.ExecuteInsert(DataString), Integer)
            ' Every field was just written, so no changes remain pending. The snapshot on the next
            ' line includes the newly assigned HID.
            m_bIsNew = False
            m_UpdateHash.Clear()
            m_OriginalHashCode = Me.ToString.GetHashCode
            'Do any people table updates that need to happen.
            UpdatePeopleTable()
            bRetVal = True

        Catch ex As Exception
            Throw ex

        End Try

        Return bRetVal
    End Function

    ''' <summary>
    ''' Does nothing unless the record has a positive PersonID and a real Date, because without both
    ''' there is no way to choose the person's newest row.
    ''' </summary>
    Private Sub UpdatePeopleTable()
        'Let's check to see if this HID record is associated to the latest Housing
        'History record (by Date), if so then do the necessary People table 
        'updates.
        If PersonID <= 0 OrElse [Date] = DateTime.MinValue OrElse [Date] = Nothing Then Exit Sub

        ' Finds the HID of the person's row with the latest Date. Only that row may push its
        ' address onto [People].
        Dim result As Object = m_oDataClient.ExecuteScalar("Select TOP 1 HID from [Housing History] where PersonID = " & PersonID & " ORDER BY Date DESC")
        'Check to see if the Address and Zip Code agree on a People table record.
        Dim bIsInPeople As Boolean = False
        ' Each AddItem supplies one condition on a count of the person's [People] rows whose
        ' address already agrees with this record.
        Dim oBuildSQL As New CBuildSQL
        oBuildSQL.SQL = "SELECT Count(PersonID) FROM [People]"
        oBuildSQL.AddItem("PersonID = " & PersonID)
        ' A blank address matches a null or blank column. Otherwise the trimmed value is matched
        ' as a substring, so "12 Main" matches "12 Main St".
        If Address = Nothing OrElse Address.Trim = String.Empty Then
            oBuildSQL.AddItem("Address is Null or LTrim(RTrim(Address)) = ''")
        Else
            oBuildSQL.AddItem("LTrim(RTrim(Address)) like " & CDataClientBase.Quote("%" & Address.Trim & "%"))
        End If
        ' City, like ZipCode below, must match exactly after trimming, and a blank value matches a
        ' null or blank column.
        If City = Nothing OrElse City.Trim = String.Empty Then
            oBuildSQL.AddItem("City is Null or LTrim(RTrim(City)) = ''")
        Else
            oBuildSQL.AddItem("LTrim(RTrim(City)) = " & CDataClientBase.Quote(City.Trim))
        End If
        ' A StateID of zero or below is matched against a null StateID.
        If StateID > 0 Then
            oBuildSQL.AddItem("StateID = " & StateID)
        Else
            oBuildSQL.AddItem("StateID is Null")
        End If
        If ZipCode = Nothing OrElse ZipCode.Trim = String.Empty Then
            oBuildSQL.AddItem("ZipCode is Null or LTrim(RTrim(ZipCode)) = ''")
        Else
            oBuildSQL.AddItem("LTrim(RTrim(ZipCode)) = " & CDataClientBase.Quote(ZipCode.Trim))
        End If

        Dim oTempResult As Object = m_oDataClient.ExecuteScalar(oBuildSQL.SQL)
        ' A null count leaves bIsInPeople False, which allows the update below.
        If Not IsDBNull(oTempResult) Then bIsInPeople = Convert.ToInt32(oTempResult) > 0

        ' The [People] row is written only when no matching address is already there and this row
        ' is the person's newest. Saving an older-dated row therefore never overwrites [People].
        If Not bIsInPeople AndAlso Not IsDBNull(result) AndAlso Convert.ToInt32(result) = HID Then
            'Update the People table with the Address information from this
            'record.
            Dim data As String
            ' Address2 is always written, with a blank value becoming Null. The other text fields
            ' are added only when they are non-blank, so blanks keep [People]'s existing values.
            If Address2.Trim = Nothing Then
                data = "Address2 = Null"
            Else
                data = "Address2 = " & CDataClientBase.Quote(Address2)
            End If
            If Address.Trim <> Nothing Then data = data & ", Address = " & CDataClientBase.Quote(Address)
            If City.Trim <> Nothing Then data = data & ", City = " & CDataClientBase.Quote(City)
            If StateID <> 0 Then data = data & ", StateID = " & StateID
            If ZipCode.Trim <> Nothing Then data = data & ", ZipCode = " & CDataClientBase.Quote(ZipCode)
            If Zip9.Trim <> Nothing Then data = data & ", Zip9 = " & CDataClientBase.Quote(Zip9)
            If CountyID <> 0 Then data = data & ", CountyID = " & CountyID
            ' EZFlag is always written, using the raw Integer field, so a False value does
            ' overwrite the [People] value.
            data = data & ", EZFlag = " & m_bEZFlag
            m_oDataClient.ExecuteNonQuery("UPDATE [People] SET " & data & " WHERE PersonID = " & PersonID)
        End If
    End Sub

End Class
