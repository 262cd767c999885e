' Maps one row of the [Consumer History] table to an object that can be loaded, edited, inserted,
' updated and deleted through a CDataClientBase. Each property setter records the new value in
' m_UpdateHash under its column name, and Update builds its SET clause from that table alone.
' Load, Add and Update each end by clearing the hash and taking a hash of the ToString text as a
' snapshot. With difference checking on, Update compares that snapshot against a freshly loaded
' copy before writing. In replica mode, Add marks rows with rNew and Update marks older rows with
' rChange.
Imports fenvibex.DataTools
Imports System
Imports System.Data
Imports System.Text

''' <summary>
''' Implements IDatabaseObject, so callers can drive Load, Add, Update, Delete and Clear through the
''' interface. IsNew and HasChanges show the object's state between those calls.
''' </summary>
Public Class cConsumerHistory
    Implements IDatabaseObject

    ''' <summary>
    ''' Hash of the ToString text taken after the last Load, Add or Update. Update compares it with
    ''' a fresh copy of the row, and Clear sets it back to 0.
    ''' </summary>
    Private m_OriginalHashCode As Integer = 0

    ''' <summary>
    ''' Row key; set only by Load and Add, and used in the WHERE clause of Update and Delete.
    ''' </summary>
    Private m_iHID As Integer = 0
    Private m_iPersonID As Integer = 0
    Private m_iHistoryCodeID As Integer = 0
    Private m_iContactTypeID As Integer = 0
    Private m_dHours As Decimal = 0
    ''' <summary>
    ''' Defaults to DateTime.MinValue, which Add and Update write as null; the constructors replace
    ''' it with Now.
    ''' </summary>
    Private m_dDate As DateTime = DateTime.MinValue
    Private m_sNotes As String = ""
    Private m_iUserID As Integer = 0
    Private m_iInactiveID As Integer = 0
    Private m_iOrganizationID As Integer = 0
    Private m_iGrantID As Integer = 0
    Private m_iServiceID As Integer = 0
    Private m_iBFSServiceID As Integer = 0
    Private m_iSiteID As Integer = 0
    Private m_iGoalHID As Integer = 0
    ''' <summary>
    ''' Replica flag stored in the rNew column; Add sets it only when m_bIsReplica is true.
    ''' </summary>
    Private m_brNew As Boolean = False
    ''' <summary>
    ''' Replica flag stored in the rChange column; Update sets it on replicas for rows that are not
    ''' flagged rNew.
    ''' </summary>
    Private m_brChange As Boolean = False
    Private m_dFundingAmt As Decimal = 0
    Private m_iFundingID As Integer = 0
    Private m_iWorkLogHID As Integer = 0
    ''' <summary>
    ''' Chosen by the constructor; it controls whether Add and Update set the rNew and rChange
    ''' flags.
    ''' </summary>
    Private m_bIsReplica As Boolean = False

    Public Event PersonIDChanged As EventHandler
    Public Event HistoryCodeIDChanged As EventHandler
    Public Event ContactTypeIDChanged As EventHandler
    Public Event HoursChanged As EventHandler
    Public Event DateChanged As EventHandler
    Public Event NotesChanged As EventHandler
    Public Event UserIDChanged As EventHandler
    Public Event InactiveIDChanged As EventHandler
    Public Event OrganizationIDChanged As EventHandler
    Public Event GrantIDChanged As EventHandler
    Public Event ServiceIDChanged As EventHandler
    Public Event BFSServiceIDChanged As EventHandler
    Public Event ChkAdvChanged As EventHandler
    Public Event ChkILSChanged As EventHandler
    Public Event ChkIRChanged As EventHandler
    Public Event ChkPeerChanged As EventHandler
    Public Event SiteIDChanged As EventHandler
    Public Event GoalHIDChanged As EventHandler
    Public Event rNewChanged As EventHandler
    Public Event rChangeChanged As EventHandler
    Public Event FundingAmtChanged As EventHandler
    Public Event FundingIDChanged As EventHandler
    Public Event WorkLogHIDChanged As EventHandler

    ''' <summary>
    ''' Connection used by Load, Update, Delete and Add, and by the fresh copy that Update loads for
    ''' its difference check.
    ''' </summary>
    Private m_oDataClient As fenvibex.DataTools.CDataClientBase
    ''' <summary>
    ''' Pending changes, keyed by SQL column name. Each column has at most one entry, holding its
    ''' latest value, and a non-empty table is what makes HasChanges true.
    ''' </summary>
    Private m_UpdateHash As Hashtable
    ''' <summary>
    ''' True until Load finds a row or Add succeeds; Clear and Delete set it back to true.
    ''' </summary>
    Private m_bIsNew As Boolean

    Public ReadOnly Property UniqueIdentifier As Integer Implements IDatabaseObject.UniqueIdentifier
        Get
            Return HID
        End Get
    End Property

    Public Sub ReLoad() Implements IDatabaseObject.ReLoad
        ' With HID 0 there is nothing to reload, so the call does nothing.
        If HID <> 0 Then
            ' HID is kept before Clear sets m_iHID to zero, so Load can use it afterwards.
            Dim iTmpHID As Integer = HID
            Clear()
            Load(iTmpHID)
        End If
    End Sub

    ''' <summary>
    ''' Hashes the ToString text, so any two objects whose field values print the same get the same
    ''' code. A field left out of ToString is therefore invisible to the difference check in Update.
    ''' </summary>
    Public Overloads Function GetHashCode() As Integer Implements IDatabaseObject.GetHashCode
        Return ToString.GetHashCode
    End Function

    Public ReadOnly Property HID() As Integer
        Get
            Return m_iHID
        End Get
    End Property


    Public Property PersonID() As Integer
        Get
            Return m_iPersonID
        End Get
        Set(ByVal Value As Integer)
            ' Only an actual change is recorded, so assigning the current value adds no hash entry
            ' and raises no event. Setting a field back to its loaded value keeps its entry, and
            ' HasChanges stays true.
            If Not m_iPersonID = Value Then
                m_iPersonID = Value
                ' The entry is overwritten rather than added twice, so setting PersonID to 5 and
                ' then to 7 leaves one entry with 7.
                If m_UpdateHash.ContainsKey("PersonID") Then
                    m_UpdateHash("PersonID") = m_iPersonID
                Else
                    m_UpdateHash.Add("PersonID", m_iPersonID)
                End If
                ' The event is raised after both the field and the pending change are updated, so
                ' handlers see the new value.
                RaiseEvent PersonIDChanged(Me, New EventArgs)
            End If
        End Set
    End Property

    Public Property HistoryCodeID() As Integer
        Get
            Return m_iHistoryCodeID
        End Get
        Set(ByVal Value As Integer)
            If Not m_iHistoryCodeID = Value Then
                m_iHistoryCodeID = Value
                If m_UpdateHash.ContainsKey("HistoryCodeID") Then
                    m_UpdateHash("HistoryCodeID") = m_iHistoryCodeID
                Else
                    m_UpdateHash.Add("HistoryCodeID", m_iHistoryCodeID)
                End If
                RaiseEvent HistoryCodeIDChanged(Me, New EventArgs)
            End If
        End Set
    End Property

    Public Property ContactTypeID() As Integer
        Get
            Return m_iContactTypeID
        End Get
        Set(ByVal Value As Integer)
            If Not m_iContactTypeID = Value Then
                m_iContactTypeID = Value
                If m_UpdateHash.ContainsKey("ContactTypeID") Then
                    m_UpdateHash("ContactTypeID") = m_iContactTypeID
                Else
                    m_UpdateHash.Add("ContactTypeID", m_iContactTypeID)
                End If
                RaiseEvent ContactTypeIDChanged(Me, New EventArgs)
            End If
        End Set
    End Property

    Public Property Hours() As Decimal
        Get
            Return m_dHours
        End Get
        Set(ByVal Value As Decimal)
            ' Decimal equality ignores scale, so setting 1.50 when the value is 1.5 records no
            ' change.
            If Not m_dHours = Value Then
                m_dHours = Value
                If m_UpdateHash.ContainsKey("Hours") Then
                    m_UpdateHash("Hours") = m_dHours
                Else
                    m_UpdateHash.Add("Hours", m_dHours)
                End If
                RaiseEvent HoursChanged(Me, New EventArgs)
            End If
        End Set
    End Property

    Public Property [Date]() As DateTime
        Get
            Return m_dDate
        End Get
        Set(ByVal Value As DateTime)
            If Not m_dDate = Value Then
                m_dDate = Value
                ' The key keeps its brackets because Update writes keys straight into SQL as
                ' column names.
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
            ' VB string comparison treats Nothing and "" as equal, so assigning Nothing over "" is
            ' not recorded as a change.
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

    Public Property UserID() As Integer
        Get
            Return m_iUserID
        End Get
        Set(ByVal Value As Integer)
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

    Public Property InactiveID() As Integer
        Get
            Return m_iInactiveID
        End Get
        Set(ByVal Value As Integer)
            If Not m_iInactiveID = Value Then
                m_iInactiveID = Value
                If m_UpdateHash.ContainsKey("InactiveID") Then
                    m_UpdateHash("InactiveID") = m_iInactiveID
                Else
                    m_UpdateHash.Add("InactiveID", m_iInactiveID)
                End If
                RaiseEvent InactiveIDChanged(Me, New EventArgs)
            End If
        End Set
    End Property

    Public Property OrganizationID() As Integer
        Get
            Return m_iOrganizationID
        End Get
        Set(ByVal Value As Integer)
            If Not m_iOrganizationID = Value Then
                m_iOrganizationID = Value
                If m_UpdateHash.ContainsKey("OrganizationID") Then
                    m_UpdateHash("OrganizationID") = m_iOrganizationID
                Else
                    m_UpdateHash.Add("OrganizationID", m_iOrganizationID)
                End If
                RaiseEvent OrganizationIDChanged(Me, New EventArgs)
            End If
        End Set
    End Property

    Public Property GrantID() As Integer
        Get
            Return m_iGrantID
        End Get
        Set(ByVal Value As Integer)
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

    Public Property ServiceID() As Integer
        Get
            Return m_iServiceID
        End Get
        Set(ByVal Value As Integer)
            If Not m_iServiceID = Value Then
                m_iServiceID = Value
                If m_UpdateHash.ContainsKey("ServiceID") Then
                    m_UpdateHash("ServiceID") = m_iServiceID
                Else
                    m_UpdateHash.Add("ServiceID", m_iServiceID)
                End If
                RaiseEvent ServiceIDChanged(Me, New EventArgs)
            End If
        End Set
    End Property

    Public Property BFSServiceID() As Integer
        Get
            Return m_iBFSServiceID
        End Get
        Set(ByVal Value As Integer)
            If Not m_iBFSServiceID = Value Then
                m_iBFSServiceID = Value
                If m_UpdateHash.ContainsKey("BFSServiceID") Then
                    m_UpdateHash("BFSServiceID") = m_iBFSServiceID
                Else
                    m_UpdateHash.Add("BFSServiceID", m_iBFSServiceID)
                End If
                RaiseEvent BFSServiceIDChanged(Me, New EventArgs)
            End If
        End Set
    End Property

    Public Property FundingAmt() As Decimal
        Get
            Return m_dFundingAmt
        End Get
        Set(ByVal Value As Decimal)
            If Not m_dFundingAmt = Value Then
                m_dFundingAmt = Value
                If m_UpdateHash.ContainsKey("FundingAmt") Then
                    m_UpdateHash("FundingAmt") = m_dFundingAmt
                Else
                    m_UpdateHash.Add("FundingAmt", m_dFundingAmt)
                End If
                RaiseEvent FundingAmtChanged(Me, New EventArgs)
            End If
        End Set
    End Property

    Public Property FundingID() As Integer
        Get
            Return m_iFundingID
        End Get
        Set(ByVal Value As Integer)
            If Not m_iFundingID = Value Then
                m_iFundingID = Value
                If m_UpdateHash.ContainsKey("FundingID") Then
                    m_UpdateHash("FundingID") = m_iFundingID
                Else
                    m_UpdateHash.Add("FundingID", m_iFundingID)
                End If
                RaiseEvent FundingIDChanged(Me, New EventArgs)
            End If
        End Set
    End Property

    Public Property WorkLogHID() As Integer
        Get
            Return m_iWorkLogHID
        End Get
        Set(ByVal Value As Integer)
            If Not m_iWorkLogHID = Value Then
                m_iWorkLogHID = Value
                If m_UpdateHash.ContainsKey("WorkLogHID") Then
                    m_UpdateHash("WorkLogHID") = m_iWorkLogHID
                Else
                    m_UpdateHash.Add("WorkLogHID", m_iWorkLogHID)
                End If
                RaiseEvent WorkLogHIDChanged(Me, New EventArgs)
            End If
        End Set
    End Property

    Public Property SiteID() As Integer
        Get
            Return m_iSiteID
        End Get
        Set(ByVal Value As Integer)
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

    Public Property GoalHID() As Integer
        Get
            Return m_iGoalHID
        End Get
        Set(ByVal Value As Integer)
            If Not m_iGoalHID = Value Then
                m_iGoalHID = Value
                If m_UpdateHash.ContainsKey("GoalHID") Then
                    m_UpdateHash("GoalHID") = m_iGoalHID
                Else
                    m_UpdateHash.Add("GoalHID", m_iGoalHID)
                End If
                RaiseEvent GoalHIDChanged(Me, New EventArgs)
            End If
        End Set
    End Property

    Public Property rNew() As Boolean
        Get
            ' Setters used by Load, Add and Update go through the same change tracking as other
            ' properties.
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


    Public ReadOnly Property IsNew() As Boolean Implements IDatabaseObject.IsNew
        Get
            Return m_bIsNew
        End Get
    End Property

    Public ReadOnly Property HasChanges() As Boolean Implements IDatabaseObject.HasChanges
        Get
            ' CBool of the count is true for any non-zero number of pending entries.
            Return CBool(m_UpdateHash.Count)
        End Get
    End Property

    Public Sub New(ByRef _oDataClient As CDataClientBase, ByRef _bIsReplica As Boolean)
        m_oDataClient = _oDataClient
        m_UpdateHash = New Hashtable
        m_bIsReplica = _bIsReplica
        ' A new object has no HID, so Update would target no existing row until Add assigns one.
        m_bIsNew = True
        ' Assigning through the setter adds a pending entry, and the Clear below removes it so a
        ' fresh object reports no changes.
        [Date] = Now
        m_UpdateHash.Clear()
    End Sub

    Public Sub New(ByRef _oDataClient As CDataClientBase, ByRef _bIsReplica As Boolean,
                   ByVal _iPersonID As Integer, ByVal _iUserID As Integer)
        m_oDataClient = _oDataClient
        m_UpdateHash = New Hashtable
        ' The setters record these values and raise events, but the hash is cleared at the end so
        ' the new object starts with HasChanges false.
        PersonID = _iPersonID
        UserID = _iUserID
        [Date] = Now
        m_bIsReplica = _bIsReplica
        m_bIsNew = True
        m_UpdateHash.Clear()
    End Sub

    Public Function Load(ByVal _HID As Integer) As Boolean Implements IDatabaseObject.Load
        Dim bSuccess As Boolean = False

        Dim sSQL As String
        Dim oReader As IDataReader = Nothing
        Try

            ' Clearing first means a failed lookup leaves the object empty with IsNew true, not
            ' holding the previous row.
            Clear()

            ' HID is an Integer, so the key is written as a plain number in the query.
            sSQL = "SELECT * FROM [Consumer History] WHERE HID= " & _HID
            oReader = m_oDataClient.ExecuteReader(sSQL)

            ' Only the first row is read; if there is no row, the method returns False and leaves
            ' the object cleared.
            If oReader.Read() Then

                ' HID has no setter, so the field is assigned directly. A null column leaves the
                ' default that Clear set, for example 0 or "".
                If Not IsDBNull(oReader("HID")) Then m_iHID = CInt(oReader("HID"))
                ' These assignments go through the setters, so each one adds a pending entry and
                ' raises its event until the hash is cleared below.
                If Not IsDBNull(oReader("PersonID")) Then PersonID = CInt(oReader("PersonID"))
                If Not IsDBNull(oReader("HistoryCodeID")) Then HistoryCodeID = CInt(oReader("HistoryCodeID"))
                If Not IsDBNull(oReader("ContactTypeID")) Then ContactTypeID = CInt(oReader("ContactTypeID"))
                If Not IsDBNull(oReader("Hours")) Then Hours = CDec(oReader("Hours"))
                If Not IsDBNull(oReader("Date")) Then [Date] = CDate(oReader("Date"))
                If Not IsDBNull(oReader("Notes")) Then Notes = CStr(oReader("Notes"))
                If Not IsDBNull(oReader("UserID")) Then UserID = CInt(oReader("UserID"))
                If Not IsDBNull(oReader("InactiveID")) Then InactiveID = CInt(oReader("InactiveID"))
                If Not IsDBNull(oReader("OrganizationID")) Then OrganizationID = CInt(oReader("OrganizationID"))
                If Not IsDBNull(oReader("GrantID")) Then GrantID = CInt(oReader("GrantID"))
                If Not IsDBNull(oReader("ServiceID")) Then ServiceID = CInt(oReader("ServiceID"))
                If Not IsDBNull(oReader("BFSServiceID")) Then BFSServiceID = CInt(oReader("BFSServiceID"))
                If Not IsDBNull(oReader("SiteID")) Then SiteID = CInt(oReader("SiteID"))
                If Not IsDBNull(oReader("GoalHID")) Then GoalHID = CInt(oReader("GoalHID"))
                If Not IsDBNull(oReader("rNew")) Then rNew = CBool(oReader("rNew"))
                If Not IsDBNull(oReader("rChange")) Then rChange = CBool(oReader("rChange"))
                If Not IsDBNull(oReader("FundingAmt")) Then FundingAmt = CDec(oReader("FundingAmt"))
                If Not IsDBNull(oReader("FundingID")) Then FundingID = CInt(oReader("FundingID"))
                If Not IsDBNull(oReader("WorkLogHID")) Then WorkLogHID = CInt(oReader("WorkLogHID"))


                ' Loaded values are not pending edits, so the table is emptied before the snapshot
                ' is taken.
                m_UpdateHash.Clear()
                ' This snapshot is the baseline that Update compares against a fresh copy of the
                ' row.
                m_OriginalHashCode = ToString.GetHashCode

                m_bIsNew = False
                bSuccess = True
            End If

        Catch ex As Exception
            Throw ex
        Finally
            ' The reader is closed whether or not an exception occurred, so the connection is not
            ' left with an open reader.
            If oReader IsNot Nothing Then
                If Not oReader.IsClosed Then
                    oReader.Close()
                End If
            End If
            oReader = Nothing
        End Try

        Return bSuccess
    End Function

    Public Overrides Function ToString() As String Implements IDatabaseObject.ToString
        ' The text feeds GetHashCode and the snapshot, so adding, removing or reformatting a line
        ' changes how Update detects differences.
        Dim sData As New StringBuilder("GARVADOR.Core::cConsumerHistory" & Environment.NewLine)

        sData.Append("HID: " & HID & Environment.NewLine)
        sData.Append("PersonID: " & PersonID & Environment.NewLine)
        sData.Append("HistoryCodeID: " & HistoryCodeID & Environment.NewLine)
        sData.Append("ContactTypeID: " & ContactTypeID & Environment.NewLine)
        sData.Append("Hours: " & Hours & Environment.NewLine)
        ' Date and number formatting here follow the current culture. This is consistent only
        ' because both sides of the comparison in Update are produced in the same process.
        sData.Append("Date: " & [Date] & Environment.NewLine)
        sData.Append("Notes: " & Notes & Environment.NewLine)
        sData.Append("UserID: " & UserID & Environment.NewLine)
        sData.Append("InactiveID: " & InactiveID & Environment.NewLine)
        sData.Append("OrganizationID: " & OrganizationID & Environment.NewLine)
        sData.Append("GrantID: " & GrantID & Environment.NewLine)
        sData.Append("ServiceID: " & ServiceID & Environment.NewLine)
        sData.Append("BFSServiceID: " & BFSServiceID & Environment.NewLine)
        sData.Append("SiteID: " & SiteID & Environment.NewLine)
        sData.Append("GoalHID: " & GoalHID & Environment.NewLine)
        sData.Append("rNew: " & rNew & Environment.NewLine)
        sData.Append("rChange: " & rChange & Environment.NewLine)
        sData.Append("FundingAmt: " & FundingAmt & Environment.NewLine)
        sData.Append("FundingID: " & FundingID & Environment.NewLine)
        sData.Append("WorkLogHID: " & WorkLogHID & Environment.NewLine)

        Return sData.ToString
    End Function

    Public Sub Clear() Implements IDatabaseObject.Clear
        ' Fields below are reset directly rather than through the setters, so Clear raises no
        ' events and adds no pending entries.
        If m_UpdateHash.Count > 0 Then
            m_UpdateHash.Clear()
        End If

        m_OriginalHashCode = 0

        m_iHID = 0
        m_iPersonID = 0
        m_iHistoryCodeID = 0
        m_iContactTypeID = 0
        m_dHours = 0
        ' Unlike the constructors, which use Now, Clear leaves the date at MinValue, which Add
        ' would write as null.
        m_dDate = DateTime.MinValue
        m_sNotes = ""
        m_iUserID = 0
        m_iInactiveID = 0
        m_iOrganizationID = 0
        m_iGrantID = 0
        m_iServiceID = 0
        m_iBFSServiceID = 0
        m_iSiteID = 0
        m_iGoalHID = 0
        m_brNew = False
        m_brChange = False
        m_iFundingID = 0
        m_dFundingAmt = 0
        m_iWorkLogHID = 0
        ' After Clear the object counts as new again, and ReLoad relies on this before calling
        ' Load.
        m_bIsNew = True
    End Sub

    Public Function Update(Optional ByVal CheckForDifferences As Boolean = True) As Boolean Implements IDatabaseObject.Update
        Dim bSuccess As Boolean = False

        ' With no pending changes nothing is sent and False is returned, so False does not by
        ' itself mean failure.
        If HasChanges Then
            If CheckForDifferences Then
                ' The fresh copy shares this object's client and replica flag and is used only for
                ' comparison.
                Dim oObject As New cConsumerHistory(m_oDataClient, m_bIsReplica)
                oObject.Load(HID)
                ' Any field that differs between the stored row and the snapshot taken at the last
                ' Load, Add or Update makes its text, and so its hash, differ. Such a difference
                ' aborts the write before any SQL runs.
                If oObject.GetHashCode <> m_OriginalHashCode Then
                    Throw New UnderlyingDataHasChangedException
                End If
            End If
            Try

                ' Going through the setter adds rChange to the pending table, so the flag is
                ' written in this same UPDATE. Rows created as replicas keep rNew and are not
                ' flagged.
                If m_bIsReplica AndAlso Not m_brNew Then
                    rChange = True
                End If


                Dim sSQL As String
                Dim oEnumerator As IDictionaryEnumerator
                Dim oChangeValue As Object

                ' Hashtable order is not fixed, so the column order in SET can vary between calls;
                ' SQL does not depend on it.
                oEnumerator = m_UpdateHash.GetEnumerator()

                sSQL = "UPDATE [Consumer History] SET "

                While oEnumerator.MoveNext
                    oChangeValue = oEnumerator.Value

                    ' Numbers are written unquoted, except in Notes. Dates equal to DateTime.MinValue
                    ' and empty strings become null, and other values are quoted.
                    If oEnumerator.Key <> "Notes" AndAlso IsNumeric(oChangeValue) Then
                        sSQL &= oEnumerator.Key & " = " & Convert.ToString(oChangeValue, System.Globalization.CultureInfo.InvariantCulture) & ", "
                    ElseIf oEnumerator.Key <> "Notes" AndAlso IsDate(oChangeValue) Then
                        ' MinValue stands for "no date" throughout this class; Load leaves a null
                        ' date at MinValue, and this writes it back as null.
                        If oChangeValue = Nothing OrElse oChangeValue = Date.MinValue Then
                            sSQL &= oEnumerator.Key & " = null, "
                        Else
                            ' Date text comes from the client's FormatDate, so the date literal
                            ' follows whatever that client produces.
                            sSQL &= oEnumerator.Key & " = " & m_oDataClient.FormatDate(oChangeValue) & ", "
                        End If

                    ElseIf (oEnumerator.Key = "Notes" AndAlso oEnumerator.Value = "") OrElse TryCast(oEnumerator.Value, String) = String.Empty Then
                        sSQL &= oEnumerator.Key & " = null, "
                    Else
                        sSQL &= oEnumerator.Key & " = " & CDataClientBase.Quote(oEnumerator.Value) & ", "
                    End If

                End While

                ' Drops the final ", ". HasChanges guaranteed at least one entry, so there is
                ' always one to drop. With entries for Hours and Notes set to "", the SQL becomes
                ' "UPDATE [Consumer History] SET Hours = 1.5, Notes = null WHERE HID=42".
                sSQL = sSQL.Remove(sSQL.Length - 2, 2)
                sSQL &= " WHERE HID=" & m_iHID

                m_oDataClient.ExecuteNonQuery(sSQL)

                ' Clearing and re-snapshotting only after the command succeeds means a failed
                ' write keeps its pending changes for a retry.
                m_UpdateHash.Clear()
                m_OriginalHashCode = ToString.GetHashCode

                m_bIsNew = False
                bSuccess = True
            Catch ex As Exception
                Throw ex
            End Try
        End If

        Return bSuccess
    End Function

    Public Function Delete() As Boolean Implements IDatabaseObject.Delete
        Dim bSuccess As Boolean = False

        Try

            Dim sSQL As String

            ' Uses the in-memory HID; on an object that was never loaded or added, this is 0.
            sSQL = "DELETE FROM [Consumer History] WHERE HID = " & m_iHID

            m_oDataClient.ExecuteNonQuery(sSQL)

            ' Field values and HID stay in memory, and IsNew returns to true, so a later Add would
            ' insert them as a new row with a new HID.
            m_bIsNew = True
            bSuccess = True
        Catch ex As Exception
            Throw ex
        End Try

        Return bSuccess
    End Function

    Public Function Add() As Boolean Implements IDatabaseObject.Add
        Dim bSuccess As Boolean = False

        Try

            ' Through the setter, so the flag is both stored in the field and read by the VALUES
            ' list below.
            If m_bIsReplica Then
                rNew = True
            End If


            Dim sSQL As String
            ' The column list ends with ", " so it can be trimmed the same way as the value list.
            ' Each column must keep the same position as its value below.
            sSQL = "INSERT INTO [Consumer History] (PersonID, HistoryCodeID, ContactTypeID, Hours, [Date], Notes, UserID, InactiveID, OrganizationID, GrantID, ServiceID, BFSServiceID, SiteID, GoalHID, rNew, rChange, FundingAmt, FundingID, WorkLogHID, "

            sSQL = sSQL.Remove(sSQL.Length - 2, 2)
            sSQL &= ") VALUES ("

            ' Zero numbers, a MinValue date and empty Notes are written as Null, so 0 cannot be
            ' stored in these columns. Load turns those nulls back into 0, MinValue and "". For
            ' example, Hours 0 goes in as Null, while 2.5 goes in as "2.5" under the invariant
            ' culture.
            sSQL &= IIf(m_iPersonID <> 0, m_iPersonID, "Null") & ", " &
                   IIf(m_iHistoryCodeID <> 0, m_iHistoryCodeID, "Null") & ", " &
                   IIf(m_iContactTypeID <> 0, m_iContactTypeID, "Null") & ", " &
                   IIf(m_dHours <> 0, m_dHours.ToString(System.Globalization.CultureInfo.InvariantCulture), "Null") & ", " &
                   IIf(m_dDate <> DateTime.MinValue, m_oDataClient.FormatDate(m_dDate, False), "Null") & ", " &
                   IIf(m_sNotes <> Nothing, CDataClientBase.Quote(m_sNotes), "Null") & ", " &
                   IIf(m_iUserID <> 0, m_iUserID, "Null") & ", " &
                   IIf(m_iInactiveID <> 0, m_iInactiveID, "Null") & ", " &
                   IIf(m_iOrganizationID <> 0, m_iOrganizationID, "Null") & ", " &
                   IIf(m_iGrantID <> 0, m_iGrantID, "Null") & ", " &
                   IIf(m_iServiceID <> 0, m_iServiceID, "Null") & ", " &
                   IIf(m_iBFSServiceID <> 0, m_iBFSServiceID, "Null") & ", " &
                   IIf(m_iSiteID <> 0, m_iSiteID, "Null") & ", " &
                   IIf(m_iGoalHID <> 0, m_iGoalHID, "Null") & ", " &
                   IIf(m_brNew, m_brNew, "0") & ", " &
                   IIf(m_brChange, m_brChange, "0") & ", " &
                   IIf(m_dFundingAmt <> 0, m_dFundingAmt.ToString(System.Globalization.CultureInfo.InvariantCulture), "Null") & ", " &
                   IIf(m_iFundingID <> 0, m_iFundingID, "Null") & ", " &
                   IIf(m_iWorkLogHID <> 0, m_iWorkLogHID, "Null") & ", " &
                   ""

            ' Drops the ", " left by the closing empty string, then closes the value list.
            sSQL = sSQL.Remove(sSQL.Length - 2, 2)
            sSQL &= ")"

            'Get Newly created HID with the insert
            m_iHID = CInt(m_oDataClient.ExecuteInsert(sSQL))

            m_bIsNew = False

            ' Values written by the insert are no longer pending, including the rNew flag set
            ' above.
            m_UpdateHash.Clear()
            ' Taking the snapshot here lets a later Update with difference checking compare
            ' against the row just inserted.
            m_OriginalHashCode = ToString.GetHashCode

            bSuccess = True
        Catch ex As Exception
            Throw ex
        End Try

        Return bSuccess
    End Function

End Class
