' Maps one row of the [Community Issue Codes] table to an object, reading and writing it with SQL
' run through a CDataClientBase. Property setters record each changed column in m_UpdateHash, and
' Update builds its SET clause from that table, so only changed columns are written. Load, Add and
' a successful Update store a hash of the ToString text as a baseline. Update then reloads a fresh
' copy and throws UnderlyingDataHasChangedException if the stored row no longer matches that
' baseline. m_iIssueIDOriginal holds the key as stored, and the WHERE clauses of Update and Delete
' use it, while IssueID is the editable value.
Imports System.Reflection
Imports System.Text
Imports fenvibex.DataTools

Public Class CommunityIssueCode
    Implements IDatabaseObject
    Implements IComparable

#Region "Class Variables"
    ''' <summary>
    ''' Hash of the ToString text taken when the object last matched the database; zero after Clear.
    ''' Update compares a freshly loaded copy's hash against it.
    ''' </summary>
    Private m_OriginalHashCode As Integer = 0
    ''' <summary>
    ''' Key of the row as stored, used by UniqueIdentifier, ToString, Update and Delete. Changing
    ''' IssueID does not change which row is targeted until an Update or Add succeeds.
    ''' </summary>
    Private m_iIssueIDOriginal As Integer = 0 ' Primary & Foreign Key
    Private m_iIssueID As Integer = 0 ' Primary & Foreign Key
    Private m_sIssue As String = Nothing
    Private m_sDescription As String = Nothing

    Private m_oDataClient As CDataClientBase
    ''' <summary>
    ''' Maps a column name to its new value for each property changed since the last Load, Add or
    ''' Update. HasChanges is true while it holds any entry.
    ''' </summary>
    Private m_UpdateHash As Hashtable
    Private m_bIsNew As Boolean

#End Region

#Region "Public properties and methods"

    ReadOnly Property UniqueIdentifier() As Integer Implements IDatabaseObject.UniqueIdentifier
        Get
            Return m_iIssueIDOriginal
        End Get
    End Property

    Public Sub ReLoad() Implements IDatabaseObject.ReLoad
        ' Zero means no row was loaded or the object was cleared, so there is nothing to reload.
        ' The key is copied first because Clear resets it to zero.
        If Not m_iIssueIDOriginal = 0 Then
            Dim iID As Integer = m_iIssueIDOriginal
            Clear()
            Load(iID)
        End If
    End Sub

    Public Overloads Function GetHashCode() As Integer Implements IDatabaseObject.GetHashCode
        ' The ToString text covers the original ID, Issue and Description, so two objects with the
        ' same stored key and text give the same hash.
        Return ToString().GetHashCode()
    End Function

    Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
        If TypeOf (obj) Is CommunityIssueCode Then
            Dim tmp As CommunityIssueCode = DirectCast(obj, CommunityIssueCode)
            ' Sorting is by hash value, not by ID or Issue text, so the order is consistent for
            ' equal content but otherwise arbitrary.
            Return GetHashCode.CompareTo(tmp.GetHashCode)

        Else
            ' Any other type, including Nothing, throws.
            Throw New Exception("object is not a CommunityIssueCode.")

        End If

    End Function

#Region " Field Declarations"
    Public Event IssueIDChanged As EventHandler
    Public Event IssueChanged As EventHandler
    Public Event DescriptionChanged As EventHandler
#End Region

#Region "Properties"

    Public Property IssueID() As Integer
        Get
            Return m_iIssueID
        End Get
        Set(ByVal Value As Integer)
            ' Assigning the current value does nothing: no update entry is recorded and no event
            ' is raised.
            If (m_iIssueID <> Value) Then
                m_iIssueID = Value
                If m_UpdateHash.ContainsKey("IssueID") Then
                    m_UpdateHash("IssueID") = m_iIssueID
                Else
                    m_UpdateHash.Add("IssueID", m_iIssueID)
                End If
                RaiseEvent IssueIDChanged(Me, New EventArgs)
            End If
        End Set
    End Property


    Public Property Issue() As String
        Get
            Return m_sIssue
        End Get
        Set(ByVal Value As String)

            ' VB string comparison treats Nothing and "" as equal, so setting "" on a Nothing
            ' field records no change.
            If m_sIssue <> Value Then
                m_sIssue = Value
                If m_UpdateHash.ContainsKey("Issue") Then
                    m_UpdateHash("Issue") = m_sIssue
                Else
                    m_UpdateHash.Add("Issue", m_sIssue)
                End If
                RaiseEvent IssueChanged(Me, New EventArgs)
            End If

        End Set
    End Property

    Public Property Description() As String
        Get
            Return m_sDescription
        End Get
        Set(ByVal Value As String)

            If m_sDescription <> Value Then
                m_sDescription = Value
                If m_UpdateHash.ContainsKey("Description") Then
                    m_UpdateHash("Description") = m_sDescription
                Else
                    m_UpdateHash.Add("Description", m_sDescription)
                End If
                RaiseEvent DescriptionChanged(Me, New EventArgs)
            End If

        End Set
    End Property

#End Region
#End Region

#Region " Public Methods"
    ReadOnly Property IsNew() As Boolean Implements IDatabaseObject.IsNew
        Get
            Return m_bIsNew
        End Get
    End Property
    ReadOnly Property HasChanges() As Boolean Implements IDatabaseObject.HasChanges
        Get
            Return m_UpdateHash.Count > 0
        End Get
    End Property

    ''' <summary>
    ''' GetNewID queries the table here, so the data client must already be usable when the object
    ''' is constructed.
    ''' </summary>
    Public Sub New(ByRef oDataClient As CDataClientBase)
        ' Initialize local dataclient
        m_oDataClient = oDataClient
        m_UpdateHash = New Hashtable()
        m_bIsNew = True

        m_iIssueID = GetNewID()
        ' Initialize the original key value: Default to a new record state
        m_iIssueIDOriginal = m_iIssueID
    End Sub

    Public Function Load(ByVal _IssueID As Integer) As Boolean Implements IDatabaseObject.Load
        Dim bLoaded As Boolean = False
        Dim SQL As String
        Dim drSource As IDataReader = Nothing

        Try
            'Clear anything in the hashtable
            Clear()

            SQL = "SELECT * FROM [Community Issue Codes] WHERE IssueID = " & _IssueID.ToString

            drSource = m_oDataClient.ExecuteReader(SQL)

            ' With no matching row, Clear has already left the object empty and new, and Load
            ' returns False.
            If drSource.Read Then

                ' By Value types are initialized
                ' Nullable types are conditionally initialized
                If Not IsDBNull(drSource("IssueID")) Then m_iIssueID = CType(drSource("IssueID"), Integer)

                ' ALL PK & FK are initialized 
                m_iIssueIDOriginal = m_iIssueID

                ' By Ref properties and nullable types are conditional
                If Not IsDBNull(drSource("Issue")) Then Issue = Convert.ToString(drSource("Issue"))
                If Not IsDBNull(drSource("Description")) Then Description = Convert.ToString(drSource("Description"))

                ' Since the fields are initialized above into local variables -- need to setup the original hash value 
                ' to the new instance and clear the updated hash
                m_UpdateHash.Clear()

                ' The Issue and Description setters used above added entries to the update hash,
                ' which is why it is emptied before this baseline is taken.
                m_OriginalHashCode = Me.ToString().GetHashCode

                ' Set IsNew to false
                m_bIsNew = False
                bLoaded = True

            End If

            Return bLoaded

        Catch ex As Exception
            Throw ex
        Finally
            If Not drSource Is Nothing Then
                ' The reader is closed whether the read succeeded or threw.
                If Not drSource.IsClosed Then drSource.Close()
                drSource = Nothing
            End If
        End Try
    End Function

    Public Overrides Function ToString() As String Implements IDatabaseObject.ToString
        Dim s As StringBuilder = New StringBuilder("CommunityIssueCode" & System.Environment.NewLine)
        ' Uses the original key rather than IssueID, so editing IssueID alone changes neither this
        ' text nor the hash.
        s.Append("IssueID: " & m_iIssueIDOriginal.ToString & System.Environment.NewLine)

        s.Append("Issue: " & Issue & System.Environment.NewLine)
        s.Append("Description: " & Description & System.Environment.NewLine)

        Return s.ToString()

    End Function

    Public Sub Clear() Implements IDatabaseObject.Clear
        'clear anything in the hashtable
        If m_UpdateHash.Count > 0 Then m_UpdateHash.Clear()

        ' A zero baseline and zero keys mark the object as holding no loaded row.
        m_OriginalHashCode = 0

        m_iIssueID = 0
        m_iIssueIDOriginal = 0

        ' Variable length types are initialized
        m_sIssue = Nothing
        m_sDescription = Nothing

        ' Set IsNew to True
        m_bIsNew = True

    End Sub

    ''' <summary>
    ''' Returns False when there are no changes or when the UPDATE does not affect exactly one row.
    ''' </summary>
    Public Function Update(Optional ByVal CheckForDifferences As Boolean = True) As Boolean Implements IDatabaseObject.Update
        Dim bUpdated As Boolean = False

        If HasChanges = True Then
            If CheckForDifferences Then
                Dim myComparisonDataobject As IDatabaseObject
                ' Builds a fresh instance of the same runtime type through the public constructor
                ' that takes the data client, then loads the stored row by the original key. If
                ' another writer changed Issue or Description, that copy's hash differs from the
                ' baseline and the update is refused.
                myComparisonDataobject = CType(Activator.CreateInstance(Me.GetType, BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.InvokeMethod Or BindingFlags.CreateInstance Or BindingFlags.Static, Nothing, New Object() {m_oDataClient}, Nothing), IDatabaseObject)
                myComparisonDataobject.Load(m_iIssueIDOriginal)
                If myComparisonDataobject.GetHashCode() <> m_OriginalHashCode Then
                    Throw New UnderlyingDataHasChangedException()
                End If

            End If

            ' Do Update
            Try
                Dim userfields As IDictionaryEnumerator
                Dim UpdateQuery As String = ""

                'SET Clauses
                userfields = m_UpdateHash.GetEnumerator()

                'loop through the field values for all of the updatable fields setting each one
                '"UPDATE CommunityIssueCodes SET ColumnName = <NewValue> WHERE <WhereClause>"
                While userfields.MoveNext()
                    ' Joins the SET assignments with commas, for example "Issue = 'X', Description
                    ' = 'Y'".
                    If UpdateQuery.Length > 0 Then UpdateQuery &= ", "


                    If TypeOf (userfields.Value) Is DateTime Then
                        ' A DateTime equal to Nothing (its minimum value) is written as SQL null,
                        ' not as a date literal.
                        If userfields.Value = Nothing OrElse Convert.ToDateTime(userfields.Value) = Nothing Then
                            UpdateQuery &= userfields.Key.ToString & " = null"
                        Else
                            UpdateQuery &= userfields.Key.ToString & " = " & m_oDataClient.FormatDate(Convert.ToDateTime(userfields.Value))
                        End If
                    ElseIf TypeOf (userfields.Value) Is Boolean Then
                        UpdateQuery &= userfields.Key.ToString & " = " & IIf(Boolean.Parse(userfields.Value.ToString), "1", "0")
                    ElseIf CDataClientBase.IsNumeric(userfields.Value) AndAlso Not TypeOf userfields.Value Is String Then
                        UpdateQuery &= userfields.Key.ToString & " = " & IIf(userfields.Value Is Nothing, "Null", Convert.ToString(userfields.Value))
                    Else
                        ' An empty or Nothing string becomes SQL null. Any other string is passed
                        ' through CDataClientBase.Quote.
                        If (userfields.Key.ToString = "Notes" AndAlso userfields.Value.ToString = "") OrElse Convert.ToString(userfields.Value) = String.Empty Then
                            UpdateQuery &= userfields.Key.ToString & " = null"
                        Else
                            UpdateQuery &= userfields.Key.ToString & " = " & CDataClientBase.Quote(Convert.ToString(userfields.Value))
                        End If

                    End If
                End While
                ' WHERE Clause
                UpdateQuery &= " WHERE IssueID = " & m_iIssueIDOriginal.ToString
                ' Do Update

                If m_oDataClient.ExecuteNonQuery("UPDATE [Community Issue Codes] SET " & UpdateQuery) = 1 Then
                    'update succeded on the db, now current original to be current db, and clear the updatehash
                    m_iIssueIDOriginal = m_iIssueID

                    ' The original key now takes the new IssueID so later writes target the
                    ' renamed row. The update hash is emptied and the baseline is refreshed to the
                    ' saved state.
                    m_UpdateHash.Clear()
                    m_OriginalHashCode = Me.ToString().GetHashCode
                    m_bIsNew = False
                    bUpdated = True
                End If

            Catch ex As Exception
                Throw ex
            End Try
        End If

        Return bUpdated
    End Function

    Public Function Delete() As Boolean Implements IDatabaseObject.Delete

        Dim bDeleted As Boolean = False
        Try
            ' The row is targeted by the stored key, not by the possibly edited IssueID.
            Dim sSQL As String = "DELETE FROM [Community Issue Codes] WHERE IssueID = " & m_iIssueIDOriginal.ToString

            bDeleted = (m_oDataClient.ExecuteNonQuery(sSQL) = 1)
            ' Marked new even when no row was removed, so the same object can be inserted again
            ' with Add.
            m_bIsNew = True
        Catch ex As Exception
            Throw ex
        End Try

        Return bDeleted

    End Function

    Public Function Add() As Boolean Implements IDatabaseObject.Add
        Dim bAdded As Boolean = False

        Try
            ' If its an add, need to get a new ID for the new record
            If (m_iIssueID = 0) OrElse CommunityIssueCode.IDExists(m_oDataClient, m_iIssueID) Then
                m_iIssueID = GetNewID()
            End If

            ' Do Insert
            Dim sSQL As String = "INSERT INTO [Community Issue Codes] " & _
                        "(IssueID, Issue, Description) " & _
                            "VALUES (" & m_iIssueID.ToString & ", " & _
                                          IIf(m_sIssue <> Nothing, CDataClientBase.Quote(m_sIssue), "Null") & ", " & _
                                          IIf(m_sDescription <> Nothing, CDataClientBase.Quote(m_sDescription), "Null") & ")"


            ' Success requires exactly one inserted row. Only then do the stored key, new flag,
            ' update hash and baseline move to the saved state.
            If (m_oDataClient.ExecuteNonQuery(sSQL) = 1) Then
                m_iIssueIDOriginal = m_iIssueID

                'Mark as not new
                m_bIsNew = False

                'since its inserted, then remove all updates
                m_UpdateHash.Clear()

                'update the HashCode to represent the object in it's current state in the DB
                m_OriginalHashCode = Me.ToString().GetHashCode

                bAdded = True
            End If

        Catch ex As Exception
            Throw ex
        End Try

        Return bAdded
    End Function

    Shared Function IDExists(ByRef _DataClient As CDataClientBase, ByVal _id As Integer) As Boolean
        ' DBNull is treated as a count of zero, so an absent ID gives False.
        Dim oResult As Object = _DataClient.ExecuteScalar("select count(IssueID) from [Community Issue Codes] where IssueID = " & _id.ToString)
        If (IsDBNull(oResult)) Then
            oResult = 0
        End If
        Return Convert.ToInt64(oResult) > 0
    End Function

    Private Function GetNewID() As Integer
        ' The next ID is the largest existing IssueID plus one. An empty table returns DBNull,
        ' which is treated as zero and yields 1.
        Dim oResult As Object = m_oDataClient.ExecuteScalar("select Max(IssueID) from [Community Issue Codes]")
        If (IsDBNull(oResult)) Then
            oResult = 0
        End If
        Return Convert.ToInt32(oResult) + 1
    End Function

#End Region

End Class
