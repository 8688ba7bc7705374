/*
 * Builds Oracle CREATE TABLE statements from ADO.NET table descriptions and runs them on the
 * configured connection. There are two input paths. The Create overloads and GetCreateSql take a
 * schema table whose rows each describe one column (ColumnName, DataType and ColumnSize, plus
 * optional IsHidden, AllowDBNull and IsKey fields). CreateFromDataTable and
 * GetCreateFromDataTableSql take a plain DataTable and use its own columns and PrimaryKey. Both
 * paths turn .NET type names into Oracle column types through the SqlGetType overloads. Connection
 * and DestinationTableName must be set before executing; an empty DestinationTableSchema is filled
 * from the session's current schema and kept for later calls.
 */
using Devart.Data.Oracle;
using CynoDor.Contracts.Data;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace CynoDor.Data.Oracle
{
    [ComVisible(false)]
    public class OraTableCreator
    {
        private OracleConnection _Connection;

        private OracleTransaction _Transaction;

        private string _DestinationTableName;

        /// <summary>
        /// When left empty, this is replaced on the first Create or CreateFromDataTable call by the
        /// answer from DefaultSchema, and that value then stays for every later call on this
        /// instance.
        /// </summary>
        private string _DestinationTableSchema;

        public OracleConnection Connection
        {
            get
            {
                return this._Connection;
            }
            set
            {
                this._Connection = value;
            }
        }

        public OracleTransaction Transaction
        {
            get
            {
                return this._Transaction;
            }
            set
            {
                this._Transaction = value;
            }
        }

        public string DestinationTableName
        {
            get
            {
                return this._DestinationTableName;
            }
            set
            {
                this._DestinationTableName = value;
            }
        }

        public string DestinationTableSchema
        {
            get
            {
                return this._DestinationTableSchema;
            }
            set
            {
                this._DestinationTableSchema = value;
            }
        }

        public OraTableCreator()
        {
        }

        public OraTableCreator(OracleConnection pConnection)
        {
            this.Connection = pConnection;
        }

        public OraTableCreator(OracleConnection pConnection, OracleTransaction pTransaction)
        {
            this.Connection = pConnection;
            this.Transaction = pTransaction;
        }

        /// <summary>
        /// Zero keys gives an empty index array, which GetCreateSql treats as no explicit keys, so
        /// it falls back to the IsKey flags of the schema table.
        /// </summary>
        public int Create(DataTable dt)
        {
            return this.Create(dt, 0);
        }

        /// <summary>
        /// Builds the indexes 0 to numKeys-1, so the first numKeys rows of the schema table become
        /// the primary key, counted in row order with hidden rows included; numKeys 3 gives {0, 1,
        /// 2}. A negative count makes the array length negative, which throws OverflowException.
        /// </summary>
        public int Create(DataTable dt, int numKeys)
        {
            int[] values = new int[numKeys - 1 + 1];
            int num = numKeys - 1;
            int i = 0;
            while (i <= num)
            {
                values[i] = i;
                checked { ++i; }
            }
            return this.Create(dt, values);
        }

        /// <summary>
        /// primaryKeys holds row indexes into the schema table dt, not ordinals of columns in some
        /// data table.
        /// </summary>
        public int Create(DataTable dt, int[] primaryKeys)
        {
            if (this.DestinationTableSchema.IsEmpty())
            {
                this.DestinationTableSchema = this.DefaultSchema();
            }
            string cmdText = GetCreateSql(this.DestinationTableName, this.DestinationTableSchema, dt, primaryKeys);
            using (OracleCommand oracleCommand = new OracleCommand(cmdText, this.Connection))
            {
                // The transaction is attached only when it is set and still reports a connection;
                // otherwise the command is issued without a transaction object.
                if (this.Transaction != null && this.Transaction.Connection != null)
                {
                    oracleCommand.Transaction = this.Transaction;
                }
                return oracleCommand.ExecuteNonQuery();
            }
        }

        /// <summary>
        /// Unlike Create, this uses the DataTable's own columns and its PrimaryKey property instead
        /// of a schema table, and it never emits NOT NULL.
        /// </summary>
        public int CreateFromDataTable(DataTable table)
        {
            if (this.DestinationTableSchema.IsEmpty())
            {
                this.DestinationTableSchema = this.DefaultSchema();
            }
            string cmdText = GetCreateFromDataTableSql(this.DestinationTableName, this.DestinationTableSchema, table);
            using (OracleCommand oracleCommand = new OracleCommand(cmdText, this.Connection))
            {
                if (this.Transaction != null && this.Transaction.Connection != null)
                {
                    oracleCommand.Transaction = this.Transaction;
                }
                return oracleCommand.ExecuteNonQuery();
            }
        }

        /// <summary>
        /// Asks Oracle for the session's current schema through SYS_CONTEXT, joining Transaction
        /// when it is usable, so the table lands where unqualified names would resolve.
        /// </summary>
        public string DefaultSchema()
        {
            using (OracleCommand oracleCommand = new OracleCommand("SELECT SYS_CONTEXT('USERENV', 'CURRENT_SCHEMA') FROM DUAL", this.Connection))
            {
                if (this.Transaction != null && this.Transaction.Connection != null)
                {
                    oracleCommand.Transaction = this.Transaction;
                }
                return RuntimeHelpers.GetObjectValue(oracleCommand.ExecuteScalar()).ConvertToString("");
            }
        }

        /// <summary>
        /// Example: schema S, table T and one row with ID, System.Int32 and AllowDBNull false, with
        /// primaryKeys {0}, gives "CREATE TABLE S.T (\n\tID NUMBER(10) NOT NULL\n, CONSTRAINT T_PK
        /// PRIMARY KEY (ID) ENABLE\n)". Names are inserted into the SQL as given, without quoting.
        /// </summary>
        public static string GetCreateSql(string tableName, string tableSchema, DataTable table, int[] primaryKeys)
        {
            string text = string.Format("CREATE TABLE {0}.{1} ({2}", tableSchema, tableName, "\n");
            unchecked
            {
                IEnumerator enumerator = null;
                try
                {
                    enumerator = table.Rows.GetEnumerator();
                    while (enumerator.MoveNext())
                    {
                        DataRow dataRow = (DataRow)enumerator.Current;
                        // A row is skipped only when the schema table has an IsHidden column and
                        // that row's value is true.
                        if (!table.Columns.Contains("IsHidden") || !Conversions.ToBoolean(dataRow["IsHidden"]))
                        {
                            text = text + "\t" + dataRow["ColumnName"] + " " + OraTableCreator.SqlGetType(dataRow);
                            // NOT NULL is added only when an AllowDBNull column exists and says
                            // false; without that column every column stays nullable.
                            if (table.Columns.Contains("AllowDBNull") && !Conversions.ToBoolean(dataRow["AllowDBNull"]))
                            {
                                text += " NOT NULL";
                            }
                            text += ",\n";
                        }
                    }
                }
                finally
                {
                    if (enumerator is IDisposable)
                    {
                        (enumerator as IDisposable).Dispose();
                    }
                }
                // TrimEnd removes the whole trailing run of commas and line breaks left after the
                // last column, then a single line break is put back before the constraint or the
                // closing parenthesis.
                text = text.TrimEnd(new char[]
                {
                    ',',
                    '\n'
                }) + "\n";
                string text2 = string.Format(", CONSTRAINT {0}_PK PRIMARY KEY (", tableName);
                // flag decides whether the constraint clause is appended at all. Explicit indexes
                // set it, and in the fallback it is set only when IsKey produced at least one
                // name.
                bool flag = primaryKeys.IsNotEmpty<int>();
                if (flag)
                {
                    int[] array = primaryKeys;
                    for (int i = 0; i < array.Length; i = checked(i + 1))
                    {
                        int num = array[i];
                        // The indexes address table.Rows directly, so a hidden row can still be
                        // named as a key, and an index outside the row range throws.
                        text2 = text2 + table.Rows[num]["ColumnName"] + ", ";
                    }
                }
                else
                {
                    string text3 = OraTableCreator.GetPrimaryKeys(table).Join(", ");
                    text2 += text3;
                    flag = (text3.Length > 0);
                }
                // Removes the ", " left after the last explicit key name, then closes the column
                // list.
                text2 = text2.TrimEnd(new char[]
                {
                    ',',
                    ' ',
                    '\n'
                }) + ") ENABLE\n";
                if (flag)
                {
                    text += text2;
                }
                text += ")";
                return text;
            }
        }

        /// <summary>
        /// Example: columns A (string, MaxLength -1) and B (int) with PrimaryKey {A} give "CREATE
        /// TABLE S.T (" + NewLine + "A VARCHAR2(255),\nB NUMBER(10)" + NewLine + ", CONSTRAINT T_PK
        /// PRIMARY KEY (A) ENABLE)". The line breaks mix Environment.NewLine and "\n".
        /// </summary>
        public static string GetCreateFromDataTableSql(string tableName, string tableSchema, DataTable table)
        {
            string text = "";
            string text2 = "";
            IEnumerator enumerator = null;
            try
            {
                enumerator = table.Columns.GetEnumerator();
                while (enumerator.MoveNext())
                {
                    DataColumn dataColumn = (DataColumn)enumerator.Current;
                    text = string.Concat(new string[]
                    {
                        text,
                        dataColumn.ColumnName,
                        " ",
                        OraTableCreator.SqlGetType(dataColumn),
                        ",\n"
                    });
                }
            }
            finally
            {
                if (enumerator is IDisposable)
                {
                    (enumerator as IDisposable).Dispose();
                }
            }
            text = text.TrimEnd(new char[]
            {
                ',',
                '\n'
            });
            // Without a primary key, text2 stays empty and the statement ends right after the last
            // column.
            if (table.PrimaryKey.IsNotEmpty<DataColumn>())
            {
                text2 += string.Format(", CONSTRAINT {0}_PK PRIMARY KEY (", tableName);
                DataColumn[] primaryKey = table.PrimaryKey;
                for (int i = 0; i < primaryKey.Length; i = checked(i + 1))
                {
                    DataColumn dataColumn2 = primaryKey[i];
                    text2 = text2 + dataColumn2.ColumnName + ",";
                }
                text2 = text2.TrimEnd(new char[]
                {
                    ','
                }) + ") ENABLE";
            }
            return string.Format("CREATE TABLE {1}.{2} ({0}{3}{0}{4})", new object[]
            {
                Environment.NewLine,
                tableSchema,
                tableName,
                text,
                text2
            });
        }

        /// <summary>
        /// Returns the names of rows flagged IsKey, in row order; a schema table without an IsKey
        /// column yields an empty array.
        /// </summary>
        public static string[] GetPrimaryKeys(DataTable schema)
        {
            List<string> list = new List<string>();
            IEnumerator enumerator = null;
            try
            {
                enumerator = schema.Rows.GetEnumerator();
                while (enumerator.MoveNext())
                {
                    DataRow dataRow = (DataRow)enumerator.Current;
                    if (schema.Columns.Contains("IsKey") && Conversions.ToBoolean(dataRow["IsKey"]))
                    {
                        list.Add(dataRow["ColumnName"].ToString());
                    }
                }
            }
            finally
            {
                if (enumerator is IDisposable)
                {
                    (enumerator as IDisposable).Dispose();
                }
            }
            return list.ToArray();
        }

        /// <summary>
        /// The comparisons are ordinal and case-sensitive against full type names such as
        /// "System.Int32", and the first matching branch wins. Integer widths follow the largest
        /// decimal digit count: byte 3, short 6, int 10, long 19.
        /// </summary>
        public static string SqlGetType(string dataTypeFullName, int columnSize, int numericPrecision, int numericDecimalPlaces, bool uniCode, string meta)
        {
            string text = dataTypeFullName;
            string result;
            if (Operators.CompareString(text, typeof(Guid).FullName, false) == 0)
            {
                result = $"{"RAW"}({16})";
            }
            else if (Operators.CompareString(text, typeof(System.Xml.Linq.XElement).FullName, false) == 0 || Operators.CompareString(text, typeof(System.Xml.Linq.XDocument).FullName, false) == 0 || Operators.CompareString(text, typeof(System.Xml.XmlElement).FullName, false) == 0 || Operators.CompareString(text, typeof(System.Xml.XmlDocument).FullName, false) == 0)
            {
                result = "XMLTYPE";
            }
            else if (Operators.CompareString(text, typeof(string).FullName, false) == 0)
            {
                // Any columnSize up to 4000 yields VARCHAR2 or NVARCHAR2, and a negative size such
                // as -1 is written as 255; 5000 yields CLOB.
                if ((uniCode && columnSize <= 2000) || columnSize <= 4000)
                {
                    result = $"{((uniCode) ? "NVARCHAR2" : "VARCHAR2")}({((columnSize >= 0) ? columnSize.ToString() : "255")})";
                }
                else
                {
                    result = "CLOB";
                }
            }
            else if (Operators.CompareString(text, typeof(DateTime).FullName, false) == 0)
            {
                result = "DATE";
            }
            else if (Operators.CompareString(text, typeof(double).FullName, false) == 0 || Operators.CompareString(text, typeof(float).FullName, false) == 0)
            {
                result = "FLOAT";
            }
            else if (Operators.CompareString(text, typeof(decimal).FullName, false) == 0)
            {
                // Precision and scale come straight from the arguments; the DataColumn overload
                // always passes 10 and 2, giving NUMBER(10, 2).
                result = $"NUMBER({numericPrecision}, {numericDecimalPlaces})";
            }
            else if (Operators.CompareString(text, typeof(bool).FullName, false) == 0)
            {
                result = "Number (1)";
            }
            else if (Operators.CompareString(text, typeof(byte).FullName, false) == 0)
            {
                result = "NUMBER(3)";
            }
            else if (Operators.CompareString(text, typeof(short).FullName, false) == 0)
            {
                result = "NUMBER(6)";
            }
            else if (Operators.CompareString(text, typeof(short).FullName, false) == 0 || Operators.CompareString(text, typeof(int).FullName, false) == 0 || Operators.CompareString(text, typeof(int).FullName, false) == 0)
            {
                result = "NUMBER(10)";
            }
            else if (Operators.CompareString(text, typeof(long).FullName, false) == 0 || Operators.CompareString(text, typeof(long).FullName, false) == 0)
            {
                result = "NUMBER(19)";
            }
            else if (DataTypeNames.GeometryTypeFullNames.Contains(dataTypeFullName.ToLower()))
            {
                result = "SDO_GEOMETRY";
            }
            else
            {
                // An unrecognized type name is passed through verbatim as the column type in the
                // generated SQL.
                result = dataTypeFullName;
            }
            return result;
        }

        /// <summary>
        /// uniCode is always false here, so strings on this path become VARCHAR2 or CLOB, never
        /// NVARCHAR2.
        /// </summary>
        public static string SqlGetType(DataRow schemaRow)
        {
            // The fields are parsed from text, so a DBNull ColumnSize becomes "" and makes
            // int.Parse throw; a DBNull precision or scale is passed as 0.
            return OraTableCreator.SqlGetType(schemaRow["DataType"].ToString(), int.Parse(schemaRow["ColumnSize"].ToString()), schemaRow.IsNull("NumericPrecision") ? 0 : int.Parse(schemaRow["NumericPrecision"].ToString()), schemaRow.IsNull("NumericScale") ? 0 : int.Parse(schemaRow["NumericScale"].ToString()), false, "");
        }

        /// <summary>
        /// MaxLength serves as the size, so an unlimited string column (-1) becomes VARCHAR2(255);
        /// a decimal column always becomes NUMBER(10, 2).
        /// </summary>
        public static string SqlGetType(DataColumn column)
        {
            string meta = "";
            if (column.ExtendedProperties.ContainsKey("DataType"))
            {
                meta = column.ExtendedProperties["DataType"].ToString();
            }
            return OraTableCreator.SqlGetType(column.DataType.ToString(), column.MaxLength, 10, 2, false, meta);
        }
    }
}
