''' <summary>
''' A business object that stands for one row of a database table: the collection classes
''' (CollectionOnDemand, SortableDatabaseCollection) keep only the UniqueIdentifier of each
''' object and load it again by that key.
''' </summary>
Public Interface IDatabaseObject
    ReadOnly Property UniqueIdentifier() As Integer
    ReadOnly Property IsNew() As Boolean
    ReadOnly Property HasChanges() As Boolean
    Sub ReLoad()
    Function GetHashCode() As Integer
    Function Load(ByVal id As Integer) As Boolean
    Function ToString() As String
    Sub Clear()
    Function Update(Optional ByVal CheckForDifferences As Boolean = True) As Boolean
    Function Delete() As Boolean
    Function Add() As Boolean
End Interface
