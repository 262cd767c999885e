' Maps one row of the [Transportation History] table, keyed by HID, to an object with one property
' per column, and saves it back through a CDataClientBase. Each property setter that changes a
' value records the new value in m_UpdateHash under its column name and raises a matching change
' event. HasChanges is just whether that table is non-empty. Load fills the object through those
' setters, then empties the table and stores a hash of ToString as a snapshot. Update turns the
' pending entries into one UPDATE statement, optionally first reloading the row and comparing its
' hash with the snapshot, while Add inserts every field and Delete removes the row by HID.
Imports fenvibex.DataTools
Imports System.Text

Public Class cTransportationHistory
    Implements IDatabaseObject


#Region "Declarations"
    ''' <summary>
    ''' Hash of ToString taken after the last successful Load, Update or Add, and reset to 0 by
    ''' Clear. Update compares a fresh reload against it to detect that the stored row no longer
    ''' matches what this object started from.
    ''' </summary>
    Private m_OriginalHashCode As Integer = 0
	Private m_iHID As Integer = 0
	Private m_iPersonID As Integer = 0
	Private m_iTransportID As Integer = 0
	Private m_sTransportProvider As String = ""
	Private m_sTransportProviderPhone As String = ""
	Private m_iTransportAmount As Integer = 0
	''' <summary>
	''' Nothing for a DateTime is DateTime.MinValue, which Add and Update write to the database as
	''' null.
	''' </summary>
	Private m_dTransportDate As DateTime = Nothing
	Private m_sNotes As String = ""
	Private m_iGrantID As Integer = 0
	Private m_iUserID As Integer = 0
	''' <summary>
	''' Nothing for a Boolean is False, so both flags start as False.
	''' </summary>
	Private m_brNew As Boolean = Nothing
	Private m_brchange As Boolean = Nothing
    ''' <summary>
    ''' Set only by the constructor. When True, Add marks the inserted row with rNew and Update
    ''' marks rows that are not new with rchange.
    ''' </summary>
    Private m_bIsReplica As Boolean = False

    ''' <summary>
    ''' Events fire only when a setter actually changes a value, and that includes Load, which
    ''' assigns through the setters. Clear and the constructors set fields directly and raise none.
    ''' </summary>
    Public Event PersonIDChanged As EventHandler
    Public Event TransportIDChanged As EventHandler
    Public Event TransportProviderChanged As EventHandler
    Public Event TransportProviderPhoneChanged As EventHandler
    Public Event TransportAmountChanged As EventHandler
    Public Event TransportDateChanged As EventHandler
    Public Event NotesChanged As EventHandler
    Public Event GrantIDChanged As EventHandler
    Public Event UserIDChanged As EventHandler
    Public Event rNewChanged As EventHandler
    Public Event rchangeChanged As EventHandler

#End Region


#Region "Properties"
    Public ReadOnly Property UniqueIdentifier() As Integer Implements IDatabaseObject.UniqueIdentifier
        Get
            Return HID
        End Get
    End Property

    ''' <summary>
    ''' HID is copied first because Clear resets it to zero. An object that has no HID is left
    ''' untouched.
    ''' </summary>
    Public Sub ReLoad() Implements IDatabaseObject.ReLoad
        If (HID <> 0) Then
            Dim iID As Integer = HID
            Clear()
            Load(iID)
        End If
    End Sub

    ''' <summary>
    ''' The hash is based on content: two objects whose fields render the same through ToString give
    ''' the same hash. The concurrency check in Update depends on this.
    ''' </summary>
    Public Shadows Function GetHashCode() As Integer Implements IDatabaseObject.GetHashCode
        Return ToString.GetHashCode
    End Function

	''' <summary>
	''' Read-only. It is set only by Load from the stored row and by Add from the value the insert
	''' returns.
	''' </summary>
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
			' Assigning the current value does nothing. The hash key must equal the column name
			' because Update writes it straight into the SET list. A later change overwrites the
			' entry, so each column appears once, and setting a value back to its loaded one still
			' leaves it pending.
			If m_iPersonID <> Value Then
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

	Public Property TransportID() As Integer
		Get
			Return m_iTransportID
		End Get
		Set(ByVal Value As Integer)
			If m_iTransportID <> Value Then
				m_iTransportID = Value
				If m_UpdateHash.ContainsKey("TransportID") Then
					m_UpdateHash("TransportID") = m_iTransportID
				Else
					m_UpdateHash.Add("TransportID", m_iTransportID)
				End If
				RaiseEvent TransportIDChanged(Me, New EventArgs)
			End If
		End Set
	End Property

	Public Property TransportProvider() As String
		Get
			Return m_sTransportProvider
		End Get
		Set(ByVal Value As String)
			' String comparison with <> treats Nothing and "" as equal, so switching between them
			' records no change.
			If m_sTransportProvider <> Value Then
				m_sTransportProvider = Value
				If m_UpdateHash.ContainsKey("TransportProvider") Then
					m_UpdateHash("TransportProvider") = m_sTransportProvider
				Else
					m_UpdateHash.Add("TransportProvider", m_sTransportProvider)
				End If
				RaiseEvent TransportProviderChanged(Me, New EventArgs)
			End If
		End Set
	End Property

	Public Property TransportProviderPhone() As String
		Get
			Return m_sTransportProviderPhone
		End Get
		Set(ByVal Value As String)
			If m_sTransportProviderPhone <> Value Then
				m_sTransportProviderPhone = Value
				If m_UpdateHash.ContainsKey("TransportProviderPhone") Then
					m_UpdateHash("TransportProviderPhone") = m_sTransportProviderPhone
				Else
					m_UpdateHash.Add("TransportProviderPhone", m_sTransportProviderPhone)
				End If
				RaiseEvent TransportProviderPhoneChanged(Me, New EventArgs)
			End If
		End Set
	End Property

	Public Property TransportAmount() As Integer
		Get
			Return m_iTransportAmount
		End Get
		Set(ByVal Value As Integer)
			If m_iTransportAmount <> Value Then
				m_iTransportAmount = Value
				If m_UpdateHash.ContainsKey("TransportAmount") Then
					m_UpdateHash("TransportAmount") = m_iTransportAmount
				Else
					m_UpdateHash.Add("TransportAmount", m_iTransportAmount)
				End If
				RaiseEvent TransportAmountChanged(Me, New EventArgs)
			End If
		End Set
	End Property

	Public Property TransportDate() As DateTime
		Get
			Return m_dTransportDate
		End Get
		Set(ByVal Value As DateTime)
			If m_dTransportDate <> Value Then
				m_dTransportDate = Value
				If m_UpdateHash.ContainsKey("TransportDate") Then
					m_UpdateHash("TransportDate") = m_dTransportDate
				Else
					m_UpdateHash.Add("TransportDate", m_dTransportDate)
				End If
				RaiseEvent TransportDateChanged(Me, New EventArgs)
			End If
		End Set
	End Property

	Public Property Notes() As String
		Get
			Return m_sNotes
		End Get
		Set(ByVal Value As String)
			If m_sNotes <> Value Then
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

	Public Property GrantID() As Integer
		Get
			Return m_iGrantID
		End Get
		Set(ByVal Value As Integer)
			If m_iGrantID <> Value Then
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

	Public Property UserID() As Integer
		Get
			Return m_iUserID
		End Get
		Set(ByVal Value As Integer)
			If m_iUserID <> Value Then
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

	Public Property rNew() As Boolean
		Get
			Return m_brNew
		End Get
		Set(ByVal Value As Boolean)
			If m_brNew <> Value Then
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

	Public Property rchange() As Boolean
		Get
			Return m_brchange
		End Get
		Set(ByVal Value As Boolean)
			If m_brchange <> Value Then
				m_brchange = Value
				If m_UpdateHash.ContainsKey("rchange") Then
					m_UpdateHash("rchange") = m_brchange
				Else
					m_UpdateHash.Add("rchange", m_brchange)
				End If
				RaiseEvent rchangeChanged(Me, New EventArgs)
			End If
		End Set
	End Property

#End Region


#Region "Contructor"
''' <summary>
''' The single client used for every query this object runs, including the reload inside Update.
''' </summary>
Private m_oDataClient As fenvibex.DataTools.CDataClientBase
	''' <summary>
	''' Maps each column name to the new value of a property changed since the last Load, Update,
	''' Add or Clear.
	''' </summary>
	Private m_UpdateHash As Hashtable
	''' <summary>
	''' True until a Load finds the row or an Add or Update succeeds. Clear and Delete set it back
	''' to True.
	''' </summary>
	Private m_bIsNew As Boolean

    Public ReadOnly Property IsNew() As Boolean Implements IDatabaseObject.IsNew
        Get
            Return m_bIsNew
        End Get
    End Property

    Public ReadOnly Property HasChanges() As Boolean Implements IDatabaseObject.HasChanges
        Get
            Return (m_UpdateHash.Count <> 0)
        End Get
    End Property
    ''' <summary>
    ''' Starts empty and marked new, with no HID until Load or Add supplies one.
    ''' </summary>
    Public Sub New(ByRef _oDataClient As fenvibex.DataTools.CDataClientBase, ByRef _bIsReplica As Boolean)
		m_oDataClient = _oDataClient
		m_UpdateHash = New Hashtable
        m_bIsReplica = _bIsReplica
        m_bIsNew = True
    End Sub

    ''' <summary>
    ''' The three values go straight to the fields and bypass the setters. They are therefore not
    ''' pending in m_UpdateHash, and HasChanges stays False, but Add still writes them because it
    ''' reads the fields.
    ''' </summary>
    Public Sub New(ByRef _oDataClient As fenvibex.DataTools.CDataClientBase, ByRef _bIsReplica As Boolean, ByVal _PersonID As Integer, ByVal _TransportDate As Date, ByVal _UserId As Integer)
        Me.New(_oDataClient, _bIsReplica)
        m_iUserID = _UserId
        m_dTransportDate = _TransportDate
        m_iPersonID = _PersonID
    End Sub

#End Region


#Region "Functions"
    Public Function Load(ByVal _HID As Integer) As Boolean Implements IDatabaseObject.Load
        Load = False
        Dim dr As IDataReader = Nothing
        Dim strSql As String
        Try
            ' Clearing first means that null columns keep their defaults rather than values left
            ' over from a previous row.
            Clear()
            strSql = "SELECT * FROM [Transportation History] WHERE HID= " & _HID
            dr = m_oDataClient.ExecuteReader(strSql)
            ' If no row matches, the result stays False and the object remains cleared and marked
            ' new.
            If dr.Read Then
                ' Assigned to the field directly because HID has no setter.
                If Not IsDBNull(dr("HID")) Then
                    m_iHID = CInt(dr("HID"))
                End If
                If Not IsDBNull(dr("PersonID")) Then
                    ' Going through the setters fills m_UpdateHash and raises change events. The
                    ' table is emptied once all columns are read.
                    PersonID = CInt(dr("PersonID"))
                End If
                If Not IsDBNull(dr("TransportID")) Then
                    TransportID = CInt(dr("TransportID"))
                End If
                If Not IsDBNull(dr("TransportProvider")) Then
                    TransportProvider = CStr(dr("TransportProvider"))
                End If
                If Not IsDBNull(dr("TransportProviderPhone")) Then
                    ' The phone is reduced with MakeNumeric on load. Update and Add apply the same
                    ' step after saving, so their snapshots match what a later reload produces.
                    TransportProviderPhone = StringFormatting.MakeNumeric(CStr(dr("TransportProviderPhone")))
                End If
                If Not IsDBNull(dr("TransportAmount")) Then
                    TransportAmount = CInt(dr("TransportAmount"))
                End If
                If Not IsDBNull(dr("TransportDate")) Then
                    TransportDate = CDate(dr("TransportDate"))
                End If
                If Not IsDBNull(dr("Notes")) Then
                    Notes = CStr(dr("Notes"))
                End If
                If Not IsDBNull(dr("GrantID")) Then
                    GrantID = CInt(dr("GrantID"))
                End If
                If Not IsDBNull(dr("UserID")) Then
                    UserID = CInt(dr("UserID"))
                End If
                If Not IsDBNull(dr("rNew")) Then
                    rNew = CBool(dr("rNew"))
                End If
                If Not IsDBNull(dr("rchange")) Then
                    rchange = CBool(dr("rchange"))
                End If
                ' Loaded values are not pending changes. The snapshot taken next reflects the row
                ' as it is stored.
                m_UpdateHash.Clear()
                m_OriginalHashCode = ToString().GetHashCode
                m_bIsNew = False
                Load = True
            End If
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on success, on no match and on exception alike, so the reader is never left
            ' open.
            If Not dr Is Nothing AndAlso Not dr.IsClosed Then
                dr.Close()
            End If
            dr = Nothing
        End Try
    End Function
    Public Overrides Function ToString() As String Implements IDatabaseObject.ToString
        ' Lists every field, one per line, and is the only input to GetHashCode and the snapshots.
        ' A field left out here would go unnoticed by the concurrency check in Update.
        Dim sb As New StringBuilder("GARVADOR.Core::cTransportationHistory" & Environment.NewLine)
        sb.Append("HID: " & HID & Environment.NewLine)
        sb.Append("PersonID: " & PersonID & Environment.NewLine)
        sb.Append("TransportID: " & TransportID & Environment.NewLine)
        sb.Append("TransportProvider: " & TransportProvider & Environment.NewLine)
        sb.Append("TransportProviderPhone: " & TransportProviderPhone & Environment.NewLine)
        sb.Append("TransportAmount: " & TransportAmount & Environment.NewLine)
        sb.Append("TransportDate: " & TransportDate & Environment.NewLine)
        sb.Append("Notes: " & Notes & Environment.NewLine)
        sb.Append("GrantID: " & GrantID & Environment.NewLine)
        sb.Append("UserID: " & UserID & Environment.NewLine)
        sb.Append("rNew: " & rNew & Environment.NewLine)
        sb.Append("rchange: " & rchange & Environment.NewLine)
        Return sb.ToString
    End Function
    Public Sub Clear() Implements IDatabaseObject.Clear
        ' Resets to the same state as a fresh instance without raising change events. The replica
        ' flag and the data client are kept.
        If m_UpdateHash.Count > 0 Then
            m_UpdateHash.Clear()
        End If
        m_OriginalHashCode = 0
        m_iHID = 0
        m_iPersonID = 0
        m_iTransportID = 0
        m_sTransportProvider = ""
        m_sTransportProviderPhone = ""
        m_iTransportAmount = 0
        m_dTransportDate = Nothing
        m_sNotes = ""
        m_iGrantID = 0
        m_iUserID = 0
        m_brNew = Nothing
        m_brchange = Nothing
        m_bIsNew = True
    End Sub

    Public Function Update(Optional ByVal CheckForDifferences As Boolean = True) As Boolean Implements IDatabaseObject.Update
        Update = False
        ' With no pending changes, nothing is checked or written and the result is False.
        If HasChanges Then
            If CheckForDifferences Then
                ' A separate instance loads the current stored row, so this object's own values
                ' are not disturbed. For example, if Notes was changed in the database after this
                ' object loaded, the reload renders differently, its hash differs, and the
                ' exception is thrown before anything is written.
                Dim oDatabaseObject As New cTransportationHistory(m_oDataClient, m_bIsReplica)
                oDatabaseObject.Load(HID)
                If oDatabaseObject.GetHashCode() <> m_OriginalHashCode Then
                    Throw New UnderlyingDataHasChangedException
                End If
            End If
            Try
                ' Must come before the enumerator is taken, so that rchange joins the SET list if
                ' it was False. Rows still flagged rNew are left without rchange.
                If m_bIsReplica AndAlso Not m_brNew Then rchange = True
                Dim strSql As String
                Dim oEnum As IDictionaryEnumerator
                oEnum = m_UpdateHash.GetEnumerator
                strSql = "UPDATE [Transportation History] SET "
                While oEnum.MoveNext
                    ' A phone value "5551234" passes IsNumeric but is a String, so it falls
                    ' through and is quoted. An Integer is written bare; for example,
                    ' TransportAmount 40 becomes "TransportAmount = 40, ".
                    If IsNumeric(oEnum.Value) AndAlso Not TypeOf oEnum.Value Is String Then
                        strSql &= oEnum.Key & " = " & oEnum.Value & ", "
                    ElseIf TypeOf oEnum.Value Is DateTime Then
                        ' An unset date, DateTime.MinValue, is stored as null.
                        If oEnum.Value = Nothing OrElse oEnum.Value = DateTime.MinValue Then
                            strSql &= oEnum.Key & " = null, "
                        Else
                            strSql &= oEnum.Key & " = " & m_oDataClient.FormatDate(oEnum.Value) & ", "
                        End If

                    ElseIf (oEnum.Key = "Notes" AndAlso oEnum.Value = "") OrElse TryCast(oEnum.Value, String) = String.Empty Then
                        ' An empty string in any column is written as null. This matches Add and
                        ' matches what Load leaves for a null column.
                        strSql &= oEnum.Key & " = null, "
                    Else
                        strSql &= oEnum.Key & " = " & CDataClientBase.Quote(oEnum.Value) & ", "
                    End If
                End While
                ' Drops the ", " after the last pair. HasChanges guarantees there is at least one
                ' pair.
                strSql = strSql.Remove(strSql.Length() - 2, 2)
                strSql &= " WHERE HID=" & m_iHID
                m_oDataClient.ExecuteNonQuery(strSql)
                m_UpdateHash.Clear()
                ' Applies the same normalisation as Load, so the snapshot below equals what a
                ' reload would produce.
                m_sTransportProviderPhone = StringFormatting.MakeNumeric(m_sTransportProviderPhone)
                m_OriginalHashCode = ToString().GetHashCode
                m_bIsNew = False
                Update = True
            Catch ex As Exception
                Throw ex
            End Try
        End If
    End Function

    ''' <summary>
    ''' Field values and HID are kept and only IsNew flips back, so a following Add would insert
    ''' them again as a new row.
    ''' </summary>
    Public Function Delete() As Boolean Implements IDatabaseObject.Delete
        Delete = False
        Try
            Dim strSql As String
            strSql = "DELETE FROM [Transportation History] WHERE HID = " & m_iHID
            m_oDataClient.ExecuteNonQuery(strSql)
            m_bIsNew = True
            Delete = True
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Public Function Add() As Boolean Implements IDatabaseObject.Add
        Add = False
        Try
            ' Set through the setter, so it is also recorded in m_UpdateHash, which is emptied
            ' after the insert.
            If m_bIsReplica Then rNew = True
            Dim strSql As String
            strSql = "INSERT INTO [Transportation History] (PersonID, TransportID, TransportProvider, TransportProviderPhone, TransportAmount, TransportDate, Notes, GrantID, UserID, rNew, rchange, "
            ' Removes the trailing ", " from the column list. HID is not listed because the insert
            ' returns it.
            strSql = strSql.Remove(strSql.Length() - 2, 2)
            strSql &= ") VALUES ("
            ' For an Integer, <> Nothing means <> 0, so a zero ID or amount is inserted as Null.
            strSql &= IIf(m_iPersonID <> Nothing, m_iPersonID, "Null") & ", "
            strSql &= IIf(m_iTransportID <> Nothing, m_iTransportID, "Null") & ", "
            ' A String compares equal to Nothing when it is empty, so "" is inserted as Null.
            strSql &= IIf(m_sTransportProvider <> Nothing, CDataClientBase.Quote(m_sTransportProvider), "Null") & ", "
            strSql &= IIf(m_sTransportProviderPhone <> Nothing, CDataClientBase.Quote(m_sTransportProviderPhone), "Null") & ", "
            strSql &= IIf(m_iTransportAmount <> Nothing, m_iTransportAmount, "Null") & ", "
            ' An unset date, DateTime.MinValue, is inserted as Null.
            strSql &= IIf(m_dTransportDate <> Nothing, m_oDataClient.FormatDate(m_dTransportDate, False), "Null") & ", "
            strSql &= IIf(m_sNotes <> Nothing, CDataClientBase.Quote(m_sNotes), "Null") & ", "
            strSql &= IIf(m_iGrantID <> Nothing, m_iGrantID, "Null") & ", "
            strSql &= IIf(m_iUserID <> Nothing, m_iUserID, "Null") & ", "
            ' A False flag is written as the literal 0 instead of Null.
            strSql &= IIf(m_brNew <> Nothing, m_brNew, "0") & ", "
            strSql &= IIf(m_brchange <> Nothing, m_brchange, "0") & ", "
            strSql = strSql.Remove(strSql.Length() - 2, 2)
            strSql &= ")"
            ' The new HID is read back with the insert.
            m_iHID = CInt(m_oDataClient.ExecuteInsert(strSql))
            m_bIsNew = False
            ' Everything set before the insert is now stored, so nothing remains pending.
            m_UpdateHash.Clear()
            m_sTransportProviderPhone = StringFormatting.MakeNumeric(m_sTransportProviderPhone)
            m_OriginalHashCode = ToString().GetHashCode
            Add = True
        Catch ex As Exception
            Throw ex
        End Try
    End Function

#End Region

End Class
