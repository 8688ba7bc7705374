' Keeps keyed items in two stores: the observable list inherited from the base class, which holds
' the order and raises change notifications, and a private dictionary from key to item. Adds,
' removals, Clear and the key indexer's setter write to both stores, so items can be found by key
' and by position. Key lookups, Keys, Values and the keyed pair enumerator read only the
' dictionary. Count, integer positions and the non-generic enumerator read the list. Add(key,
' item) stores the key it is given, and that key does not have to equal item.Key.
Imports System.Collections.ObjectModel

Namespace Collections


    ''' <summary>
    ''' TItem must expose its own Key, which lets Add(item) and Remove(item) work without a separate
    ''' key argument.
    ''' </summary>
    Public Class ObservableKeyCollection(Of TKey, TItem As IKeyObservableCollectionItem(Of TKey))
        Inherits ObservableCollection(Of TItem)
        Implements IDictionary(Of TKey, TItem)

        ''' <summary>
        ''' Maps each key to the same item instance that is held in the base list.
        ''' </summary>
        Private _KeyList As New Dictionary(Of TKey, TItem)

        Public Sub New()
            ' Stay empty
        End Sub

        Public Shadows Sub Clear() Implements ICollection(Of KeyValuePair(Of TKey, TItem)).Clear
            MyBase.Clear()
            _KeyList.Clear()
        End Sub

        Public Overloads Sub Add(key As TKey, item As TItem) Implements IDictionary(Of TKey, TItem).Add
            ' The dictionary is written first, so a duplicate key makes Dictionary.Add throw
            ' before the list changes. The two stores then still hold the same items.
            _KeyList.Add(key, item)
            MyBase.Add(item)
        End Sub

        Public Overloads Sub Add(item As TItem)
            Add(item.Key, item)
        End Sub

        Private Sub AddPair(item As KeyValuePair(Of TKey, TItem)) Implements ICollection(Of KeyValuePair(Of TKey, TItem)).Add
            Add(item.Key, item.Value)
        End Sub

        Public Function ContainsKey(key As TKey) As Boolean Implements IDictionary(Of TKey, TItem).ContainsKey
            Return _KeyList.ContainsKey(key)
        End Function

        Public ReadOnly Property Keys As ICollection(Of TKey) Implements IDictionary(Of TKey, TItem).Keys
            Get
                Return _KeyList.Keys
            End Get
        End Property

        Public Overloads Function Remove(item As TItem) As Boolean
            ' The result of removing from the dictionary is ignored. The return value only tells
            ' whether the list held the item.
            _KeyList.Remove(item.Key)
            Return MyBase.Remove(item)
        End Function

        Public Overloads Function Remove(key As TKey) As Boolean Implements IDictionary(Of TKey, TItem).Remove
            ' A missing key returns False, before either store is changed.
            Dim item As TItem
            If Not _KeyList.TryGetValue(key, item) Then Return False
            _KeyList.Remove(key)
            Return MyBase.Remove(item)
        End Function

        Private Function RemovePair(item As KeyValuePair(Of TKey, TItem)) As Boolean Implements ICollection(Of KeyValuePair(Of TKey, TItem)).Remove
            Return Remove(item.Key)
        End Function

        Public Function TryGetValue(key As TKey, ByRef item As TItem) As Boolean Implements IDictionary(Of TKey, TItem).TryGetValue
            Return _KeyList.TryGetValue(key, item)
        End Function

        Public ReadOnly Property Values As System.Collections.Generic.ICollection(Of TItem) Implements IDictionary(Of TKey, TItem).Values
            Get
                Return _KeyList.Values
            End Get
        End Property

        Default Public Overloads ReadOnly Property Item(index As Integer) As TItem
            Get
                ' Positions follow the order of the observable list.
                Return MyBase.Item(index)
            End Get
        End Property

        Default Public Overloads Property Item(key As TKey) As TItem Implements IDictionary(Of TKey, TItem).Item
            Get
                Return _KeyList.Item(key)
            End Get
            Set(value As TItem)
                ' Reading the old item throws KeyNotFoundException for an unknown key, so this
                ' setter replaces an entry and never adds one. The new value takes the old item's
                ' list position, which raises a Replace notification.
                Dim item As TItem = _KeyList.Item(key)
                MyBase.Item(MyBase.IndexOf(item)) = value
                _KeyList.Item(key) = value
            End Set
        End Property

        Public Shadows Function GetEnumerator() As System.Collections.IEnumerator
            Return MyBase.GetEnumerator()
        End Function

        Public Sub RaiseCollectionChanged()
            ' Raises a Reset notification without changing either store, so listeners rebuild
            ' their view from the list.
            MyBase.OnCollectionChanged(New System.Collections.Specialized.NotifyCollectionChangedEventArgs(Specialized.NotifyCollectionChangedAction.Reset))
        End Sub

        Public Sub RaiseCollectionChanged(action As System.Collections.Specialized.NotifyCollectionChangedAction, changedObject As TItem)
            ' The action and item are passed to listeners unchecked, and neither store is updated
            ' here.
            MyBase.OnCollectionChanged(New System.Collections.Specialized.NotifyCollectionChangedEventArgs(action, changedObject))
        End Sub

        Public Shadows ReadOnly Property Count As Integer Implements ICollection(Of KeyValuePair(Of TKey, TItem)).Count
            Get
                Return MyBase.Count
            End Get
        End Property

        Public ReadOnly Property IsReadOnly As Boolean Implements ICollection(Of KeyValuePair(Of TKey, TItem)).IsReadOnly
            Get
                Return False
            End Get
        End Property

        Public Function Contains(item As KeyValuePair(Of TKey, TItem)) As Boolean Implements ICollection(Of KeyValuePair(Of TKey, TItem)).Contains
            ' Only the key is compared. A pair with a matching key but a different item still
            ' counts as contained.
            Return _KeyList.ContainsKey(item.Key)
        End Function

        Public Sub CopyTo(array() As KeyValuePair(Of TKey, TItem), arrayIndex As Integer) Implements ICollection(Of KeyValuePair(Of TKey, TItem)).CopyTo
            Throw New Exception("The method or operation is not implemented.")
        End Sub

        Public Function GetEnumerator2() As IEnumerator(Of KeyValuePair(Of TKey, TItem)) Implements IEnumerable(Of KeyValuePair(Of TKey, TItem)).GetEnumerator
            ' Pairs come from the dictionary, so their order follows the dictionary's enumeration
            ' and not the list's positions.
            Return DirectCast(_KeyList.GetEnumerator(), IEnumerator(Of KeyValuePair(Of TKey, TItem)))
        End Function
    End Class
End Namespace
