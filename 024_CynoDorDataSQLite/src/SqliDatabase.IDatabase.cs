using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SQLite;
using System.Linq;

using CynoDor.Contracts.Data;
using CynoDor.Contracts.Gis;
using CynoDor.Extensions;
using CynoDor.Data.SQLite.DataTypes;

namespace CynoDor.Data.SQLite
{
	/// <summary>
	/// The IDatabase members SqliDatabase.cs does not hold, in the SQLite dialect.
	/// </summary>
	public partial class SqliDatabase
	{
		#region Schema Abfragen

		public bool ColumnExists(string tableName, string columnName, string schema = "")
		{
			return GetColumns(tableName).Any(c => c.Name.IsEqual(columnName, true));
		}

		public string GetColumnDataType(string tableName, string columnName, string schema = "")
		{
			return GetColumns(tableName).FirstOrDefault(c => c.Name.IsEqual(columnName, true))?.DataType;
		}

		public List<string> GetColumnList(string tableName, string schema = "")
		{
			return GetColumns(tableName).Select(c => c.Name).ToList();
		}

		public List<string> GetPrimaryKeyColumnNames(string tableName, string schema = "")
		{
			return GetColumns(tableName).Where(c => c.IsPrimaryKey).Select(c => c.Name).ToList();
		}

		public List<string> GetPrimaryKeyColumnNames(IIndexInfo indexInfo)
		{
			return indexInfo == null || string.IsNullOrEmpty(indexInfo.TableName) ? null : GetPrimaryKeyColumnNames(indexInfo.TableName);
		}

		public string GetTableTypeDescription(string tableName, string schema = "")
		{
			return GetTables(true).FirstOrDefault(t => t.Name.IsEqual(tableName, true))?.TableTypeDescription;
		}

		/// <summary>
		/// SQLite keeps all tables in one file: the size given is that of the file.
		/// </summary>
		public string GetTableSize(string tableName, string schema = "")
		{
			return $"{new System.IO.FileInfo(DbSettings.Database).Length / 1024} KB";
		}

		public string DefaultSchema()
		{
			return "";
		}

		#endregion

		#region Abfragen

		public List<string> GetList(string query)
		{
			return GetList(query, CommandType.Text, null);
		}

		/// <summary>
		/// Die Werte der ersten Spalte als Text.
		/// </summary>
		public List<string> GetList(string cmdText, CommandType cmdTyp, List<IDatabase.DataParameter> @params)
		{
			return GetEnumerable(cmdText, cmdTyp, @params).Select(v => v.ToString()).ToList();
		}

		public IEnumerable<object> GetEnumerable(string query)
		{
			return GetEnumerable(query, CommandType.Text, null);
		}

		/// <summary>
		/// Die Werte der ersten Spalte; NULL wird übersprungen.
		/// </summary>
		public IEnumerable<object> GetEnumerable(string cmdText, CommandType cmdTyp, List<IDatabase.DataParameter> @params)
		{
			OpenConnection();
			try
			{
				using (var sqlCommand = new SQLiteCommand(cmdText, Connection))
				{
					sqlCommand.CommandType = cmdTyp;
					sqlCommand.Transaction = _transaction;
					if (@params != null)
					{
						foreach (var param in @params)
						{
							sqlCommand.Parameters.AddWithValue(param.Name, param.Value);
						}
					}

					using (var reader = sqlCommand.ExecuteReader())
					{
						while (reader.Read())
						{
							if (!reader.IsDBNull(0)) yield return reader[0];
						}
					}
				}
			}
			finally
			{
				CloseConnection();
			}
		}

		#endregion

		#region SQL

		public string Hq(string value)
		{
			return value.Replace("'", "''").Quote("'", "'");
		}

		public string HandleDate(string value)
		{
			return value.Quote("'", "'");
		}

		public string CreateSqlValue(string tableName, string colName, string val)
		{
			throw new NotSupportedException();
		}

		/// <summary>
		/// Der SQLite-Ausdruck; die Argumente sind bereits SQL (gequotet).
		/// </summary>
		public string GetExpression(IGisData.DbExpression expression, params string[] arguments)
		{
			switch (expression)
			{
				case IGisData.DbExpression.Len:
					return $"length({arguments[0]})";
				case IGisData.DbExpression.Year:
					return $"CAST(strftime('%Y', {arguments[0]}) AS INTEGER)";
				case IGisData.DbExpression.Month:
					return $"CAST(strftime('%m', {arguments[0]}) AS INTEGER)";
				case IGisData.DbExpression.Day:
					return $"CAST(strftime('%d', {arguments[0]}) AS INTEGER)";
				case IGisData.DbExpression.IsNull:
					return $"ifnull({arguments[0]}, {arguments[1]})";
				case IGisData.DbExpression.ConvertToDate:
					return $"date({arguments[0]})";
				case IGisData.DbExpression.ConvertToInt:
					return $"CAST({arguments[0]} AS INTEGER)";
				case IGisData.DbExpression.ConvertToXml:
				case IGisData.DbExpression.ConvertToVarchar:
					return $"CAST({arguments[0]} AS TEXT)";
				case IGisData.DbExpression.Concat:
					return arguments.Join(" || ");
				case IGisData.DbExpression.BoolTrue:
					return "1";
				case IGisData.DbExpression.BoolFalse:
					return "0";
				case IGisData.DbExpression.ConvertToGeom:
				case IGisData.DbExpression.ConvertWktToGeom:
				case IGisData.DbExpression.ConvertGeomToWkt:
				case IGisData.DbExpression.Srid:
					throw new NotSupportedException($"{expression} wird von SQLite nicht unterstützt.");
				default:
					// Max, Min: eine Funktion gleichen Namens.
					return $"{expression}({arguments[0]})";
			}
		}

		#endregion

		#region Tabellen Überarbeiten / Erstellen

		public void CreateTable(DataTable table)
		{
			var colList = new List<string>();
			CreateTable(table, ref colList);
		}

		/// <summary>
		/// Erstellt die Tabelle table.TableName mit den Spalten der DataTable (ohne Inhalt);
		/// colList erhält die Spaltennamen.
		/// </summary>
		public void CreateTable(DataTable table, ref List<string> colList)
		{
			OpenConnection();
			try
			{
				new SqliTableCreator { Connection = Connection, DestinationTableName = table.TableName, Transaction = _transaction }.CreateFromDataTable(table);
				colList = table.Columns.Cast<DataColumn>().Select(c => c.ColumnName).ToList();
			}
			finally
			{
				CloseConnection();
			}
		}

		public void CreateView(IViewInfo viewInfo)
		{
			if (string.IsNullOrEmpty(viewInfo.ViewName) || string.IsNullOrEmpty(viewInfo.ViewSql))
			{
				return;
			}

			DropView(viewInfo);
			ExecuteNonQuery("CREATE VIEW " + HandleTableName(viewInfo.ViewSchema, viewInfo.ViewName) + " AS " + viewInfo.ViewSql);
		}

		public void DropIndex(IIndexInfo indexInfo)
		{
			//Sqli erstellt index immer automatisch
		}

		public bool RelationShipExists(IRelationShipInfo relInfo)
		{
			//Sqli erstellt relation immer automatisch
			return true;
		}

		public void DropRelationShip(IRelationShipInfo relInfo)
		{
			//Sqli erstellt relation immer automatisch
		}

		public void DropRelationShip(List<IRelationShipInfo> relInfos)
		{
			//Sqli erstellt relation immer automatisch
		}

		public void CreateStoredProcedure(IStoredProcedureInfo procInfo)
		{
			throw new NotSupportedException("SQLite kennt keine Stored Procedures.");
		}

		public void DropStoredProcedure(IStoredProcedureInfo procInfo)
		{
			throw new NotSupportedException("SQLite kennt keine Stored Procedures.");
		}

		public void CreateFunction(IFunctionInfo info)
		{
			throw new NotSupportedException("SQLite kennt keine Funktionen in SQL.");
		}

		public void DropFunction(IFunctionInfo info)
		{
			throw new NotSupportedException("SQLite kennt keine Funktionen in SQL.");
		}

		#endregion
	}
}
