using System.Collections.Generic;
using CynoDor.Contracts.Data;

namespace CynoDor.Data.SQLite.DataTypes
{
	/// <summary>
	/// Connection settings of a SQLite database: the path of its file and an optional password.
	/// A file database has no server and no user.
	/// </summary>
	public class SqliSettings : IDbSettings
	{
		public SqliSettings(string database) : this(database, null)
		{
		}

		public SqliSettings(string database, string password)
		{
			Database = database;
			Password = password;
			AdditionalParameters = new List<IDbSettings.DbParameter>();
		}

		public string Server => "";
		public string Database { get; }
		public string UserName => "";
		public string Password { get; }
		public bool IntegratedSecurity => false;
		public List<IDbSettings.DbParameter> AdditionalParameters { get; }

		/// <summary>
		/// Equal file paths give equal ids within one process.
		/// </summary>
		public int AutoId => GetHashCode();

		public override int GetHashCode()
		{
			return (Database ?? "").ToLowerInvariant().GetHashCode() & int.MaxValue;
		}
	}
}
