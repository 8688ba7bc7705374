using CynoDor.Contracts.Data;

namespace CynoDor.Data.SQLite.DataTypes
{
	/// <summary>
	/// A table or view of a SQLite database, as listed in sqlite_master.
	/// </summary>
	public class SqliTable : ITable
	{
		public string Name { get; set; }
		public string Schema { get; set; }

		/// <summary>
		/// The type text of sqlite_master: "table" or "view".
		/// </summary>
		public string TableTypeName { get; set; }

		public DbTableType TableType
		{
			get
			{
				switch (TableTypeName?.ToLower())
				{
					case "table":
						return DbTableType.Table;
					case "view":
						return DbTableType.View;
					default:
						return DbTableType.Unknown;
				}
			}
		}

		public string TableTypeDescription => TableType.GetEnumDescription();

		public override string ToString()
		{
			return Name;
		}
	}
}
