' Holds one row of the [Attendant History] table in memory, together with the AttendantHoursNeeded
' and AttendantHoursUsed columns of the People row it points to by PersonID. Each property setter
' stores a changed value under its column name in m_UpdateHash, so Update can build an UPDATE
' statement from only the edited columns. Load, Update and Add finish by clearing that table and
' storing a hash of ToString, and a later Update compares that hash against a freshly loaded copy
' to find rows changed by someone else. In replica mode, Add and Update also set the rNew and
' rchange flags and flag the People row.
Imports fenvibex.DataTools
Public Class cAttendantHistory
    Implements fenvibex.DataTools.IDatabaseObject

    ''' <summary>
    ''' Hash of the ToString text taken right after a Load, Update or Add; it stays 0 until one of
    ''' them succeeds, and Clear resets it to 0.
    ''' </summary>
    Private m_OriginalHashCode As Integer = 0
    ''' <summary>
    ''' The row key is the identifier, so a new object that has not been added yet reports 0.
    ''' </summary>
    Public ReadOnly Property UniqueIdentifier As Integer Implements fenvibex.DataTools.IDatabaseObject.UniqueIdentifier
        Get
            Return HID
        End Get
    End Property

    ''' <summary>
    ''' True once any setter has recorded a change since the last Load, Update, Add or Clear; Update
    ''' does nothing while this is False.
    ''' </summary>
    ReadOnly Property HasChanges() As Boolean Implements fenvibex.DataTools.IDatabaseObject.HasChanges
        Get
            Return m_UpdateHash.Count <> 0
        End Get
    End Property

    Public Sub ReLoad() Implements fenvibex.DataTools.IDatabaseObject.ReLoad
        ' With no key there is no row to read, so the call is skipped and the current values stay
        ' as they are.
        If HID <> 0 Then
            ' The key is saved first because Clear sets m_iHID to 0 before Load runs; any unsaved
            ' edits are dropped by the reload.
            Dim temp As Integer = HID
            Clear()
            Load(temp)
        End If
    End Sub

    ''' <summary>
    ''' The hash is taken from the ToString text, so two objects with equal field values give equal
    ''' hashes; Update relies on this to compare a fresh copy with m_OriginalHashCode.
    ''' </summary>
    Public Overloads Function GetHashCode() As Integer Implements fenvibex.DataTools.IDatabaseObject.GetHashCode
        Return Me.ToString().GetHashCode
    End Function

    ''' <summary>
    ''' Each event is raised by its property's setter only when the value actually changes, after
    ''' the update table has been written; Load goes through the setters, so loading a row raises
    ''' them too.
    ''' </summary>
    Public Event PersonIDChanged As System.EventHandler
    Public Event AttendantIDChanged As System.EventHandler
    Public Event GrantIDChanged As System.EventHandler
    Public Event StartDateChanged As System.EventHandler
    Public Event EndDateChanged As System.EventHandler
    Public Event ProviderChanged As System.EventHandler
    Public Event ProviderPhoneChanged As System.EventHandler
    Public Event HoursChanged As System.EventHandler
    Public Event CostChanged As System.EventHandler
    Public Event NotesChanged As System.EventHandler
    Public Event UserIDChanged As System.EventHandler
    Public Event SiteIDChanged As System.EventHandler
    Public Event rNewChanged As System.EventHandler
    Public Event rchangeChanged As System.EventHandler
    Public Event AttendantHoursUsedChanged As System.EventHandler
    Public Event AttendantHoursNeededChanged As System.EventHandler

    ''' <summary>
    ''' Only Load and Add set the key, and Clear resets it; it is never written through a setter, so
    ''' it never enters the update table.
    ''' </summary>
    Private m_iHID As Integer = 0
    ReadOnly Property HID() As Integer
        Get
            Return m_iHID
        End Get
    End Property

    Private m_iPersonID As Integer = 0
    ''' <summary>
    ''' Every editable property below follows this same pattern: compare, store, record the value
    ''' under the exact column name used in the SQL, then raise the matching event.
    ''' </summary>
    Property PersonID() As Integer
        Get
            Return m_iPersonID
        End Get
        Set(ByVal Value As Integer)
            If (m_iPersonID <> Value) Then
                m_iPersonID = Value

                ' The key must equal the column name in [Attendant History], because Update writes
                ' the key text straight into the SET clause.
                If (m_UpdateHash.ContainsKey("PersonID")) Then
                    m_UpdateHash.Item("PersonID") = m_iPersonID
                Else
                    m_UpdateHash.Add("PersonID", m_iPersonID)
                End If

                RaiseEvent PersonIDChanged(Me, New System.EventArgs())
            End If
        End Set
    End Property

    Private m_iAttendantID As Integer = 0
    Property AttendantID() As Integer
        Get
            Return m_iAttendantID
        End Get
        Set(ByVal Value As Integer)
            If (m_iAttendantID <> Value) Then
                m_iAttendantID = Value

                If (m_UpdateHash.ContainsKey("AttendantID")) Then
                    m_UpdateHash.Item("AttendantID") = m_iAttendantID
                Else
                    m_UpdateHash.Add("AttendantID", m_iAttendantID)
                End If

                RaiseEvent AttendantIDChanged(Me, New System.EventArgs())
            End If
        End Set
    End Property

    Private m_iGrantID As Integer = 0
    Property GrantID() As Integer
        Get
            Return m_iGrantID
        End Get
        Set(ByVal Value As Integer)
            If (m_iGrantID <> Value) Then
                m_iGrantID = Value

                If (m_UpdateHash.ContainsKey("GrantID")) Then
                    m_UpdateHash.Item("GrantID") = m_iGrantID
                Else
                    m_UpdateHash.Add("GrantID", m_iGrantID)
                End If

                RaiseEvent GrantIDChanged(Me, New System.EventArgs())
            End If
        End Set
    End Property

    ''' <summary>
    ''' The default DateTime stands for "no date"; Add writes it as Null, and Update writes it as
    ''' null.
    ''' </summary>
    Private m_dStartDate As DateTime = CDate(Nothing)
    Property StartDate() As Date
        Get
            Return m_dStartDate
        End Get
        Set(ByVal Value As Date)
            If (m_dStartDate <> Value) Then
                m_dStartDate = Value

                If (m_UpdateHash.ContainsKey("StartDate")) Then
                    m_UpdateHash.Item("StartDate") = m_dStartDate
                Else
                    m_UpdateHash.Add("StartDate", m_dStartDate)
                End If

                RaiseEvent StartDateChanged(Me, New System.EventArgs())
            End If
        End Set
    End Property

    Private m_dEndDate As DateTime = CDate(Nothing)
    Property EndDate() As DateTime
        Get
            Return m_dEndDate
        End Get
        Set(ByVal Value As DateTime)
            If (m_dEndDate <> Value) Then
                m_dEndDate = Value

                If (m_UpdateHash.ContainsKey("EndDate")) Then
                    m_UpdateHash.Item("EndDate") = m_dEndDate
                Else
                    m_UpdateHash.Add("EndDate", m_dEndDate)
                End If

                RaiseEvent EndDateChanged(Me, New System.EventArgs())
            End If
        End Set
    End Property

    Private m_sProvider As String = ""
    Property Provider() As String
        Get
            Return m_sProvider
        End Get
        Set(ByVal Value As String)
            If (m_sProvider <> Value) Then
                m_sProvider = Value

                If (m_UpdateHash.ContainsKey("Provider")) Then
                    m_UpdateHash.Item("Provider") = m_sProvider
                Else
                    m_UpdateHash.Add("Provider", m_sProvider)
                End If

                RaiseEvent ProviderChanged(Me, New System.EventArgs())
            End If
        End Set
    End Property

    Private m_sProviderPhone As String = ""
    Property ProviderPhone() As String
        Get
            Return m_sProviderPhone
        End Get
        Set(ByVal Value As String)
            If (m_sProviderPhone <> Value) Then
                m_sProviderPhone = Value

                If (m_UpdateHash.ContainsKey("ProviderPhone")) Then
                    m_UpdateHash.Item("ProviderPhone") = m_sProviderPhone
                Else
                    m_UpdateHash.Add("ProviderPhone", m_sProviderPhone)
                End If

                RaiseEvent ProviderPhoneChanged(Me, New System.EventArgs())
            End If
        End Set
    End Property

    ''' <summary>
    ''' Zero stands for "no value" here; Add writes a zero Hours or Cost as Null, so a real zero
    ''' cannot be inserted through Add.
    ''' </summary>
    Private m_dHours As Decimal = CDec(Nothing)
    Property Hours() As Decimal
        Get
            Return m_dHours
        End Get
        Set(ByVal Value As Decimal)
            If (m_dHours <> Value) Then
                m_dHours = Value

                If (m_UpdateHash.ContainsKey("Hours")) Then
                    m_UpdateHash.Item("Hours") = m_dHours
                Else
                    m_UpdateHash.Add("Hours", m_dHours)
                End If

                RaiseEvent HoursChanged(Me, New System.EventArgs())
            End If
        End Set
    End Property

    Private m_dCost As Decimal = CDec(Nothing)
    Property Cost() As Decimal
        Get
            Return m_dCost
        End Get
        Set(ByVal Value As Decimal)
            If (m_dCost <> Value) Then
                m_dCost = Value

                If (m_UpdateHash.ContainsKey("Cost")) Then
                    m_UpdateHash.Item("Cost") = m_dCost
                Else
                    m_UpdateHash.Add("Cost", m_dCost)
                End If

                RaiseEvent CostChanged(Me, New System.EventArgs())
            End If
        End Set
    End Property

    Private m_sNotes As String = ""
    Property Notes() As String
        Get
            Return m_sNotes
        End Get
        Set(ByVal Value As String)
            If (m_sNotes <> Value) Then
                m_sNotes = Value

                If (m_UpdateHash.ContainsKey("Notes")) Then
                    m_UpdateHash.Item("Notes") = m_sNotes
                Else
                    m_UpdateHash.Add("Notes", m_sNotes)
                End If

                RaiseEvent NotesChanged(Me, New System.EventArgs())
            End If
        End Set
    End Property

    Private m_iUserID As Integer = 0
    Property UserID() As Integer
        Get
            Return m_iUserID
        End Get
        Set(ByVal Value As Integer)
            If (m_iUserID <> Value) Then
                m_iUserID = Value

                If (m_UpdateHash.ContainsKey("UserID")) Then
                    m_UpdateHash.Item("UserID") = m_iUserID
                Else
                    m_UpdateHash.Add("UserID", m_iUserID)
                End If

                RaiseEvent UserIDChanged(Me, New System.EventArgs())
            End If
        End Set
    End Property

    Private m_iSiteID As Integer = 0
    Property SiteID() As Integer
        Get
            Return m_iSiteID
        End Get
        Set(ByVal Value As Integer)
            If (m_iSiteID <> Value) Then
                m_iSiteID = Value

                If (m_UpdateHash.ContainsKey("SiteID")) Then
                    m_UpdateHash.Item("SiteID") = m_iSiteID
                Else
                    m_UpdateHash.Add("SiteID", m_iSiteID)
                End If

                RaiseEvent SiteIDChanged(Me, New System.EventArgs())
            End If
        End Set
    End Property

    ''' <summary>
    ''' In replica mode, Add sets this flag, and Update checks it to decide whether rchange must be
    ''' raised.
    ''' </summary>
    Private m_brNew As Boolean = False
    Property rNew() As Boolean
        Get
            Return m_brNew
        End Get
        Set(ByVal Value As Boolean)
            If (m_brNew <> Value) Then
                m_brNew = Value

                If (m_UpdateHash.ContainsKey("rNew")) Then
                    m_UpdateHash.Item("rNew") = m_brNew
                Else
                    m_UpdateHash.Add("rNew", m_brNew)
                End If

                RaiseEvent rNewChanged(Me, New System.EventArgs())
            End If
        End Set
    End Property

    Private m_brchange As Boolean = False
    Property rchange() As Boolean
        Get
            Return m_brchange
        End Get
        Set(ByVal Value As Boolean)
            If (m_brchange <> Value) Then
                m_brchange = Value

                If (m_UpdateHash.ContainsKey("rchange")) Then
                    m_UpdateHash.Item("rchange") = m_brchange
                Else
                    m_UpdateHash.Add("rchange", m_brchange)
                End If

                RaiseEvent rchangeChanged(Me, New System.EventArgs())
            End If
        End Set
    End Property
#Region " Joined Fields "
    ''' <summary>
    ''' These two values live in the People table rather than in [Attendant History]; Update sends
    ''' their entries to a separate UPDATE People statement, keyed by m_iPersonID.
    ''' </summary>
    Private m_sAttendantHoursNeeded As String = ""
    Property AttendantHoursNeeded() As String
        Get
            Return m_sAttendantHoursNeeded
        End Get
        Set(ByVal Value As String)
            If (m_sAttendantHoursNeeded <> Value) Then
                m_sAttendantHoursNeeded = Value
                If (m_UpdateHash.ContainsKey("AttendantHoursNeeded")) Then
                    m_UpdateHash.Item("AttendantHoursNeeded") = m_sAttendantHoursNeeded
                Else
                    m_UpdateHash.Add("AttendantHoursNeeded", m_sAttendantHoursNeeded)
                End If
                RaiseEvent AttendantHoursNeededChanged(Me, New System.EventArgs())
            End If
        End Set
    End Property

    Private m_sAttendantHoursUsed As String = ""
    Property AttendantHoursUsed() As String
        Get
            Return m_sAttendantHoursUsed
        End Get
        Set(ByVal Value As String)
            If (m_sAttendantHoursUsed <> Value) Then
                m_sAttendantHoursUsed = Value
                If (m_UpdateHash.ContainsKey("AttendantHoursUsed")) Then
                    m_UpdateHash.Item("AttendantHoursUsed") = m_sAttendantHoursUsed
                Else
                    m_UpdateHash.Add("AttendantHoursUsed", m_sAttendantHoursUsed)
                End If
                RaiseEvent AttendantHoursUsedChanged(Me, New System.EventArgs())
            End If
        End Set
    End Property
#End Region


    ''' <summary>
    ''' Maps column name to its pending new value; because it is a Hashtable, the order of the SET
    ''' items in Update follows the table's enumeration order, not the order of the edits.
    ''' </summary>
    Private m_UpdateHash As Hashtable
    Private m_bIsNew As Boolean
    ReadOnly Property IsNew() As Boolean Implements fenvibex.DataTools.IDatabaseObject.IsNew
        Get
            Return m_bIsNew
        End Get
    End Property
    ''' <summary>
    ''' Every query in this class runs through this client, including the fresh copy that Update
    ''' loads for its check.
    ''' </summary>
    Private m_oDataClient As fenvibex.DataTools.CDataClientBase

    ''' <summary>
    ''' Fixed at construction; when True, Add and Update maintain the rNew and rchange columns and
    ''' Add marks the People row.
    ''' </summary>
    Private m_bIsReplica As Boolean = False

#Region " Constructors "
    ''' <summary>
    ''' Leaves every field at its default and IsNew True; the object is either filled in and passed
    ''' to Add, or passed to Load.
    ''' </summary>
    Public Sub New(ByRef _oDataClient As fenvibex.DataTools.CDataClientBase, ByVal _bIsReplica As Boolean)
        m_oDataClient = _oDataClient
        m_UpdateHash = New Hashtable
        m_bIsReplica = _bIsReplica
        m_bIsNew = True
    End Sub

    ''' <summary>
    ''' Prepares a new record for a person: the person, start date and user are assigned directly,
    ''' then both People hour values are read by separate scalar queries.
    ''' </summary>
    Public Sub New(ByRef _oDataClient As fenvibex.DataTools.CDataClientBase, ByRef _bIsReplica As Boolean, ByVal _PersonID As Integer, ByVal _IntakeDate As Date, ByVal _UserId As Integer)
        Me.New(_oDataClient, _bIsReplica)
        ' Direct field writes skip the setters, so these three values are not placed in the update
        ' table; a later Update would not send them, but Add reads the fields and does.
        m_iUserID = _UserId
        m_dStartDate = _IntakeDate
        m_iPersonID = _PersonID
        Dim sSQL As String
        sSQL = "Select AttendantHoursNeeded from People where PersonID = " & _PersonID
        Dim dVal As Object = m_oDataClient.ExecuteScalar(sSQL)
        ' A DBNull result leaves the empty default; going through the setter puts the value in the
        ' update table, so HasChanges is True right after construction whenever a value was found.
        If Not IsDBNull(dVal) Then Me.AttendantHoursNeeded = dVal.ToString()
        sSQL = "Select AttendantHoursUsed from People where PersonID = " & _PersonID
        dVal = m_oDataClient.ExecuteScalar(sSQL)
        If Not IsDBNull(dVal) Then Me.AttendantHoursUsed = dVal.ToString()
    End Sub
#End Region

#Region " Core CRUD "
    ''' <summary>
    ''' Returns True only when a row with this key exists; otherwise the object is left cleared,
    ''' with IsNew True, and False is returned.
    ''' </summary>
    Public Function Load(ByVal _HID As Integer) As Boolean Implements IDatabaseObject.Load
        Dim bIsSuccessful As Boolean = False

        Dim sSql As String
        Dim record As IDataReader = Nothing

        Try
            ' Clearing first means that columns which are DBNull keep their defaults instead of
            ' values left over from an earlier record.
            Clear()
            sSql = "SELECT * " & _
                    "FROM [Attendant History] " & _
                    "WHERE HID= " & _HID

            record = m_oDataClient.ExecuteReader(sSql)

            If record.Read Then
                ' The key is written to the field directly because HID has no setter.
                If Not IsDBNull(record("HID")) Then m_iHID = record("HID")
                If Not IsDBNull(record("PersonID")) Then Me.PersonID = record("PersonID")
                If Not IsDBNull(record("AttendantID")) Then Me.AttendantID = record("AttendantID")
                If Not IsDBNull(record("GrantID")) Then Me.GrantID = record("GrantID")
                If Not IsDBNull(record("StartDate")) Then Me.StartDate = record("StartDate")
                If Not IsDBNull(record("EndDate")) Then Me.EndDate = record("EndDate")
                If Not IsDBNull(record("Provider")) Then Me.Provider = record("Provider")
                ' The phone is stored in memory in its MakeNumeric form, so ToString and the hash
                ' match what any later Load of the same row produces.
                If Not IsDBNull(record("ProviderPhone")) Then Me.ProviderPhone = fenvibex.DataTools.StringFormatting.MakeNumeric(record("ProviderPhone"))
                If Not IsDBNull(record("Hours")) Then Me.Hours = record("Hours")
                If Not IsDBNull(record("Cost")) Then Me.Cost = record("Cost")
                If Not IsDBNull(record("Notes")) Then Me.Notes = record("Notes")
                If Not IsDBNull(record("UserID")) Then Me.UserID = record("UserID")
                If Not IsDBNull(record("SiteID")) Then Me.SiteID = record("SiteID")
                If Not IsDBNull(record("rNew")) Then Me.rNew = record("rNew")
                If Not IsDBNull(record("rchange")) Then Me.rchange = record("rchange")
                'SetJoinedFields
                sSql = "Select AttendantHoursNeeded from People where PersonID = " & record("PersonID")
                ' The joined People values are looked up with the PersonID column of the row just
                ' read, before the reader is closed.
                Dim dVal As Object = m_oDataClient.ExecuteScalar(sSql)
                If Not IsDBNull(dVal) Then Me.AttendantHoursNeeded = dVal.ToString()
                sSql = "Select AttendantHoursUsed from People where PersonID = " & record("PersonID")
                dVal = m_oDataClient.ExecuteScalar(sSql)
                If Not IsDBNull(dVal) Then Me.AttendantHoursUsed = dVal.ToString()

                ' The setters above filled the update table during loading, so it is emptied here;
                ' otherwise the freshly loaded object would report changes and Update would write
                ' every column back.
                m_UpdateHash.Clear()
                ' The baseline for the concurrency check is taken only after all fields, joined
                ' ones included, are set, since ToString covers all of them.
                m_OriginalHashCode = Me.ToString().GetHashCode()
                m_bIsNew = False

                bIsSuccessful = True
            End If
        Catch ex As Exception
            Throw ex
        Finally
            ' The reader is closed on both success and failure so the client connection is not
            ' left with an open reader.
            If (Not record Is Nothing AndAlso Not record.IsClosed) Then
                record.Close()
            End If
            record = Nothing
        End Try

        Return bIsSuccessful
    End Function
#End Region
#Region " Debug Helpers "
    ''' <summary>
    ''' The text lists the key, every column and both joined values, so a change to any of them
    ''' changes GetHashCode; a new field must be added here to be covered by the concurrency check.
    ''' </summary>
    Overrides Function ToString() As String Implements IDatabaseObject.ToString
        Dim oStringBuilder As New System.Text.StringBuilder("GARVADOR.Core::cAttendantHistory" & Environment.NewLine)

        oStringBuilder.Append("HID: " & m_iHID & Environment.NewLine)
        oStringBuilder.Append("PersonID: " & PersonID & Environment.NewLine)
        oStringBuilder.Append("AttendantID: " & AttendantID & Environment.NewLine)
        oStringBuilder.Append("GrantID: " & GrantID & Environment.NewLine)
        oStringBuilder.Append("StartDate: " & StartDate & Environment.NewLine)
        oStringBuilder.Append("EndDate: " & EndDate & Environment.NewLine)
        oStringBuilder.Append("Provider: " & Provider & Environment.NewLine)
        oStringBuilder.Append("ProviderPhone: " & ProviderPhone & Environment.NewLine)
        oStringBuilder.Append("Hours: " & Hours & Environment.NewLine)
        oStringBuilder.Append("Cost: " & Cost & Environment.NewLine)
        oStringBuilder.Append("Notes: " & Notes & Environment.NewLine)
        oStringBuilder.Append("UserID: " & UserID & Environment.NewLine)
        oStringBuilder.Append("SiteID: " & SiteID & Environment.NewLine)
        oStringBuilder.Append("rNew: " & rNew & Environment.NewLine)
        oStringBuilder.Append("rchange: " & rchange & Environment.NewLine)
        oStringBuilder.Append("AttendantHoursNeeded: " & AttendantHoursNeeded & Environment.NewLine)
        oStringBuilder.Append("AttendantHoursUsed: " & AttendantHoursUsed & Environment.NewLine)

        Return oStringBuilder.ToString()
    End Function
#End Region
#Region " CRUD "
    ''' <summary>
    ''' Fields are reset directly rather than through the setters, so no change events are raised
    ''' and nothing is recorded for update.
    ''' </summary>
    Public Sub Clear() Implements fenvibex.DataTools.IDatabaseObject.Clear

        If (m_UpdateHash.Count > 0) Then m_UpdateHash.Clear()

        m_OriginalHashCode = 0
        m_iHID = 0
        m_iPersonID = 0
        m_iAttendantID = 0
        m_iGrantID = 0
        m_dStartDate = CDate(Nothing)
        m_dEndDate = CDate(Nothing)
        m_sProvider = ""
        m_sProviderPhone = ""
        m_dHours = CDec(Nothing)
        m_dCost = CDec(Nothing)
        m_sNotes = ""
        m_iUserID = 0
        m_iSiteID = 0
        m_brNew = False
        m_brchange = False
        'ClearJoinedFields
        m_sAttendantHoursNeeded = ""
        m_sAttendantHoursUsed = ""

        ' After clearing, the object counts as new until a Load or Add succeeds.
        m_bIsNew = True

    End Sub

    ''' <summary>
    ''' Returns False without touching the database when nothing has changed; otherwise it returns
    ''' True or throws.
    ''' </summary>
    Public Function Update(Optional ByVal CheckForDifferences As Boolean = True) As Boolean Implements fenvibex.DataTools.IDatabaseObject.Update
        Dim bIsSuccessful As Boolean = False

        If (HasChanges()) Then
            ' A second object loads the stored row, and its hash is compared with the one taken at
            ' the last Load, Update or Add; a mismatch means the stored row or its People values
            ' differ from what this object started with.
            If (CheckForDifferences) Then
                'Get the oringinal record and get its hascode and compare it with m_OriginalHashCode
                Dim thecheck As New cAttendantHistory(m_oDataClient, m_bIsReplica)
                thecheck.Load(HID)
                If (thecheck.GetHashCode() <> m_OriginalHashCode) Then
                    Throw New fenvibex.DataTools.UnderlyingDataHasChangedException()
                End If
            End If

            Dim sSQL As String
            Dim sSQLPerson As String
            Dim bUpdatePerson As Boolean = False
            Dim bUpdateAttendantHist As Boolean = False
            Try
                ' This runs before the enumerator is taken, so the rchange entry added by the
                ' setter is part of this same UPDATE; if rchange is already True, the setter adds
                ' nothing.
                If (m_bIsReplica = True) Then If (m_brNew = False) Then rchange = True
                ' The hash table is not changed during the loop; it is only cleared after both
                ' statements have run.
                Dim enumerator As IDictionaryEnumerator = m_UpdateHash.GetEnumerator()
                sSQL = "UPDATE [Attendant History] " & _
                        "SET "
                sSQLPerson = "UPDATE People SET "
                While enumerator.MoveNext()

                    ' Keys of the two joined fields go to the People statement, and all other keys
                    ' go to the [Attendant History] statement.
                    If enumerator.Key <> "AttendantHoursNeeded" And enumerator.Key <> "AttendantHoursUsed" Then
                        bUpdateAttendantHist = True
                        ' Non-string numbers use the invariant culture, so a Hours value of 7.5 is
                        ' written as "Hours = 7.5, " whatever the machine's decimal separator is.
                        If IsNumeric(enumerator.Value) AndAlso Not TypeOf enumerator.Value Is String Then
                            sSQL &= enumerator.Key & " = " & Convert.ToString(enumerator.Value, System.Globalization.CultureInfo.InvariantCulture) & ", "
                        ElseIf IsDate(enumerator.Value) AndAlso Not TypeOf enumerator.Value Is String Then
                            'fix for null dates
                            If enumerator.Value = Nothing OrElse enumerator.Value = CDate(Nothing) Then
                                ' A default DateTime is sent as SQL null instead of being
                                ' formatted as a real date.
                                sSQL &= enumerator.Key & " = null, "
                            Else
                                ' Date formatting is left to the data client, so the literal
                                ' matches the syntax its database expects.
                                sSQL &= enumerator.Key & " = " & m_oDataClient.FormatDate(enumerator.Value) & ", "
                            End If
                        ElseIf enumerator.Key = "Notes" AndAlso (enumerator.Value = "") OrElse enumerator.Value = String.Empty Then
                            ' Because AndAlso binds tighter than OrElse, an empty string under any
                            ' key reaches this branch and is written as null.
                            sSQL &= enumerator.Key & " = null, "
                        Else
                            ' Everything else, such as non-empty text, is quoted by the client's
                            ' Quote helper.
                            sSQL &= enumerator.Key & " = " & CDataClientBase.Quote(enumerator.Value) & ", "
                        End If
                    Else
                        ' The joined values are always quoted text, because their properties are
                        ' strings.
                        bUpdatePerson = True
                        sSQLPerson &= enumerator.Key & " = " & CDataClientBase.Quote(enumerator.Value) & ", "
                    End If
                End While

                ' Each statement runs only if it has at least one column, which avoids an empty
                ' SET clause; Remove drops the trailing ", ", so "SET Hours = 7.5, " becomes "SET
                ' Hours = 7.5".
                If bUpdateAttendantHist Then
                    sSQL = sSQL.Remove(sSQL.Length - 2, 2)
                    sSQL &= " WHERE HID=" & m_iHID
                    m_oDataClient.ExecuteNonQuery(sSQL)
                End If
                ' The People row is chosen by the in-memory PersonID, so the joined values follow
                ' the person this record currently points to.
                If bUpdatePerson Then
                    sSQLPerson = sSQLPerson.Remove(sSQLPerson.Length - 2, 2)
                    sSQLPerson &= " WHERE PersonID= " & m_iPersonID
                    m_oDataClient.ExecuteNonQuery(sSQLPerson)
                End If
                ' Clearing only after both statements succeed means a failure leaves the pending
                ' changes in place for a retry.
                m_UpdateHash.Clear()
                ' The phone is brought into the same MakeNumeric form that Load produces, so the
                ' new baseline hash matches a later reload of the saved row.
                m_sProviderPhone = fenvibex.DataTools.StringFormatting.MakeNumeric(m_sProviderPhone)
                ' The new baseline lets a following Update pass its check without reloading first.
                m_OriginalHashCode = Me.ToString().GetHashCode()
                m_bIsNew = False
                bIsSuccessful = True
            Catch ex As Exception
                Throw ex
            End Try
        End If
        Return bIsSuccessful
    End Function

    ''' <summary>
    ''' Removes the row by the current key and marks the object as new; the field values, HID
    ''' included, stay in memory.
    ''' </summary>
    Public Function Delete() As Boolean Implements fenvibex.DataTools.IDatabaseObject.Delete
        Dim bIsSuccessful As Boolean = False

        Try
            Dim sSql As String = "DELETE " & _
                                 "FROM [Attendant History] " & _
                                 "WHERE HID = " & m_iHID
            m_oDataClient.ExecuteNonQuery(sSql)
            m_bIsNew = True
            bIsSuccessful = True
        Catch ex As Exception
            Throw ex
        End Try

        Return bIsSuccessful
    End Function
    Public Function Add() As Boolean Implements fenvibex.DataTools.IDatabaseObject.Add
        Dim bIsSuccessful As Boolean = False
        Try
            Dim sSql As String
            ' In replica mode, the new row is flagged through the rNew setter, and the person's
            ' row gets rChange = -1 before the insert.
            If m_bIsReplica Then
                rNew = True
                sSql = "Update People Set rChange = -1 where PersonID =" & m_iPersonID

                m_oDataClient.ExecuteNonQuery(sSql)
            End If
            ' The column list ends with ", " like the values list, and the same two-character
            ' Remove trims both.
            sSql = "INSERT INTO [Attendant History] " & _
                   "(PersonID, AttendantID, GrantID, StartDate, EndDate, Provider, ProviderPhone, Hours, Cost, Notes, " & _
                   "UserID, SiteID, rNew, rchange, "

            sSql = sSql.Remove(sSql.Length - 2, 2)
            ' Each value uses Null for its default: 0 for IDs, the default DateTime for dates, 0
            ' for Hours and Cost, and an empty or Nothing string for text, so an empty Provider
            ' becomes Null. IIf evaluates both branches, so FormatDate and Quote are called even
            ' when Null is chosen.
            sSql = sSql & ") " & _
                   "VALUES (" & _
                           IIf(m_iPersonID <> 0, m_iPersonID, "Null") & ", " & _
                           IIf(m_iAttendantID <> 0, m_iAttendantID, "Null") & ", " & _
                           IIf(m_iGrantID <> 0, m_iGrantID, "Null") & ", " & _
                           IIf(m_dStartDate <> CDate(Nothing), m_oDataClient.FormatDate(m_dStartDate), "Null") & ", " & _
                           IIf(m_dEndDate <> CDate(Nothing), m_oDataClient.FormatDate(m_dEndDate), "Null") & ", " & _
                           IIf(m_sProvider <> CType(Nothing, String), CDataClientBase.Quote(m_sProvider), "Null") & ", " & _
                           IIf(m_sProviderPhone <> CType(Nothing, String), CDataClientBase.Quote(m_sProviderPhone), "Null") & ", " & _
                           IIf(m_dHours <> CDec(Nothing), m_dHours.ToString(System.Globalization.CultureInfo.InvariantCulture), "Null") & ", " & _
                           IIf(m_dCost <> CDec(Nothing), m_dCost.ToString(System.Globalization.CultureInfo.InvariantCulture), "Null") & ", " & _
                           IIf(m_sNotes <> CType(Nothing, String), CDataClientBase.Quote(m_sNotes), "Null") & ", " & _
                           IIf(m_iUserID <> 0, m_iUserID, "Null") & ", " & _
                           IIf(m_iSiteID <> 0, m_iSiteID, "Null") & ", " & _
                           IIf(m_brNew, m_brNew, "0") & ", " & _
                           IIf(m_brchange, m_brchange, "0") & ", " & _
                            ""

            ' Drops the final ", " left after the last value before the closing parenthesis is
            ' added.
            sSql = sSql.Remove(sSql.Length - 2, 2)
            sSql &= ")"

            ' The new key is read back with the insert, so another user's new row is never taken
            ' for it.
            m_iHID = m_oDataClient.ExecuteInsert(sSql)

            ' The joined hour values are always written to the People row by PersonID, whether or
            ' not they were edited; empty strings become Null.
            sSql = "Update People " & _
                    "Set AttendantHoursNeeded = " & _
                    IIf(m_sAttendantHoursNeeded <> CType(Nothing, String), CDataClientBase.Quote(m_sAttendantHoursNeeded), "Null") & ",AttendantHoursUsed = " & _
                    IIf(m_sAttendantHoursUsed <> CType(Nothing, String), CDataClientBase.Quote(m_sAttendantHoursUsed), "Null") & " where PersonID =" & m_iPersonID
            m_oDataClient.ExecuteNonQuery(sSql)

            ' Resetting the update table here drops entries made by the rNew setter or the
            ' constructor, since Add has just written every field.
            m_bIsNew = False
            m_UpdateHash.Clear()
            ' The phone is normalised the same way Load does it, so the baseline hash taken next
            ' matches a reload.
            m_sProviderPhone = fenvibex.DataTools.StringFormatting.MakeNumeric(m_sProviderPhone)
            m_OriginalHashCode = Me.ToString().GetHashCode()
            bIsSuccessful = True
        Catch ex As Exception
            Throw ex
        End Try
        Return bIsSuccessful
    End Function
#End Region
End Class
