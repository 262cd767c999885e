' Wraps one row of the [Services] table as an editable object, loading it by ServiceID, tracking
' field edits and writing them back with SQL built as text and run through the supplied data
' client. Each property setter records the new value under its column name in a hashtable, and
' Update turns only those entries into a SET clause. Load, Update and Add finish by clearing that
' hashtable and saving a hash of ToString as a snapshot; Update can reload the row and compare
' hashes to detect edits made by others. The row is always addressed by the last stored key, not
' the current ServiceID, so changing ServiceID and calling Update moves the row to a new key.
Option Explicit On
Option Strict Off
Option Infer Off

Imports fenvibex.DataTools
Imports System.Text

Public Class cService
    Implements IDatabaseObject

#Region "Declarations"
    ''' <summary>
    ''' Snapshot of ToString's hash taken after a successful Load or Update and after Add; Clear
    ''' resets it to 0. Update compares a fresh reload against it.
    ''' </summary>
    Private m_OriginalHashCode As Integer = 0

    Private m_iServiceID As Integer = 0
    ''' <summary>
    ''' Key of the stored row, used in every WHERE clause and by ReLoad; stays 0 until Load or Add
    ''' stores it.
    ''' </summary>
    Private m_iServiceIDOriginal As Integer = 0
    Private m_iDOLServiceCode As Integer = 0
    Private m_iISServiceCode As Integer = 0
    Private m_iHUDCode As Integer = 0
    Private m_iStateServiceCode As Integer = 0
    Private m_iCoreServiceID As Integer = 0
    Private m_sService As String = ""
    Private m_sDescription As String = ""
    ''' <summary>
    ''' Holds CInt of a Boolean, so True is kept as -1 and False as 0, and these numbers are what
    ''' Add and Update write to the Active column.
    ''' </summary>
    Private m_bActive As Integer = 0
    Private m_iPriorityAreaID As Integer = 0

    ''' <summary>
    ''' Each Changed event is raised only by its setter, and only when the value really differs;
    ''' Clear raises none.
    ''' </summary>
    Public Event ServiceIDChanged As EventHandler
    Public Event DOLServiceCodeChanged As EventHandler
    Public Event ISServiceCodeChanged As EventHandler
    Public Event HUDCodeChanged As EventHandler
    Public Event StateServiceCodeChanged As EventHandler
    Public Event CoreServiceIDChanged As EventHandler
    Public Event ServiceChanged As EventHandler
    Public Event DescriptionChanged As EventHandler

    ''' <summary>
    ''' Every query, insert, update and delete in this class runs through this client, including the
    ''' lookups Load makes.
    ''' </summary>
    Private m_oDataClient As CDataClientBase

    ''' <summary>
    ''' Returns the stored key, not the current ServiceID, so it reads 0 for an unsaved new
    ''' instance.
    ''' </summary>
    Public ReadOnly Property UniqueIdentifier As Integer Implements IDatabaseObject.UniqueIdentifier
        Get
            Return m_iServiceIDOriginal
        End Get
    End Property

#End Region
    ''' <summary>
    ''' Discards unsaved edits by clearing and reloading the stored row; the key is copied first
    ''' because Clear zeroes it. Nothing happens when no row was ever loaded or added.
    ''' </summary>
    Public Sub ReLoad() Implements IDatabaseObject.ReLoad


        If m_iServiceIDOriginal <> 0 Then

            Dim tmpID As Integer = m_iServiceIDOriginal

            Clear()

            Load(tmpID)

        End If

    End Sub
    ''' <summary>
    ''' Hash of the string representation, used to check whether the current instance has changed since it was last loaded or updated
    ''' </summary>
    ''' <returns>Hash code of the current object's values</returns>
    Public Shadows Function GetHashCode() As Integer Implements IDatabaseObject.GetHashCode

        ' Because ToString prints the stored key rather than ServiceID, a pending key change does
        ' not alter this hash.
        Return ToString.GetHashCode

    End Function

    Public Event ActiveChanged As EventHandler
    Public Event PriorityAreaIDChanged As EventHandler


    'ServiceID
    Public Property ServiceID As Integer
        Get
            Return m_iServiceID
        End Get
        Set(ByVal value As Integer)
            ' Every setter follows this pattern: the hashtable key must match the column name
            ' exactly, because Update writes each key straight into the SQL. Setting a value back
            ' to its old one leaves its entry in the table, so HasChanges stays True.
            If m_iServiceID <> value Then
                m_iServiceID = value
                If m_UpdateHash.ContainsKey("ServiceID") Then
                    m_UpdateHash.Item("ServiceID") = m_iServiceID
                Else
                    m_UpdateHash.Add("ServiceID", m_iServiceID)
                End If
                RaiseEvent ServiceIDChanged(Me, New EventArgs)
            End If
        End Set
    End Property


    'DOLServiceCode
    Public Property DOLServiceCode As Integer
        Get
            Return m_iDOLServiceCode
        End Get
        Set(ByVal value As Integer)
            If m_iDOLServiceCode <> value Then
                m_iDOLServiceCode = value
                If m_UpdateHash.ContainsKey("DOLServiceCode") Then
                    m_UpdateHash.Item("DOLServiceCode") = m_iDOLServiceCode
                Else
                    m_UpdateHash.Add("DOLServiceCode", m_iDOLServiceCode)
                End If
                RaiseEvent DOLServiceCodeChanged(Me, New EventArgs)
            End If
        End Set
    End Property


    'ISServiceCode
    Public Property ISServiceCode As Integer
        Get
            Return m_iISServiceCode
        End Get
        Set(ByVal value As Integer)
            If m_iISServiceCode <> value Then
                m_iISServiceCode = value
                If m_UpdateHash.ContainsKey("ISServiceCode") Then
                    m_UpdateHash.Item("ISServiceCode") = m_iISServiceCode
                Else
                    m_UpdateHash.Add("ISServiceCode", m_iISServiceCode)
                End If
                RaiseEvent ISServiceCodeChanged(Me, New EventArgs)
            End If
        End Set
    End Property


    'HUDCode
    Public Property HUDCode As Integer
        Get
            Return m_iHUDCode
        End Get
        Set(ByVal value As Integer)
            If m_iHUDCode <> value Then
                m_iHUDCode = value
                If m_UpdateHash.ContainsKey("HUDCode") Then
                    m_UpdateHash.Item("HUDCode") = m_iHUDCode
                Else
                    m_UpdateHash.Add("HUDCode", m_iHUDCode)
                End If
                RaiseEvent HUDCodeChanged(Me, New EventArgs)
            End If
        End Set
    End Property


    'StateServiceCode
    Public Property StateServiceCode As Integer
        Get
            Return m_iStateServiceCode
        End Get
        Set(ByVal value As Integer)
            If m_iStateServiceCode <> value Then
                m_iStateServiceCode = value
                If m_UpdateHash.ContainsKey("StateServiceCode") Then
                    m_UpdateHash.Item("StateServiceCode") = m_iStateServiceCode
                Else
                    m_UpdateHash.Add("StateServiceCode", m_iStateServiceCode)
                End If
                RaiseEvent StateServiceCodeChanged(Me, New EventArgs)
            End If
        End Set
    End Property


    'CoreServiceID
    Public Property CoreServiceID As Integer
        Get
            Return m_iCoreServiceID
        End Get
        Set(ByVal value As Integer)
            If m_iCoreServiceID <> value Then
                m_iCoreServiceID = value
                If m_UpdateHash.ContainsKey("CoreServiceID") Then
                    m_UpdateHash.Item("CoreServiceID") = m_iCoreServiceID
                Else
                    m_UpdateHash.Add("CoreServiceID", m_iCoreServiceID)
                End If
                RaiseEvent CoreServiceIDChanged(Me, New EventArgs)
            End If
        End Set
    End Property


    'Service
    Public Property Service As String
        Get
            Return m_sService
        End Get
        Set(ByVal value As String)
            If m_sService <> value Then
                m_sService = value
                If m_UpdateHash.ContainsKey("Service") Then
                    m_UpdateHash.Item("Service") = m_sService
                Else
                    m_UpdateHash.Add("Service", m_sService)
                End If
                RaiseEvent ServiceChanged(Me, New EventArgs)
            End If
        End Set
    End Property


    'Description
    Public Property Description As String
        Get
            Return m_sDescription
        End Get
        Set(ByVal value As String)
            If m_sDescription <> value Then
                m_sDescription = value
                If m_UpdateHash.ContainsKey("Description") Then
                    m_UpdateHash.Item("Description") = m_sDescription
                Else
                    m_UpdateHash.Add("Description", m_sDescription)
                End If
                RaiseEvent DescriptionChanged(Me, New EventArgs)
            End If
        End Set
    End Property


    'Active
    Public Property Active As Boolean
        Get
            Return CBool(m_bActive)
        End Get
        Set(ByVal value As Boolean)
            If m_bActive <> CInt(value) Then
                m_bActive = CInt(value)
                If m_UpdateHash.ContainsKey("Active") Then
                    m_UpdateHash.Item("Active") = m_bActive
                Else
                    m_UpdateHash.Add("Active", m_bActive)
                End If
                RaiseEvent ActiveChanged(Me, New EventArgs)
            End If
        End Set
    End Property


    'PriorityAreaID
    Public Property PriorityAreaID As Integer
        Get
            Return m_iPriorityAreaID
        End Get
        Set(ByVal value As Integer)
            If m_iPriorityAreaID <> value Then
                m_iPriorityAreaID = value
                If m_UpdateHash.ContainsKey("PriorityAreaID") Then
                    m_UpdateHash.Item("PriorityAreaID") = m_iPriorityAreaID
                Else
                    m_UpdateHash.Add("PriorityAreaID", m_iPriorityAreaID)
                End If
                RaiseEvent PriorityAreaIDChanged(Me, New EventArgs)
            End If
        End Set
    End Property

#Region "Change Tracking"
    'Update hash table
    Private m_UpdateHash As Hashtable
    'Property changes
    ReadOnly Property HasChanges As Boolean Implements IDatabaseObject.HasChanges
        Get
            ' True whenever at least one setter has recorded a value since the last Load, Update,
            ' Add or Clear.
            Return CBool(m_UpdateHash.Count)
        End Get
    End Property
    'Entry for an unsaved new record
    Private m_bIsNew As Boolean
    ''' <summary>
    ''' True after construction, Clear or Delete; False after a Load that found a row, an Update
    ''' that changed one row, or any Add that did not throw.
    ''' </summary>
    ReadOnly Property IsNew As Boolean Implements IDatabaseObject.IsNew
        Get
            Return m_bIsNew
        End Get
    End Property

#End Region

#Region "Constructor"

    ''' <summary>
    ''' Construction queries the database for a candidate key, so the client must already be usable
    ''' here.
    ''' </summary>
    Public Sub New(ByRef _oDataClient As CDataClientBase)

        m_oDataClient = _oDataClient
        m_UpdateHash = New Hashtable()
        m_bIsNew = True
        'Get next key
        m_iServiceID = GetNewID()
        ' The candidate key is stored only by Add, so a new instance has no stored key to reload.
        m_iServiceIDOriginal = 0
    End Sub

#End Region

#Region "Methods"

    ''' <summary>
    ''' Returns False and leaves the instance cleared when no row matches; values that are NULL stay
    ''' at 0 or the empty string.
    ''' </summary>
    Public Function Load(ByVal _ServiceID As Integer) As Boolean Implements IDatabaseObject.Load
        Load = False
        'LOAD Loads an instance with a recordset based on the supplied unique identifier
        Dim sSQL As String
        Dim DR As IDataReader = Nothing
        Try
            Clear()
            ' The integer is joined directly into the SQL text.
            sSQL = "SELECT * FROM [Services] WHERE ServiceID = " & _ServiceID
            DR = m_oDataClient.ExecuteReader(sSQL)
            If DR.Read() Then
                ' Assigning the field bypasses the setter, so no ServiceIDChanged event is raised
                ' for the key.
                If Not IsDBNull(DR("ServiceID")) Then m_iServiceID = CInt(DR("ServiceID"))
                ' From here on Update and Delete target this row.
                m_iServiceIDOriginal = m_iServiceID
                If Not IsDBNull(DR("DOLServiceCode")) Then DOLServiceCode = Convert.ToInt32(DR("DOLServiceCode"))
                ' An ISServiceCode is kept only if exactly one matching row exists in [ISService
                ' Codes]; otherwise the stored row's column is set to null in the database as a
                ' side effect of loading, and the property stays 0.
                If Not IsDBNull(DR("ISServiceCode")) Then

                    Dim result = m_oDataClient.ExecuteScalar("Select Count(ISServiceCodeID) from [ISService Codes] where ISServiceCodeID = " & DR("ISServiceCode").ToString)

                    If Not IsDBNull(result) AndAlso Convert.ToInt16(result) = 1 Then
                        ISServiceCode = CInt(DR("ISServiceCode"))
                    Else
                        m_oDataClient.ExecuteScalar("Update Services set ISServiceCode = null where ServiceID = " & m_iServiceID.ToString)
                    End If


                End If
                If Not IsDBNull(DR("HUDCode")) Then

                    ' Same check as above against [HUD Services]; an unmatched HUDCode is nulled
                    ' in the stored row.
                    Dim result = m_oDataClient.ExecuteScalar("Select Count(HUDServiceID) from [HUD Services] where HUDServiceID = " & DR("HUDCode").ToString)

                    If Not IsDBNull(result) AndAlso Convert.ToInt16(result) = 1 Then
                        HUDCode = CInt(DR("HUDCode"))
                    Else
                        m_oDataClient.ExecuteScalar("Update Services set HUDCode = null where ServiceID = " & m_iServiceID.ToString)
                    End If

                End If
                If Not IsDBNull(DR("StateServiceCode")) Then StateServiceCode = CInt(DR("StateServiceCode"))
                If Not IsDBNull(DR("CoreServiceID")) Then CoreServiceID = CInt(DR("CoreServiceID"))
                If Not IsDBNull(DR("Service")) Then Service = CStr(DR("Service"))
                If Not IsDBNull(DR("Description")) Then Description = CStr(DR("Description"))
                ' The setter converts True to -1 for storage.
                If Not IsDBNull(DR("Active")) Then Active = CBool(DR("Active"))
                If Not IsDBNull(DR("PriorityAreaID")) Then PriorityAreaID = CInt(DR("PriorityAreaID"))

                ' The setters above recorded every non-zero value as a change, so the table is
                ' emptied to mark the loaded state as unchanged.
                m_UpdateHash.Clear()
                m_OriginalHashCode = ToString.GetHashCode
                m_bIsNew = False
                Load = True
            End If
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs whether or not a row was found or an exception occurred, so the reader is
            ' always closed.
            If (DR IsNot Nothing) Then
                If Not DR.IsClosed Then DR.Close()
            End If
            DR = Nothing
        End Try

    End Function

    ''' <summary>
    ''' To string iteration for logging
    ''' </summary>
    ''' <returns>String representation of instance's values</returns>
    Public Overrides Function ToString() As String Implements IDatabaseObject.ToString

        Dim sb As New StringBuilder("GARVADOR.Core::cServices" & Environment.NewLine)
        ' Prints the stored key instead of ServiceID, which keeps the change-detection hash stable
        ' while a key change is pending.
        sb.Append("ServiceID: " & m_iServiceIDOriginal & Environment.NewLine)
        sb.Append("DOLServiceCode: " & DOLServiceCode & Environment.NewLine)
        sb.Append("ISServiceCode: " & ISServiceCode & Environment.NewLine)
        sb.Append("HUDCode: " & HUDCode & Environment.NewLine)
        sb.Append("StateServiceCode: " & StateServiceCode & Environment.NewLine)
        sb.Append("CoreServiceID: " & CoreServiceID & Environment.NewLine)
        sb.Append("Service: " & Service & Environment.NewLine)
        sb.Append("Description: " & Description & Environment.NewLine)
        ' Prints the raw -1 or 0 rather than True or False.
        sb.Append("Active: " & m_bActive & Environment.NewLine)
        sb.Append("PriorityAreaID: " & PriorityAreaID & Environment.NewLine)

        Return sb.ToString

    End Function

    Public Sub Clear() Implements IDatabaseObject.Clear
        If (m_UpdateHash.Count > 0) Then
            m_UpdateHash.Clear()
        End If

        m_OriginalHashCode = 0

        ' Fields are reset directly, so no Changed events fire.
        m_iServiceID = 0
        m_iServiceIDOriginal = 0
        m_iDOLServiceCode = 0
        m_iISServiceCode = 0
        m_iHUDCode = 0
        m_iStateServiceCode = 0
        m_iCoreServiceID = 0
        m_sService = ""
        m_sDescription = ""
        m_bActive = 0
        m_iPriorityAreaID = 0

        m_bIsNew = True

    End Sub

    ''' <summary>
    ''' Returns False when nothing has changed or when the statement did not affect exactly one row;
    ''' throws UnderlyingDataHasChangedException when the check finds the stored row altered.
    ''' </summary>
    Public Function Update(Optional ByVal CheckForDifferences As Boolean = True) As Boolean _
    Implements IDatabaseObject.Update
        Update = False

        If HasChanges = True Then

            Dim sSQL As String

            Const FIELDS_APPEND As String = ", "
            Const FIELDS_REMOVE As Integer = 2

            If CheckForDifferences Then
                ' The temporary instance's constructor also queries for a new key before Load
                ' runs.
                Dim tmpObj As New cService(m_oDataClient)
                ' If the stored row cannot be loaded, for example after it was deleted or when the
                ' key is 0, the check is skipped and the update still runs.
                If tmpObj.Load(m_iServiceIDOriginal) Then
                    'this record has been changed
                    If Not tmpObj.GetHashCode = m_OriginalHashCode Then
                        Throw New UnderlyingDataHasChangedException
                    End If
                End If
            End If

            Try
                ' Hashtable enumeration order is unspecified, so the SET assignments may appear in
                ' any order.
                Dim myEnumerator As System.Collections.IDictionaryEnumerator = m_UpdateHash.GetEnumerator()
                sSQL = "UPDATE [Services] SET "
                While myEnumerator.MoveNext()

                    ' Integer values, including Active's -1 or 0, are written unquoted.
                    If IsNumeric(myEnumerator.Value) AndAlso Not TypeOf myEnumerator.Value Is String Then
                        sSQL &= CStr(myEnumerator.Key & " = " & myEnumerator.Value & FIELDS_APPEND)

                    ElseIf IsDate(myEnumerator.Value) AndAlso Not TypeOf myEnumerator.Value Is String Then
                        If myEnumerator.Value = Nothing OrElse myEnumerator.Value = Date.MinValue Then
                            sSQL &= CStr(myEnumerator.Key & " = null" & FIELDS_APPEND)
                        Else
                            sSQL &= CStr(myEnumerator.Key & " = " & m_oDataClient.FormatDate(myEnumerator.Value) & FIELDS_APPEND)
                        End If
                    ElseIf (myEnumerator.Key = "Description" Or myEnumerator.Key = "Service") AndAlso myEnumerator.Value = "" OrElse TryCast(myEnumerator.Value, String) = String.Empty Then
                        sSQL &= CStr(myEnumerator.Key & " = null" & FIELDS_APPEND)
                    Else
                        ' Other values are passed through CDataClientBase.Quote before being
                        ' added.
                        sSQL &= CStr(myEnumerator.Key & " = " & CDataClientBase.Quote(CStr(myEnumerator.Value)) & FIELDS_APPEND)
                    End If

                End While

                ' Drops the final ", " added after the last assignment; "SET HUDCode = 7, "
                ' becomes "SET HUDCode = 7".
                sSQL = sSQL.Remove(sSQL.Length - FIELDS_REMOVE, FIELDS_REMOVE)

                ' Targets the stored key, so a changed ServiceID is written as the row's new key.
                sSQL += " WHERE ServiceID = " & m_iServiceIDOriginal

                ' The original ID moves to the new key only when exactly one row changed. When no
                ' row matched, the changes are kept and False is returned.
                If m_oDataClient.ExecuteNonQuery(sSQL) = 1 Then
                    m_iServiceIDOriginal = m_iServiceID

                    ' A new snapshot matches what was just written, so a later Update compares
                    ' against it.
                    m_UpdateHash.Clear()
                    m_OriginalHashCode = ToString.GetHashCode
                    m_bIsNew = False

                    Update = True
                End If

            Catch ex As Exception
                Throw ex
            End Try
        End If
    End Function

    ''' <summary>
    ''' Deletes by the stored key and returns True unless an exception is thrown, whatever the
    ''' number of rows removed.
    ''' </summary>
    Public Function Delete() As Boolean _
    Implements IDatabaseObject.Delete

        Delete = False
        'Delete the record currently loaded
        Try
            Dim sSQL As String = "DELETE FROM [Services] WHERE ServiceID = " & m_iServiceIDOriginal
            m_oDataClient.ExecuteNonQuery(sSQL)
            ' Fields and the stored key are left as they were, so a following Add finds the key
            ' free and reinserts with the same ServiceID.
            m_bIsNew = True
            Delete = True
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    Public Function Add() As Boolean _
    Implements IDatabaseObject.Add

        Add = False
        'Add inserts a new record to the database based on the values of the object attributes.
        Try
            'Get a new ID if never set or already exists
            If m_iServiceID = 0 OrElse ServiceIDExists(m_oDataClient, ServiceID) Then
                ' Replaces the key when it is 0 or already taken, using the table maximum plus
                ' one.
                m_iServiceID = GetNewID()
            End If

            Dim sSQL As String = "INSERT INTO [Services] (ServiceID, DOLServiceCode, ISServiceCode, HUDCode, StateServiceCode, CoreServiceID, Service, Description, Active, PriorityAreaID, "
            ' Trims the trailing ", " from the column list before the values are appended.
            sSQL = sSQL.Remove(sSQL.Length - 2, 2)
            sSQL &= ") VALUES (" & m_iServiceID.ToString & ", "
            ' IIf evaluates both arguments; a value of 0 is written as Null, so 0 can never be
            ' stored in these columns.
            sSQL &= CStr(IIf(m_iDOLServiceCode <> 0, m_iDOLServiceCode, "Null")) & ", "
            sSQL &= CStr(IIf(m_iISServiceCode <> 0, m_iISServiceCode, "Null")) & ", "
            sSQL &= CStr(IIf(m_iHUDCode <> 0, m_iHUDCode, "Null")) & ", "
            sSQL &= CStr(IIf(m_iStateServiceCode <> 0, m_iStateServiceCode, "Null")) & ", "
            sSQL &= CStr(IIf(m_iCoreServiceID <> 0, m_iCoreServiceID, "Null")) & ", "
            ' In Visual Basic an empty string compares equal to Nothing, so an empty Service or
            ' Description is inserted as Null.
            sSQL &= CStr(IIf(m_sService <> Nothing, CDataClientBase.Quote(m_sService), "Null")) & ", "
            sSQL &= CStr(IIf(m_sDescription <> Nothing, CDataClientBase.Quote(m_sDescription), "Null")) & ", "
            ' Active is always written as a number, -1 or 0, never Null.
            sSQL &= m_bActive & ", "
            sSQL &= CStr(IIf(m_iPriorityAreaID <> 0, m_iPriorityAreaID, "Null")) & ", "
            ' Removes the trailing ", " after the last value and closes the list.
            sSQL = sSQL.Remove(sSQL.Length - 2, 2) & ")"

            ' The stored key moves only when exactly one row was inserted; the lines below run in
            ' either case.
            If m_oDataClient.ExecuteNonQuery(sSQL) = 1 Then
                m_iServiceIDOriginal = m_iServiceID
            End If
            m_bIsNew = False
            m_UpdateHash.Clear()
            m_OriginalHashCode = ToString.GetHashCode
            Add = True
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Counts rows with the given key; a DBNull result is treated as 0, so the answer is False.
    ''' </summary>
    Public Shared Function ServiceIDExists(ByRef _DataClient As CDataClientBase, ByVal _id As Integer) As Boolean

        Dim lResult = _DataClient.ExecuteScalar("select count(ServiceID) from Services where ServiceID = " & _id.ToString)
        If IsDBNull(lResult) Then lResult = 0
        Return Convert.ToInt64(lResult) > 0

    End Function

    ''' <summary>
    ''' Shared by the constructor and Add; two instances created before either inserts will receive
    ''' the same candidate.
    ''' </summary>
    Private Function GetNewID() As Integer

        Dim lResult = m_oDataClient.ExecuteScalar("select Max(ServiceID) from Services")
        ' An empty table yields 0 + 1 = 1. When the maximum is 41, the result is 42. The ID is not
        ' reserved until a row is inserted.
        If IsDBNull(lResult) Then lResult = 0
        Return Convert.ToInt32(lResult) + 1

    End Function

    ''' <summary>
    ''' Returns the Service text for a key, or an empty string when the column is NULL or
    ''' Convert.ToString receives no value.
    ''' </summary>
    Public Shared Function GetName(ByRef dataClient As CDataClientBase, ByVal serviceId As Integer) As String

        Dim ret As String = String.Empty
        ' The "#0" format prints the integer without group separators, so 1234 becomes "1234".
        Dim tmp = dataClient.ExecuteScalar(String.Format("SELECT Service FROM Services Where ServiceID = {0:#0}", serviceId))
        If Not IsDBNull(tmp) Then
            ret = Convert.ToString(tmp)
        End If

        Return ret
    End Function

#End Region

End Class
