/*
 * Builds and runs a PostgreSQL CREATE TABLE statement from a DataTable's columns and primary key.
 * CreateFromDataTable fills in the default schema when none is set, gets the SQL text from
 * GetCreateFromDataTableSql and executes it on Connection. Each column's .NET type is turned into
 * a PostgreSQL type name by SqlGetType.
 */
using System;
using System.Data;
using System.Linq;
using Npgsql;

namespace CynoDor.Data.PostgreSQL
{
	internal class PgTableCreator
	{
		public NpgsqlConnection Connection { get; set; }
		public NpgsqlTransaction Transaction { get; set; }
		public string DestinationTableName { get; set; }
		public string DestinationTableSchema { get; set; }

		public int CreateFromDataTable(DataTable table)
		{
			if(DestinationTableSchema.IsEmpty())
				DestinationTableSchema = DefaultSchema();
			
			int rowsAffected;

			string createSql = GetCreateFromDataTableSql(DestinationTableName, DestinationTableSchema, table);

			using (var cmd = new NpgsqlCommand(createSql, Connection))
			{
				// A transaction whose Connection is null is not attached, so the command then runs
				// outside it.
				if (Transaction.IsNotNull() && Transaction.Connection.IsNotNull())
					cmd.Transaction = Transaction;

				rowsAffected = cmd.ExecuteNonQuery();
			}

			return rowsAffected;
		}

		public string DefaultSchema()
		{
			return PgDatabase.DefaultSchemaName;
		}

		public static string GetCreateFromDataTableSql(string tableName, string tableSchema, DataTable table)
		{
			string cols = table.Columns.Cast<DataColumn>()
				.Select(
				c => String.Format("{0} {1}",
						c.ColumnName.Quote(@"""", @""""),
						SqlGetType(c)
						)
				)
				.ToList()
				.Join(",");

			string primaryKey = String.Empty;
			if (table.PrimaryKey.Any())
				primaryKey = String.Format(", PRIMARY KEY({0})",
					table.PrimaryKey.Select(c => c.ColumnName.Quote(@"""", @""""))
						.ToList()
						.Join(","));

			// The schema goes in unquoted. For example, schema public, table Orders with Id
			// (Int32) and Name (String, MaxLength 50) and Id as key gives CREATE TABLE
			// public."Orders" ("Id" integer,"Name" character varying (50), PRIMARY KEY("Id")).
			return String.Format("CREATE TABLE {0}.{1} ({2}{3})", tableSchema, tableName.Quote("\"", "\""), cols, primaryKey);
		}

		public static string SqlGetType(DataColumn column)
		{
			// Decimals always get precision 10 and scale 2. A MaxLength of -1, the DataColumn
			// default, yields an unbounded type.
			return SqlGetType(column.DataType.ToString(), column.MaxLength, 10, 2);
		}

		public static string SqlGetType(string dataTypeFullName, int columnSize, int numericPrecision, int numericDecimalPlaces)
		{
			// Type.GetType returns null for names it cannot resolve, and GetTypeCode(null) is
			// TypeCode.Empty, so such names reach the default branch.
			switch (Type.GetTypeCode(Type.GetType(dataTypeFullName)))
			{
				case TypeCode.Byte:
					return "smallint";
				case TypeCode.Boolean:
					return "boolean";
				case TypeCode.Char:
					if (columnSize <= 0)
						return "character";
					return String.Format("character ({0})", columnSize);
				case TypeCode.String:
					if (columnSize <= 0)
						return "character varying";
					return string.Format("character varying ({0})", columnSize);
				case TypeCode.Decimal:
					if (numericDecimalPlaces <= 0 && numericPrecision <= 0)
						return "numeric";
					return String.Format("numeric ({0}, {1})", numericPrecision, numericDecimalPlaces);
				case TypeCode.Single:
					return "real";
				case TypeCode.DateTime:
					return "timestamp";
				case TypeCode.Int16:
				case TypeCode.UInt16:
				case TypeCode.Int32:
					return "integer";
				// UInt32 exceeds integer's range and UInt64 exceeds bigint's range, hence the
				// wider types.
				case TypeCode.UInt32:
				case TypeCode.Int64:
					return "bigint";
				case TypeCode.UInt64:
					return "numeric";
				case TypeCode.Double:
					return "double precision";
				default:
					switch (dataTypeFullName.ToLower())
					{
						case "system.xml.linq.xelement":
							return "xml";
						case "guid":
						case "system.guid":
							return "uuid";
						case "system.byte[]":
							return "bytea";
						case "system.timespan":
							return "interval";
						default:
							// Unrecognised names pass through unchanged, so a PostgreSQL type name
							// can be supplied directly.
							return dataTypeFullName;
					}
			}
		}
	}
}
