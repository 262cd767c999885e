''' <summary>
''' Walks a CollectionOnDemand by position, keeping only an index that starts at -1. MoveNext
''' advances the index and then checks it against the collection's Count. Current reads the element
''' through the collection's indexer at that moment, and Reset puts the index back to -1. Before the
''' first MoveNext, or after Reset, Current returns the integer -1 instead of an element.
''' </summary>
Friend Class EnumeratorOnDemand(Of myObject As IDatabaseObject)
    Implements System.Collections.IEnumerator

#Region " Members "
    Private m_coll As CollectionOnDemand(Of myObject)
    Private m_pos As Integer = -1
#End Region

#Region " Constructors "
    Public Sub New(ByRef Col As CollectionOnDemand(Of myObject))
        m_coll = Col
    End Sub
#End Region

#Region " IEnumerator implementation "
    Public ReadOnly Property Current() As Object Implements System.Collections.IEnumerator.Current
        Get
            If m_pos > -1 Then
                Return m_coll(m_pos)
            Else
                Return -1
            End If
        End Get
    End Property

    Public Function MoveNext() As Boolean Implements System.Collections.IEnumerator.MoveNext
        m_pos += 1
        ' Count is read again on every call. For example, with Count 2, positions 0 and 1 give
        ' True and position 2 gives False.
        If m_pos < m_coll.Count Then
            Return True
        Else
            Return False
        End If
    End Function

    Public Sub Reset() Implements System.Collections.IEnumerator.Reset
        m_pos = -1
    End Sub
#End Region

End Class
