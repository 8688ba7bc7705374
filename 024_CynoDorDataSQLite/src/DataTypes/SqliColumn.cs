using System;
using CynoDor.Contracts.Data;

namespace CynoDor.Data.SQLite.DataTypes
{
	/// <summary>
	/// A column of a SQLite table: the declared type (DataType, e.g. "VARCHAR") gives the
	/// .NET Type; the FDO type of fdo_columns, where the database has that table, is DataType2.
	/// </summary>
	public class SqliColumn : IColumn
	{
		/// <summary>
		/// The codes of fdo_columns.fdo_data_type (as SqliTableCreator writes them).
		/// </summary>
		public enum SqliDataType
		{
			dtBoolean = Contracts.FdoDataType.dtBoolean,
			dtDateTime = Contracts.FdoDataType.dtDateTime,
			dtDecimal = Contracts.FdoDataType.dtDecimal,
			dtI32 = Contracts.FdoDataType.dtI32,
			dtDouble = Contracts.FdoDataType.dtDouble,
			dtString = Contracts.FdoDataType.dtString
		}

		private string _dataType;

		public SqliColumn() : this("")
		{
		}

		public SqliColumn(string name) : this(name, name)
		{
		}

		public SqliColumn(string name, string displayName)
		{
			Name = name;
			DisplayName = displayName;
			DefaultOrder = -1;
		}

		public string Name { get; set; }
		public string DisplayName { get; set; }

		/// <summary>
		/// Setting the declared type name (as the reader's schema gives it, without a size) sets
		/// Type and Searchable.
		/// </summary>
		public string DataType
		{
			get => _dataType;
			set
			{
				_dataType = value;
				var typeName = (value ?? "").Trim().ToLower();
				Searchable = true;
				switch (typeName)
				{
					case "boolean":
					case "bool":
						Type = typeof(bool);
						break;
					case "smallint":
						Type = typeof(short);
						break;
					case "int":
					case "integer":
					case "bigint":
						Type = typeof(long);
						break;
					case "real":
					case "float":
					case "double":
						Type = typeof(double);
						break;
					case "decimal":
					case "numeric":
						Type = typeof(decimal);
						break;
					case "date":
					case "datetime":
					case "timestamp":
						Type = typeof(DateTime);
						break;
					case "char":
					case "character":
					case "varchar":
					case "character varying":
					case "text":
						Type = typeof(string);
						break;
					default:
						// BLOB and types SQLite does not name (e.g. geometry) are not searched.
						Type = typeof(object);
						Searchable = false;
						break;
				}
			}
		}

		public SqliDataType DataType2 { get; set; }
		public Type Type { get; set; }
		public int DataTypeLength { get; set; }
		public int DataTypeDecimalplaces { get; set; }
		public int DefaultOrder { get; set; }
		public bool IsPrimaryKey { get; set; }
		public string Format { get; set; }
		public bool Searchable { get; set; }

		public override string ToString()
		{
			return DisplayName;
		}

		public bool Equals(IColumn col)
		{
			return col != null && col.Name == Name;
		}

		public bool Equals(string col)
		{
			return col == Name;
		}

		public override bool Equals(object obj)
		{
			if (obj is string s) return Equals(s);
			return obj is IColumn column && Equals(column);
		}

		public override int GetHashCode()
		{
			return Name == null ? 0 : Name.GetHashCode();
		}
	}
}
