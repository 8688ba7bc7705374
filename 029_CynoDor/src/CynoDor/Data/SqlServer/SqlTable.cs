/*
 * Describes a SQL Server table or view by name, schema and raw type text. From that text it
 * derives a DbTableType and a German display label.
 */
using Microsoft.VisualBasic.CompilerServices;
using CynoDor.Contracts.Data;

namespace CynoDor.Data.SqlServer
{
    [System.Runtime.InteropServices.ComVisible(false)]
    public class SqlTable : ITable
    {
        private string _Name;
        private string _Schema;
        private string _TableTypeName;

        public SqlTable()
        {
        }

        public string Name
        {
            get
            {
                return _Name;
            }
            set
            {
                _Name = value;
            }
        }

        public string Schema
        {
            get
            {
                return _Schema;
            }
            set
            {
                _Schema = value;
            }
        }

        public string TableTypeName
        {
            get
            {
                return _TableTypeName;
            }
            set
            {
                _TableTypeName = value;
            }
        }

        public DbTableType TableType
        {
            get
            {
                string val = this.TableTypeName;
                string t = val;
                // The comparison is binary and case-sensitive and treats null as empty. Only the
                // exact strings "BASE TABLE" and "VIEW" are recognised, so "view" or a null type
                // gives Unknown.
                if (Operators.CompareString(t, "BASE TABLE", false) == 0)
                    return DbTableType.Table;
                else if (Operators.CompareString(t, "VIEW", false) == 0)
                    return DbTableType.View;
                else
                    return DbTableType.Unknown;
            }
        }

        public string TableTypeDescription
        {
            get
            {
                DbTableType tt = this.TableType;
                // The labels are in German, e.g. a VIEW yields "SQL Server Sicht", and anything
                // unrecognised yields "SQL Server Unbekannt".
                switch (tt)
                {
                    case DbTableType.Table:
                        return "SQL Server Tabelle";
                    case DbTableType.View:
                        return "SQL Server Sicht";
                    default:
                        return "SQL Server Unbekannt";
                }
            }
        }

        public override string ToString()
        {
            // Returns Name, which is null on a new instance until it is set.
            return Name;
        }
    }
}
