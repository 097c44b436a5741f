Imports System.Collections
''' <summary>
''' Provides a collection similar to Hashtable combined with ArrayList
''' Therefore, the clients of the class can access the members either with 
''' keys or with indexes. 
''' Indexes can change, a key will not change
''' </summary>
''' <remarks>
''' Implementation: 
''' It would be easy for this class to just reuse a Hashtable class.
''' To emphazise the features of the class and to make the implementation even more
''' interesting, this class acts as a wrapper
''' around an ArrayList and Hashtable, add() synchronizes both of the containers.
''' </remarks>
Public Class DictionaryList
	Implements IDictionary, IList

	''' <summary>
	''' The list holds position order and the dictionary holds key lookup, both pointing at the same
	''' objects.
	''' </summary>
	Private MyList As IList
	Private MyDictionary As IDictionary

	Public Sub CopyTo(ByVal array As System.Array, ByVal index As Integer) Implements ICollection.CopyTo
		MyList.CopyTo(array, index)
	End Sub

	''' <summary>
	''' Count and plain enumeration follow the list, not the dictionary.
	''' </summary>
	Public ReadOnly Property Count() As Integer Implements ICollection.Count
		Get
			Return MyList.Count
		End Get
	End Property

	' Properties only for multi-threaded programs
	Protected ReadOnly Property IsSynchronized() As Boolean Implements ICollection.IsSynchronized
		Get
			Throw New NotImplementedException()
		End Get
	End Property

	Protected ReadOnly Property SyncRoot() As Object Implements ICollection.SyncRoot
		Get
			Throw New NotImplementedException()
		End Get
	End Property

	Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
		Return MyList.GetEnumerator
	End Function

	''' <summary>
	''' Yields key/value pairs in the dictionary's own order, which need not match list positions.
	''' </summary>
	Public Function GetDictionaryEnumerator() As IDictionaryEnumerator
		Return MyDictionary.GetEnumerator
	End Function

	Private Function System_Collections_IDictionary_GetEnumerator() As IDictionaryEnumerator Implements IDictionary.GetEnumerator
		Return GetDictionaryEnumerator()
	End Function

	Public Function Add(ByVal value As Object) As Integer Implements IList.Add
		Dim index As Integer = MyList.Add(value)
		' The key is value.ToString, so a Nothing value or a text already used as a key throws
		' here.
		MyDictionary.Add(value.ToString, value)
		Return index
	End Function

	Public Sub Clear() Implements IList.Clear, IDictionary.Clear
		MyList.Clear()
		MyDictionary.Clear()
	End Sub

	Public Function Contains(ByVal value As Object) As Boolean Implements IList.Contains
		Return MyList.Contains(value)
	End Function

	Public Function IndexOf(ByVal value As Object) As Integer Implements IList.IndexOf
		Return MyList.IndexOf(value)
	End Function

	Public Sub Insert(ByVal index As Integer, ByVal value As Object) Implements IList.Insert
		MyList.Insert(index, value)
		MyDictionary.Add(value.ToString, value)
	End Sub

	Public ReadOnly Property IsFixedSize() As Boolean Implements IList.IsFixedSize, IDictionary.IsFixedSize
		Get
			' True if either container is fixed, since a change has to reach both.
			Return MyList.IsFixedSize Or MyDictionary.IsFixedSize
		End Get
	End Property

	Public ReadOnly Property IsReadOnly() As Boolean Implements IList.IsReadOnly, IDictionary.IsReadOnly
		Get
			Return MyList.IsReadOnly Or MyDictionary.IsReadOnly
		End Get
	End Property

	''' <summary>
	''' An Integer argument selects this positional overload, while other key types go to Item(key).
	''' </summary>
	Default Public Property Item(ByVal index As Integer) As Object Implements IList.Item
		Get
			Return MyList.Item(index)
		End Get
		Set(ByVal Value As Object)
			RemoveKeyOf(MyList.Item(index))
			MyList.Item(index) = Value
			' Indexes the new value under its ToString text, replacing any entry with that text.
			MyDictionary.Item(Value.ToString) = Value
		End Set
	End Property

	Default Public Property Item(ByVal key As Object) As Object Implements IDictionary.Item
		Get
			Return MyDictionary.Item(key)
		End Get
		Set(ByVal Value As Object)
			' An existing value under this key is dropped from the list before it is replaced.
			Dim oValue As Object = MyDictionary.Item(key)
			If Not oValue Is Nothing Then
				MyList.Remove(oValue)
			End If
			MyDictionary.Item(key) = Value
			MyList.Add(Value)
		End Set
	End Property

	' Removes the key entry and the and the entry with the same object from array
	Public Sub Remove(ByVal value As Object) Implements IList.Remove
		' Removes the dictionary entry holding this object, whatever its key, then removes by
		' equality from the list.
		RemoveKeyOf(value)
		MyList.Remove(value)
	End Sub

	Private Sub RemoveKeyOf(ByVal value As Object)
		Dim foundKey As Object = Nothing
		Dim found As Boolean = False
		For Each entry As DictionaryEntry In MyDictionary
			If Object.Equals(entry.Value, value) Then
				foundKey = entry.Key
				found = True
				Exit For
			End If
		Next
		If found Then
			MyDictionary.Remove(foundKey)
		End If
	End Sub

	Public Sub RemoveAt(ByVal index As Integer) Implements IList.RemoveAt
		' Fetch the value first so its ToString key is still known after the list drops it.
		Dim value As Object = MyList.Item(index)
		MyList.RemoveAt(index)
		RemoveKeyOf(value)
	End Sub


	''' <summary>
	''' Here the key is given explicitly instead of being taken from value.ToString.
	''' </summary>
	Public Sub Add(ByVal key As Object, ByVal value As Object) Implements IDictionary.Add
		MyDictionary.Add(key, value)
		MyList.Add(value)
	End Sub

	Public Function ContainsKey(ByVal key As Object) As Boolean
		Return MyDictionary.Contains(key)
	End Function

	Private Function System_Collections_IDictionary_Contains(ByVal key As Object) As Boolean Implements IDictionary.Contains
		Return ContainsKey(key)
	End Function


	Public ReadOnly Property Keys() As ICollection Implements IDictionary.Keys
		Get
			Return MyDictionary.Keys
		End Get
	End Property

	Public Sub RemoveByKey(ByVal key As Object)
		If MyDictionary.Contains(key) Then
			MyList.Remove(MyDictionary.Item(key))
		End If
		MyDictionary.Remove(key)
	End Sub

	Private Sub System_Collections_IDictionary_Remove(ByVal key As Object) Implements IDictionary.Remove
		RemoveByKey(key)
	End Sub

	Public ReadOnly Property Values() As ICollection Implements IDictionary.Values
		Get
			Return MyDictionary.Values
		End Get
	End Property

	Public Sub New()
		Me.New(CType(New ArrayList(), IList), CType(New Hashtable(), IDictionary))
	End Sub


	''' <summary>
	''' Both containers are kept by reference, so callers sharing them see each other's changes.
	''' </summary>
	Public Sub New(ByVal list As IList, ByVal dictionary As IDictionary)
		MyList = list
		MyDictionary = dictionary
	End Sub

End Class
