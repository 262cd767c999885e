' Maps one row of the [Education History] table to an object that can load, insert, update and
' delete that row through a CDataClientBase. Property setters record each changed value in
' m_UpdateHash, keyed by column name, so Update writes only the columns touched since the last
' Load, Add or Update. Each of those three methods clears the hash and stores a hash of the
' ToString text in m_OriginalHashCode. Update compares that number with a freshly loaded copy of
' the row to detect edits made in the database in the meantime. When the object is built as a
' replica, Add sets rNew and Update sets rChange, so those flags are saved with the row.
Imports fenvibex.DataTools
Public Class cEducationHistory
	Implements IDatabaseObject
	''' <summary>
	''' Hash of the ToString text, taken after the last successful Load, Add or Update. Clear resets
	''' it to zero, and Update's concurrency check compares against it.
	''' </summary>
	Private m_OriginalHashCode As Integer = 0
    Private m_iHID As Integer = 0
    Private m_iPersonID As Integer = 0
    Private m_iEducationLevelID As Integer = 0
    Private m_dDate As Date = Date.MinValue
    Private m_sNotes As String = ""
    Private m_iUserID As Integer = 0
    Private m_iSiteID As Integer = 0
    Private m_iGrantID As Integer = 0
    Private m_brNew As Boolean = False
    Private m_brChange As Boolean = False
   
    ''' <summary>
    ''' Set once by the constructor. It decides whether Add and Update raise the rNew and rChange
    ''' flags.
    ''' </summary>
    Private m_bIsReplica As Boolean = False

    Public Event PersonIDChanged As EventHandler
    Public Event EducationLevelIDChanged As EventHandler
    Public Event DateChanged As EventHandler
    Public Event NotesChanged As EventHandler
    Public Event UserIDChanged As EventHandler
    Public Event SiteIDChanged As EventHandler
    Public Event GrantIDChanged As EventHandler
    Public Event rNewChanged As EventHandler
    Public Event rChangeChanged As EventHandler
  
    Private m_oDataClient As CDataClientBase
	''' <summary>
	''' Holds pending column values keyed by the name spliced into the UPDATE statement. HasChanges
	''' is true exactly when it has entries.
	''' </summary>
	Private m_UpdateHash As Hashtable

    Public ReadOnly Property UniqueIdentifier As Integer Implements IDatabaseObject.UniqueIdentifier
        Get
            Return Me.HID
        End Get
    End Property
	Public Sub ReLoad() Implements IDatabaseObject.ReLoad
		' An object with HID 0, never loaded or added, is left untouched. The HID is copied first
		' because Clear resets it to zero.
		If Me.HID <> 0 Then
			Dim iHID As Integer = Me.HID
			Clear()
			Load(iHID)
		End If
	End Sub
	''' <summary>
	''' Because the hash is built from the ToString text, two objects with identical field values
	''' give the same number. Being Shadows rather than Overrides, it is reached only through this
	''' class or the interface, not through an Object reference.
	''' </summary>
	Public Shadows Function GetHashCode() As Integer Implements IDatabaseObject.GetHashCode
		Return Me.ToString().GetHashCode
	End Function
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
            ' A change is recorded only when the value really differs, so assigning the current
            ' value adds no entry and raises no event. For example, if PersonID is 5, setting 5
            ' does nothing, while setting 7 stores PersonID=7 and fires the event. A later set to
            ' 9 overwrites that entry.
            If m_iPersonID <> value Then
                m_iPersonID = value
                If m_UpdateHash.ContainsKey("PersonID") Then
                    m_UpdateHash("PersonID") = m_iPersonID
                Else
                    m_UpdateHash.Add("PersonID", m_iPersonID)
                End If
                RaiseEvent PersonIDChanged(Me, New System.EventArgs)
            End If
        End Set
    End Property
    Public Property EducationLevelID As Integer 
        Get 
            Return m_iEducationLevelID
        End Get
        Set(value As Integer)
            If m_iEducationLevelID <> value Then
                m_iEducationLevelID = value
                If m_UpdateHash.ContainsKey("EducationLevelID") Then
                    m_UpdateHash("EducationLevelID") = m_iEducationLevelID
                Else
                    m_UpdateHash.Add("EducationLevelID", m_iEducationLevelID)
                End If
                RaiseEvent EducationLevelIDChanged(Me, New System.EventArgs)
            End If
        End Set
    End Property
    Public Property [Date] As Date 
        Get 
            Return m_dDate
        End Get
        Set(value As Date)
            If m_dDate <> value Then
                m_dDate = value
                ' The key keeps its brackets because it is pasted verbatim into the UPDATE text,
                ' where Date needs quoting. Load reads the column as "Date".
                If m_UpdateHash.ContainsKey("[Date]") Then
                    m_UpdateHash("[Date]") = m_dDate
                Else
                    m_UpdateHash.Add("[Date]", m_dDate)
                End If
                RaiseEvent DateChanged(Me, New System.EventArgs)
            End If
        End Set
    End Property
    Public Property Notes As String 
        Get 
            Return m_sNotes
        End Get
        Set(value As String)
            ' VB string comparison treats Nothing and "" as equal, so switching between them
            ' records no change.
            If m_sNotes <> value Then
                m_sNotes = value
                If m_UpdateHash.ContainsKey("Notes") Then
                    m_UpdateHash("Notes") = m_sNotes
                Else
                    m_UpdateHash.Add("Notes", m_sNotes)
                End If
                RaiseEvent NotesChanged(Me, New System.EventArgs)
            End If
        End Set
    End Property
    Public Property UserID As Integer 
        Get 
            Return m_iUserID
        End Get
        Set(value As Integer)
            If m_iUserID <> value Then
                m_iUserID = value
                If m_UpdateHash.ContainsKey("UserID") Then
                    m_UpdateHash("UserID") = m_iUserID
                Else
                    m_UpdateHash.Add("UserID", m_iUserID)
                End If
                RaiseEvent UserIDChanged(Me, New System.EventArgs)
            End If
        End Set
    End Property
    Public Property SiteID As Integer 
        Get 
            Return m_iSiteID
        End Get
        Set(value As Integer)
            If m_iSiteID <> value Then
                m_iSiteID = value
                If m_UpdateHash.ContainsKey("SiteID") Then
                    m_UpdateHash("SiteID") = m_iSiteID
                Else
                    m_UpdateHash.Add("SiteID", m_iSiteID)
                End If
                RaiseEvent SiteIDChanged(Me, New System.EventArgs)
            End If
        End Set
    End Property
    Public Property GrantID As Integer 
        Get 
            Return m_iGrantID
        End Get
        Set(value As Integer)
            If m_iGrantID <> value Then
                m_iGrantID = value
                If m_UpdateHash.ContainsKey("GrantID") Then
                    m_UpdateHash("GrantID") = m_iGrantID
                Else
                    m_UpdateHash.Add("GrantID", m_iGrantID)
                End If
                RaiseEvent GrantIDChanged(Me, New System.EventArgs)
            End If
        End Set
    End Property
    Public Property rNew As Boolean 
        Get 
            Return m_brNew
        End Get
        Set(value As Boolean)
            If m_brNew <> value Then
                m_brNew = value
                If m_UpdateHash.ContainsKey("rNew") Then
                    m_UpdateHash("rNew") = m_brNew
                Else
                    m_UpdateHash.Add("rNew", m_brNew)
                End If
                RaiseEvent rNewChanged(Me, New System.EventArgs)
            End If
        End Set
    End Property
    Public Property rChange As Boolean 
        Get 
            Return m_brChange
        End Get
        Set(value As Boolean)
            If m_brChange <> value Then
                m_brChange = value
                If m_UpdateHash.ContainsKey("rChange") Then
                    m_UpdateHash("rChange") = m_brChange
                Else
                    m_UpdateHash.Add("rChange", m_brChange)
                End If
                RaiseEvent rChangeChanged(Me, New System.EventArgs)
            End If
        End Set
    End Property

    ''' <summary>
    ''' True until Load finds a row or Add or Update succeeds. Clear and Delete set it back to True.
    ''' </summary>
    Private m_bIsNew As Boolean
    Public ReadOnly Property IsNew As Boolean Implements IDatabaseObject.IsNew
        Get
            Return m_bIsNew
        End Get
    End Property

	Public ReadOnly Property HasChanges As Boolean Implements IDatabaseObject.HasChanges
		Get
			Return m_UpdateHash.Count <> 0
		End Get
	End Property


    ''' <summary>
    ''' PersonID and UserID are stored only when positive, and they are written to the fields
    ''' directly rather than through the setters. They therefore leave HasChanges false, although
    ''' Add still inserts them.
    ''' </summary>
    Public Sub New( ByRef _oDataClient As CDataClientBase, ByRef _bIsReplica As Boolean, Optional ByVal _PersonID As Integer = 0, Optional ByVal _UserID As Integer = 0)
		m_oDataClient = _oDataClient
        m_UpdateHash = new Hashtable()
        m_bIsReplica = _bIsReplica
        m_bIsNew = True

        If _UserID > 0 Then
            m_iUserID = _UserID
        End If

        If _PersonID > 0 Then
            m_iPersonID = _PersonID
        End If
	End Sub
	''' <summary>
	''' Clear runs first, so when no row matches, the object stays blank with IsNew True and False
	''' is returned. Columns that are DBNull keep the defaults set by Clear.
	''' </summary>
	public Function Load(ByVal _HID as Integer) as Boolean Implements IDatabaseObject.Load
		dim bReturn as Boolean = false
		Dim sSQL As String
		Dim reader As IDataReader = nothing
		try
			Clear
			sSQL = "SELECT * FROM [Education History] WHERE HID= " & _HID
			reader = m_oDataClient.ExecuteReader(sSQL)
			If reader.Read Then
				If Not IsDBNull(reader("HID")) Then m_iHID = reader("HID")
				' Values go through the property setters, which fill m_UpdateHash and raise change
				' events. The hash is emptied afterwards so that loaded values do not count as
				' pending edits.
				If Not IsDBNull(reader("PersonID")) Then  Me.PersonID = reader("PersonID") 
				If Not IsDBNull(reader("EducationLevelID")) Then  Me.EducationLevelID = reader("EducationLevelID") 
				If Not IsDBNull(reader("Date")) Then  Me.Date = reader("Date") 
				If Not IsDBNull(reader("Notes")) Then  Me.Notes = reader("Notes") 
				If Not IsDBNull(reader("UserID")) Then  Me.UserID = reader("UserID") 
				If Not IsDBNull(reader("SiteID")) Then  Me.SiteID = reader("SiteID") 
				If Not IsDBNull(reader("GrantID")) Then  Me.GrantID = reader("GrantID") 
				If Not IsDBNull(reader("rNew")) Then  Me.rNew = reader("rNew") 
				If Not IsDBNull(reader("rChange")) Then  Me.rChange = reader("rChange") 
				m_UpdateHash.Clear
				' This snapshot is the baseline that Update checks before writing.
				m_OriginalHashCode = Me.ToString().GetHashCode
                m_bIsNew = False
				bReturn = True
			End If
		Catch e As Exception
			Throw e
		Finally
			' The reader is closed on success, on no row and on error alike.
			If reader IsNot Nothing AndAlso reader.IsClosed = False Then
				reader.Close()
			End If
			reader = Nothing
		End Try
		Return bReturn
	End Function
    ''' <summary>
    ''' Every field appears here, and the text feeds GetHashCode, so a field left out of this method
    ''' would go unseen by the concurrency check.
    ''' </summary>
    Public Overrides Function ToString() As String Implements IDatabaseObject.ToString
        Dim sb As New System.Text.StringBuilder("GARVADOR.Core::cEducationHistory" & Environment.NewLine)
        sb.Append("HID: " & Me.HID & Environment.NewLine)
        sb.Append("PersonID: " & Me.PersonID & Environment.NewLine)
        sb.Append("EducationLevelID: " & Me.EducationLevelID & Environment.NewLine)
        sb.Append("Date: " & Me.Date & Environment.NewLine)
        sb.Append("Notes: " & Me.Notes & Environment.NewLine)
        sb.Append("UserID: " & Me.UserID & Environment.NewLine)
        sb.Append("SiteID: " & Me.SiteID & Environment.NewLine)
        sb.Append("GrantID: " & Me.GrantID & Environment.NewLine)
        sb.Append("rNew: " & Me.rNew & Environment.NewLine)
        sb.Append("rChange: " & Me.rChange & Environment.NewLine)
        Return sb.ToString
    End Function
	
    ''' <summary>
    ''' Fields are reset directly, bypassing the setters, so no change events fire and nothing
    ''' enters m_UpdateHash.
    ''' </summary>
    public Sub Clear Implements IDatabaseObject.Clear
		If m_UpdateHash.count > 0 Then m_UpdateHash.Clear
		m_OriginalHashCode = 0
        m_iHID = 0
            m_iPersonID = 0
            m_iEducationLevelID = 0
            m_dDate = Date.MinValue
            m_sNotes = ""
            m_iUserID = 0
            m_iSiteID = 0
            m_iGrantID = 0
            m_brNew = False
            m_brChange = False
           m_bIsNew = True
    End Sub
	''' <summary>
	''' Returns False without touching the database when nothing is pending. With
	''' CheckForDifferences, a second object reloads the same HID, and any difference from the saved
	''' snapshot throws UnderlyingDataHasChangedException. A row deleted elsewhere also fails this
	''' check, because the test object stays cleared.
	''' </summary>
	public function Update(Optional ByVal CheckForDifferences As Boolean = true)  As Boolean Implements IDatabaseObject.Update
		Dim bReturn As Boolean = false
        If Me.hasChanges = True
            If CheckForDifferences = True
                Dim oTestObj As new cEducationHistory(m_oDataClient, m_bIsReplica)
                oTestObj.Load(Me.HID)
                If oTestObj.GetHashCode <> m_OriginalHashCode Then 
                    Throw New UnderlyingDataHasChangedException()
                End If
            End If

            Try
                ' For replicas, rChange is set through its property so it joins m_UpdateHash and
                ' is written in this same statement. Rows already flagged rNew keep rChange as it
                ' is.
                If m_bIsReplica = True
                    If m_brNew = False

                        Me.rChange = True
                    End If
                End If
                Dim sSQL As String
                Dim oDE As IDictionaryEnumerator = m_UpdateHash.GetEnumerator()
                sSQL = "UPDATE [Education History] SET "
                Do While oDE.MoveNext()
                    ' Each pending entry becomes "column = value, ". Numeric values are written as
                    ' they are, dates go through FormatDate, and everything else is quoted through
                    ' Quote.
                    If oDE.Key <> "Notes" AndAlso IsNumeric(oDE.Value)
                        sSQL = sSQL & oDE.Key & " = " & oDE.Value & ", "
                    ElseIf oDE.Key <> "Notes" AndAlso IsDate(oDE.Value) = True Then
                        ' Date.MinValue, the value Clear uses for "no date", is written as null.
                        ' For example, setting Date to Date.MinValue after a load produces "[Date]
                        ' = null".
                        If oDE.Value = Nothing Or oDE.Value = Date.MinValue Then
                            sSQL = sSQL & oDE.Key & " = null, "
                        Else
                            sSQL = sSQL & oDE.Key & " = " & m_oDataClient.FormatDate(oDE.Value) & ", "
                        End If
                    ElseIf oDE.Key = "Notes" AND oDE.Value = "" OR oDE.Value Is String.Empty
                        ' Empty Notes are stored as null rather than as an empty quoted string.
                        sSQL = sSQL & oDE.Key & " = null, "
                    Else
                        sSQL = sSQL & oDE.Key & " = " & CDataClientBase.Quote(CStr(oDE.Value)) & ", "
                    End If
                Loop
                ' Removes the ", " left after the last entry. HasChanges guarantees there is at
                ' least one entry, so "SET PersonID = 7, " becomes "SET PersonID = 7".
                sSQL = sSQL.Remove(sSQL.Length - 2, 2)
                sSQL = sSQL & " WHERE HID=" & m_iHID
                m_oDataClient.ExecuteNonQuery(sSQL)
                ' Clearing the pending values and retaking the snapshot makes a second Update with
                ' no edits return False. A later check then compares against the values just
                ' saved.
                m_UpdateHash.Clear()
                m_OriginalHashCode = Me.ToString().GetHashCode
                m_bIsNew = False
                bReturn = True
            Catch e As Exception
                Throw e
            End Try
        End If
        Return bReturn
    End Function
	
    ''' <summary>
    ''' The row is removed by the current HID, but the field values and HID stay in memory. IsNew
    ''' becomes True, so Add could insert the same values again as a new row.
    ''' </summary>
    public function Delete() As Boolean Implements IDatabaseObject.Delete
		Dim bReturn As Boolean = false
        Try
            Dim sSQL As String
            sSQL = "DELETE FROM [Education History] WHERE HID = " & m_iHID
            m_oDataClient.ExecuteNonQuery(sSQL)
            m_bIsNew = True
            bReturn = True
        Catch e As Exception
            Throw e
        End Try
        Return bReturn
    End Function
    ''' <summary>
    ''' Every field is inserted, whatever m_UpdateHash holds. Zero IDs, Date.MinValue and empty or
    ''' Nothing Notes are written as Null.
    ''' </summary>
    public Function Add() As Boolean Implements IDatabaseObject.Add
		Dim bReturn As Boolean = false
        Try
            If m_bIsReplica = True
                ' rNew is set before the SQL is built, so the insert carries the flag.
                Me.rNew = True
            End If
            Dim sSQL As String
            sSQL = "INSERT INTO [Education History] (PersonID, EducationLevelID, [Date], Notes, UserID, SiteID, GrantID, rNew, rChange, "
            ' Drops the trailing ", " from the column list, turning "rChange, " into "rChange".
            sSQL = sSQL.Remove(sSQL.Length - 2, 2)
            ' IIf evaluates both branches, so FormatDate and Quote run even when Null is chosen.
            ' Flags that are False are written as 0.
            sSQL = sSQL & ") VALUES (" & iif(m_iPersonID <> 0,m_iPersonID,"Null") & ", " & iif(m_iEducationLevelID <> 0,m_iEducationLevelID,"Null") & ", " & iif(m_dDate <> Date.MinValue,m_oDataClient.FormatDate(m_dDate), "Null") & ", " & iif(m_sNotes <> Nothing,CDataClientBase.Quote(m_sNotes),"Null") & ", " & iif(m_iUserID <> 0,m_iUserID,"Null") & ", " & iif(m_iSiteID <> 0,m_iSiteID,"Null") & ", " & iif(m_iGrantID <> 0,m_iGrantID,"Null") & ", " & iif(m_brNew = true, m_brNew,"0") & ", " & iif(m_brChange = true, m_brChange,"0") & ", " & ""
            ' Drops the ", " that follows the last value before the closing parenthesis.
            sSQL = sSQL.Remove(sSQL.Length - 2, 2)
            sSQL = sSQL & ")"
            ' The new HID is read back with the insert.
            m_iHID = m_oDataClient.ExecuteInsert(sSQL)
            ' As after Load, the object now counts as saved, with no pending changes and a fresh
            ' snapshot for the next Update check.
            m_bIsNew = False
            m_UpdateHash.Clear()
            m_OriginalHashCode = Me.ToString().GetHashCode
            bReturn = True
        Catch e As Exception
            Throw e
        End Try
        Return bReturn
    End Function

End Class
