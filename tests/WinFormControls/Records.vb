Imports fenvibex.DataTools

''' <summary>
''' Test helper: an IDatabaseObject kept in memory, counting the saves and deletes asked of it.
''' </summary>
Public Class Record
    Implements IDatabaseObject

    Private Shared s_NextID As Integer = 1
    Private m_ID As Integer
    Private m_bNew As Boolean
    Private m_Saved As String
    Public Property Name As String
    Public Adds, Updates, Deletes As Integer

    ''' <summary>
    ''' A new record (no stored name) has ID 0, or the ID given, as some records take theirs before
    ''' they are stored.
    ''' </summary>
    Public Sub New(Optional ByVal storedName As String = Nothing, Optional ByVal newID As Integer = 0)
        m_bNew = storedName Is Nothing
        m_ID = newID
        If Not m_bNew Then
            m_ID = s_NextID
            s_NextID += 1
        End If
        m_Saved = storedName
        Name = storedName
    End Sub

    Public ReadOnly Property UniqueIdentifier As Integer Implements IDatabaseObject.UniqueIdentifier
        Get
            Return m_ID
        End Get
    End Property
    Public ReadOnly Property IsNew As Boolean Implements IDatabaseObject.IsNew
        Get
            Return m_bNew
        End Get
    End Property
    Public ReadOnly Property HasChanges As Boolean Implements IDatabaseObject.HasChanges
        Get
            Return Name <> m_Saved
        End Get
    End Property
    Public Sub ReLoad() Implements IDatabaseObject.ReLoad
        Name = m_Saved
    End Sub
    Public Function Load(ByVal id As Integer) As Boolean Implements IDatabaseObject.Load
        Return id = m_ID
    End Function
    Public Overrides Function ToString() As String Implements IDatabaseObject.ToString
        Return Name
    End Function
    Public Overrides Function GetHashCode() As Integer Implements IDatabaseObject.GetHashCode
        Return MyBase.GetHashCode()
    End Function
    Public Sub Clear() Implements IDatabaseObject.Clear
        Name = Nothing
    End Sub
    Public Function Update(Optional ByVal CheckForDifferences As Boolean = True) As Boolean Implements IDatabaseObject.Update
        Updates += 1
        m_Saved = Name
        Return True
    End Function
    Public Function Delete() As Boolean Implements IDatabaseObject.Delete
        Deletes += 1
        Return True
    End Function
    Public Function Add() As Boolean Implements IDatabaseObject.Add
        Adds += 1
        If m_ID = 0 Then
            m_ID = s_NextID
            s_NextID += 1
        End If
        m_bNew = False
        m_Saved = Name
        Return True
    End Function
End Class

''' <summary>
''' Test helper: a list keyed by the records' IDs, as the programs' collections are.
''' </summary>
Public Class RecordsByID
    Inherits CollectionOnDemand(Of Record)

    Protected Overrides Function LoadObject(ByVal uniqueIdentifier As Integer) As Record
        Return Nothing
    End Function
End Class
