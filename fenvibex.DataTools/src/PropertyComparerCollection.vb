''' <summary>
''' Turns an ordered ListSortDescriptionCollection into one multi-key comparer. The constructor
''' builds one PropertyComparer per description, in the collection's order. Compare asks them in
''' turn and returns the first nonzero result, so later keys only break ties left by earlier ones.
''' The original descriptions are kept for reporting. The first comparer supplies the primary
''' property and direction that a sortable list reports as its single sort.
''' </summary>
Public Class PropertyComparerCollection(Of T)
    Implements System.Collections.Generic.IComparer(Of T)

#Region " Members "
    Private ReadOnly m_sorts As System.ComponentModel.ListSortDescriptionCollection
    Private ReadOnly m_comparers() As PropertyComparer(Of T)
#End Region

#Region " Properties "
    Public ReadOnly Property Sorts() As System.ComponentModel.ListSortDescriptionCollection
        Get
            Return m_sorts
        End Get
    End Property

    Public ReadOnly Property PrimaryProperty() As System.ComponentModel.PropertyDescriptor
        Get
            ' An empty description collection gives no comparers, so there is no primary property
            ' to report.
            If m_comparers.Length = 0 Then
                Return Nothing
            End If
            Return m_comparers(0).[Property]
        End Get
    End Property

    Public ReadOnly Property PrimaryDirection() As System.ComponentModel.ListSortDirection
        Get
            ' With no comparers the direction falls back to Ascending, matching what an unsorted
            ' list reports.
            If m_comparers.Length = 0 Then
                Return System.ComponentModel.ListSortDirection.Ascending
            ElseIf m_comparers(0).Descending Then
                Return System.ComponentModel.ListSortDirection.Descending
            Else
                Return System.ComponentModel.ListSortDirection.Ascending
            End If
        End Get
    End Property
#End Region

#Region " Constructors "
    Public Sub New(ByVal sorts As System.ComponentModel.ListSortDescriptionCollection)
        If sorts Is Nothing Then
            Throw New System.ArgumentNullException("sorts")
        End If
        m_sorts = sorts
        Dim comparerList As New System.Collections.Generic.List(Of PropertyComparer(Of T))()
        For Each sort As System.ComponentModel.ListSortDescription In sorts
            comparerList.Add(New PropertyComparer(Of T)(sort.PropertyDescriptor, sort.SortDirection))
        Next
        m_comparers = comparerList.ToArray()
    End Sub
#End Region

#Region " IComparer implementation "
    Public Function Compare(ByVal x As T, ByVal y As T) As Integer Implements System.Collections.Generic.IComparer(Of T).Compare
        Dim result As Integer = 0
        ' With no comparers the loop never runs and every pair compares equal (0). With keys
        ' LastName then FirstName, two items sharing a last name get 0 from the first comparer, so
        ' the second comparer's result decides.
        For index As Integer = 0 To m_comparers.Length - 1
            result = m_comparers(index).Compare(x, y)
            If result <> 0 Then
                Exit For
            End If
        Next
        Return result
    End Function
#End Region

End Class
