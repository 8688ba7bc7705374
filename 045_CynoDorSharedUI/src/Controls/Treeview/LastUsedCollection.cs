using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;

namespace CynoDor.SharedUI.Controls.Treeview
{
    /// <summary>
    /// Search modes of the tree finder: hide non-matching nodes, or step through the matches.
    /// </summary>
    public enum TreeViewFinderMode
    {
        Search,
        Filter
    }

    /// <summary>
    /// An entry of the last-used search list.
    /// </summary>
    public class LastUsedSearchEntry
    {
        public LastUsedSearchEntry(string name)
        {
            Name = name;
        }

        public string Name { get; }
    }

    /// <summary>
    /// Most recent first, each name once, at most Capacity entries.
    /// </summary>
    public class LastUsedCollection<T> : ObservableCollection<T> where T : LastUsedSearchEntry
    {
        public LastUsedCollection(int capacity)
        {
            Capacity = capacity;
        }

        public int Capacity { get; }

        public IEnumerable<string> Names => this.Select(e => e.Name);

        /// <summary>
        /// Raised after each change of the list (034 saves the names then).
        /// </summary>
        public event Action ListChanged;

        protected override void OnCollectionChanged(System.Collections.Specialized.NotifyCollectionChangedEventArgs e)
        {
            base.OnCollectionChanged(e);
            ListChanged?.Invoke();
        }

        /// <summary>
        /// Puts the entry first; an entry of the same name moves up, the oldest beyond Capacity drops out.
        /// </summary>
        public new void Add(T item)
        {
            var existing = this.FirstOrDefault(e => string.Equals(e.Name, item.Name, StringComparison.Ordinal));
            if (existing != null)
                Remove(existing);
            Insert(0, item);
            while (Count > Capacity)
                RemoveAt(Count - 1);
        }

        /// <summary>
        /// Appends a stored entry when the list is loaded (oldest last), as long as there is room.
        /// </summary>
        public void AddInitial(T item)
        {
            if (Count < Capacity && !Names.Contains(item.Name))
                base.Add(item);
        }
    }
}
