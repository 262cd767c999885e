' Maps one row of the [Disability Codes] table to an object that loads, inserts, updates and
' deletes that row through a CDataClientBase. Each property setter records a changed value in
' m_UpdateHash under its column name and raises its Changed event. Update turns that hash into an
' UPDATE statement, and Load, Add and Update clear it afterwards. A hash of ToString is taken
' after each Load, Update or Add; before updating, it is compared with a freshly loaded copy of
' the row, so edits made elsewhere in the meantime abort the update. The row is keyed by
' m_iDisabilityIDOriginal, which lets DisabilityID itself be changed and written.
Option Explicit On

Imports fenvibex.DataTools
Imports System.Text

Public Class cDisabilityCode : Implements IDatabaseObject

    ''' <summary>
    ''' Hash of ToString taken when the object last matched the database. Update compares a freshly
    ''' loaded copy against it, and Clear resets it to zero.
    ''' </summary>
    Private m_OriginalHashCode As Integer = 0

    Private m_iDisabilityID As Integer = 0
    ''' <summary>
    ''' Key of the database row this object stands for. WHERE clauses, UniqueIdentifier and ToString
    ''' use it, so a changed DisabilityID only becomes the key after Update succeeds.
    ''' </summary>
    Private m_iDisabilityIDOriginal As Integer = 0
    Private m_sDisabilityName As String = ""
    Private m_sNCDSCode As String = ""
    Private m_iDOLCode As Integer = 0
    Private m_iSSACode As Integer = 0
    Private m_iVESIDCode As Integer = 0
    Private m_sCognitive As String = ""
    Private m_iStateCode As Integer = 0
    Private m_iHUDCode As Integer = 0
    Private m_iBFSDisabilityID As Integer = 0
    ''' <summary>
    ''' Holds the Active flag as an Integer: the setter stores CInt(True), which is -1, or 0 for
    ''' False. ToString and Add emit this number directly, so an active row is written as -1.
    ''' </summary>
    Private m_bActive As Integer = 0


    Public Event DisabilityIDChanged As EventHandler
    Public Event DisabilityNameChanged As EventHandler
    Public Event NCDSCodeChanged As EventHandler
    Public Event DOLCodeChanged As EventHandler
    Public Event SSACodeChanged As EventHandler
    Public Event VESIDCodeChanged As EventHandler
    Public Event CognitiveChanged As EventHandler
    Public Event StateCodeChanged As EventHandler
    Public Event HUDCodeChanged As EventHandler
    Public Event BFSDisabilityChanged As EventHandler
    Public Event ActiveChanged As EventHandler

    Private m_oDataClient As CDataClientBase
    ''' <summary>
    ''' Maps column name to new value for every property changed since the last Load, Update or Add.
    ''' A second change to the same column overwrites its entry instead of adding a duplicate.
    ''' </summary>
    Private m_UpdateHash As Hashtable
    ''' <summary>
    ''' True after construction, Clear and Delete. False after a successful Load or Update, and
    ''' after any Add that does not throw.
    ''' </summary>
    Private m_bIsNew As Boolean

    ''' <summary>
    ''' Returns the stored row key rather than DisabilityID, so it stays the same while an unsaved
    ''' ID change is pending.
    ''' </summary>
    Public ReadOnly Property UniqueIdentifier() As Integer Implements IDatabaseObject.UniqueIdentifier
        Get
            Return m_iDisabilityIDOriginal
        End Get
    End Property


    
    Public Sub ReLoad() Implements fenvibex.DataTools.IDatabaseObject.ReLoad
        ' Comparing an Integer with Nothing compares it with zero, so an object whose row key is 0
        ' is not reloaded. The key is copied first because Clear resets it to 0.
        If m_iDisabilityIDOriginal <> Nothing Then
            Dim _id As Integer = m_iDisabilityIDOriginal
            Me.Clear()
            Me.Load(_id)
        End If
    End Sub

    ''' <summary>
    ''' Objects with identical ToString text hash alike. Update relies on this to detect whether the
    ''' stored row differs from the one loaded.
    ''' </summary>
    Public Shadows Function GetHashCode() As Integer Implements IDatabaseObject.GetHashCode
        Return Me.ToString().GetHashCode()
    End Function

    
    Public Property DisabilityID() As Integer
        Get
            Return m_iDisabilityID
        End Get
        Set(ByVal _Value As Integer)

            ' Only a real change is recorded and announced; setting the same value again leaves
            ' m_UpdateHash and the event untouched. The other setters follow the same pattern,
            ' each under its own column name.
            If m_iDisabilityID <> _Value Then
                m_iDisabilityID = _Value

                ' The hash key must equal the column name, because Update writes each key verbatim
                ' into the SET clause.
                If m_UpdateHash.ContainsKey("DisabilityID") Then
                    m_UpdateHash.Item("DisabilityID") = m_iDisabilityID
                Else
                    m_UpdateHash.Add("DisabilityID", m_iDisabilityID)
                End If
                RaiseEvent DisabilityIDChanged(Me, New EventArgs)
            End If

        End Set
    End Property
    
    Public Property DisabilityName() As String
        Get
            Return m_sDisabilityName
        End Get
        Set(ByVal _Value As String)

            ' String values reach Update as strings, so an empty DisabilityName is written as null
            ' and any other value is quoted.
            If m_sDisabilityName <> _Value Then
                m_sDisabilityName = _Value

                If m_UpdateHash.ContainsKey("DisabilityName") Then
                    m_UpdateHash.Item("DisabilityName") = m_sDisabilityName
                Else
                    m_UpdateHash.Add("DisabilityName", m_sDisabilityName)
                End If
                RaiseEvent DisabilityNameChanged(Me, New EventArgs)
            End If

        End Set
    End Property
    
    Public Property NCDSCode() As String
        Get
            Return m_sNCDSCode
        End Get
        Set(ByVal _Value As String)

            ' Even a numeric-looking NCDSCode such as "12" stays a string in m_UpdateHash and is
            ' therefore quoted by Update.
            If m_sNCDSCode <> _Value Then
                m_sNCDSCode = _Value

                If m_UpdateHash.ContainsKey("NCDSCode") Then
                    m_UpdateHash.Item("NCDSCode") = m_sNCDSCode
                Else
                    m_UpdateHash.Add("NCDSCode", m_sNCDSCode)
                End If
                RaiseEvent NCDSCodeChanged(Me, New EventArgs)
            End If

        End Set
    End Property
    
    Public Property DOLCode() As Integer
        Get
            Return m_iDOLCode
        End Get
        Set(ByVal _Value As Integer)

            ' Integer columns such as this one pass IsNumeric in Update and are written unquoted,
            ' including 0.
            If m_iDOLCode <> _Value Then
                m_iDOLCode = _Value

                If m_UpdateHash.ContainsKey("DOLCode") Then
                    m_UpdateHash.Item("DOLCode") = m_iDOLCode
                Else
                    m_UpdateHash.Add("DOLCode", m_iDOLCode)
                End If
                RaiseEvent DOLCodeChanged(Me, New EventArgs)
            End If

        End Set
    End Property
    
    Public Property SSACode() As Integer
        Get
            Return m_iSSACode
        End Get
        Set(ByVal _Value As Integer)

            If m_iSSACode <> _Value Then
                m_iSSACode = _Value

                If m_UpdateHash.ContainsKey("SSACode") Then
                    m_UpdateHash.Item("SSACode") = m_iSSACode
                Else
                    m_UpdateHash.Add("SSACode", m_iSSACode)
                End If
                RaiseEvent SSACodeChanged(Me, New EventArgs)
            End If

        End Set
    End Property
    
    Public Property VESIDCode() As Integer
        Get
            Return m_iVESIDCode
        End Get
        Set(ByVal _Value As Integer)

            If m_iVESIDCode <> _Value Then
                m_iVESIDCode = _Value

                If m_UpdateHash.ContainsKey("VESIDCode") Then
                    m_UpdateHash.Item("VESIDCode") = m_iVESIDCode
                Else
                    m_UpdateHash.Add("VESIDCode", m_iVESIDCode)
                End If
                RaiseEvent VESIDCodeChanged(Me, New EventArgs)
            End If

        End Set
    End Property
    
    Public Property Cognitive() As String
        Get
            Return m_sCognitive
        End Get
        Set(ByVal _Value As String)

            If m_sCognitive <> _Value Then
                m_sCognitive = _Value

                If m_UpdateHash.ContainsKey("Cognitive") Then
                    m_UpdateHash.Item("Cognitive") = m_sCognitive
                Else
                    m_UpdateHash.Add("Cognitive", m_sCognitive)
                End If
                RaiseEvent CognitiveChanged(Me, New EventArgs)
            End If

        End Set
    End Property
    
    Public Property StateCode() As Integer
        Get
            Return m_iStateCode
        End Get
        Set(ByVal _Value As Integer)

            If m_iStateCode <> _Value Then
                m_iStateCode = _Value

                If m_UpdateHash.ContainsKey("StateCode") Then
                    m_UpdateHash.Item("StateCode") = m_iStateCode
                Else
                    m_UpdateHash.Add("StateCode", m_iStateCode)
                End If
                RaiseEvent StateCodeChanged(Me, New EventArgs)
            End If

        End Set
    End Property
    
    Public Property HUDCode() As Integer
        Get
            Return m_iHUDCode
        End Get
        Set(ByVal _Value As Integer)

            If m_iHUDCode <> _Value Then
                m_iHUDCode = _Value

                If m_UpdateHash.ContainsKey("HUDCode") Then
                    m_UpdateHash.Item("HUDCode") = m_iHUDCode
                Else
                    m_UpdateHash.Add("HUDCode", m_iHUDCode)
                End If
                RaiseEvent HUDCodeChanged(Me, New EventArgs)
            End If

        End Set
    End Property
    
    Public Property BFSDisabilityID() As Integer
        Get
            Return m_iBFSDisabilityID
        End Get
        Set(ByVal _Value As Integer)

            If m_iBFSDisabilityID <> _Value Then
                m_iBFSDisabilityID = _Value

                If m_UpdateHash.ContainsKey("BFSDisabilityID") Then
                    m_UpdateHash.Item("BFSDisabilityID") = m_iBFSDisabilityID
                Else
                    m_UpdateHash.Add("BFSDisabilityID", m_iBFSDisabilityID)
                End If
                RaiseEvent BFSDisabilityChanged(Me, New EventArgs)
            End If

        End Set
    End Property
    
    Public Property Active() As Boolean
        Get
            Return m_bActive <> 0
        End Get
        Set(ByVal _Value As Boolean)

            ' CInt(True) is -1, so setting True on a field that holds 1 still counts as a change,
            ' because 1 differs from -1.
            If m_bActive <> CInt(_Value) Then
                m_bActive = CInt(_Value)

                If m_UpdateHash.ContainsKey("Active") Then
                    m_UpdateHash.Item("Active") = m_bActive
                Else
                    m_UpdateHash.Add("Active", m_bActive)
                End If
                RaiseEvent ActiveChanged(Me, New EventArgs)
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
            ' Comparing the count with Nothing compares it with zero, so any recorded change makes
            ' this True.
            Return (m_UpdateHash.Count <> Nothing)
        End Get
    End Property

    ''' <summary>
    ''' Preassigns Max(DisabilityID) + 1 as both the current ID and the row key, so a new object
    ''' already has a distinct UniqueIdentifier before Add. The data client is kept for every later
    ''' query.
    ''' </summary>
    Public Sub New(ByRef _oDataClient As CDataClientBase)

        m_oDataClient = _oDataClient
        m_UpdateHash = New Hashtable()
        m_bIsNew = True

        m_iDisabilityID = Me.GetNewID()
        m_iDisabilityIDOriginal = m_iDisabilityID

    End Sub

    ''' <summary>
    ''' Returns True only when a row with that ID is found. Otherwise the object is left cleared,
    ''' with IsNew True and row key 0, and False is returned.
    ''' </summary>
    Public Function Load(ByVal _DisabilityID As Integer) As Boolean Implements IDatabaseObject.Load

        Dim _SQL As String
        Dim _idrReader As IDataReader = Nothing
        Dim _bTmp As Boolean

        Try
            ' Clearing first matters: the setters below record only values that differ from the
            ' current ones, and they compare against the defaults set here.
            Me.Clear()

            _SQL = "SELECT * FROM [Disability Codes] WHERE DisabilityID = " & _DisabilityID

            _idrReader = m_oDataClient.ExecuteReader(_SQL)

            If _idrReader.Read() Then

                ' The ID is written to the field directly rather than through the setter, so it
                ' never enters m_UpdateHash. Columns that are NULL keep their cleared defaults.
                If Not (IsDBNull(_idrReader.Item("DisabilityID"))) Then
                    m_iDisabilityID = CInt(_idrReader.Item("DisabilityID"))
                End If
                m_iDisabilityIDOriginal = m_iDisabilityID
                If Not (IsDBNull(_idrReader.Item("DisabilityName"))) Then
                    ' Going through the setters adds entries to m_UpdateHash and raises a Changed
                    ' event for each non-default value, so handlers attached to this object see
                    ' these events during a load.
                    Me.DisabilityName = CStr(_idrReader.Item("DisabilityName"))
                End If
                If Not (IsDBNull(_idrReader.Item("NCDSCode"))) Then
                    Me.NCDSCode = CStr(_idrReader.Item("NCDSCode"))
                End If
                If Not (IsDBNull(_idrReader.Item("DOLCode"))) Then
                    Me.DOLCode = CInt(_idrReader.Item("DOLCode"))
                End If
                If Not (IsDBNull(_idrReader.Item("SSACode"))) Then
                    Me.SSACode = CInt(_idrReader.Item("SSACode"))
                End If
                If Not (IsDBNull(_idrReader.Item("VESIDCode"))) Then
                    Me.VESIDCode = CInt(_idrReader.Item("VESIDCode"))
                End If
                If Not (IsDBNull(_idrReader.Item("Cognitive"))) Then
                    Me.Cognitive = CStr(_idrReader.Item("Cognitive"))
                End If
                If Not (IsDBNull(_idrReader.Item("StateCode"))) Then
                    Me.StateCode = CInt(_idrReader.Item("StateCode"))
                End If
                If Not (IsDBNull(_idrReader.Item("HUDCode"))) Then
                    Me.HUDCode = CInt(_idrReader.Item("HUDCode"))
                End If
                If Not (IsDBNull(_idrReader.Item("BFSDisabilityID"))) Then
                    Me.BFSDisabilityID = CInt(_idrReader.Item("BFSDisabilityID"))
                End If
                If Not (IsDBNull(_idrReader.Item("Active"))) Then
                    Me.Active = CBool(_idrReader.Item("Active"))
                End If
                ' Discards the entries the setters just recorded, then captures the baseline hash
                ' used by Update's concurrency check.
                m_UpdateHash.Clear()
                m_OriginalHashCode = Me.ToString().GetHashCode()
                m_bIsNew = False
                _bTmp = True
            End If

        Catch ex As Exception
            Throw ex
        Finally
            ' The reader is closed on every path, including when ExecuteReader or a conversion
            ' throws.
            If _idrReader IsNot Nothing AndAlso _idrReader.IsClosed = False Then _idrReader.Close()
            _idrReader = Nothing
        End Try

        Return _bTmp

    End Function

    ''' <summary>
    ''' Builds one "Name: value" line per column under a fixed header. The text doubles as the
    ''' object's fingerprint for GetHashCode, so a column left out here would escape Update's change
    ''' check. Active appears as the raw integer, for example "Active: -1".
    ''' </summary>
    Public Overrides Function ToString() As String Implements IDatabaseObject.ToString

        Dim sBuilder As New StringBuilder("GARVADOR.Core::cDisabilityCode" & Environment.NewLine)

        sBuilder.Append("DisabilityID: " & m_iDisabilityIDOriginal & Environment.NewLine)
        sBuilder.Append("DisabilityName: " & Me.DisabilityName & Environment.NewLine)
        sBuilder.Append("NCDSCode: " & Me.NCDSCode & Environment.NewLine)
        sBuilder.Append("DOLCode: " & Me.DOLCode & Environment.NewLine)
        sBuilder.Append("SSACode: " & Me.SSACode & Environment.NewLine)
        sBuilder.Append("VESIDCode: " & Me.VESIDCode & Environment.NewLine)
        sBuilder.Append("Cognitive: " & Me.Cognitive & Environment.NewLine)
        sBuilder.Append("StateCode: " & Me.StateCode & Environment.NewLine)
        sBuilder.Append("HUDCode: " & Me.HUDCode & Environment.NewLine)
        sBuilder.Append("BFSDisabilityID: " & Me.BFSDisabilityID & Environment.NewLine)
        sBuilder.Append("Active: " & m_bActive & Environment.NewLine)

        Return sBuilder.ToString()


    End Function

    ''' <summary>
    ''' Resets every field to its default and marks the object new. It raises no Changed events and
    ''' keeps the data client.
    ''' </summary>
    Public Sub Clear() Implements IDatabaseObject.Clear

        If (m_UpdateHash.Count > 0) Then m_UpdateHash.Clear()

        m_OriginalHashCode = Nothing

        m_iDisabilityID = 0
        m_iDisabilityIDOriginal = 0
        m_sDisabilityName = ""
        m_sNCDSCode = ""
        m_iDOLCode = 0
        m_iSSACode = 0
        m_iVESIDCode = 0
        m_sCognitive = ""
        m_iStateCode = 0
        m_iHUDCode = 0
        m_iBFSDisabilityID = 0
        m_bActive = 0
        m_bIsNew = True

    End Sub

    ''' <summary>
    ''' Returns False without touching the database when nothing has changed, or when the UPDATE
    ''' affects a number of rows other than one. With CheckForDifferences True, a fresh copy of the
    ''' row is loaded and its hash compared with the baseline; a mismatch throws
    ''' UnderlyingDataHasChangedException before anything is written. If the row no longer exists,
    ''' the check is skipped.
    ''' </summary>
    Public Function Update(Optional ByVal CheckForDifferences As Boolean = True) As Boolean Implements IDatabaseObject.Update

        Dim _SQL As String
        Dim _IDCT As IDictionaryEnumerator
        Dim _bTmp As Boolean

        If (Me.HasChanges) Then

            If (CheckForDifferences) Then
                ' The temporary copy's constructor also runs the Max(DisabilityID) query through
                ' GetNewID.
                Dim _Tmp As New GARVADOR.Core.cDisabilityCode(m_oDataClient)
                If (_Tmp.Load(m_iDisabilityIDOriginal)) Then
                    If _Tmp.GetHashCode() <> m_OriginalHashCode Then _
                    Throw New UnderlyingDataHasChangedException()
                End If
            End If

            Try

                _IDCT = m_UpdateHash.GetEnumerator()
                _SQL = "UPDATE [Disability Codes] SET "

                While _IDCT.MoveNext()


                    ' Order matters. A non-string value that IsNumeric accepts is written
                    ' unquoted; a numeric string such as NCDSCode "12" is not. Non-string dates
                    ' come next. Other values are quoted with Quote.
                    If (Not TypeOf _IDCT.Value Is String AndAlso IsNumeric(_IDCT.Value)) Then
                        _SQL = _SQL & _IDCT.Key & " = " & _IDCT.Value & ", "
                    ElseIf (Not TypeOf _IDCT.Value Is String AndAlso IsDate(_IDCT.Value)) Then
                        If (_IDCT.Value = Nothing OrElse _IDCT.Value = Date.MinValue) Then
                            _SQL = _SQL & _IDCT.Key & " = null, "
                        Else
                            _SQL = _SQL & _IDCT.Key & " = " & m_oDataClient.FormatDate(_IDCT.Value) & ", "
                        End If
                    ElseIf (_IDCT.Key = "Notes" AndAlso _IDCT.Value = "" OrElse TryCast(_IDCT.Value, String) = String.Empty) Then
                        ' Reached by empty strings, so clearing DisabilityName, NCDSCode or
                        ' Cognitive stores null rather than an empty quoted value.
                        _SQL = _SQL & _IDCT.Key & " = null, "

                    Else
                        _SQL = _SQL & _IDCT.Key & " = " & CDataClientBase.Quote(CStr(_IDCT.Value)) & ", "
                    End If

                End While

                ' Drops the trailing ", " left by the last assignment; the HasChanges check
                ' guarantees at least one assignment exists. For a single DOLCode change to 4 on
                ' row 9 the final text is UPDATE [Disability Codes] SET DOLCode = 4 WHERE
                ' DisabilityID = 9.
                _SQL = _SQL.Remove(_SQL.Length - 2, 2)
                ' WHERE uses the old key, so a DisabilityID change in SET moves the row to its new
                ' ID.
                _SQL = _SQL & " WHERE DisabilityID = " & m_iDisabilityIDOriginal

                If m_oDataClient.ExecuteNonQuery(_SQL) = 1 Then
                    ' Once the statement has matched one row, the new ID becomes the row key.
                    m_iDisabilityIDOriginal = m_iDisabilityID

                    ' The change list is cleared and the hash retaken only when a row matched.
                    m_UpdateHash.Clear()
                    m_OriginalHashCode = Me.ToString().GetHashCode()
                    m_bIsNew = False
                    _bTmp = True
                End If

            Catch ex As Exception
                Throw ex
            End Try

        End If

        Return _bTmp

    End Function

    ''' <summary>
    ''' Deletes the row by its stored key and returns True whenever no exception is thrown, even if
    ''' no row matched. The fields keep their values and IsNew becomes True, so a later Add can
    ''' insert the same data again.
    ''' </summary>
    Public Function Delete() As Boolean Implements IDatabaseObject.Delete

        Dim _SQL As String
        Dim _bTmp As Boolean

        Try

            _SQL = "DELETE FROM [Disability Codes] WHERE DisabilityID = " & m_iDisabilityIDOriginal

            m_oDataClient.ExecuteNonQuery(_SQL)
            m_bIsNew = True
            _bTmp = True

        Catch ex As Exception
            Throw ex
        End Try

        Return _bTmp

    End Function

    Public Function Add() As Boolean Implements IDatabaseObject.Add

        Dim _SQL As String
        Dim _bTmp As Boolean

        Try

            ' Comparing with Nothing tests for zero. A zero or already-used ID is replaced by Max
            ' + 1; for example, ID 5 already taken with a maximum of 12 becomes 13.
            If m_iDisabilityID = Nothing OrElse DisabilityIDExists(m_oDataClient, Me.DisabilityID) Then
                m_iDisabilityID = GetNewID()
            End If


            _SQL = "INSERT INTO [Disability Codes] (DisabilityID, DisabilityName, NCDSCode, DOLCode, SSACode," & _
                    " VESIDCode, Cognitive, StateCode, HUDCode, BFSDisabilityID, Active, "

            ' Trims the ", " after Active before the closing parenthesis and VALUES list are
            ' appended.
            _SQL = _SQL.Remove(_SQL.Length - 2, 2)

            ' Each value is Null when it equals Nothing: zero for Integer fields, "" for strings.
            ' IIf evaluates both branches, so Quote runs even for empty strings.
            _SQL = _SQL & ") " & _
                "VALUES (" & m_iDisabilityID.ToString() & ", " & _
                        IIf(m_sDisabilityName <> Nothing, CDataClientBase.Quote(m_sDisabilityName), "Null") & ", " & _
                        IIf(m_sNCDSCode <> Nothing, CDataClientBase.Quote(m_sNCDSCode), "Null") & ", " & _
                        IIf(m_iDOLCode <> Nothing, m_iDOLCode, "Null") & ", " & _
                        IIf(m_iSSACode <> Nothing, m_iSSACode, "Null") & ", " & _
                        IIf(m_iVESIDCode <> Nothing, m_iVESIDCode, "Null") & ", " & _
                        IIf(m_sCognitive <> Nothing, CDataClientBase.Quote(m_sCognitive), "Null") & ", " & _
                        IIf(m_iStateCode <> Nothing, m_iStateCode, "Null") & ", " & _
                        IIf(m_iHUDCode <> Nothing, m_iHUDCode, "Null") & ", " & _
                        IIf(m_iBFSDisabilityID <> Nothing, m_iBFSDisabilityID, "Null") & ", " & _
                        m_bActive & ", " & _
                    ""

            ' Trims the ", " after m_bActive, which only the empty string on the last line
            ' follows.
            _SQL = _SQL.Remove(_SQL.Length - 2, 2)
            _SQL = _SQL & ")"

            ' The row key follows the new ID only when exactly one row was inserted. The state
            ' reset below happens whenever the INSERT does not throw.
            If m_oDataClient.ExecuteNonQuery(_SQL) = 1 Then
                m_iDisabilityIDOriginal = m_iDisabilityID

            End If

            m_bIsNew = False
            m_UpdateHash.Clear()
            m_OriginalHashCode = Me.ToString().GetHashCode()
            _bTmp = True

        Catch ex As Exception
            Throw ex
        End Try

        Return _bTmp

    End Function

    ''' <summary>
    ''' Counts rows with the given ID. A DBNull result counts as zero, and comparing with Nothing
    ''' means any count above zero returns True.
    ''' </summary>
    Public Shared Function DisabilityIDExists(ByRef _DataClient As CDataClientBase, ByVal _id As Integer) As Boolean

        Dim ob As Object = _DataClient.ExecuteScalar("select count(DisabilityID) from [Disability Codes] where DisabilityID = " & _id.ToString())
        If (IsDBNull(ob)) Then ob = 0

        Return Convert.ToInt64(ob) > Nothing

    End Function

    Private Function GetNewID() As Integer

        ' Max(DisabilityID) + 1; for example, 17 gives 18. On an empty table the result is 1.
        Dim ob As Object = m_oDataClient.ExecuteScalar("select Max(DisabilityID) from [Disability Codes]")
        If (IsDBNull(ob)) Then ob = 0

        Return Convert.ToInt32(ob) + 1

    End Function

    ''' <summary>
    ''' The {0:#0} format writes the integer with at least one digit, so 7 becomes 7. A DBNull name
    ''' yields an empty string.
    ''' </summary>
    Public Shared Function GetName(ByRef dataClient As CDataClientBase, ByVal codeID As Integer) As String
        Dim output As String = String.Empty
        Dim result As Object = dataClient.ExecuteScalar(String.Format("select DisabilityName from [Disability Codes] where DisabilityID = {0:#0}", codeID))

        If Not IsDBNull(result) Then
            output = Convert.ToString(result)
        End If
        Return output
    End Function

    ''' <summary>
    ''' Resolves the row's StateCode with a subquery and returns the DisabilityName of the matching
    ''' [State Disability Codes] row, or an empty string when that name is DBNull.
    ''' </summary>
    Public Shared Function GetStateName(ByRef dataClient As CDataClientBase, ByVal codeID As Integer) As String
        Dim output As String = String.Empty
        Dim query As String = ""

        query = "Select [State Disability Codes].DisabilityName from [State Disability Codes] where [State Disability Codes].StateDisabilityID = (select StateCode from [disability codes] where disabilityid = " & codeID & ")"

        Dim result As Object = dataClient.ExecuteScalar(query)

        If Not IsDBNull(result) Then
            output = Convert.ToString(result)
        End If
        Return output
    End Function

    
End Class
