/*
 * Tracks which temporary table stands for which base table, using two case-insensitive maps, one
 * in each direction. Add registers a pair after clearing stale entries that point at the same temp
 * name. Remove drops a temp entry, and drops the reverse entry only if that entry still points
 * back to it. Lookups return the stored value or fall back to the given name, and the key
 * collections reflect later changes.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using CynoDor.Extensions;

namespace CynoDor.Gis
{
    [System.Runtime.InteropServices.ComVisible(false)]
    public class SelectionManager
    {
        #region "fields" 

        /// <summary>
        /// Maps a temp name to its base name, and a temp may map to an empty base.
        /// </summary>
        private readonly Dictionary<string, string> _tempTableNames;
        /// <summary>
        /// Maps a base name to its current temp name, and keeps the first temp registered for a
        /// base until that entry is removed.
        /// </summary>
        private readonly Dictionary<string, string> _baseTableNames;

        #endregion

        #region "methods" 

        public SelectionManager()
        {
            _tempTableNames = new Dictionary<string, string>(StringComparer.CurrentCultureIgnoreCase);
            _baseTableNames = new Dictionary<string, string>(StringComparer.CurrentCultureIgnoreCase);
        }

        /// <summary>
        /// For example, Add("tmpA","Roads") followed by Add("tmpB","Roads") leaves both temp
        /// entries pointing at Roads, while Roads still maps to tmpA.
        /// </summary>
        public void Add(string tempTableName, string baseTableName)
        {
            // The == check is case-sensitive, unlike the dictionaries.
            if (tempTableName == baseTableName || tempTableName.IsEmpty())
                return;

            // Re-registering a temp drops the reverse entry for the new base name, so the steps
            // below point that base at this temp.
            if (_tempTableNames.ContainsKey(tempTableName))
            {
                if (baseTableName.IsNotEmpty())
                    _baseTableNames.Remove(baseTableName);
                if (tempTableName.IsNotEmpty())
                    _tempTableNames.Remove(tempTableName);
            }

            // we need to remove also a not yet removed temp table in combination with this base table              
            if (_baseTableNames.ContainsValue(tempTableName))
            {
                // The loop breaks right after Remove, so enumeration does not go on over the
                // changed dictionary.
                foreach (var item in _baseTableNames)
                {
                    if (item.Value == tempTableName)
                    {
                        _baseTableNames.Remove(item.Key);
                        break;
                    }
                }
            }

            if (_tempTableNames.ContainsKey(tempTableName) == false)
                _tempTableNames.Add(tempTableName, baseTableName);
            if (baseTableName.IsNotEmpty() && (_baseTableNames.ContainsKey(baseTableName) == false))
                _baseTableNames.Add(baseTableName, tempTableName);
        }

        public void Remove(string tempTableName)
        {
            if (tempTableName.IsEmpty())
                return;

            if (_tempTableNames.ContainsKey(tempTableName) == false)
                return;

            // Falls back to the temp name itself when no base is stored.
            string baseTableName = GetBaseTableName(tempTableName);
            string mappedTempTableName;
            // Unlinks the base only while it still points at this temp, so a newer temp for the
            // same base stays registered.
            if (baseTableName.IsNotEmpty() && _baseTableNames.TryGetValue(baseTableName, out mappedTempTableName)
                && StringComparer.CurrentCultureIgnoreCase.Equals(mappedTempTableName, tempTableName))
                _baseTableNames.Remove(baseTableName);
            if (tempTableName.IsNotEmpty())
                _tempTableNames.Remove(tempTableName);
        }

        public string GetBaseTableName(string tempTableName)
        {
            string value = _tempTableNames.GetValue(tempTableName);
            // An empty stored value also falls back, so a temp with no base reports its own name.
            return (value.IsEmpty() ? tempTableName : value);
        }

        public string GetTempTableName(string baseTableName)
        {
            return _baseTableNames.GetValue(baseTableName);
        }

        public bool ContainsBaseTable(string baseTableName)
        {
            return _baseTableNames.ContainsKey(baseTableName);
        }

        public ICollection GetTempTableNames()
        {
            return _tempTableNames.Keys;
        }

        public ICollection GetBaseTableNames()
        {
            return _baseTableNames.Keys;
        }

        public bool ContainsTempTable(string tempTableName)
        {
            return _tempTableNames.ContainsKey(tempTableName);
        }

        #endregion
    }
}
