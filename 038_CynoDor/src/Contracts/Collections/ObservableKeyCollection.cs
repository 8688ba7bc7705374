using System;
using System.Collections.Generic;
using System.Linq;

namespace CynoDor.Contracts.Collections
{
	/// <summary>
	/// Provides a dictionary collection
	/// that fulfils INotifyCollectionChanged
	/// </summary>
	public partial class ObservableKeyCollection<TKey, TItem> : System.Collections.ObjectModel.ObservableCollection<TItem>,
		System.Collections.Generic.IDictionary<TKey, TItem> where TItem : IKeyObservableCollectionItem<TKey>
	{
		/// <summary>
		/// Constructor
		/// </summary>
		public ObservableKeyCollection()
		{
			// Key lookup kept beside the base item list. Every add, remove or replace must update
			// both so they stay in step.
			this._KeyList = new System.Collections.Generic.Dictionary<TKey, TItem>();
		}

		#region IDictionary<TKey,TItem> Members

		/// <summary>
		/// Clears all items in the collection
		/// </summary>
		public new void Clear()
		{
			base.Clear();
			this._KeyList.Clear();
		}

		/// <summary>
		/// Adds a new item with the desired key
		/// Be carefully that the key equals <paramref name="item"></paramref>.Key
		/// </summary>
		public void Add(TKey key, TItem item)
		{
			// The dictionary is updated first so that a duplicate key throws ArgumentException
			// before the item reaches the observable list. This way no change notification is
			// raised for a rejected item.
			this._KeyList.Add(key, item);
			base.Add(item);
		}

		/// <summary>
		/// Adds a new item.
		/// The key is taken from the item
		/// </summary>
		public new void Add(TItem item)
		{
			// The key comes from the item itself. This keeps key and item.Key equal, which the
			// two-argument overload does not check.
			this.Add(item.Key, item);
		}

		/// <summary>
		/// Returns true if the key is found
		/// </summary>
		public bool ContainsKey(TKey key)
		{
			return this._KeyList.ContainsKey(key);
		}

		/// <summary>
		/// List of keys
		/// </summary>
		public System.Collections.Generic.ICollection<TKey> Keys
		{
			get 
			{
				return this._KeyList.Keys;
			}
		}

		/// <summary>
		/// Removes an item
		/// </summary>
		public new bool Remove(TItem item)
		{
			// The key entry is dropped even when the base list does not hold this item. The return
			// value only reports the list removal.
			this._KeyList.Remove(item.Key);
			return base.Remove(item);
		}

		/// <summary>
		/// Removes an item by key
		/// </summary>
		public bool Remove(TKey key)
		{
			// A missing key returns false, before either store is changed.
			if (!this._KeyList.TryGetValue(key, out TItem item)) return false;
			this._KeyList.Remove(key);
			return base.Remove(item);
		}

		/// <summary>
		/// Gets an item by key
		/// </summary>
		public bool TryGetValue(TKey key, out TItem item)
		{
			return this._KeyList.TryGetValue(key, out item);
		}

		/// <summary>
		/// Returns a list of current values
		/// </summary>
		public System.Collections.Generic.ICollection<TItem> Values
		{
			get 
			{
				return this._KeyList.Values;
			}
		}

		/// <summary>
		/// Returns an item at a specific location
		/// </summary>
		public new TItem this[int index]
		{
			get
			{
				TItem item = base[index];
				return item;
			}
		}

		/// <summary>
		/// returns an item by key
		/// </summary>
		public TItem this[TKey key]
		{
			get
			{
				return this._KeyList[key];
			}
			set
			{
				// The replacement goes into the old item's slot in the base list, so bound views
				// receive a Replace notification. A missing key throws before anything changes.
				TItem oldValue = this._KeyList[key];
				base[base.IndexOf(oldValue)] = value;
				this._KeyList[key] = value;
			}
		}

		#endregion

		/// <summary>
		/// Enumerator
		/// </summary>
		public new System.Collections.IEnumerator GetEnumerator()
		{
			// This walks the items in list order.
			return ((System.Collections.IEnumerator) base.GetEnumerator());
		}

		/// <summary>
		/// Raises the collectionchanged event for this collection.
		/// </summary>
		public void RaiseCollectionChanged()
		{
			// A Reset tells bound views to re-read the whole list. Use it after items change in
			// ways the collection cannot see.
			this.OnCollectionChanged(new System.Collections.Specialized.NotifyCollectionChangedEventArgs(System.Collections.Specialized.NotifyCollectionChangedAction.Reset));
		}

		/// <summary>
		/// Raises the collectionchanged event
		/// </summary>
		public void RaiseCollectionChanged(System.Collections.Specialized.NotifyCollectionChangedAction action, TItem changedObject)
		{
			this.OnCollectionChanged(new System.Collections.Specialized.NotifyCollectionChangedEventArgs(action, changedObject));
		}


		public bool Contains(System.Collections.Generic.KeyValuePair<TKey, TItem> item)
		{
			// Only the key is compared. An entry with the same key but a different item still
			// counts as contained.
			return _KeyList.ContainsKey(item.Key);
		}

		public void CopyTo(System.Collections.Generic.KeyValuePair<TKey, TItem>[] array, int arrayIndex)
		{
			throw new Exception("The method or operation is not implemented.");
		}

		/// <summary>
		/// Returns the count of list items
		/// </summary>
		public new int Count
		{
			// The count is taken from the observable list, which mirrors the dictionary while both
			// are kept in step.
			get { return base.Count; }
		}

		/// <summary>
		/// Returns false
		/// </summary>
		public new bool IsReadOnly
		{
			get { return false; }
		}

		/// <summary>
		/// Typesafe enumerator
		/// </summary>
		public virtual System.Collections.Generic.IEnumerator<System.Collections.Generic.KeyValuePair<TKey, TItem>> GetEnumerator2()
		{
			return (System.Collections.Generic.IEnumerator<System.Collections.Generic.KeyValuePair<TKey, TItem>>)_KeyList.GetEnumerator();
		}

		System.Collections.Generic.IEnumerator<System.Collections.Generic.KeyValuePair<TKey, TItem>> System.Collections.Generic.IEnumerable<System.Collections.Generic.KeyValuePair<TKey, TItem>>.GetEnumerator()
		{
			return this.GetEnumerator2();
		}
	}
}
