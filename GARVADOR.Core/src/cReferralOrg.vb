' Maps one row of the People-Referrals-Orgs Junction table to an object that can be loaded,
' edited, inserted, updated and deleted through a shared data client. Each property setter records
' its changed value in m_UpdateHash, and Update turns only those entries into an UPDATE statement
' keyed by PKID. Load, Add and Update clear that record and take a hash of ToString. Update
' compares this hash with a fresh read of the row so it will not overwrite data changed elsewhere.
' With the replica flag on, Add marks the row rNew and Update marks it rChange.
Imports System.Text
Imports fenvibex.DataTools

Public Class cReferralOrg
    Implements IDatabaseObject

    ''' <summary>
    ''' Hash of ToString taken after the last Load, Add or successful Update, and zero after Clear.
    ''' Update compares a freshly read row's hash against it to detect outside changes.
    ''' </summary>
    Private m_OriginalHashCode As Integer = 0
    Private m_iHID As Integer = 0
    Private m_iOrganizationID As Integer = 0
    Private m_dRequestDate As Date = #12:00:00 AM#
    Private m_dEndDate As Date = #12:00:00 AM#
    Private m_brNew As Boolean = False
    Private m_brChange As Boolean = False
    Private m_iPKID As Integer = 0
    Private m_bIsReplica As Boolean = False

    Public ReadOnly Property UniqueIdentifier As Integer Implements IDatabaseObject.UniqueIdentifier
        Get
            Return PKID
        End Get
    End Property

    ''' <summary>
    ''' PKID is copied first because Clear resets it to zero. An object with no PKID is left
    ''' untouched.
    ''' </summary>
    Public Sub ReLoad() Implements IDatabaseObject.ReLoad
        If PKID <> 0 Then
            Dim iExistingPKID As Integer = PKID
            Me.Clear()
            Me.Load(iExistingPKID)
        End If
    End Sub

    ''' <summary>
    ''' Derived from ToString, so two objects with equal field values, PKID included, give the same
    ''' hash. The concurrency check in Update relies on this instead of comparing each field.
    ''' </summary>
    Public Overloads Function GetHashCode() As Integer Implements IDatabaseObject.GetHashCode
        Return ToString.GetHashCode
    End Function

    Public Event HIDChanged As EventHandler
    Public Event OrganizationIDChanged As EventHandler
    Public Event RequestDateChanged As EventHandler
    Public Event EndDateChanged As EventHandler
    Public Event rNewChanged As EventHandler
    Public Event rChangeChanged As EventHandler

    Private m_oDataClient As CDataClientBase
    ''' <summary>
    ''' Maps each column name to its new value for every property changed since the last Load, Add
    ''' or Update. A column set twice keeps only its latest value.
    ''' </summary>
    Private m_UpdateHash As Hashtable
    Private m_bIsNew As Boolean

    Property HID As Integer
        Get
            Return m_iHID
        End Get
        Set(value As Integer)
            ' Only a real change is recorded and announced, so assigning the current value leaves
            ' m_UpdateHash and HasChanges as they were. The other setters follow the same pattern
            ' with their own column name.
            If m_iHID <> value Then
                m_iHID = value
                If m_UpdateHash.ContainsKey("HID") Then
                    m_UpdateHash.Item("HID") = m_iHID
                Else
                    m_UpdateHash.Add("HID", m_iHID)
                End If
                RaiseEvent HIDChanged(Me, New EventArgs)
            End If
        End Set
    End Property

    Property OrganizationID As Integer
        Get
            Return m_iOrganizationID
        End Get
        Set(value As Integer)
            If m_iOrganizationID <> value Then
                m_iOrganizationID = value
                If m_UpdateHash.ContainsKey("OrganizationID") Then
                    m_UpdateHash.Item("OrganizationID") = m_iOrganizationID
                Else
                    m_UpdateHash.Add("OrganizationID", m_iOrganizationID)
                End If
                RaiseEvent OrganizationIDChanged(Me, New EventArgs)
            End If
        End Set
    End Property

    Property RequestDate As Date
        Get
            Return m_dRequestDate
        End Get
        Set(value As Date)
            If m_dRequestDate <> value Then
                m_dRequestDate = value
                If m_UpdateHash.ContainsKey("RequestDate") Then
                    m_UpdateHash.Item("RequestDate") = m_dRequestDate
                Else
                    m_UpdateHash.Add("RequestDate", m_dRequestDate)
                End If
                RaiseEvent RequestDateChanged(Me, New EventArgs)
            End If
        End Set
    End Property

    Property EndDate As Date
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
                RaiseEvent EndDateChanged(Me, New EventArgs)
            End If
        End Set
    End Property

    Property rNew As Boolean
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
                RaiseEvent rNewChanged(Me, New EventArgs)
            End If
        End Set
    End Property

    Property rChange As Boolean
        Get
            Return m_brChange
        End Get
        Set(value As Boolean)
            If m_brChange <> value Then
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


    ReadOnly Property PKID As Integer
        Get
            Return m_iPKID
        End Get
    End Property

    Public ReadOnly Property IsNew As Boolean Implements IDatabaseObject.IsNew
        Get
            Return m_bIsNew
        End Get
    End Property

    ''' <summary>
    ''' The entry count converts to Boolean, so any recorded change gives True and an empty record
    ''' gives False.
    ''' </summary>
    Public ReadOnly Property HasChanges As Boolean Implements IDatabaseObject.HasChanges
        Get
            Return m_UpdateHash.Count()
        End Get
    End Property

    ''' <summary>
    ''' A positive _HID goes straight into the field, not through the setter. It is therefore not a
    ''' pending change and raises no event, but Add still writes it.
    ''' </summary>
    Public Sub New(ByRef _oDataClient As CDataClientBase, ByRef _bIsReplica As Boolean, Optional ByVal _HID As Integer = 0)
        m_oDataClient = _oDataClient
        m_UpdateHash = New Hashtable
        m_bIsReplica = _bIsReplica
        m_bIsNew = True
        If _HID > 0 Then
            m_iHID = _HID
        End If
    End Sub

    Public Function Load ( _
          ByVal _PKID As Integer) As Boolean Implements IDatabaseObject.Load
        Dim bReturn As Boolean = False
        Dim SQL As String
        Dim dr As IDataReader = Nothing
        Try
            ' Clearing first means a missing row leaves a blank object. Each setter below then
            ' compares against defaults, so only non-default column values raise change events.
            Clear()

            SQL = "SELECT * FROM [People-Referrals-Orgs Junction] WHERE PKID= " & _PKID
            dr = m_oDataClient.ExecuteReader(SQL)
            ' If no row matches, the method returns False and m_bIsNew stays True.
            If dr.Read Then
                If Not IsDBNull(dr("HID")) Then
                    Me.HID = CInt(dr("HID"))
                End If

                If Not IsDBNull(dr("OrganizationID")) Then
                    Me.OrganizationID = CInt(dr("OrganizationID"))
                End If

                If Not IsDBNull(dr("RequestDate")) Then
                    Me.RequestDate = CDate(dr("RequestDate"))
                End If

                If Not IsDBNull(dr("EndDate")) Then
                    Me.EndDate = CDate(dr("EndDate"))
                End If

                If Not IsDBNull(dr("rNew")) Then
                    Me.rNew = CBool(dr("rNew"))
                End If

                If Not IsDBNull(dr("rChange")) Then
                    Me.rChange = CBool(dr("rChange"))
                End If


                If Not IsDBNull(dr("PKID")) Then
                    m_iPKID = CInt(dr("PKID"))
                End If

                ' The setters above filled m_UpdateHash. Clearing it makes a freshly loaded object
                ' report no changes, and the hash taken here becomes the baseline for Update.
                m_UpdateHash.Clear()
                m_OriginalHashCode = ToString.GetHashCode
                m_bIsNew = False
                bReturn = True
            End If

        Catch ex As Exception
            Throw ex
        Finally
            If dr IsNot Nothing Then
                If dr.IsClosed = False Then
                    dr.Close()
                End If
            End If
            dr = Nothing
        End Try
        Return bReturn
    End Function

    Public Overrides Function ToString() As String Implements IDatabaseObject.ToString
        Dim oSB As New StringBuilder("GARVADOR.Core::cReferralOrg" & System.Environment.NewLine)
        oSB.Append("HID: " & Me.HID & System.Environment.NewLine)
        oSB.Append("OrganizationID: " & Me.OrganizationID & System.Environment.NewLine)
        oSB.Append("RequestDate: " & Me.RequestDate & System.Environment.NewLine)
        oSB.Append("EndDate: " & Me.EndDate & System.Environment.NewLine)
        oSB.Append("rNew: " & Me.rNew & System.Environment.NewLine)
        oSB.Append("rChange: " & Me.rChange & System.Environment.NewLine)
        oSB.Append("PKID: " & Me.PKID & System.Environment.NewLine)
        Return oSB.ToString
    End Function


    ''' <summary>
    ''' Resets every column field to its default and flags the object as new. The data client and
    ''' replica flag are kept.
    ''' </summary>
    Public Sub Clear() Implements IDatabaseObject.Clear
        If m_UpdateHash.Count > 0 Then
            m_UpdateHash.Clear()
        End If

        m_OriginalHashCode = 0
        m_iHID = 0
        m_iOrganizationID = 0
        m_dRequestDate = #12:00:00 AM#
        m_dEndDate = #12:00:00 AM#
        m_brNew = False
        m_brChange = False
        m_iPKID = 0
        m_bIsNew = True
    End Sub

    ''' <summary>
    ''' Returns False and does nothing when no change is recorded. Otherwise it writes only the
    ''' recorded columns, takes a new baseline hash and returns True.
    ''' </summary>
    Public Function Update(Optional ByVal CheckForDifferences As Boolean = True) As Boolean Implements IDatabaseObject.Update
        Dim bReturn As Boolean = False
        If HasChanges Then

            ' Reloads the row into a separate object and compares hashes. For example, if another
            ' user changed EndDate after this object was loaded, the fresh ToString differs, its
            ' hash differs from m_OriginalHashCode, and the update is refused before any SQL runs.
            If CheckForDifferences Then
                Dim oCurrent As New cReferralOrg(m_oDataClient, m_bIsReplica, 0)
                oCurrent.Load(Me.PKID)
                If oCurrent.GetHashCode <> m_OriginalHashCode Then
                    'Underlying data has changed, throw error.
                    Throw New UnderlyingDataHasChangedException
                End If
            End If

            Try
                ' On a replica, a row not flagged rNew gets rChange. If the flag was not already
                ' set, this adds rChange to m_UpdateHash, so it is written with the other changes.
                If m_bIsReplica AndAlso Not m_brNew Then
                    rChange = True
                End If

                Dim oEnum As IDictionaryEnumerator
                Dim SQL As String

                oEnum = m_UpdateHash.GetEnumerator

                SQL = "UPDATE [People-Referrals-Orgs Junction] SET "

                Do While oEnum.MoveNext
                    ' Numbers are written unquoted and dates in the client's date format, with the
                    ' default midnight date written as null. Empty strings become null, and any
                    ' other value is quoted through CDataClientBase.Quote.
                    If IsNumeric(oEnum.Value) Then
                        SQL &= oEnum.Key & " = " & oEnum.Value & ", "
                    ElseIf IsDate(oEnum.Value) Then
                        If oEnum.Value = Nothing OrElse oEnum.Value = #12:00:00 AM# Then
                            SQL &= oEnum.Key & " = null, "
                        Else
                            SQL &= oEnum.Key & " = " & m_oDataClient.FormatDate(oEnum.Value) & ", "
                        End If
                    ElseIf (oEnum.Key = "Notes" AndAlso oEnum.Value = "") OrElse oEnum.Value = String.Empty Then
                        SQL &= oEnum.Key & " = null, "
                    Else
                        SQL &= oEnum.Key & " = " & CDataClientBase.Quote(CStr(oEnum.Value)) & ", "
                    End If
                Loop

                ' Drops the comma and space left after the last SET entry.
                SQL = SQL.Remove(SQL.Length - 2, 2)
                SQL &= " WHERE PKID=" & m_iPKID
                m_oDataClient.ExecuteNonQuery(SQL)
                ' Clearing the record and taking a new hash means a second Update with no new
                ' edits does nothing.
                m_UpdateHash.Clear()
                m_OriginalHashCode = ToString.GetHashCode
                m_bIsNew = False
                bReturn = True

            Catch ex As Exception
                Throw ex
            End Try
        End If
        Return bReturn
    End Function

    ''' <summary>
    ''' Deletes by the current PKID and marks the object new, but keeps its field values, PKID
    ''' included.
    ''' </summary>
    Public Function Delete() As Boolean Implements IDatabaseObject.Delete
        Dim bReturn As Boolean = False
        Try

            Dim SQL As String

            SQL = "DELETE FROM [People-Referrals-Orgs Junction] WHERE PKID = " & m_iPKID

            m_oDataClient.ExecuteNonQuery(SQL)
            m_bIsNew = True
            bReturn = True

        Catch ex As Exception
            Throw ex
        End Try
        Return bReturn
    End Function

    Public Function Add() As Boolean Implements IDatabaseObject.Add
        Dim bReturn As Boolean = False
        Try
            ' The flag is set before the values are built, so a replica insert writes rNew as
            ' true.
            If m_bIsReplica Then
                rNew = True
            End If

            Dim SQL As String
            SQL = "INSERT INTO [People-Referrals-Orgs Junction] (HID, OrganizationID, RequestDate, EndDate, rNew, rChange, "
            ' Trims the trailing comma and space from the column list before the VALUES clause.
            SQL = SQL.Remove(SQL.Length - 2, 2)
            SQL &= ") VALUES ("

            ' Zero IDs and default dates become Null and false flags become 0, so each of the six
            ' values lines up with the columns named above.
            SQL &= IIf(m_iHID <> 0, m_iHID, "Null") & ", "
            SQL &= IIf(m_iOrganizationID <> 0, m_iOrganizationID, "Null") & ", "
            SQL &= IIf(m_dRequestDate <> Nothing, m_oDataClient.FormatDate(m_dRequestDate, False), "Null") & ", "
            SQL &= IIf(m_dEndDate <> Nothing, m_oDataClient.FormatDate(m_dEndDate, False), "Null") & ", "
            SQL &= IIf(m_brNew, m_brNew, "0") & ", "
            SQL &= IIf(m_brChange, m_brChange, "0") & ", "

            SQL = SQL.Remove(SQL.Length - 2, 2)
            SQL = SQL & ")"

            ' The new row's PKID is read back with the insert.
            m_iPKID = m_oDataClient.ExecuteInsert(SQL)

            m_bIsNew = False
            ' The row now holds rNew and any earlier edits, so the record is cleared and the
            ' baseline hash is taken from the inserted values.
            m_UpdateHash.Clear()
            m_OriginalHashCode = ToString.GetHashCode
            bReturn = True
        Catch ex As Exception
            Throw ex
        End Try
        Return bReturn
    End Function
End Class
