/*
 * Records the storage kind of each base table and resolves the kind for temporary tables derived
 * from them. Kinds live in a Hashtable keyed by base table name. A lookup that finds nothing
 * returns a default kind fixed at construction. Temporary names are turned into base names through
 * the inherited name lookups before the kind is read. Remove clears both this map and the
 * inherited entry.
 */
using System.Linq;
using CynoDor.Gis;
using IGisData;

namespace CynoDor.Gis
{
    [System.Runtime.InteropServices.ComVisible(false)]
	public class TableNameManager : SelectionNameManager
	{

        private readonly System.Collections.Hashtable _baseTableTypes;
        private readonly ITable.TableType _defaultTableType;

		/// <summary>
		/// The default map compares names case-insensitively under the current culture; a supplied
		/// hashtable keeps whatever comparer it was built with.
		/// </summary>
		public TableNameManager() : this(new System.Collections.Hashtable(System.StringComparer.CurrentCultureIgnoreCase))
		{
		}

		public TableNameManager(System.Collections.Hashtable hashtable)
		{
			_baseTableTypes = hashtable;
			_defaultTableType = ITable.TableType.MapInfo;
		}

        public TableNameManager(System.Collections.Hashtable hashtable, ITable.TableType type)
		{
			_baseTableTypes = hashtable;
			_defaultTableType = type;
		}

		/// <summary>
		/// A null name is ignored, and an existing entry is overwritten, so re-adding a name
		/// replaces its kind.
		/// </summary>
		public void AddBaseTableType(string baseTableName, ITable.TableType baseTableType)
		{
			if (baseTableName != null)
			{
				if (!(_baseTableTypes.ContainsKey(baseTableName)))
				{
					_baseTableTypes.Add(baseTableName, baseTableType);
				}
				else
				{
					_baseTableTypes[baseTableName] = baseTableType;
				}
			}
		}

		/// <summary>
		/// Names that IsEmpty rejects are skipped, so neither map is touched for them.
		/// </summary>
		public void Remove(string tempTableName)
		{
            if (!StringExtensions.IsEmpty(tempTableName))
            {
			    _baseTableTypes.Remove(tempTableName);
                base.Remove(tempTableName);
            }
		}

		public ITable.TableType GetBaseTableType(string baseTableName)
		{
            ITable.TableType result;

			// The Hashtable indexer yields null for a missing key, so an unregistered name also
			// returns the default kind.
			if ((baseTableName != null) && (_baseTableTypes[baseTableName] != null))
			{
                result = (ITable.TableType)_baseTableTypes[baseTableName];
			}
			else
			{
                result = _defaultTableType;
			}

            return result;
		}
		/// <summary>
		/// A name the base class already knows as a base table is used directly; otherwise it is
		/// first mapped to its base name.
		/// </summary>
		public ITable.TableType GetTempTableType(string tempTableName)
		{
			string baseTableName;

			if (ContainsBaseTable(tempTableName))
			{
				baseTableName = tempTableName;
			}
			else
			{
				baseTableName = GetBaseTableName(tempTableName);
			}

			// If that name is still unregistered, exactly one more base-name step is taken; deeper
			// chains are not followed.
			if (!(_baseTableTypes.ContainsKey(baseTableName)))
			{
				baseTableName = GetBaseTableName(baseTableName);
			}

			// A name still missing reads as null here and gets the default kind.
			if (_baseTableTypes[baseTableName] == null)
			{
				return _defaultTableType;
			}
			else
			{
                return (ITable.TableType)_baseTableTypes[baseTableName];
			}
		}

		public bool IsBaseTable(string tableName)
		{
			if (_baseTableTypes.Contains(tableName))
			{
				return true;
			}
			else
			{
				return false;
			}
		}
    }
}
