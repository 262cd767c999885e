' Keeps one row of the [Intake History] table in memory and writes it back with SQL built from
' concatenated strings. Load fills the fields from a row chosen by HID, the property setters
' record each changed value in m_UpdateHash, and Update turns only those recorded values into an
' UPDATE statement. Add inserts a new row from the current field values and takes the new HID from
' the insert. A hash of the ToString text taken at load or save time lets Update refuse to write
' when the stored row has been changed since. In replica mode, Add sets the rNew flag and Update
' sets the rchange flag before the SQL is built.
Imports fenvibex.DataTools


Public Class cIntakeHistory
    Implements IDatabaseObject

    ''' <summary>
    ''' Each Changed event is raised only by its property setter, and only when the new value
    ''' differs from the old one, so Load also raises them for columns whose stored value is not the
    ''' cleared default.
    ''' </summary>
    Public Event GrantIDChanged As EventHandler
    Public Event PersonIDChanged As EventHandler
    Public Event StartDateChanged As EventHandler
    Public Event EndDateChanged As EventHandler
    Public Event UserIDChanged As EventHandler
    Public Event InactiveIDChanged As EventHandler
    Public Event NotesChanged As EventHandler
    Public Event rNewChanged As EventHandler
    Public Event rchangeChanged As EventHandler

    ''' <summary>
    ''' Hash of the ToString text as it was after the last Load, Update or Add; Update compares a
    ''' fresh copy of the row against it, and Clear resets it to 0.
    ''' </summary>
    Private m_OriginalHashCode As Int32 = 0
    Private m_iHID As Int32 = 0
    Private m_iGrantID As Int32 = 0
    Private m_iPersonID As Int32 = 0
    Private m_dStartDate As Date = Nothing
    Private m_dEndDate As Date = Nothing
    Private m_iUserID As Int32 = 0
    Private m_iInactiveID As Int32 = 0
    Private m_sNotes As String = ""
    Private m_brNew As Boolean = False
    Private m_brchange As Boolean = False

    ' Should be set to True after the database has been created and initial data uploaded 
    Private m_bIsReplica As Boolean = False

    Private m_oDataClient As CDataClientBase
    ''' <summary>
    ''' Maps a column name to its pending new value; keys match the column names, so Update can put
    ''' them straight into the SET clause.
    ''' </summary>
    Private m_UpdateHash As Hashtable
    ''' <summary>
    ''' True until a Load finds a row or an Add or Update succeeds; Clear and Delete set it back to
    ''' True.
    ''' </summary>
    Private m_bIsNew As Boolean

    Public ReadOnly Property UniqueIdentifier As Integer Implements IDatabaseObject.UniqueIdentifier
        Get
            Return Me.HID
        End Get
    End Property

    ''' <summary>
    ''' Does nothing when HID is 0, because there is no row to read back.
    ''' </summary>
    Public Sub ReLoad() Implements IDatabaseObject.Reload

        If Me.HID <> 0 Then
            ' The key is saved first because Clear sets m_iHID to 0.
            Dim CurrentKey As Integer = Me.HID
            Me.Clear()
            Me.Load(CurrentKey)
        End If
    End Sub

    ''' <summary>
    ''' Hashes the ToString text, so any field shown there, HID included, changes the result; Update
    ''' uses this to spot a row changed by someone else.
    ''' </summary>
    Public Function GetHashCode() As Integer Implements IDatabaseObject.GetHashCode
        Return Me.ToString.GetHashCode
    End Function

    ''' <summary>
    ''' The new object has no pending changes; fields keep their defaults until set or loaded.
    ''' </summary>
    Public Sub New(ByRef _oDataClient As CDataClientBase, ByRef _bIsReplica As Boolean)
        m_oDataClient = _oDataClient
        m_UpdateHash = New Hashtable
        m_bIsReplica = _bIsReplica
        m_bIsNew = True
    End Sub

    ''' <summary>
    ''' Fields are assigned directly rather than through the properties, so no events are raised and
    ''' HasChanges stays False; Add reads the fields, so these values are still inserted.
    ''' </summary>
    Public Sub New(ByRef _oDataClient As CDataClientBase, ByRef _bIsReplica As Boolean, _
                  ByVal _PersonID As Integer, _
                    ByVal _IntakeDate As Date, _
                  ByVal _UserId As Integer)
        Me.New(_oDataClient, _bIsReplica)
        m_iUserID = _UserId
        m_dStartDate = _IntakeDate
        m_iPersonID = _PersonID
    End Sub

#Region "Properties"

    Public ReadOnly Property HID() As Int32
        Get
            Return m_iHID
        End Get
    End Property

    Public Property GrantID() As Int32
        Get
            Return m_iGrantID
        End Get
        Set(value As Int32)
            ' The same pattern is used by every setter below: an equal value is ignored, otherwise
            ' the field, the pending entry and the event are updated in that order.
            If m_iGrantID <> value Then
                m_iGrantID = value
                ' Setting the same property twice keeps one entry holding the latest value, e.g.
                ' GrantID 3 then 7 leaves GrantID = 7 pending.
                If m_UpdateHash.ContainsKey("GrantID") Then
                    m_UpdateHash.Item("GrantID") = m_iGrantID
                Else
                    m_UpdateHash.Add("GrantID", m_iGrantID)
                End If
                RaiseEvent GrantIDChanged(Me, New System.EventArgs)
            End If
        End Set
    End Property

    Public Property PersonID() As Int32
        Get
            Return m_iPersonID
        End Get
        Set(value As Int32)
            If m_iPersonID <> value Then
                m_iPersonID = value
                If m_UpdateHash.ContainsKey("PersonID") Then
                    m_UpdateHash.Item("PersonID") = m_iPersonID
                Else
                    m_UpdateHash.Add("PersonID", m_iPersonID)
                End If
                RaiseEvent PersonIDChanged(Me, New System.EventArgs)
            End If
        End Set
    End Property

    Public Property StartDate() As Date
        Get
            Return m_dStartDate
        End Get
        Set(value As Date)
            If m_dStartDate <> value Then
                m_dStartDate = value
                If m_UpdateHash.ContainsKey("StartDate") Then
                    m_UpdateHash.Item("StartDate") = m_dStartDate
                Else
                    m_UpdateHash.Add("StartDate", m_dStartDate)
                End If
                RaiseEvent StartDateChanged(Me, New System.EventArgs)
            End If
        End Set
    End Property

    Public Property EndDate() As Date
        Get
            Return m_dEndDate
        End Get
        Set(value As Date)
            If m_dEndDate <> value Then
                m_dEndDate = value
                If m_UpdateHash.ContainsKey("EndDate") Then
                    m_UpdateHash.Item("EndDate") = m_dEndDate
                Else
                    m_UpdateHash.Add("EndDate", m_dEndDate)
                End If
                RaiseEvent EndDateChanged(Me, New System.EventArgs)
            End If
        End Set
    End Property

    Public Property UserID() As Int32
        Get
            Return m_iUserID
        End Get
        Set(value As Int32)
            If m_iUserID <> value Then
                m_iUserID = value
                If m_UpdateHash.ContainsKey("UserID") Then
                    m_UpdateHash.Item("UserID") = m_iUserID
                Else
                    m_UpdateHash.Add("UserID", m_iUserID)
                End If
                RaiseEvent UserIDChanged(Me, New System.EventArgs)
            End If
        End Set
    End Property

    Public Property InactiveID() As Int32
        Get
            Return m_iInactiveID
        End Get
        Set(value As Int32)
            If m_iInactiveID <> value Then
                m_iInactiveID = value
                If m_UpdateHash.ContainsKey("InactiveID") Then
                    m_UpdateHash.Item("InactiveID") = m_iInactiveID
                Else
                    m_UpdateHash.Add("InactiveID", m_iInactiveID)
                End If
                RaiseEvent InactiveIDChanged(Me, New System.EventArgs)
            End If
        End Set
    End Property

    Public Property Notes() As String
        Get
            Return m_sNotes
        End Get
        Set(value As String)
            If m_sNotes <> value Then
                m_sNotes = value
                If m_UpdateHash.ContainsKey("Notes") Then
                    m_UpdateHash.Item("Notes") = m_sNotes
                Else
                    m_UpdateHash.Add("Notes", m_sNotes)
                End If
                RaiseEvent NotesChanged(Me, New System.EventArgs)
            End If
        End Set
    End Property

    Public Property rNew() As Boolean
        Get
            Return m_brNew
        End Get
        Set(value As Boolean)
            If m_brNew <> value Then
                m_brNew = value
                If m_UpdateHash.ContainsKey("rNew") Then
                    m_UpdateHash.Item("rNew") = m_brNew
                Else
                    m_UpdateHash.Add("rNew", m_brNew)
                End If
                RaiseEvent rNewChanged(Me, New System.EventArgs)
            End If
        End Set
    End Property

    Public Property rchange() As Boolean
        Get
            Return m_brchange
        End Get
        Set(value As Boolean)
            If m_brchange <> value Then
                m_brchange = value
                If m_UpdateHash.ContainsKey("rchange") Then
                    m_UpdateHash.Item("rchange") = m_brchange
                Else
                    m_UpdateHash.Add("rchange", m_brchange)
                End If
                RaiseEvent rchangeChanged(Me, New System.EventArgs)
            End If
        End Set
    End Property

#End Region

    Public ReadOnly Property IsNew() As Boolean Implements IDatabaseObject.IsNew
        Get
            Return m_bIsNew
        End Get
    End Property

    ''' <summary>
    ''' Counts pending entries, not differences from the stored row, so setting a value and then
    ''' setting it back still counts as a change.
    ''' </summary>
    Public ReadOnly Property HasChanges() As Boolean Implements IDatabaseObject.HasChanges
        Get
            Return m_UpdateHash.Count <> 0
        End Get
    End Property

    ' Loads and populates the Intake History object
    Public Function Load(ByVal _HID As Int32) As Boolean Implements IDatabaseObject.Load

        Dim bResult As Boolean = False
        Dim sSQL As String
        Dim oReader As IDataReader = Nothing

        Try

            ' Clearing first means columns that are DBNull keep their cleared defaults instead of
            ' values from an earlier row.
            Me.Clear()

            sSQL = "SELECT * FROM [Intake History] WHERE HID= " & _HID
            oReader = m_oDataClient.ExecuteReader(sSQL)
            If oReader.Read Then
                ' HID goes to the field directly because the property is read-only and the key
                ' must not become a pending change.
                If IsDBNull(oReader.Item("HID")) = False Then m_iHID = CType(oReader.Item("HID"), Int32)
                ' These go through the setters so their Changed events fire; the pending entries
                ' this creates are thrown away after the row is read.
                If IsDBNull(oReader.Item("GrantID")) = False Then Me.GrantID = CType(oReader.Item("GrantID"), Int32)
                If IsDBNull(oReader.Item("PersonID")) = False Then Me.PersonID = CType(oReader.Item("PersonID"), Int32)
                If IsDBNull(oReader.Item("StartDate")) = False Then Me.StartDate = CType(oReader.Item("StartDate"), Date)
                If IsDBNull(oReader.Item("EndDate")) = False Then Me.EndDate = CType(oReader.Item("EndDate"), Date)
                If IsDBNull(oReader.Item("UserID")) = False Then Me.UserID = CType(oReader.Item("UserID"), Int32)
                If IsDBNull(oReader.Item("InactiveID")) = False Then Me.InactiveID = CType(oReader.Item("InactiveID"), Int32)
                If IsDBNull(oReader.Item("Notes")) = False Then Me.Notes = CType(oReader.Item("Notes"), String)
                If IsDBNull(oReader.Item("rNew")) = False Then Me.rNew = CType(oReader.Item("rNew"), Boolean)
                If IsDBNull(oReader.Item("rchange")) = False Then Me.rchange = CType(oReader.Item("rchange"), Boolean)

                ' Without this the freshly loaded values would count as changes and the next
                ' Update would write them all back.
                m_UpdateHash.Clear()
                m_OriginalHashCode = Me.ToString.GetHashCode()
                m_bIsNew = False
                bResult = True
            End If

        Catch ex As Exception
            ' When no row matches, bResult stays False and the object is left cleared with IsNew
            ' True.
            Throw ex
        Finally
            ' The reader is closed on every path, including when a cast or the query throws.
            If Not oReader Is Nothing Then
                If Not oReader.IsClosed Then oReader.Close()
            End If
            oReader = Nothing
        End Try
        Return bResult

    End Function

    Public Overrides Function toString() As String Implements IDatabaseObject.ToString
        Dim strReturn As New System.Text.StringBuilder("GARVADOR.Core::cIntakeHistory" & System.Environment.NewLine)
        strReturn.Append("HID: " & Me.HID & System.Environment.NewLine)
        strReturn.Append("GrantID: " & Me.GrantID & System.Environment.NewLine)
        strReturn.Append("PersonID: " & Me.PersonID & System.Environment.NewLine)
        strReturn.Append("StartDate: " & Me.StartDate & System.Environment.NewLine)
        strReturn.Append("EndDate: " & Me.EndDate & System.Environment.NewLine)
        strReturn.Append("UserID: " & Me.UserID & System.Environment.NewLine)
        strReturn.Append("InactiveID: " & Me.InactiveID & System.Environment.NewLine)
        strReturn.Append("Notes: " & Me.Notes & System.Environment.NewLine)
        strReturn.Append("rNew: " & Me.rNew & System.Environment.NewLine)
        strReturn.Append("rchange: " & Me.rchange & System.Environment.NewLine)
        Return strReturn.ToString
    End Function

    ' Clears all member data in the object and sets it back to the original state
    Public Sub Clear() Implements IDatabaseObject.Clear
        ' Field-by-field reset to the same defaults the declarations use, bypassing the setters so
        ' no events are raised and nothing is recorded as pending.
        If m_UpdateHash.Count > 0 Then m_UpdateHash.Clear()
        m_OriginalHashCode = 0
        m_iHID = 0
        m_iGrantID = 0
        m_iPersonID = 0
        m_dStartDate = Nothing
        m_dEndDate = Nothing
        m_iUserID = 0
        m_iInactiveID = 0
        m_sNotes = ""
        m_brNew = False
        m_brchange = False
        m_bIsNew = True
    End Sub

    ' Checks all relevent values and updates the database with changes
    Public Function Update(Optional ByVal CheckForDifferences As Boolean = True) As Boolean Implements IDatabaseObject.Update

        Dim bResult As Boolean = False
        Dim oCurrentCopy As cIntakeHistory
        Dim sWriteString As String

        ' With no pending changes the database is not touched and False is returned.
        If Me.HasChanges Then

            ' A second object reads the current row so its hash can be compared with the one taken
            ' when this object was loaded or last saved.
            If CheckForDifferences Then
                oCurrentCopy = New cIntakeHistory(m_oDataClient, m_bIsReplica)
                oCurrentCopy.Load(Me.HID)
                ' A difference in any column shown by ToString aborts the save before anything is
                ' written, and the pending changes are kept.
                If oCurrentCopy.GetHashCode <> m_OriginalHashCode Then
                    Throw New UnderlyingDataHasChangedException
                End If
            End If

            Try
                ' Rows first added in replica mode keep rNew and are not marked; any other row
                ' gets rchange set through the setter, which adds it to the pending values unless
                ' it was already True.
                If m_bIsReplica AndAlso m_brNew = False Then
                    Me.rchange = True ' Enable rchange flag for updated rows
                End If

                Dim enumer As IDictionaryEnumerator
                enumer = m_UpdateHash.GetEnumerator()
                sWriteString = "UPDATE [Intake History] SET "
                While enumer.MoveNext

                    ' Values are sorted by their runtime type: numbers are written as they are,
                    ' dates are formatted by the data client, and text is quoted or turned into
                    ' null.
                    If IsNumeric(enumer.Value) = True AndAlso Not TypeOf enumer.Value Is String Then
                        sWriteString = sWriteString & enumer.Key & " = " & enumer.Value & ", "
                    ElseIf IsDate(enumer.Value) = True AndAlso Not TypeOf enumer.Value Is String Then
                        ' A date left at its default is written as null, so clearing EndDate back
                        ' to Nothing removes the stored date.
                        If enumer.Value = Nothing OrElse enumer.Value = #12:00:00 AM# Then
                            sWriteString = sWriteString & enumer.Key & " = null, "
                        Else
                            sWriteString = sWriteString & enumer.Key & " = " & m_oDataClient.FormatDate(enumer.Value) & ", "
                        End If
                    ElseIf (enumer.Key = "Notes" AndAlso enumer.Value = "") OrElse TryCast(enumer.Value, String) = String.Empty Then
                        sWriteString = sWriteString & enumer.Key & " = null, "
                    Else
                        sWriteString = sWriteString & enumer.Key & " = " & CDataClientBase.Quote(CType(enumer.Value, String)) & ", "
                    End If
                End While
                ' Drops the final ", " left by the loop; the HasChanges check above guarantees
                ' there was at least one entry.
                sWriteString = sWriteString.Remove(sWriteString.Length - 2, 2)
                ' E.g. with GrantID 5 pending and HID 12 the statement ends as "UPDATE [Intake
                ' History] SET GrantID = 5 WHERE HID=12".
                sWriteString = sWriteString & " WHERE HID=" & m_iHID
                m_oDataClient.ExecuteNonQuery(sWriteString)
                m_UpdateHash.Clear()
                ' The new hash becomes the baseline for the next Update's comparison.
                m_OriginalHashCode = Me.ToString.GetHashCode()
                m_bIsNew = False
                bResult = True
            Catch ex As Exception
                Throw ex
            End Try
        End If

        Return bResult

    End Function

    ' Deletes the loaded object from the database.
    Public Function Delete() As Boolean Implements IDatabaseObject.Delete

        Dim bResult As Boolean = False
        Dim sSQL As String

        Try
            ' Uses the HID held in memory; the field values are kept, so a later Add can insert
            ' them again.
            sSQL = "DELETE FROM [Intake History] WHERE HID = " & m_iHID
            m_oDataClient.ExecuteNonQuery(sSQL)
            ' Marking the object new again lets callers tell it no longer matches a stored row.
            m_bIsNew = True
            bResult = True
        Catch ex As Exception
            Throw ex
        End Try

        Return bResult

    End Function

    ' Adds a new Intake History object to the database.
    Public Function Add() As Boolean Implements IDatabaseObject.Add

        Dim bResult As Boolean = False
        Dim sSQL As String

        Try
            ' Set through the setter, so the flag is both in the inserted values and recorded as a
            ' change until the clear below.
            If m_bIsReplica Then Me.rNew = True ' Enable rnew flag for new rows

            sSQL = "INSERT INTO [Intake History] (GrantID, PersonID, StartDate, EndDate, UserID, InactiveID, Notes, rNew, rchange, "
            ' Trims the trailing ", " from the column list, giving "... rNew, rchange) VALUES ("
            ' after the next line.
            sSQL = sSQL.Remove(sSQL.Length - 2, 2)
            sSQL = sSQL & ") VALUES ("

            ' Zero is treated as "no value" for every numeric column, so a GrantID of 0 is
            ' inserted as Null.
            sSQL = sSQL & IIf(m_iGrantID <> 0, m_iGrantID, "Null") & ", "
            sSQL = sSQL & IIf(m_iPersonID <> 0, m_iPersonID, "Null") & ", "
            ' A date still at its default is inserted as Null; any other date goes through the
            ' data client's FormatDate.
            sSQL = sSQL & IIf(m_dStartDate <> Nothing, m_oDataClient.FormatDate(m_dStartDate), "Null") & ", "
            sSQL = sSQL & IIf(m_dEndDate <> Nothing, m_oDataClient.FormatDate(m_dEndDate), "Null") & ", "
            sSQL = sSQL & IIf(m_iUserID <> 0, m_iUserID, "Null") & ", "
            sSQL = sSQL & IIf(m_iInactiveID <> 0, m_iInactiveID, "Null") & ", "
            sSQL = sSQL & IIf(m_sNotes <> Nothing, CDataClientBase.Quote(m_sNotes), "Null") & ", "
            ' For the two flags the fallback is "0", so a False flag is stored as 0 rather than
            ' Null.
            sSQL = sSQL & IIf(m_brNew <> Nothing, m_brNew, "0") & ", "
            sSQL = sSQL & IIf(m_brchange <> Nothing, m_brchange, "0") & ", "


            sSQL = sSQL & ""

            ' Removes the ", " after the last value, matching the nine columns listed above.
            sSQL = sSQL.Remove(sSQL.Length - 2, 2)
            sSQL = sSQL & ")"

            ' The key of the row just inserted is read back with the insert.
            m_iHID = CType(m_oDataClient.ExecuteInsert(sSQL), Int32)

            ' After the insert the object counts as loaded: no pending changes, and the hash is
            ' taken from its current values, including the new HID.
            m_bIsNew = False
            m_UpdateHash.Clear()
            m_OriginalHashCode = Me.ToString.GetHashCode()
            bResult = True
        Catch ex As Exception
            Throw ex
        End Try

        Return bResult

    End Function

End Class
