' Mirrors one row of the Disabilities table, keyed by HID, and writes back only the columns that
' were edited. Each property setter stores its new value in m_UpdateHash under the column name and
' raises a change event. Update turns those entries into an UPDATE statement. Load and Add write
' every column, then clear the hash and save a hash of ToString as a baseline. Update can compare
' that baseline against a freshly loaded copy to detect edits made elsewhere. A constructor must
' run first because it creates m_UpdateHash. The replica flag makes Add set rNew and Update set
' rChange.
#Region "Imports statements"
Imports System.Environment
Imports fenvibex.DataTools

#End Region

#Region "Class definition"
Public Class cDisability
    Implements IDatabaseObject

#Region "Private variable declarations"
    ''' <summary>
    ''' Stays 0 until Load, Add or Update succeeds, each of which sets it from the ToString hash.
    ''' </summary>
    Private m_OriginalHashCode As Integer = 0   ' Used to store the original hash code;
    ' used to determine if anything has changed since Load
    Private m_iHID As Integer = 0
    Private m_iPersonID As Integer = 0
    ''' <summary>
    ''' Integer.MinValue marks "no disability chosen": Add writes Null for it and Clear restores it,
    ''' so a genuine 0 is still stored as 0.
    ''' </summary>
    Private m_iDisabilityID As Integer = Integer.MinValue
    Private m_bSevere As Boolean = False
    Private m_iDisOrder As Integer = 0
    ''' <summary>
    ''' Date.MinValue is what Nothing means for a Date, so Add and Update both write it as SQL null.
    ''' </summary>
    Private m_dDate As Date = Date.MinValue
    Private m_sNotes As String = ""
    Private m_iUserID As Integer = 0
    Private m_iSiteID As Integer = 0
    Private m_brNew As Boolean = False
    Private m_brChange As Boolean = False
    ''' <summary>
    ''' Set only by the constructor; when True, Add raises rNew and Update raises rChange on
    ''' existing records.
    ''' </summary>
    Private m_bIsReplica As Boolean = False
#End Region

#Region "Public properties"

    ''' <summary>
    ''' Implements UniqueIdentifier for IDatabaseObject
    ''' </summary>
    Public ReadOnly Property UniqueIdentifier As Integer Implements IDatabaseObject.UniqueIdentifier
        Get
            ' Returns 0 for an object that has never been loaded or added.
            Return HID
        End Get
    End Property
#End Region

#Region "Re-Load"
    ''' <summary>
    ''' Re-Loads the object in-place
    ''' </summary>
    Public Sub ReLoad() Implements IDatabaseObject.ReLoad
        ' Nothing compares as 0 for an Integer, so objects without a database row are not
        ' reloaded.
        If HID <> Nothing Then
            ' The HID must be copied first because Clear resets m_iHID to 0.
            Dim iHID As Integer = HID
            Clear()
            Load(iHID)
        End If
    End Sub
    ''' <summary>
    ''' Gets the hashcode of the object
    ''' </summary>
    ''' <returns>The hash code of the object's string representation</returns>
    Public Overloads Function GetHashCode() As Integer Implements IDatabaseObject.GetHashCode
        ' The hash covers every field printed by ToString, so two objects holding the same values
        ' get the same hash; Update relies on this to compare against m_OriginalHashCode.
        Return ToString().GetHashCode()

    End Function

#End Region

#Region "Events"
    ''' <summary>
    ''' Each event is raised by its setter only when the value really changes; Load assigns through
    ''' the setters, so loading a row can raise several of these, while Clear and the constructors
    ''' assign fields directly and raise none.
    ''' </summary>
    Public Event PersonIDChanged As EventHandler
    Public Event DisabilityIDChanged As EventHandler
    Public Event SevereChanged As EventHandler
    Public Event DisOrderChanged As EventHandler
    Public Event DateChanged As EventHandler
    Public Event NotesChanged As EventHandler
    Public Event UserIDChanged As EventHandler
    Public Event SiteIDChanged As EventHandler
    Public Event rNewChanged As EventHandler
    Public Event rChangeChanged As EventHandler
#End Region

#Region "Properties"

    Public ReadOnly Property HID() As Integer
        Get
            Return m_iHID
        End Get
    End Property

    Public Property PersonID() As Integer
        Get
            Return m_iPersonID
        End Get
        Set(ByVal value As Integer)
            ' Each setter follows this pattern: it records the value under the column name, and
            ' repeated edits overwrite the same key, so each column appears at most once in the
            ' UPDATE.
            If m_iPersonID <> value Then
                m_iPersonID = value
                If Not m_UpdateHash.ContainsKey("PersonID") Then
                    m_UpdateHash.Add("PersonID", m_iPersonID)
                Else
                    m_UpdateHash("PersonID") = m_iPersonID
                End If
                RaiseEvent PersonIDChanged(Me, New EventArgs())
            End If
        End Set
    End Property

    Public Property DisabilityID() As Integer
        Get
            Return m_iDisabilityID
        End Get
        Set(ByVal value As Integer)
            ' Comparing against the Integer.MinValue default means the first real assignment,
            ' including 0, counts as a change.
            If m_iDisabilityID <> value Then
                m_iDisabilityID = value
                If Not m_UpdateHash.ContainsKey("DisabilityID") Then
                    m_UpdateHash.Add("DisabilityID", m_iDisabilityID)
                Else
                    m_UpdateHash("DisabilityID") = m_iDisabilityID
                End If
                RaiseEvent DisabilityIDChanged(Me, New EventArgs())
            End If
        End Set
    End Property

    Public Property Severe() As Boolean
        Get
            Return m_bSevere
        End Get
        Set(ByVal value As Boolean)
            If m_bSevere <> value Then
                m_bSevere = value
                If Not m_UpdateHash.ContainsKey("Severe") Then
                    m_UpdateHash.Add("Severe", m_bSevere)
                Else
                    m_UpdateHash("Severe") = m_bSevere
                End If
                RaiseEvent SevereChanged(Me, New EventArgs())
            End If
        End Set
    End Property

    Public Property DisOrder() As Integer
        Get
            Return m_iDisOrder
        End Get
        Set(ByVal value As Integer)
            If m_iDisOrder <> value Then
                m_iDisOrder = value
                If Not m_UpdateHash.ContainsKey("DisOrder") Then
                    m_UpdateHash.Add("DisOrder", m_iDisOrder)
                Else
                    m_UpdateHash("DisOrder") = m_iDisOrder
                End If
                RaiseEvent DisOrderChanged(Me, New EventArgs())
            End If
        End Set
    End Property

    Public Property [Date]() As Date
        Get
            Return m_dDate
        End Get
        Set(ByVal value As Date)
            If m_dDate <> value Then
                m_dDate = value
                ' The key carries brackets because Update splices keys into the SQL verbatim as
                ' column names.
                If Not m_UpdateHash.ContainsKey("[Date]") Then
                    m_UpdateHash.Add("[Date]", m_dDate)
                Else
                    m_UpdateHash("[Date]") = m_dDate
                End If
                RaiseEvent DateChanged(Me, New EventArgs())
            End If
        End Set
    End Property

    Public Property Notes() As String
        Get
            Return m_sNotes
        End Get
        Set(ByVal value As String)
            ' VB string comparison with <> treats Nothing and "" as equal, so switching between
            ' them is not recorded as a change.
            If m_sNotes <> value Then
                m_sNotes = value
                If Not m_UpdateHash.ContainsKey("Notes") Then
                    m_UpdateHash.Add("Notes", m_sNotes)
                Else
                    m_UpdateHash("Notes") = m_sNotes
                End If
                RaiseEvent NotesChanged(Me, New EventArgs())
            End If
        End Set
    End Property

    Public Property UserID() As Integer
        Get
            Return m_iUserID
        End Get
        Set(ByVal value As Integer)
            If m_iUserID <> value Then
                m_iUserID = value
                If Not m_UpdateHash.ContainsKey("UserID") Then
                    m_UpdateHash.Add("UserID", m_iUserID)
                Else
                    m_UpdateHash("UserID") = m_iUserID
                End If
                RaiseEvent UserIDChanged(Me, New EventArgs())
            End If
        End Set
    End Property

    Public Property SiteID() As Integer
        Get
            Return m_iSiteID
        End Get
        Set(ByVal value As Integer)
            If m_iSiteID <> value Then
                m_iSiteID = value
                If Not m_UpdateHash.ContainsKey("SiteID") Then
                    m_UpdateHash.Add("SiteID", m_iSiteID)
                Else
                    m_UpdateHash("SiteID") = m_iSiteID
                End If
                RaiseEvent SiteIDChanged(Me, New EventArgs())
            End If
        End Set
    End Property

    ''' <summary>
    ''' Set to True by Add when the object is a replica.
    ''' </summary>
    Public Property rNew() As Boolean
        Get
            Return m_brNew
        End Get
        Set(ByVal value As Boolean)
            If m_brNew <> value Then
                m_brNew = value
                If Not m_UpdateHash.ContainsKey("rNew") Then
                    m_UpdateHash.Add("rNew", m_brNew)
                Else
                    m_UpdateHash("rNew") = m_brNew
                End If
                RaiseEvent rNewChanged(Me, New EventArgs())
            End If
        End Set
    End Property

    Public Property rChange() As Boolean
        Get
            Return m_brChange
        End Get
        Set(ByVal value As Boolean)
            ' Update assigns this through the setter so that the key lands in m_UpdateHash and is
            ' written in the same statement.
            If m_brChange <> value Then
                m_brChange = value
                If Not m_UpdateHash.ContainsKey("rChange") Then
                    m_UpdateHash.Add("rChange", m_brChange)
                Else
                    m_UpdateHash("rChange") = m_brChange
                End If
                RaiseEvent rChangeChanged(Me, New EventArgs())
            End If
        End Set
    End Property

#End Region

#Region "Constructors"

    ''' <summary>
    ''' The data client is shared with the copies that Update creates for its conflict check.
    ''' </summary>
    Private m_oDataClient As CDataClientBase

    ''' <summary>
    ''' Maps a column name to the value waiting to be written; its entry count alone decides
    ''' HasChanges.
    ''' </summary>
    Dim m_UpdateHash As Hashtable   ' Creates a Hashtable for the Update function
    ''' <summary>
    ''' Loads the Hashtable and declares an instance of the data client for the initial New() call
    ''' </summary>
    ''' <param name="_oDataClient">The data client to use for this instance of this class</param>
    Public Sub New(ByRef _oDataClient As CDataClientBase, ByRef _bIsReplica As Boolean)
        ' The client is kept by reference and used for every query this object runs.
        m_oDataClient = _oDataClient
        m_UpdateHash = New Hashtable
        m_UpdateHash.Clear()
        m_bIsReplica = _bIsReplica
        ' Marked new until Load or Add succeeds.
        m_bIsNew = True
    End Sub

    ''' <summary>
    ''' Prepares an unsaved record for a person. Fields are set directly instead of through the
    ''' setters, so m_UpdateHash stays empty and no events fire.
    ''' </summary>
    Public Sub New(ByRef _oDataClient As CDataClientBase, ByRef _bIsReplica As Boolean, _
                   ByVal _PersonID As Integer, ByVal _Date As Date, ByVal _UserId As Integer)
        Me.New(_oDataClient, _bIsReplica)
        m_iUserID = _UserId
        m_dDate = _Date
        m_iPersonID = _PersonID

        ' The next order number is the person's highest DisOrder plus one. For example, existing
        ' values 1, 2 and 3 give 4, and a person with no rows gets DBNull, which becomes 0 and
        ' then 1.
        Dim sSQL As String = "Select Max(DisOrder) from Disabilities where PersonID =" & m_iPersonID
        Dim iDisOrder As Object = m_oDataClient.ExecuteScalar(sSQL)
        If IsDBNull(iDisOrder) Then
            iDisOrder = 0
        End If
        m_iDisOrder = CInt(iDisOrder) + 1
        iDisOrder = Nothing
    End Sub

#End Region

#Region "Load and ToString"
    ''' <summary>
    ''' Loads the object given its HID
    ''' </summary>
    ''' <param name="_HID">The HID of the record to load</param>
    ''' <returns>Returns True if the object has been found and loaded, or False if otherwise</returns>
    ''' <remarks>Any unsaved changes will be discarded!</remarks>
    Public Function Load(ByVal _HID As Integer) As Boolean Implements IDatabaseObject.Load
        Dim oReader As System.Data.IDataReader = Nothing
        Dim bIsLoaded As Boolean = False

        Try
            ' Clearing first means a failed lookup leaves the object reset rather than partly
            ' filled.
            Clear()     ' discards any unsaved changes

            Dim sSQL As String = "SELECT * FROM [Disabilities] WHERE HID= " & _HID
            ' Create the DataReader to read from the database
            oReader = m_oDataClient.ExecuteReader(sSQL)

            ' When no row has this HID, the method returns False with the object in its cleared
            ' state.
            If oReader.Read Then


                ' Columns that are null keep the defaults Clear set, such as Integer.MinValue for
                ' DisabilityID.
                If Not IsDBNull(oReader.Item("HID")) Then
                    ' HID has no setter, so the field is written directly.
                    m_iHID = CInt(oReader.Item("HID"))
                End If
                If Not IsDBNull(oReader.Item("PersonID")) Then
                    ' Assigning through the setters fills m_UpdateHash and raises events, which is
                    ' why the hash is emptied below.
                    PersonID = CInt(oReader.Item("PersonID"))
                End If
                If Not IsDBNull(oReader.Item("DisabilityID")) Then
                    DisabilityID = CInt(oReader.Item("DisabilityID"))
                End If
                If Not IsDBNull(oReader.Item("Severe")) Then
                    Severe = CBool(oReader.Item("Severe"))
                End If
                If Not IsDBNull(oReader.Item("DisOrder")) Then
                    DisOrder = CInt(oReader.Item("DisOrder"))
                End If
                If Not IsDBNull(oReader.Item("Date")) Then
                    [Date] = CDate(oReader.Item("Date"))
                End If
                If Not IsDBNull(oReader.Item("Notes")) Then
                    Notes = CStr(oReader.Item("Notes"))
                End If
                If Not IsDBNull(oReader.Item("UserID")) Then
                    UserID = CInt(oReader.Item("UserID"))
                End If
                If Not IsDBNull(oReader.Item("SiteID")) Then
                    SiteID = CInt(oReader.Item("SiteID"))
                End If
                If Not IsDBNull(oReader.Item("rNew")) Then
                    rNew = CBool(oReader.Item("rNew"))
                End If
                If Not IsDBNull(oReader.Item("rChange")) Then
                    rChange = CBool(oReader.Item("rChange"))
                End If

                ' What was just read is not a pending edit, so HasChanges becomes False.
                m_UpdateHash.Clear()
                ' This baseline is taken after every field is set, and Update compares a fresh
                ' reload against it.
                m_OriginalHashCode = ToString().GetHashCode()

                m_bIsNew = False
                bIsLoaded = True

            End If
        Catch e As Exception
            Throw e
        Finally
            ' The reader is closed on success and on exception alike.
            If oReader IsNot Nothing AndAlso Not oReader.IsClosed Then oReader.Close()
            oReader = Nothing
        End Try
        Return bIsLoaded
    End Function
    ''' <summary>
    ''' Every persisted field appears here, and the text doubles as the input for GetHashCode. A
    ''' field left out of this string is therefore invisible to Update's conflict check.
    ''' </summary>
    Public Overloads Overrides Function ToString() As String Implements IDatabaseObject.ToString
        Return "GARVADOR.Core::cDisability" & Environment.NewLine & _
                vbTab & "HID: " & HID & Environment.NewLine & _
                vbTab & "PersonID: " & PersonID & Environment.NewLine & _
                vbTab & "DisabilityID: " & DisabilityID & Environment.NewLine & _
                vbTab & "Severe: " & Severe & Environment.NewLine & _
                vbTab & "DisOrder: " & DisOrder & Environment.NewLine & _
                vbTab & "Date: " & [Date] & Environment.NewLine & _
                vbTab & "Notes: " & Notes & Environment.NewLine & _
                vbTab & "UserID: " & UserID & Environment.NewLine & _
                vbTab & "SiteID: " & SiteID & Environment.NewLine & _
                vbTab & "rNew: " & rNew & Environment.NewLine & _
                vbTab & "rChange: " & rChange & Environment.NewLine
    End Function

    ''' <summary>
    ''' Restores the same defaults as the field declarations. The assignments bypass the setters, so
    ''' no events fire and nothing is queued for Update.
    ''' </summary>
    Public Sub Clear() Implements IDatabaseObject.Clear
        If m_UpdateHash.Count > 0 Then
            m_UpdateHash.Clear()
        End If

        m_OriginalHashCode = 0
        m_iHID = 0
        m_iPersonID = 0
        m_iDisabilityID = Integer.MinValue
        m_bSevere = False
        m_iDisOrder = 0
        m_dDate = Date.MinValue
        m_sNotes = ""
        m_iUserID = 0
        m_iSiteID = 0
        m_brNew = False
        m_brChange = False
        ' A cleared object counts as new until a Load or Add succeeds.
        m_bIsNew = True
    End Sub

#End Region

#Region "IDatabaseObject Implementation"
    ''' <summary>
    ''' Updates database from object. Assumes object already exists in the database.
    ''' </summary>
    ''' <returns>Returns True if update is succesful, False otherwise</returns>
    ''' <remarks>Compares the object with the version in the database with the same HID</remarks>
    Public Function Update(Optional ByVal CheckForDifferences As Boolean = True) As Boolean Implements IDatabaseObject.Update
        Dim bIsUpdated As Boolean = False

        ' With nothing pending, the method returns False and does not touch the database.
        If HasChanges Then

            If CheckForDifferences Then     'checks for underlying data changes first!
                ' The copy loads the current database row through the same client. If its hash
                ' differs from this object's baseline, the row has changed since this object
                ' loaded it, and the update is refused.
                Dim MyCurrent As New cDisability(m_oDataClient, m_bIsReplica)
                MyCurrent.Load(HID)
                If MyCurrent.GetHashCode <> m_OriginalHashCode Then
                    Throw New UnderlyingDataHasChangedException()
                End If
            End If

            Try
                ' The rChange assignment has to come before the enumerator is created, because
                ' changing the Hashtable during enumeration would make MoveNext throw.
                If m_bIsReplica Then
                    If Not m_brNew Then
                        rChange = True
                    End If
                End If

                Dim dicEnum As IDictionaryEnumerator = m_UpdateHash.GetEnumerator
                Dim sSQL As String = "UPDATE [Disabilities] SET "
                While dicEnum.MoveNext
                    ' Entries fall into four cases. Non-string numbers and Booleans are written
                    ' unquoted. Dates are formatted or written as null. Empty strings become null.
                    ' Anything else is quoted as a string.
                    If Not TypeOf dicEnum.Value Is String AndAlso IsNumeric(dicEnum.Value) Then
                        ' No special treatment - numerals or booleans
                        sSQL &= dicEnum.Key & " = " & dicEnum.Value & ", "
                    ElseIf Not TypeOf dicEnum.Value Is String AndAlso IsDate(dicEnum.Value) Then
                        ' Date special treatment
                        If dicEnum.Value = Nothing OrElse dicEnum.Value = Date.MinValue Then
                            ' Date.MinValue, the unset default, is stored as SQL null.
                            sSQL &= dicEnum.Key & " = null, "
                        Else
                            ' The data client produces the date literal in the syntax its database
                            ' expects.
                            sSQL &= dicEnum.Key & " = " & m_oDataClient.FormatDate(dicEnum.Value) & ", "
                        End If
                    ElseIf dicEnum.Key = "Notes" AndAlso dicEnum.Value = "" OrElse TryCast(dicEnum.Value, String) = String.Empty Then
                        'String special treatment
                        sSQL &= dicEnum.Key & " = null, "
                    Else
                        ' Then trat everything else as a string
                        sSQL &= dicEnum.Key & " = " & CDataClientBase.Quote(CStr(dicEnum.Value)) & ", "
                    End If
                End While
                ' Every entry adds a trailing ", ", and HasChanges guarantees at least one entry.
                ' For example, "SET Notes = 'x', " becomes "SET Notes = 'x'".
                sSQL = sSQL.Remove(sSQL.Length - 2, 2) ' Strp last comma.
                sSQL &= " WHERE HID=" & m_iHID
                m_oDataClient.ExecuteNonQuery(sSQL)
                ' The hash is emptied and the baseline retaken only after the statement runs, so a
                ' failed statement leaves the pending edits in place.
                m_UpdateHash.Clear()
                m_OriginalHashCode = ToString().GetHashCode()

                m_bIsNew = False
                bIsUpdated = True
            Catch e As Exception
                Throw e
            End Try
        End If
        Return bIsUpdated
    End Function

    Public Function Delete() As Boolean Implements IDatabaseObject.Delete
        Dim bIsDeleted As Boolean = False
        Try
            ' The row is removed by the current HID, but the fields, including HID, are kept.
            ' IsNew becomes True, so a following Add would insert the values again as a new row.
            Dim sSQL As String = "DELETE FROM [Disabilities] WHERE HID = " & m_iHID
            m_oDataClient.ExecuteNonQuery(sSQL)
            m_bIsNew = True
            bIsDeleted = True
        Catch e As Exception
            Throw e
        End Try
        Return bIsDeleted
    End Function
    ''' <summary>
    ''' Adds the object to the database, establishing the HID property in the process.
    ''' </summary>
    ''' <returns>Returns True on success</returns>
    Public Function Add() As Boolean Implements IDatabaseObject.Add
        Dim bIsAdded As Boolean = False
        Try
            ' rNew is set through the setter before the SQL is built, so the value it writes is
            ' True. The hash entry this creates is cleared after the insert.
            If m_bIsReplica Then
                rNew = True
            End If
            Dim sSQL As String = "INSERT INTO [Disabilities] (PersonID, DisabilityID, Severe, DisOrder, [Date], Notes, UserID, SiteID, rNew, rChange, "
            ' Strips the trailing ", " from the column list before the parenthesis is closed.
            sSQL = sSQL.Remove(sSQL.Length - 2, 2)
            sSQL &= ") VALUES ("
            ' An Integer compared with Nothing is compared with 0, so zero values are written as
            ' Null, except DisabilityID, which tests its MinValue sentinel. Booleans equal to
            ' False fall to "0". IIf evaluates both branches, so FormatDate and Quote run even
            ' when Null is chosen.
            sSQL &= IIf(m_iPersonID <> Nothing, m_iPersonID, "Null") & ", " & _
                    IIf(m_iDisabilityID <> Integer.MinValue, m_iDisabilityID, "Null") & ", " & _
                    IIf(m_bSevere <> Nothing, m_bSevere, "0") & ", " & _
                    IIf(m_iDisOrder <> Nothing, m_iDisOrder, "Null") & ", " & _
                    IIf(m_dDate <> Nothing, m_oDataClient.FormatDate(m_dDate), "Null") & ", " & _
                    IIf(m_sNotes <> Nothing, CDataClientBase.Quote(m_sNotes), "Null") & ", " & _
                    IIf(m_iUserID <> Nothing, m_iUserID, "Null") & ", " & _
                    IIf(m_iSiteID <> Nothing, m_iSiteID, "Null") & ", " & _
                    IIf(m_brNew <> Nothing, m_brNew, "0") & ", " & _
                    IIf(m_brChange <> Nothing, m_brChange, "0") & ", " & _
                    ""
            ' Removes the ", " left after the last value.
            sSQL = sSQL.Remove(sSQL.Length - 2, 2)
            sSQL &= ")"
            ' The new row's HID is read back with the insert.
            m_iHID = CInt(m_oDataClient.ExecuteInsert(sSQL))
            ' The HID returned by ExecuteInsert ties this object to the new row, so Update and
            ' Delete now target it.
            m_bIsNew = False
            m_UpdateHash.Clear()
            ' Baseline after the insert, so an immediate Update can check the row for edits made
            ' elsewhere.
            m_OriginalHashCode = ToString.GetHashCode()

            bIsAdded = True
        Catch e As Exception
            Throw e
        End Try
        Return bIsAdded
    End Function

    ''' <summary>
    ''' True after construction, Clear and Delete; False after a successful Load, Add or Update.
    ''' </summary>
    Private m_bIsNew As Boolean
    ''' <summary>
    ''' Whether the object represents a new database record or a loaded existing record
    ''' </summary>
    Public ReadOnly Property IsNew As Boolean Implements IDatabaseObject.IsNew
        Get
            Return m_bIsNew
        End Get
    End Property

    ''' <summary>
    ''' Whether the object has any changes since it was created or loaded from the database
    ''' </summary>
    Public ReadOnly Property HasChanges As Boolean Implements IDatabaseObject.HasChanges
        Get
            ' Nothing as an Integer is 0, so this is True whenever at least one column is waiting
            ' to be written.
            Return m_UpdateHash.Count <> Nothing
        End Get
    End Property

#End Region

End Class
#End Region
