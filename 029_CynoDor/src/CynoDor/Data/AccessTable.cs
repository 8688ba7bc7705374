/*
 * Holds a table's name, schema and raw type text, and derives a table kind and a display label
 * from that text; TableTypeDescription depends on TableType, which reads TableTypeName.
 */
using Microsoft.VisualBasic;


namespace CynoDor.Data
{
	[System.Runtime.InteropServices.ComVisible(false)]
	public class AccessTable: ITable
	{
		private string _Name;
		private string _Schema;
		private string _TableTypeName;


		public string Name {
			get { return _Name; }
			set { _Name = value; }
		}

		public string Schema {
			get { return _Schema; }
			set { _Schema = value; }
		}

		public string TableTypeName {
			get { return _TableTypeName; }
			set { _TableTypeName = value; }
		}

		/// <summary>
		/// Only the exact, case-sensitive texts "BASE TABLE" and "VIEW" are recognised; null or any
		/// other text gives Unknown.
		/// </summary>
		public DbTableType TableType {
			get {
				switch (TableTypeName) {
                    case "BASE TABLE":
                        return DbTableType.Table;
                    case "VIEW":
                        return DbTableType.View;
                    default:
                        return DbTableType.Unknown;
				}
			}
		}

		/// <summary>
		/// Goes through TableType, so an unrecognised TableTypeName yields the default label.
		/// </summary>
		public string TableTypeDescription {
			get {
				switch (TableType) {
				case DbTableType.Table:
					return "Access Tabelle";
				case DbTableType.View:
					return "Access Sicht";
				default:
					return "Access Unbekannt";
				}
			}
		}
		
		public override string ToString()
		{
			return Name;
		}
	}
}
