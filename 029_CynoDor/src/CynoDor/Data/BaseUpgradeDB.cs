/*
 * Brings a configuration database's schema up to the version the subclass reports, and does it
 * inside the constructor. The constructor snapshots the table list and reads the stored version.
 * If that version differs from CodeVersion, it checks the version table and then calls the
 * subclass's table, view and procedure checks in one transaction. Those checks are expected to use
 * CheckTable, CheckView and CheckStoredProcedure. The new version is written only after the commit
 * succeeds.
 */
using System.Linq;

namespace CynoDor.Data
{
	[global::System.Runtime.InteropServices.ComVisible(false)]
	public abstract class BaseUpgradeDB
	{
		public abstract void CheckConfigFormat();
		public abstract void CheckConfigTables();
		public abstract void CheckConfigViews();
		public abstract void CheckStoredProcedures();
		public abstract double CodeVersion { get; }
		public abstract string CodeType { get; }

		public const string ColMapinfoid = "MAPINFO_ID";
		private readonly global::System.Collections.Generic.IEnumerable<global::CynoDor.Contracts.Data.ITable> _tableList;
		private readonly global::CynoDor.Contracts.Data.IDatabase _configDB;
		/// <summary>
		/// Cached stored version; values of zero or less are re-read from the database on every
		/// get.
		/// </summary>
		private double _version;
		private readonly bool _isUpToDate;

		public global::CynoDor.Contracts.Data.IDatabase ConfigDB
		{
			get
			{
				return _configDB;
			}
		}

		public double Version
		{
			get
			{
				// An empty database always reports version 0, so any positive CodeVersion triggers
				// a full build.
				if(_tableList.Count() == 0)
				{
					_version = 0;
				}
				else if(_version <= 0)
				{
					_version = global::CynoDor.Data.Tables.GSysVersion.GetVersion(_configDB, CodeType);
				}
				return _version;
			}
			set
			{
				global::CynoDor.Data.Tables.GSysVersion.SetVersion(value, CodeType, _configDB);
				_version = value;
			}
		}

		public bool IsUpToDate
		{
			get
			{
				return _isUpToDate;
			}
		}

		public BaseUpgradeDB(global::CynoDor.Contracts.Data.IDatabase db, bool checkFormat, bool noUpgrade, bool ignoreNullable)
		{
			// Stays true only between BeginTransaction and CommitTransaction, so the finally block
			// rolls back exactly when a check threw mid-upgrade.
			bool scopeFlag = false;
			try
			{
				_configDB = db;
				_tableList = _configDB.GetTables("");
				if(_tableList.Count() == 0)
				{
					// Skips the format check on a database with no tables.
					checkFormat = false;
				}
				if(checkFormat)
				{
					this.CheckConfigFormat();
				}
				if(this.CodeVersion != Version)
				{
					if(noUpgrade)
					{
						// Decimal commas are replaced by dots, so a version of 2,5 prints as 2.5
						// in the message.
						throw new global::System.Data.DataException(db.DbSet.Database + ": " + string.Format("Die Konfigurationsdatenbank hat nicht das aktuelle Format (IST: {0}, SOLL: {1})! Wenden Sie sich an Ihren Administrator.", Version.ToString().Replace(",", "."), CodeVersion.ToString().Replace(",", ".")));
					}
					_configDB.BeginTransaction();
					scopeFlag = true;
					DataTools.TableInfo versionTabInfo = global::CynoDor.Data.Tables.GSysVersion.GetTableInfo();
					this.CheckTable(ref versionTabInfo, ignoreNullable);
					// These abstract overrides run before the subclass constructor body, so they
					// cannot rely on state that body sets.
					this.CheckConfigTables();
					this.CheckConfigViews();
					this.CheckStoredProcedures();
					_configDB.CommitTransaction();
					scopeFlag = false;
					// Written after the commit, outside the transaction.
					Version = this.CodeVersion;
				}
				// Any constructed instance has this set to true, because every other path throws.
				_isUpToDate = true;
			}
			finally
			{
				if(_configDB != null && scopeFlag)
				{
					_configDB.RollbackTransaction();
				}
			}
		}

		public void CheckTable(ref CynoDor.Data.DataTools.TableInfo sollTabInfo, bool ignoreNullable)
		{
			// Checks against the snapshot taken before the transaction, so a table created earlier
			// in this run still counts as absent.
			if(!TableExistsBeforeTransaction(sollTabInfo.TableName))
			{
                _configDB.CreateTable(sollTabInfo);
            }
			else
			{
				var configTabInfo = _configDB.GetTableInfo(sollTabInfo.TableName, "");
				// Only adds missing columns or alters differing ones; extra columns in the
				// database are left untouched.
				foreach(var column in sollTabInfo.ColumnInfos)
				{
					if(configTabInfo.ContainsColumn(column.ColumnName))
					{
						if(!configTabInfo.GetColumnInfo(column.ColumnName).Equals(column, ignoreNullable))
						{
							_configDB.AlterColumn(sollTabInfo.TableName, column, "");
						}
					}
					else
					{
						_configDB.AddColumn(sollTabInfo.TableName, column, "");
					}
				}
			}
			// The primary key is created only if missing, while other indexes, relationships and
			// triggers are always passed to their Create calls.
			if(!_configDB.IndexExists(sollTabInfo.PrimaryKey))
			{
				_configDB.CreateIndex(sollTabInfo.PrimaryKey);
			}
            foreach (var index in sollTabInfo.IndexInfos)
            {
                _configDB.CreateIndex(index);
            }

            foreach (var rs in sollTabInfo.RelationShipInfos)
            {
                _configDB.CreateRelationShip(rs);
            }

            foreach (var trig in sollTabInfo.TriggerInfos)
            {
                _configDB.CreateTrigger(trig);
            }
		}

		public void CheckView(CynoDor.Data.DataTools.ViewInfo viewInfo)
		{
			_configDB.CreateView(viewInfo);
		}

		public void CheckStoredProcedure(CynoDor.Data.DataTools.StoredProcedureInfo procInfo)
		{
			_configDB.CreateStoredProcedure(procInfo);
		}

        public bool TableExistsBeforeTransaction(string tableName)
		{
			// Matches names case-insensitively under the current culture.
			return _tableList.Any(tbl => tbl.Name.Equals(tableName, global::System.StringComparison.CurrentCultureIgnoreCase));
		}
	}
}
