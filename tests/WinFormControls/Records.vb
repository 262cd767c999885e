Imports fenvibex.DataTools

''' <summary>
''' Test helper: an IDatabaseObject kept in memory, counting the saves and deletes asked of it.
''' </summary>
Public Class Record
    Implements IDatabaseObject

    Private Shared s_NextID As Integer = 1
    Private m_ID As Integer
    Private m_Saved As String
    Public Property Name As String
    Public Adds, Updates, Deletes As Integer

    Public Sub New(Optional ByVal storedName As String = Nothing)
        If storedName IsNot Nothing Then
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
            Return m_ID = 0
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
        m_ID = s_NextID
        s_NextID += 1
        m_Saved = Name
        Return True
    End Function
End Class
