/*
 * Describes one Oracle table or view by name, schema and raw type name, and maps that raw name to
 * a type enum and a German label.
 */
using System.Runtime.InteropServices;
using CynoDor.Contracts.Data;
using Microsoft.VisualBasic.CompilerServices;

namespace CynoDor.Data.Oracle;

[ComVisible(false)]
public class OraTable : ITable
{
    private string _Name;
    private string _Schema;
    private string _TableTypeName;

    #region Properties

    public string Name
    {
        get => _Name;
        set => _Name = value;
    }

    public string Schema
    {
        get => _Schema;
        set => _Schema = value;
    }

    public string TableTypeName
    {
        get => _TableTypeName;
        set => _TableTypeName = value;
    }

    /// <summary>
    /// The ordinal comparison maps only an exact "BASE TABLE" or "VIEW"; lower-case text, null or
    /// any other value gives Unknown.
    /// </summary>
    public DbTableType TableType
    {
        get
        {
            string result = TableTypeName;

            if (Operators.CompareString(result, "BASE TABLE", false) == 0)
                return DbTableType.Table;
            if (Operators.CompareString(result, "VIEW", false) == 0)
                return DbTableType.View;
            return DbTableType.Unknown;
        }
    }

    /// <summary>
    /// Follows TableType, so any raw name without an exact match yields the Unknown label.
    /// </summary>
    public string TableTypeDescription
    {
        get
        {
            var result = TableType;

            switch (result)
            {
                case DbTableType.Table:
                    return "Oracle Tabelle";
                case DbTableType.View:
                    return "Oracle Sicht";
                default:
                    return "Oracle Unbekannt";
            }
        }
    }

    #endregion

    #region Methods

    public override string ToString()
    {
        return Name;
    }

    #endregion
}
