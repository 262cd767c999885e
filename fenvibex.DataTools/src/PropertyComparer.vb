''' <summary>
''' Compares two records by the value of one property, in the given direction.
''' </summary>
Public Class PropertyComparer(Of T)
    Implements System.Collections.Generic.IComparer(Of T)

    ''' <summary>
    ''' Read from both records in Compare through GetValue; the comparer never replaces it.
    ''' </summary>
    Private ReadOnly m_property As System.ComponentModel.PropertyDescriptor
    Private ReadOnly m_descending As Boolean

    Public Sub New(ByVal [property] As System.ComponentModel.PropertyDescriptor, ByVal direction As System.ComponentModel.ListSortDirection)
        m_property = [property]
        ' Only Descending sets the flag; Ascending keeps the natural order.
        m_descending = (direction = System.ComponentModel.ListSortDirection.Descending)
    End Sub

    Public ReadOnly Property [Property]() As System.ComponentModel.PropertyDescriptor
        Get
            Return m_property
        End Get
    End Property

    Public ReadOnly Property Descending() As Boolean
        Get
            Return m_descending
        End Get
    End Property

    Public Function Compare(ByVal x As T, ByVal y As T) As Integer Implements System.Collections.Generic.IComparer(Of T).Compare
        ' Comparer.Default puts a null value before any other and needs the values to be
        ' IComparable. For values 3 and 5 it gives a negative result, which the next step negates
        ' when descending, so 5 then sorts first.
        Dim result As Integer = System.Collections.Comparer.Default.Compare(m_property.GetValue(x), m_property.GetValue(y))
        If m_descending Then result = -result
        Return result
    End Function
End Class
