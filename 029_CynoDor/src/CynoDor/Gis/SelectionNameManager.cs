/*
 * Keeps a two-way mapping between temporary selection table names and the base tables they came
 * from. Add and Remove update both dictionaries together, while each lookup reads only one side.
 * Keys on both sides compare case-insensitively under the current culture.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using Microsoft.VisualBasic;
using CynoDor.Extensions;

namespace CynoDor.Gis {
  // ====================================================================================
  [CLSCompliant(true)]
  [System.Runtime.InteropServices.ComVisible(false)]
  public class SelectionNameManager {
    // -------------------------------------------------------
    private readonly Dictionary<string, string> _tempTableNames;
    // -------------------------------------------------------
    private readonly Dictionary<string, string> _baseTableNames;

    // -------------------------------------------------------
    public SelectionNameManager() {
      // Maps temp name to base name; the stored base may be empty.
      _tempTableNames = new Dictionary<string, string>(StringComparer.CurrentCultureIgnoreCase);
      // Maps base name to temp name; Add only inserts non-empty base names.
      _baseTableNames = new Dictionary<string, string>(StringComparer.CurrentCultureIgnoreCase);
    } // SelectionNameManager

    // -------------------------------------------------------
    public void Add(string tempTableName, string baseTableName) {
      if (!tempTableName.IsEmpty()) {
        // When the temp name is already registered, the entry for the given base name and the
        // existing temp entry are both dropped before the name is added again.
        if (_tempTableNames.ContainsKey(tempTableName)) {
          if (baseTableName.IsNotEmpty()) _baseTableNames.Remove(baseTableName);
          if (tempTableName.IsNotEmpty()) _tempTableNames.Remove(tempTableName);
        }

        // Drops a base entry that currently points at this temp name. ContainsValue and the loop
        // compare values ordinally and case-sensitively, unlike the keys.
        if (_baseTableNames.ContainsValue(tempTableName)) {
          foreach (var pair in _baseTableNames) {
            if (string.Compare(pair.Value, tempTableName, StringComparison.Ordinal) == 0) {
              _baseTableNames.Remove(pair.Key);
              // Leaving the loop right after Remove is required, because continuing to enumerate a
              // modified Dictionary throws.
              break;
            }
          }
        }

        if (!_tempTableNames.ContainsKey(tempTableName)) {
          _tempTableNames.Add(tempTableName, baseTableName);
        }

        // A base that is already mapped keeps its old temp. After Add("T1","B") and then
        // Add("T2","B"), both T1 and T2 map to B, but B still maps to T1.
        if ((baseTableName.IsNotEmpty()) && (!_baseTableNames.ContainsKey(baseTableName))) {
          _baseTableNames.Add(baseTableName, tempTableName);
        }

      }
    } // Add

    // -------------------------------------------------------
    public void Remove(string tempTableName) {
      if ((!tempTableName.IsEmpty()) && (_tempTableNames.ContainsKey(tempTableName))) {
        // If the stored base is empty, GetBaseTableName returns the temp name itself. The base
        // entry keyed by that same name is then removed.
        string baseTableName = GetBaseTableName(tempTableName);
        if (baseTableName.IsNotEmpty()) _baseTableNames.Remove(baseTableName);
        if (tempTableName.IsNotEmpty()) _tempTableNames.Remove(tempTableName);
      }
    } // Remove

    // --------------------------------------------------------
    public string GetBaseTableName(string tempTableName) {
      string baseTableName = _tempTableNames.GetValue(tempTableName).ConvertToString();

      // Falls back to the temp name, so a name with no recorded base resolves to itself.
      return baseTableName.IsEmpty() ? tempTableName : baseTableName;
    }

    // --------------------------------------------------------
    public string GetBaseTableNameRec(string tempTableName) {
      string baseTableName = _tempTableNames.GetValue(tempTableName).ConvertToString();

      // Follows the chain to its end. After Add("T1","B") and Add("T2","T1"), the call for T2 goes
      // T2→T1→B and returns B. The names must not form a cycle, since the recursion has no other
      // stop.
      return baseTableName.IsEmpty() ? tempTableName : GetBaseTableNameRec(baseTableName);
    }

    // --------------------------------------------------------
    public string GetTempTableName(string baseTableName) {
      // Unlike GetBaseTableName there is no fallback, so the result is whatever GetValue gives for
      // an unknown name.
      return _baseTableNames.GetValue(baseTableName);
    }

    // --------------------------------------------------------
    public System.Collections.ICollection GetTempTableNames() {
      // Returns the live key collection, not a copy. Calling Add or Remove while enumerating it
      // makes the enumeration throw.
      return _tempTableNames.Keys;
    }

    // --------------------------------------------------------
    public System.Collections.ICollection GetBaseTableNames() {
      return _baseTableNames.Keys;
    }

    // --------------------------------------------------------
    public bool ContainsBaseTable(string baseTableName) {
      // Lookup is case-insensitive, so "Roads" and "ROADS" count as the same base table.
      return _baseTableNames.ContainsKey(baseTableName);
    }

    // --------------------------------------------------------
    public bool ContainsTempTable(string tempTableName) {
      return _tempTableNames.ContainsKey(tempTableName);
    }

  } // end of class SelectionNameManager
    // ====================================================================================
} // end of namespace CynoDor.Gis
