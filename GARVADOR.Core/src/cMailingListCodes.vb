Imports System.Text
Imports fenvibex.DataTools
Imports System.Collections.Generic


''' ----------------------------------------------------------------------
''' <summary>
''' Class used to maniuapluate data from the Mailing List Codes table
''' </summary>
''' ----------------------------------------------------------------------
Public Class cMailingListCodes
    Implements IDatabaseObject
    Implements IComparable

#Region " Member Variables and Properties "
    ''' <summary>
    ''' This holds the ToString hash taken after the last successful Load, Add or Update. It is 0
    ''' after construction and after Clear.
    ''' </summary>
    Private m_OriginalHashCode As Integer = 0
    Private m_iMailingListID As Integer = 0
    Private m_sMailingListName As String = Nothing
    Private m_sMailingListDescription As String = Nothing
    ''' <summary>
    ''' This stores CInt of a Boolean, so True is kept as -1 and False as 0. That Integer is what
    ''' goes into the SQL.
    ''' </summary>
    Private m_bActive As Integer = 0

    'This collection will store the fields and values that have been changed since the record was loaded (or last updated)
    Private m_oDataClient As CDataClientBase
    ''' <summary>
    ''' Keys are used verbatim as column names in the UPDATE SET list, so they must match the
    ''' table's column names.
    ''' </summary>
    Private m_UpdateHash As Hashtable
    Private m_bIsNew As Boolean

    Public ReadOnly Property UniqueIdentifier() As Integer Implements IDatabaseObject.UniqueIdentifier
        Get
            Return Me.MailingListID
        End Get
    End Property

    Public ReadOnly Property MailingListID() As Integer
        Get
            Return Me.m_iMailingListID
        End Get
    End Property

    Public Property MailingListName() As String
        Get
            Return m_sMailingListName
        End Get
        Set(ByVal Value As String)
            ' A change is recorded only when the value differs. VB string comparison treats
            ' Nothing and "" as equal, so switching between them records nothing.
            If m_sMailingListName <> Value Then
                m_sMailingListName = Value
                If m_UpdateHash.ContainsKey("MailingListName") Then
                    m_UpdateHash("MailingListName") = m_sMailingListName
                Else
                    m_UpdateHash.Add("MailingListName", m_sMailingListName)
                End If
                RaiseEvent MailingListNameChanged(Me, New EventArgs)
            End If
        End Set
    End Property

    Public Property MailingListDescription() As String
        Get
            Return m_sMailingListDescription
        End Get
        Set(ByVal Value As String)
            If m_sMailingListDescription <> Value Then
                m_sMailingListDescription = Value
                If m_UpdateHash.ContainsKey("MailingListDescription") Then
                    m_UpdateHash("MailingListDescription") = m_sMailingListDescription
                Else
                    m_UpdateHash.Add("MailingListDescription", m_sMailingListDescription)
                End If
                RaiseEvent MailingListDescriptionChanged(Me, New EventArgs)
            End If
        End Set
    End Property

    Public Property Active() As Boolean
        Get
            Return Me.m_bActive
        End Get
        Set(ByVal Value As Boolean)
            If Me.m_bActive <> CInt(Value) Then
                Me.m_bActive = CInt(Value)
                If m_UpdateHash.ContainsKey("Active") Then
                    m_UpdateHash("Active") = Me.m_bActive
                Else
                    Me.m_UpdateHash.Add("Active", Me.m_bActive)
                End If
                RaiseEvent ActiveChanged(Me, New EventArgs)
            End If
        End Set
    End Property

    Public ReadOnly Property IsNew() As Boolean Implements IDatabaseObject.IsNew
        Get
            Return Me.m_bIsNew
        End Get
    End Property

    Public ReadOnly Property HasChanges() As Boolean Implements fenvibex.datatools.IDatabaseObject.HasChanges
        Get
            ' Update writes nothing and returns False while this is False.
            Return Me.m_UpdateHash.Count > 0
        End Get
    End Property

#End Region

#Region " Constructors and Initialization "
    ''' ----------------------------------------------------------------------
    ''' <summary>
    ''' Creates a new instance of clsMailingListCodes
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' <param name="oDataClient">A System.Data.DataClientBase object used to fetch data</param>
    ''' ----------------------------------------------------------------------
    Public Sub New(ByRef oDataClient As CDataClientBase)
        m_oDataClient = oDataClient
        m_UpdateHash = New Hashtable
        Me.m_bIsNew = True
        ' This queries the database at construction. Add checks the ID again, because another
        ' insert may take it before this object is added.
        Me.m_iMailingListID = GetNewID()

    End Sub

#End Region

#Region " fenvibex.CLasses.DataToolResult Implementation "
    ''' ----------------------------------------------------------------------
    ''' <summary>
    ''' Loads a particular Row from the Mailing List Codes Table
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' <param name="_MailingListID"></param>
    ''' ----------------------------------------------------------------------
    Public Function Load(ByVal _MailingListID As Integer) As Boolean Implements IDatabaseObject.Load
        Dim bResult As Boolean = False
        Dim sSQL As String
        Dim oDataReader As IDataReader = Nothing

        Try
            ' Clearing first means that when no row matches, the object is left cleared with IsNew
            ' True and Load returns False.
            Me.Clear()
            sSQL = "SELECT * FROM [Mailing List Codes] WHERE MailingListID =" & _MailingListID.ToString
            oDataReader = Me.m_oDataClient.ExecuteReader(sSQL)

            If oDataReader.Read Then
                If Not IsDBNull(oDataReader("MailingListID")) Then Me.m_iMailingListID = CType(oDataReader.Item("MailingListID"), Integer)
                ' The public setters are used here, so change events fire during a load and
                ' m_UpdateHash fills up.
                If Not IsDBNull(oDataReader("MailingListName")) Then Me.MailingListName = Convert.ToString(oDataReader.Item("MailingListName"))
                If Not IsDBNull(oDataReader("MailingListDescription")) Then Me.MailingListDescription = Convert.ToString(oDataReader.Item("MailingListDescription"))
                If Not IsDBNull(oDataReader("Active")) Then Me.Active = CType(oDataReader.Item("Active"), Boolean)

                ' Without this, the values just loaded would count as pending changes and
                ' HasChanges would be True.
                Me.m_UpdateHash.Clear()
                ' This is the baseline that Update compares against when checking for changes made
                ' elsewhere.
                Me.m_OriginalHashCode = Me.ToString.GetHashCode
                Me.m_bIsNew = False

                bResult = True
            End If
        Catch ex As Exception
            Throw ex
        Finally
            If oDataReader IsNot Nothing Then
                If Not oDataReader.IsClosed Then oDataReader.Close()
                oDataReader = Nothing
            End If

        End Try

        Return bResult
    End Function

    ''' ----------------------------------------------------------------------
    ''' <summary>
    ''' Reloads the current record from the database
    ''' </summary>
    ''' ----------------------------------------------------------------------
    Public Sub ReLoad() Implements IDatabaseObject.ReLoad
        ' An ID of 0 means there is no record to reload.
        If MailingListID <> 0 Then
            Dim iID As Integer = MailingListID
            Clear()
            Load(iID)
        End If
    End Sub

    ''' ----------------------------------------------------------------------
    ''' <summary>
    ''' Provides an implementation for the underlying CollectionHelper 
    ''' class's ToString() method
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' ----------------------------------------------------------------------
    Public Overrides Function ToString() As String Implements IDatabaseObject.ToString
        ' Every field feeds the change-detection hash. A field not appended here is ignored when
        ' comparing records.
        Dim oString As New StringBuilder("clsMailingListCodes" & Environment.NewLine)
        oString.Append("MailingListID: " & Me.MailingListID.ToString & Environment.NewLine)
        oString.Append("MailingListName: " & Me.MailingListName & Environment.NewLine)
        oString.Append("MailingListDescription: " & Me.MailingListDescription & Environment.NewLine)
        oString.Append("Active: " & Me.m_bActive & Environment.NewLine)

        Return oString.ToString
    End Function

    ''' ----------------------------------------------------------------------
    ''' <summary>
    ''' Returns a hash value based on the current contents of the record
    ''' </summary>
    ''' ----------------------------------------------------------------------
    Public Shadows Function GetHashCode() As Integer Implements IDatabaseObject.GetHashCode
        ' Because this is Shadows rather than Overrides, calls through Object use
        ' Object.GetHashCode. Calls through a cMailingListCodes or an IDatabaseObject reference
        ' reach it.
        Return Me.ToString.GetHashCode
    End Function

    ''' ----------------------------------------------------------------------
    ''' <summary>
    ''' Clears the current object back to its newly constructed state
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' ----------------------------------------------------------------------
    Public Sub Clear() Implements IDatabaseObject.Clear
        ' Clear raises no change events.
        If Me.m_UpdateHash.Count > 0 Then Me.m_UpdateHash.Clear()
        Me.m_OriginalHashCode = 0
        Me.m_iMailingListID = 0
        Me.m_sMailingListName = Nothing
        Me.m_sMailingListDescription = Nothing
        Me.m_bActive = 0
        Me.m_bIsNew = True
    End Sub

    ''' ----------------------------------------------------------------------
    ''' <summary>
    ''' Performs an update to an existing record in the database
    ''' </summary>
    ''' <param name="CheckForDifferences">A Boolean value that when true (default) will take a hash value of the entire underlying record before, and after the database update and check to see they are different (i.e. another user has changed the record).  In the event that these are two different, 
    ''' an exception AN UnderlyingDataHasChangedException will be thrown.</param>
    ''' <returns>A Boolean value indicating whether or not an update ocurred.</returns>
    ''' <remarks>
    ''' </remarks>
    ''' ----------------------------------------------------------------------
    Public Function Update(Optional ByVal CheckForDifferences As Boolean = True) As Boolean Implements IDatabaseObject.Update
        Dim bResult As Boolean = False
        If Me.HasChanges = True Then
            ' A fresh copy is loaded and compared with the snapshot before anything is written. A
            ' mismatch throws UnderlyingDataHasChangedException, and pending changes are kept.
            If CheckForDifferences = True Then
                'Check for Dirty Reads
                Dim oDataClass As IDatabaseObject = CType(System.Activator.CreateInstance(Me.GetType, New Object() {Me.m_oDataClient}), IDatabaseObject)
                oDataClass.Load(MailingListID)
                If oDataClass.GetHashCode <> Me.m_OriginalHashCode Then Throw New UnderlyingDataHasChangedException
            End If
            Try
                Dim oDict As IDictionaryEnumerator = Me.m_UpdateHash.GetEnumerator
                Dim sUpdateString As String = ""

                While oDict.MoveNext()
                    If sUpdateString.Length > 0 Then sUpdateString &= ", "

                    If TypeOf (oDict.Value) Is DateTime Then
                        'The value is a Datetime object
                        If oDict.Value = Nothing OrElse CType(oDict.Value, DateTime) = Nothing Then
                            sUpdateString &= oDict.Key.ToString & " = null"
                        Else
                            sUpdateString &= oDict.Key.ToString & " = " & Me.m_oDataClient.FormatDate(CType(oDict.Value, DateTime))
                        End If
                    ElseIf TypeOf (oDict.Value) Is Boolean Then
                        'The value is a Boolean object
                        sUpdateString &= oDict.Key.ToString & " = " & IIf(Boolean.Parse(oDict.Value.ToString) = True, "1", "0")
                    ElseIf CDataClientBase.IsNumeric(oDict.Value) = True Then
                        'The value is a numeric string
                        sUpdateString &= oDict.Key.ToString & " = " & Convert.ToString(oDict.Value)
                    Else
                        ' An empty string is written as null, not as empty text.
                        If (oDict.Key.ToString = "Notes" AndAlso oDict.Value.ToString = "") OrElse Convert.ToString(oDict.Value) = String.Empty Then
                            sUpdateString &= oDict.Key.ToString & " = null"
                        Else
                            'The value is best treated as a text string
                            sUpdateString &= oDict.Key.ToString & " = " & CDataClientBase.Quote(Convert.ToString(oDict.Value))
                        End If
                    End If

                End While

                ' Hashtable order is unspecified, so the order of the SET list varies between
                ' runs. SQL does not depend on it.
                sUpdateString &= " WHERE MailingListID = " & Me.m_iMailingListID.ToString

                ' Only exactly one affected row counts as success. On any other count the pending
                ' changes are kept and False is returned.
                If Me.m_oDataClient.ExecuteNonQuery("UPDATE [Mailing List Codes] SET " & sUpdateString) = 1 Then
                    Me.m_UpdateHash.Clear()
                    Me.m_OriginalHashCode = Me.ToString.GetHashCode
                    Me.m_bIsNew = False
                    bResult = True
                End If
            Catch ex As Exception
                Throw ex
            End Try
        End If
        Return bResult
    End Function

    ''' ----------------------------------------------------------------------
    ''' <summary>
    ''' Deletes the current underlying data object from the database
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' ----------------------------------------------------------------------
    Public Function Delete() As Boolean Implements IDatabaseObject.Delete
        Dim bResult As Boolean = False
        Try
            Dim sSQL As String = "DELETE FROM [Mailing List Codes] WHERE MailingListID = " & Me.m_iMailingListID.ToString
            ' The result reflects only the row in [Mailing List Codes].
            bResult = (Me.m_oDataClient.ExecuteNonQuery(sSQL) = 1)
            ' The ID is kept, so a later Add re-inserts under the same ID if it is still free.
            Me.m_bIsNew = True

            'Delete any references in [People-Mailing Junction] 
            sSQL = "Delete from [People-Mailing Junction] where MailingListID = " & Me.m_iMailingListID.ToString
            ' Junction rows are removed even when the main delete affected no row, and their count
            ' is ignored.
            Me.m_oDataClient.ExecuteNonQuery(sSQL)
        Catch ex As Exception
            Throw ex
        End Try
        Return bResult
    End Function

    ''' ----------------------------------------------------------------------
    ''' <summary>
    ''' Adds the current underlying data object to the database
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' ----------------------------------------------------------------------
    Public Function Add() As Boolean Implements IDatabaseObject.Add
        Dim bResult As Boolean = False
        Try
            ' A fresh ID is taken when the current one is 0 or is already in use.
            If m_iMailingListID = 0 OrElse MailingListIDExists(m_oDataClient, Me.MailingListID) Then
                m_iMailingListID = GetNewID()
            End If

            Dim sSQL As String = "INSERT INTO [Mailing List Codes] (" & _
                "MailingListID, " & _
                "MailingListName, " & _
                "MailingListDescription, " & _
                "Active" & _
                ") " & _
                "VALUES (" & _
                m_iMailingListID.ToString & ", " & _
                IIf(m_sMailingListName <> Nothing, CDataClientBase.Quote(m_sMailingListName), "Null") & ", " & _
                IIf(m_sMailingListDescription <> Nothing, CDataClientBase.Quote(m_sMailingListDescription), "Null") & ", " & _
                Me.m_bActive.ToString & ")"

            If Me.m_oDataClient.ExecuteNonQuery(sSQL) = 1 Then
                Me.m_bIsNew = False
                Me.m_UpdateHash.Clear()
                Me.m_OriginalHashCode = Me.ToString.GetHashCode
                bResult = True
            End If
        Catch ex As Exception
            Throw ex
        End Try
        Return bResult
    End Function

    ''' ----------------------------------------------------------------------
    ''' <summary>
    ''' Determines whether or not a MailingListID exists in the database
    ''' </summary>
    ''' <param name="_DataClient">A CDataClientBase object to use as a connection</param>
    ''' <param name="_id">The id to check</param>
    ''' <returns>A Boolean value indicating the result</returns>
    ''' <remarks>
    ''' This is quite slow, as it hits the database - in cases where multiple items are 
    ''' being checked, a better approach would be to retrieve all existing keys into 
    ''' a local collection structure, then check the Contains() method of that.
    ''' </remarks>
    ''' ----------------------------------------------------------------------
    Public Shared Function MailingListIDExists(ByRef _DataClient As CDataClientBase, ByVal _id As Integer) As Boolean
        Dim oResult As Object = _DataClient.ExecuteScalar("select count(MailingListID) from [Mailing List Codes] where MailingListID = " & _id.ToString)
        ' If the count comes back as DBNull, it is treated as zero.
        If IsDBNull(oResult) Then oResult = 0
        Return Convert.ToInt64(oResult) > 0
    End Function

    ''' ----------------------------------------------------------------------
    ''' <summary>
    ''' Gets a new/unused MailingListID Value
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks>
    ''' </remarks>
    ''' ----------------------------------------------------------------------
    Private Function GetNewID() As Integer
        Dim oResult As Object = m_oDataClient.ExecuteScalar("select Max(MailingListID) from [Mailing List Codes]")
        If IsDBNull(oResult) Then oResult = 0
        ' For example, a maximum of 41 gives 42. An empty table returns DBNull, which becomes 0
        ' and then 1. Objects created before either is added get the same ID.
        Return Convert.ToInt32(oResult) + 1
    End Function

#End Region

#Region " fenvibex.Classes.DataToolResult Events "
#End Region

#Region " Class Events "
    Public Event MailingListNameChanged As EventHandler
    Public Event MailingListDescriptionChanged As EventHandler
    Public Event ActiveChanged As EventHandler
#End Region

#Region " Event Handlers "
#End Region

#Region " IComparable Interface Implementation "
    ''' ----------------------------------------------------------------------
    ''' <summary>
    ''' Provides an implementation of the CompareTo() method in the Icomparable
    ''' interface
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' <param name="obj">The object to compare to</param>
    ''' <returns>An integer indicating the result of the comparison</returns>
    ''' ----------------------------------------------------------------------
    Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
        Dim Result As Integer
        If TypeOf obj Is cMailingListCodes Then
            Dim oMember As cMailingListCodes = CType(obj, cMailingListCodes)
            ' Ordering is by the content hash, not by ID or name. Records with identical content
            ' compare as 0.
            Result = Me.GetHashCode.CompareTo(oMember.GetHashCode)
        Else
            Throw New Exception("object is not a cMailingListCodes.")
        End If
        Return Result
    End Function

#End Region

End Class
