''' <summary>
''' Provides a BindingList of database objects that supports single-column and multi-column sorting
''' through IBindingListView, but no filtering. All sort state lives in m_sorts, where Nothing means
''' unsorted. ApplySort sorts a copy of the items with a PropertyComparerCollection, writes them
''' back in place, then stores that comparer. The core sort properties report the comparer's first
''' key, and a single-column sort from the base list is routed through the same ApplySort path.
''' Derived classes must supply LoadObject, which maps an integer identifier to one item.
''' </summary>
Public MustInherit Class SortableDatabaseCollection(Of myObj As IDatabaseObject)
    Inherits System.ComponentModel.BindingList(Of myObj)
    Implements System.ComponentModel.IBindingListView
#Region " Members "
    ''' <summary>
    ''' Last successful sort comparer; it is set only at the end of ApplySort and cleared by
    ''' RemoveSortCore.
    ''' </summary>
    Private m_sorts As PropertyComparerCollection(Of myObj)
#End Region

#Region " Abstract Methods "
    Protected MustOverride Function LoadObject(ByVal uniqueIdentifier As Integer) As myObj
#End Region

#Region " Constructors "
    Protected Sub New()
        MyBase.New()
    End Sub
#End Region

#Region " Base Class Overrides "
    Protected Overrides ReadOnly Property SupportsSortingCore() As Boolean
        Get
            Return True
        End Get
    End Property

    Protected Overrides ReadOnly Property IsSortedCore() As Boolean
        Get
            Return Not m_sorts Is Nothing
        End Get
    End Property

    Protected Overrides ReadOnly Property SortPropertyCore() As System.ComponentModel.PropertyDescriptor
        Get
            If m_sorts Is Nothing Then
                Return Nothing
            End If
            Return Me.m_sorts.PrimaryProperty
        End Get
    End Property

    Protected Overrides ReadOnly Property SortDirectionCore() As System.ComponentModel.ListSortDirection
        Get
            If Me.m_sorts Is Nothing Then
                Return System.ComponentModel.ListSortDirection.Ascending
            End If
            Return Me.m_sorts.PrimaryDirection
        End Get
    End Property
    Protected Overrides Sub ApplySortCore(ByVal prop As System.ComponentModel.PropertyDescriptor, ByVal direction As System.ComponentModel.ListSortDirection)
        ' A single-column request is wrapped as a one-item description collection so both kinds of
        ' sort share one code path.
        Dim descriptions() As System.ComponentModel.ListSortDescription =
            {New System.ComponentModel.ListSortDescription(prop, direction)}
        Me.ApplySort(New System.ComponentModel.ListSortDescriptionCollection(descriptions))
    End Sub
    Protected Overrides Sub RemoveSortCore()
        ' Only the stored sort state is dropped; the items keep their current sorted order.
        Me.m_sorts = Nothing
    End Sub
#End Region

#Region " IBindingListView implementation "
    Public Sub ApplySort(ByVal sortCollection As System.ComponentModel.ListSortDescriptionCollection) Implements System.ComponentModel.IBindingListView.ApplySort

        ' Events are muted so that each SetItem below does not raise its own ListChanged; the
        ' saved value is restored in Finally.
        Dim raise As Boolean = Me.RaiseListChangedEvents
        Me.RaiseListChangedEvents = False

        Try
            ' The comparer is built first, so a null collection throws ArgumentNullException
            ' before any item moves, and Finally still restores events and resets bindings.
            Dim comparers As New PropertyComparerCollection(Of myObj)(sortCollection)
            ' Sorting a separate copy keeps the list itself unchanged until the sorted order is
            ' written back slot by slot.
            Dim values As New System.Collections.Generic.List(Of myObj)(Me)
            values.Sort(comparers)
            Dim index As Integer = 0
            For Each value As myObj In values
                Me.SetItem(index, value)
                index += 1
            Next
            ' The sort is recorded only after every item has been written, so a failure leaves
            ' IsSorted as it was.
            Me.m_sorts = comparers
        Finally
            Me.RaiseListChangedEvents = raise
            ' Bound controls get one reset notification for the whole reorder instead of one per
            ' item.
            Me.ResetBindings()
        End Try
    End Sub

    Public Property Filter() As String Implements System.ComponentModel.IBindingListView.Filter
        Get
            ' Reading the filter always throws; only the setter accepts clearing.
            Throw New System.NotImplementedException()
        End Get
        Set(ByVal value As String)
            ' Filtering is not supported; clearing the filter, as a BindingSource does, is allowed.
            If Not String.IsNullOrEmpty(value) Then Throw New System.NotImplementedException()
        End Set
    End Property

    Public ReadOnly Property SortDescriptions() As System.ComponentModel.ListSortDescriptionCollection Implements System.ComponentModel.IBindingListView.SortDescriptions
        Get
            If Me.m_sorts Is Nothing Then
                Return Nothing
            End If
            Return Me.m_sorts.Sorts
        End Get
    End Property

    Public ReadOnly Property SupportsAdvancedSorting() As Boolean Implements System.ComponentModel.IBindingListView.SupportsAdvancedSorting
        Get
            Return True
        End Get
    End Property

    Public ReadOnly Property SupportsFiltering() As Boolean Implements System.ComponentModel.IBindingListView.SupportsFiltering
        Get
            Return False
        End Get
    End Property

    Public Sub RemoveFilter() Implements System.ComponentModel.IBindingListView.RemoveFilter
        Throw New System.NotImplementedException()
    End Sub
#End Region

End Class
