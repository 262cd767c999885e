' Represents one row of the [VR Status History] table as an editable object that loads, inserts,
' updates and deletes itself through a CDataClientBase. Property setters record each changed value
' in a hashtable keyed by column name and raise a matching changed event. Update turns only those
' pending entries into SET clauses. Load, Add and Update store a hash of the ToString text as a
' baseline, and Update can reread the row and compare hashes to detect edits made elsewhere. When
' the object is built as a replica, Add marks rows with rNew, and Update marks rows not flagged
' rNew with rChange.
Imports System.Text
Imports fenvibex.DataTools

Public Class cVRStatusHistory
       Inherits Object
       Implements IDatabaseObject

#Region "Private Variables"
       ''' <summary>
       ''' Baseline for the concurrency check in Update: the hash of the ToString text taken right
       ''' after the row was last read back from the database. It is 0 until Load, Add or Update
       ''' sets it.
       ''' </summary>
       Private m_OriginalHashCode As Int32 = 0

       ''' <summary>
       ''' Database key of the row. Only Load and Add set it, and 0 means no row is bound, which
       ''' makes ReLoad do nothing.
       ''' </summary>
       Private m_iHID As Int32 = 0
       Private m_iPersonID As Int32 = 0
       Private m_iVRStatusID As Int32 = 0
       Private m_iCounselorID As Int32 = 0
       Private m_sCounselor As String = ""
       Private m_sCounselorPhone As String = ""
       ''' <summary>
       ''' Nothing gives Date.MinValue here, and Update and Add write that value as SQL null.
       ''' </summary>
       Private m_dDate As Date = Nothing
       Private m_sNotes As String = ""
       Private m_iUserID As Int32 = 0
       Private m_iSiteID As Int32 = 0
       Private m_iGrantID As Int32 = 0
       ''' <summary>
       ''' The two replica flags, stored in columns of the same names.
       ''' </summary>
       Private m_brNew As Boolean = False
       Private m_brChange As Boolean = False
       ''' <summary>
       ''' Set once by the constructor. It switches on the rNew and rChange marking in Add and
       ''' Update.
       ''' </summary>
       Private m_bIsReplica As Boolean = False
#End Region

#Region "Events"

       ''' <summary>
       ''' Identifies the object to IDatabaseObject callers by its HID, so it is 0 until Load or Add
       ''' binds a row.
       ''' </summary>
       Public ReadOnly Property UniqueIdentifier() As Int32 Implements IDatabaseObject.UniqueIdentifier
           Get
               Return HID
           End Get
       End Property

       Public Event PersonIDChanged As EventHandler
       Public Event VRStatusIDChanged As EventHandler
       Public Event CounselorIDChanged As EventHandler
       Public Event CounselorChanged As EventHandler
       Public Event CounselorPhoneChanged As EventHandler
       Public Event DateChanged As EventHandler
       Public Event NotesChanged As EventHandler
       Public Event UserIDChanged As EventHandler
       Public Event SiteIDChanged As EventHandler
       Public Event GrantIDChanged As EventHandler
       Public Event rNewChanged As EventHandler
       Public Event rChangeChanged As EventHandler
#End Region

#Region "Properties"

#Region "Private Variables"
       ''' <summary>
       ''' Data client that runs every SQL statement in this class.
       ''' </summary>
       Private m_oDataClient As CDataClientBase
       ''' <summary>
       ''' Pending column changes, keyed by the column text that Update pastes into its SET clause,
       ''' with the new value. An empty table means no unsaved edits. Only the constructors create
       ''' it, so every setter depends on the object having been built through one of them.
       ''' </summary>
       Private m_UpdateHash As Hashtable
       ''' <summary>
       ''' True until a row is loaded or inserted. Clear and Delete set it back to True.
       ''' </summary>
       Private m_bIsNew As Boolean
#End Region

#Region "Read only properties"
       Public ReadOnly Property HID() As Int32
           Get
               Return m_iHID
           End Get
       End Property
#End Region

#Region "rw properties"
       Public Property PersonID() As Int32
           Get
               Return m_iPersonID
           End Get
           Set(ByVal Value As Int32)
               ' Assigning the current value does nothing: no hash entry and no event. A new value
               ' replaces any earlier pending value, so several edits before Update send only the
               ' last one. The setters below follow the same pattern.
               If Not m_iPersonID = Value Then
                   m_iPersonID = Value
                   If m_UpdateHash.ContainsKey("PersonID") Then
                       m_UpdateHash("PersonID") = m_iPersonID
                   Else
                       m_UpdateHash.Add("PersonID", m_iPersonID)
                   End If
                   RaiseEvent PersonIDChanged(Me, New EventArgs)
               End If
           End Set
       End Property

       Public Property VRStatusID() As Int32
           Get
               Return m_iVRStatusID
           End Get
           Set(ByVal Value As Int32)
               If Not m_iVRStatusID = Value Then
                   m_iVRStatusID = Value
                   If m_UpdateHash.ContainsKey("VRStatusID") Then
                       m_UpdateHash("VRStatusID") = m_iVRStatusID
                   Else
                       m_UpdateHash.Add("VRStatusID", m_iVRStatusID)
                   End If
                   RaiseEvent VRStatusIDChanged(Me, New EventArgs)
               End If
           End Set
       End Property

       Public Property CounselorID() As Int32
           Get
               Return m_iCounselorID
           End Get
           Set(ByVal Value As Int32)
               If Not m_iCounselorID = Value Then
                   m_iCounselorID = Value
                   If m_UpdateHash.ContainsKey("CounselorID") Then
                       m_UpdateHash("CounselorID") = m_iCounselorID
                   Else
                       m_UpdateHash.Add("CounselorID", m_iCounselorID)
                   End If
                   RaiseEvent CounselorIDChanged(Me, New EventArgs)
               End If
           End Set
       End Property

       Public Property Counselor() As String
           Get
               Return m_sCounselor
           End Get
           Set(ByVal Value As String)
               If Not m_sCounselor = Value Then
                   m_sCounselor = Value
                   If m_UpdateHash.ContainsKey("Counselor") Then
                       m_UpdateHash("Counselor") = m_sCounselor
                   Else
                       m_UpdateHash.Add("Counselor", m_sCounselor)
                   End If
                   RaiseEvent CounselorChanged(Me, New EventArgs)
               End If
           End Set
       End Property

       Public Property CounselorPhone() As String
           Get
               Return m_sCounselorPhone
           End Get
           Set(ByVal Value As String)
               If Not m_sCounselorPhone = Value Then
                   m_sCounselorPhone = Value
                   If m_UpdateHash.ContainsKey("CounselorPhone") Then
                       m_UpdateHash("CounselorPhone") = m_sCounselorPhone
                   Else
                       m_UpdateHash.Add("CounselorPhone", m_sCounselorPhone)
                   End If
                   RaiseEvent CounselorPhoneChanged(Me, New EventArgs)
               End If
           End Set
       End Property

       Public Property [Date]() As Date
           Get
               Return m_dDate
           End Get
           Set(ByVal Value As Date)
               If Not m_dDate = Value Then
                   m_dDate = Value
                   ' The key keeps its brackets because Update uses it verbatim as the column name
                   ' in SQL.
                   If m_UpdateHash.ContainsKey("[Date]") Then
                       m_UpdateHash("[Date]") = m_dDate
                   Else
                       m_UpdateHash.Add("[Date]", m_dDate)
                   End If
                   RaiseEvent DateChanged(Me, New EventArgs)
               End If
           End Set
       End Property

       Public Property Notes() As String
           Get
               Return m_sNotes
           End Get
           Set(ByVal Value As String)
               If Not m_sNotes = Value Then
                   m_sNotes = Value
                   If m_UpdateHash.ContainsKey("Notes") Then
                       m_UpdateHash("Notes") = m_sNotes
                   Else
                       m_UpdateHash.Add("Notes", m_sNotes)
                   End If
                   RaiseEvent NotesChanged(Me, New EventArgs)
               End If
           End Set
       End Property

       Public Property UserID() As Int32
           Get
               Return m_iUserID
           End Get
           Set(ByVal Value As Int32)
               If Not m_iUserID = Value Then
                   m_iUserID = Value
                   If m_UpdateHash.ContainsKey("UserID") Then
                       m_UpdateHash("UserID") = m_iUserID
                   Else
                       m_UpdateHash.Add("UserID", m_iUserID)
                   End If
                   RaiseEvent UserIDChanged(Me, New EventArgs)
               End If
           End Set
       End Property

       Public Property SiteID() As Int32
           Get
               Return m_iSiteID
           End Get
           Set(ByVal Value As Int32)
               If Not m_iSiteID = Value Then
                   m_iSiteID = Value
                   If m_UpdateHash.ContainsKey("SiteID") Then
                       m_UpdateHash("SiteID") = m_iSiteID
                   Else
                       m_UpdateHash.Add("SiteID", m_iSiteID)
                   End If
                   RaiseEvent SiteIDChanged(Me, New EventArgs)
               End If
           End Set
       End Property

       Public Property GrantID() As Int32
           Get
               Return m_iGrantID
           End Get
           Set(ByVal Value As Int32)
               If Not m_iGrantID = Value Then
                   m_iGrantID = Value
                   If m_UpdateHash.ContainsKey("GrantID") Then
                       m_UpdateHash("GrantID") = m_iGrantID
                   Else
                       m_UpdateHash.Add("GrantID", m_iGrantID)
                   End If
                   RaiseEvent GrantIDChanged(Me, New EventArgs)
               End If
           End Set
       End Property

       Public Property rNew() As Boolean
           Get
               Return m_brNew
           End Get
           Set(ByVal Value As Boolean)
               If Not m_brNew = Value Then
                   m_brNew = Value
                   If m_UpdateHash.ContainsKey("rNew") Then
                       m_UpdateHash("rNew") = m_brNew
                   Else
                       m_UpdateHash.Add("rNew", m_brNew)
                   End If
                   RaiseEvent rNewChanged(Me, New EventArgs)
               End If
           End Set
       End Property

       Public Property rChange() As Boolean
           Get
               Return m_brChange
           End Get
           Set(ByVal Value As Boolean)
               If Not m_brChange = Value Then
                   m_brChange = Value
                   If m_UpdateHash.ContainsKey("rChange") Then
                       m_UpdateHash("rChange") = m_brChange
                   Else
                       m_UpdateHash.Add("rChange", m_brChange)
                   End If
                   RaiseEvent rChangeChanged(Me, New EventArgs)
               End If
           End Set
       End Property
#End Region

       ReadOnly Property IsNew() As Boolean Implements IDatabaseObject.IsNew
           Get
               Return m_bIsNew
           End Get
       End Property

       ReadOnly Property HasChanges() As Boolean Implements IDatabaseObject.HasChanges
           Get
               ' Setters never remove entries, so this stays true even if a later assignment
               ' restores the loaded value.
               Return m_UpdateHash.Count <> 0
           End Get
       End Property

#End Region

#Region "Public Functions"

#Region "Constructors"
       Public Sub New(ByRef _oDataClient As CDataClientBase, ByRef _bIsReplica As Boolean)
           m_oDataClient = _oDataClient
           m_UpdateHash = New Hashtable
           m_bIsReplica = _bIsReplica
           m_bIsNew = True
       End Sub

       ''' <summary>
       ''' Assigns fields directly instead of through the setters, so these values raise no events
       ''' and leave HasChanges false. Add reads the fields, so they still reach the INSERT.
       ''' </summary>
       Public Sub New(ByRef _oDataClient As CDataClientBase, ByRef _bIsReplica As Boolean, ByVal _PersonID As Int32, ByVal _IntakeDate As Date, ByVal _UserId As Int32)
           Me.New(_oDataClient, _bIsReplica)
           m_iUserID = _UserId
           m_dDate = _IntakeDate

           m_iPersonID = _PersonID
       End Sub
#End Region

       Public Sub ReLoad() Implements IDatabaseObject.ReLoad
           ' HID is copied first because Clear zeroes it. An object with HID 0 is left untouched.
           If HID <> 0 Then
               Dim iHID As Int32 = HID
               Clear()
               Load(iHID)
           End If
       End Sub

       ''' <summary>
       ''' Shadows rather than overrides, so calls made through an Object reference do not reach it.
       ''' It hashes the ToString text, so two objects with equal field text hash alike.
       ''' </summary>
       Public Shadows Function GetHashCode() As Int32 Implements IDatabaseObject.GetHashCode
           Return Me.ToString.GetHashCode
       End Function

       Public Function Load(ByVal _HID As Int32) As Boolean Implements IDatabaseObject.Load
           Dim b As Boolean = False
           Dim SQL As String
           Dim dr As IDataReader = Nothing
           Try
               ' Clearing first means that when no row matches, the object is left blank with
               ' IsNew True and the method returns False.
               Clear()
               SQL = "SELECT * FROM [VR Status History] WHERE HID= " & _HID
               dr = m_oDataClient.ExecuteReader(SQL)
               If dr.Read Then
                   If Not IsDBNull(dr("HID")) Then m_iHID = dr("HID")
                   ' Values go through the setters, which fill m_UpdateHash. That table is emptied
                   ' once all columns are read, so a fresh load reports no changes. Null columns
                   ' keep the defaults that Clear set.
                   If Not IsDBNull(dr("PersonID")) Then PersonID = dr("PersonID")
                   If Not IsDBNull(dr("VRStatusID")) Then VRStatusID = dr("VRStatusID")
                   If Not IsDBNull(dr("CounselorID")) Then CounselorID = dr("CounselorID")
                   If Not IsDBNull(dr("Counselor")) Then Counselor = dr("Counselor")
                   ' The stored phone is the result of StringFormatting.MakeNumeric, so ToString
                   ' and the baseline hash use that result rather than the raw column.
                   If Not IsDBNull(dr("CounselorPhone")) Then CounselorPhone = StringFormatting.MakeNumeric(dr("CounselorPhone"))
                   If Not IsDBNull(dr("Date")) Then [Date] = dr("Date")
                   If Not IsDBNull(dr("Notes")) Then Notes = dr("Notes")
                   If Not IsDBNull(dr("UserID")) Then UserID = dr("UserID")
                   If Not IsDBNull(dr("SiteID")) Then SiteID = dr("SiteID")
                   If Not IsDBNull(dr("GrantID")) Then GrantID = dr("GrantID")
                   If Not IsDBNull(dr("rNew")) Then rNew = dr("rNew")
                   If Not IsDBNull(dr("rChange")) Then rChange = dr("rChange")
                   m_UpdateHash.Clear()
                   ' Taken after every column is set, so it matches the hash that Update computes
                   ' from a fresh Load of the same unchanged row.
                   m_OriginalHashCode = Me.ToString.GetHashCode
                   m_bIsNew = False
                   Return True
               End If
           Catch ex As Exception
               Throw ex
           Finally
               ' Runs on every path, including the early Return True and a thrown error, so the
               ' reader is closed each time.
               If Not dr Is Nothing AndAlso Not dr.IsClosed Then dr.Close()
               dr = Nothing
           End Try
           Return b
       End Function

       Public Overrides Function ToString() As String Implements IDatabaseObject.ToString
           ' This text feeds GetHashCode. Its exact content, including line order, therefore
           ' decides what Update treats as an unchanged row, and a field added here becomes part
           ' of the conflict check.
           Dim sb As New StringBuilder("GARVADOR.Core::cVRStatusHistory" & System.Environment.NewLine)
           sb.Append("HID: " & HID & System.Environment.NewLine)
           sb.Append("PersonID: " & PersonID & System.Environment.NewLine)
           sb.Append("VRStatusID: " & VRStatusID & System.Environment.NewLine)
           sb.Append("CounselorID: " & CounselorID & System.Environment.NewLine)
           sb.Append("Counselor: " & Counselor & System.Environment.NewLine)
           sb.Append("CounselorPhone: " & CounselorPhone & System.Environment.NewLine)
           sb.Append("Date: " & [Date] & System.Environment.NewLine)
           sb.Append("Notes: " & Notes & System.Environment.NewLine)
           sb.Append("UserID: " & UserID & System.Environment.NewLine)
           sb.Append("SiteID: " & SiteID & System.Environment.NewLine)
           sb.Append("GrantID: " & GrantID & System.Environment.NewLine)
           sb.Append("rNew: " & rNew & System.Environment.NewLine)
           sb.Append("rChange: " & rChange & System.Environment.NewLine)
           Return sb.ToString
       End Function

       Public Sub Clear() Implements IDatabaseObject.Clear
           ' Pending edits are discarded along with the field values.
           If m_UpdateHash.Count > 0 Then m_UpdateHash.Clear()

           ' Nothing becomes 0 for Int32, False for Boolean and Date.MinValue for Date, the same
           ' values the field initializers give.
           m_OriginalHashCode = Nothing
           m_iHID = Nothing
           m_iPersonID = Nothing
           m_iVRStatusID = Nothing
           m_iCounselorID = Nothing
           m_sCounselor = ""
           m_sCounselorPhone = ""
           m_dDate = Nothing
           m_sNotes = ""
           m_iUserID = Nothing
           m_iSiteID = Nothing
           m_iGrantID = Nothing
           m_brNew = Nothing
           m_brChange = Nothing

           m_bIsNew = True
       End Sub

       Public Function Update(Optional ByVal CheckForDifferences As Boolean = True) As Boolean Implements IDatabaseObject.Update
           Dim b As Boolean = False
           ' With nothing pending, no SQL runs and the method returns False.
           If HasChanges Then
               'check for changes to the record since this was loaded
               If CheckForDifferences Then
                   ' A second instance rereads the row so its hash can be compared with the
                   ' baseline. If any column changed since the baseline was taken,
                   ' UnderlyingDataHasChangedException is thrown before anything is written.
                   ' Passing False skips this check.
                   Dim oCurrent As New cVRStatusHistory(m_oDataClient, m_bIsReplica)
                   oCurrent.Load(Me.HID)
                   If oCurrent.GetHashCode <> m_OriginalHashCode Then Throw New UnderlyingDataHasChangedException()
               End If

               Try
                   ' Done before the loop, so when the flag flips, its entry is already in
                   ' m_UpdateHash and gets written with the other columns.
                   If m_bIsReplica AndAlso Not m_brNew Then rChange = True

                   ' Hashtable enumeration order is not defined, so the order of SET clauses can
                   ' vary. Each column appears only once because keys are unique.
                   Dim iter As IDictionaryEnumerator = m_UpdateHash.GetEnumerator
                   Dim SQL As String
                   SQL = "UPDATE [VR Status History] SET "

                   While iter.MoveNext
                       ' This test comes before the date and string tests. A string is never
                       ' written here, even one that parses as a number, such as an all-digit phone.
                       If Not TypeOf iter.Value Is String AndAlso IsNumeric(iter.Value) Then
                           ' Numbers are written unquoted. For example, PersonID 42 gives
                           ' "PersonID = 42, ".
                           SQL &= iter.Key & " = " & iter.Value & ", "
                       ElseIf Not TypeOf iter.Value Is String AndAlso IsDate(iter.Value) Then
                           ' Date.MinValue, the default for no date, is written as null rather
                           ' than as a date literal.
                           If iter.Value = Nothing OrElse iter.Value = Date.MinValue Then
                               SQL &= iter.Key & " = null, "
                           Else
                               SQL &= iter.Key & " = " & m_oDataClient.FormatDate(iter.Value) & ", "
                           End If
                       ElseIf (CBool(iter.Key = "Notes" AndAlso CBool(iter.Value = "")) OrElse TryCast(iter.Value, String) = String.Empty) Then
                           ' Any empty string, including Notes, is written as null. For example,
                           ' Counselor set to "" gives "Counselor = null, ".
                           SQL &= iter.Key & " = null, "
                       Else
                           ' Non-empty strings go through cDataClientBase.Quote before being
                           ' joined into the SQL text.
                           SQL &= iter.Key & " = " & cDataClientBase.Quote(iter.Value) & ", "
                       End If
                   End While

                   ' Drops the final ", ". At least one clause exists because HasChanges was true.
                   ' For example, entries PersonID=42 and Notes="" with HID 7 give UPDATE [VR
                   ' Status History] SET PersonID = 42, Notes = null WHERE HID=7, possibly with
                   ' the clauses in the other order.
                   SQL = SQL.Remove(SQL.Length - 2, 2)

                   SQL &= " WHERE HID=" & m_iHID

                   ' If this throws, m_UpdateHash and the baseline are left as they were, so the
                   ' edits stay pending.
                   m_oDataClient.ExecuteNonQuery(SQL)

                   ' The new baseline comes from a reread of the row, so it matches what Load
                   ' produces.
                   m_UpdateHash.Clear()
                   Dim reread As New cVRStatusHistory(m_oDataClient, m_bIsReplica)
                   reread.Load(m_iHID)
                   m_OriginalHashCode = reread.GetHashCode

                   m_bIsNew = False

                   Return True

               Catch ex As Exception
                   Throw ex
               End Try
           End If
           Return b
       End Function

       Public Function Delete() As Boolean Implements IDatabaseObject.Delete
           Dim b As Boolean = False
           Try
               ' Only HID identifies the row. Field values and pending edits stay on the object.
               Dim SQL As String = "DELETE FROM [VR Status History] WHERE HID = " & m_iHID
               m_oDataClient.ExecuteNonQuery(SQL)
               ' IsNew returns to True while HID keeps the deleted key, so a later ReLoad queries
               ' that key, finds no row and clears the object.
               m_bIsNew = True
               Return True
           Catch ex As Exception
               Throw ex
           End Try
           Return b
       End Function

       Public Function Add() As Boolean Implements IDatabaseObject.Add
           Dim b As Boolean = False
           Try
               ' Set through the setter, which adds a hash entry. The INSERT reads the field
               ' directly, and the entry is cleared after the insert.
               If m_bIsReplica Then rNew = True

               Dim SQL As String = "INSERT INTO [VR Status History] (PersonID, VRStatusID, CounselorID, Counselor, CounselorPhone, [Date], Notes, UserID, SiteID, GrantID, rNew, rChange, "
               ' The column list ends with ", " so it can use the same trailing-separator removal
               ' as the values. The order of this list must match the order of the values below.
               SQL = SQL.Remove(SQL.Length - 2, 2)
               SQL &= ") VALUES ("
               ' An Int32 of 0 equals Nothing and is inserted as Null. IIf evaluates both branches
               ' before choosing one. For example, PersonID 0 gives "Null, " and PersonID 42 gives
               ' "42, ".
               SQL &= IIf(m_iPersonID <> Nothing, m_iPersonID, "Null") & ", "
               SQL &= IIf(m_iVRStatusID <> Nothing, m_iVRStatusID, "Null") & ", "
               SQL &= IIf(m_iCounselorID <> Nothing, m_iCounselorID, "Null") & ", "
               ' An empty string equals Nothing in this comparison, so "" is inserted as Null,
               ' matching Update. Any other string is quoted.
               SQL &= IIf(m_sCounselor <> Nothing, cDataClientBase.Quote(m_sCounselor), "Null") & ", "
               SQL &= IIf(m_sCounselorPhone <> Nothing, cDataClientBase.Quote(m_sCounselorPhone), "Null") & ", "
               ' Date.MinValue, the cleared default, equals Nothing and is inserted as Null.
               SQL &= IIf(m_dDate <> Nothing, m_oDataClient.FormatDate(m_dDate), "Null") & ", "
               SQL &= IIf(m_sNotes <> Nothing, cDataClientBase.Quote(m_sNotes), "Null") & ", "
               SQL &= IIf(m_iUserID <> Nothing, m_iUserID, "Null") & ", "
               SQL &= IIf(m_iSiteID <> Nothing, m_iSiteID, "Null") & ", "
               SQL &= IIf(m_iGrantID <> Nothing, m_iGrantID, "Null") & ", "
               ' A False flag is written as 0.
               SQL &= IIf(m_brNew, m_brNew, "0") & ", "
               SQL &= IIf(m_brChange, m_brChange, "0") & ", "
               SQL &= ""
               ' Removes the ", " after the last value before the list is closed.
               SQL = SQL.Remove(SQL.Length - 2, 2)
               SQL &= ")"

               ' HID is read back with the insert.
               m_iHID = m_oDataClient.ExecuteInsert(SQL)

               ' From here on, the object is bound to the new row: IsNew is false, there are no
               ' pending edits, and the baseline is read back from the database so that Update
               ' compares it with a fresh Load of the same row.
               m_bIsNew = False
               m_UpdateHash.Clear()
               Dim reread As New cVRStatusHistory(m_oDataClient, m_bIsReplica)
               reread.Load(m_iHID)
               m_OriginalHashCode = reread.GetHashCode
               Return True

           Catch ex As Exception
               Throw ex
           End Try
           Return b
       End Function
#End Region

   End Class
