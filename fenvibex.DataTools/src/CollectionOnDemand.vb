Imports System.Collections
''' <summary>
''' A collection of objects on-demand.  A list of object IDs is maintained and
''' when a request is made for a specific object, it is loaded into the collection.
''' </summary>
''' <typeparam name="myObject">An object that supports the IDatabaseObject
''' interface.</typeparam>
Public MustInherit Class CollectionOnDemand(Of myObject As IDatabaseObject)
    Implements IList

#Region "Private Variables"

	''' <summary>
	''' m_alIDs holds the IDs in list order and defines Count and positions. m_hshObjects caches
	''' loaded objects keyed by position, not by ID, so any change that shifts positions must be
	''' followed by reSyncObjects.
	''' </summary>
	Private m_hshObjects As New Hashtable
	Private m_alIDs As New ArrayList

#End Region

#Region "Public Methods and Properties"

	Public ReadOnly Property SyncRoot() As Object Implements IList.SyncRoot
		Get
			Return m_alIDs.SyncRoot
		End Get
	End Property

	Public ReadOnly Property IsSynchronized() As Boolean Implements IList.IsSynchronized
		Get
			Return m_alIDs.IsSynchronized
		End Get
	End Property

	Public ReadOnly Property IsFixedSize() As Boolean Implements IList.IsFixedSize
		Get
			Return False
		End Get
	End Property

	Public ReadOnly Property IsReadOnly() As Boolean Implements IList.IsReadOnly
		Get
			Return False
		End Get
	End Property

	Public ReadOnly Property Count() As Integer Implements IList.Count
		Get
			Return m_alIDs.Count
		End Get
	End Property

	''' <summary>
	''' Returns an object.
	''' </summary>
	''' <param name="_index">Index of object in list.</param>
	Default Public Property Item(ByVal _index As Integer) As Object Implements IList.Item
		Get
			Dim o As IDatabaseObject = Nothing

			' Only the first read of a position calls LoadObject; later reads return the cached
			' object even if the record has since changed. A Nothing result is cached too and is
			' not reloaded.
			If Not m_hshObjects.Contains(_index) Then
				o = LoadObject(CInt(m_alIDs(_index)))
				m_hshObjects.Add(_index, o)
			End If

			Return m_hshObjects(_index)
		End Get
		Set(ByVal Value As Object)
			' Setting Nothing drops the cached object but keeps the ID, so the next read reloads
			' it. Any other value replaces both the ID and the cached object.
			If _index >= 0 And _index < m_alIDs.Count Then
				If Value Is Nothing OrElse TypeOf (Value) Is IDatabaseObject Then
					If Not Value Is Nothing Then m_alIDs(_index) = CType(Value, IDatabaseObject).UniqueIdentifier
					If m_hshObjects.Contains(_index) Then
						If Value Is Nothing Then
							m_hshObjects.Remove(_index)
						Else
							m_hshObjects(_index) = Value
						End If
					ElseIf Not Value Is Nothing Then
						m_hshObjects.Add(_index, Value)
					End If
				Else
					Throw New InvalidCastException("Value must be an IObject.")
				End If
			Else
				Throw New ArgumentException("_index is outside the range of valid values.")
			End If
		End Set
	End Property

	''' <summary>
	''' Reads each element through Item, so every element not yet loaded gets loaded.
	''' </summary>
	Public Sub CopyTo(ByVal array As Array, ByVal index As Integer) Implements IList.CopyTo
		Dim i As Integer
		If Not IsNothing(array) AndAlso index >= 0 Then
			For i = 0 To m_alIDs.Count - 1
				array.SetValue(Item(i), index + i)
			Next
		End If
	End Sub

	Public Function GetEnumerator() As System.Collections.IEnumerator Implements IList.GetEnumerator
		Return New EnumeratorOnDemand(Of MyObject)(Me)
	End Function

	''' <summary>
	''' Removes an object.
	''' </summary>
	''' <param name="value">MyObject object value to remove.</param>
	Public Sub Remove(ByVal value As Object) Implements IList.Remove
		If Not IsNothing(value) AndAlso TypeOf (value) Is IDatabaseObject Then
			' Only the first occurrence of the ID is removed.
			Dim _index As Integer = m_alIDs.IndexOf(CType(value, IDatabaseObject).UniqueIdentifier)
			m_alIDs.Remove(CType(value, IDatabaseObject).UniqueIdentifier)
			If _index > -1 Then m_hshObjects.Remove(_index)
			Me.reSyncObjects()
		Else
			Throw New InvalidCastException("Value must be a valid IObject.")
		End If
	End Sub

	''' <summary>
	''' Returns the index of an object in the internal ArrayList.
	''' </summary>
	''' <param name="value">The object to get index of.</param>
	Public Function IndexOf(ByVal value As Object) As Integer Implements IList.IndexOf
		Dim i As Integer = -1
		If Not IsNothing(value) AndAlso TypeOf (value) Is IDatabaseObject Then
			i = m_alIDs.IndexOf(CType(value, IDatabaseObject).UniqueIdentifier)
		Else
			Throw New InvalidCastException("Value must be a valid IObject.")
		End If
		Return i
	End Function

	Public Function IndexOfID(ByVal uniqueIdentifier As Integer) As Integer
		Dim i As Integer = -1
		If m_alIDs.Contains(uniqueIdentifier) Then
			i = m_alIDs.IndexOf(uniqueIdentifier)
		End If
		Return i
	End Function

	''' <summary>
	''' Keeps the key with a Nothing value, so Item returns Nothing without reloading until a
	''' reSyncObjects drops the entry.
	''' </summary>
	Public Sub NullifyObject(ByVal index As Integer)
		If m_hshObjects.Contains(index) Then
			m_hshObjects(index) = Nothing
		End If
	End Sub

	Public Function Add(ByVal value As Object) As Integer Implements IList.Add
		Dim i As Integer = -1
		If Not IsNothing(value) AndAlso TypeOf (value) Is IDatabaseObject Then
			' A duplicate ID is not added again; its existing position is returned and its cached
			' object is replaced. Nothing, or a value that is not an IDatabaseObject, returns -1
			' without throwing.
			If Not m_alIDs.Contains(CType(value, IDatabaseObject).UniqueIdentifier) Then
				i = m_alIDs.Add(CType(value, IDatabaseObject).UniqueIdentifier)
			Else
				i = m_alIDs.IndexOf(CType(value, IDatabaseObject).UniqueIdentifier)
			End If
			If m_hshObjects.Contains(i) Then
				m_hshObjects(i) = value
			Else
				m_hshObjects.Add(i, value)
			End If
		End If
		Return i
	End Function

	Public Sub Clear() Implements IList.Clear
		m_hshObjects.Clear()
		m_alIDs.Clear()
	End Sub

	Public Sub RemoveAt(ByVal index As Integer) Implements IList.RemoveAt
		If index >= 0 And index < m_alIDs.Count Then
			' The cache entry goes first, while the index still names this element. reSyncObjects
			' then moves the remaining objects to their new positions.
			m_hshObjects.Remove(index)
			m_alIDs.RemoveAt(index)

			Me.reSyncObjects()
		Else
			Throw New ArgumentException("index is outside the range of valid values.")
		End If
	End Sub

	Public Sub Insert(ByVal index As Integer, ByVal value As Object) Implements IList.Insert
		' The index must be below Count, so appending goes through Add. Invalid arguments, and
		' an ID already in the list, are ignored without an exception.
		If index >= 0 And index < m_alIDs.Count AndAlso Not IsNothing(value) AndAlso TypeOf (value) Is IDatabaseObject AndAlso Not m_alIDs.Contains(CType(value, IDatabaseObject).UniqueIdentifier) Then
			m_alIDs.Insert(index, CType(value, IDatabaseObject).UniqueIdentifier)

			Dim _index As Integer = m_alIDs.Count
			If Not m_hshObjects.Contains(_index) Then
				m_hshObjects.Add(_index, value)
			End If

			Me.reSyncObjects()
		End If
	End Sub

	''' <summary>
	''' Returns a value specifying whether an object is in the internal ArrayList.
	''' </summary>
	''' <param name="value">Object to check.</param>
	Public Function Contains(ByVal value As Object) As Boolean Implements IList.Contains
		Dim _b As Boolean = False
		If Not IsNothing(value) AndAlso TypeOf (value) Is IDatabaseObject Then
			_b = m_alIDs.Contains(CType(value, IDatabaseObject).UniqueIdentifier)
		End If
		Return _b
	End Function

	''' <summary>
	''' Rebuilds the cache keyed by each object's current ID position, dropping Nothing entries and
	''' objects whose ID is gone. IDs must be unique, or two objects map to one position and
	''' Hashtable.Add throws.
	''' </summary>
	Private Sub reSyncObjects()
		Dim _ht As New Hashtable()
		Dim _ide As IEnumerator = m_hshObjects.Values.GetEnumerator()
		While _ide.MoveNext()
			Dim _o As IDatabaseObject = CType(_ide.Current, IDatabaseObject)
			If _o IsNot Nothing Then
				Dim _i As Integer = m_alIDs.IndexOf(_o.UniqueIdentifier)
				If _i > -1 Then _ht.Add(_i, _o)
			End If
		End While
		m_hshObjects = _ht
	End Sub

#End Region

#Region "Not Implemented Methods"

	''' <summary>
	''' This method should be implemented by the child class to load an object from the data access layer.
	''' </summary>
	''' <param name="uniqueIdentifier">The unique identifier of the object.</param>
	''' <returns>The myObject object.</returns>
	Protected MustOverride Function LoadObject(uniqueIdentifier As Integer) As myObject

	''' <summary>
	''' Adds a unique identifier to the list of IDs.
	''' </summary>
	''' <param name="id">The unique identifier to add.</param>
	Protected Sub AddID(ByVal id As Integer)
		' Adds the ID without a duplicate check or a load; the object is loaded on its first read.
		m_alIDs.Add(id)
	End Sub

#End Region

End Class
