/*
 * Describes one Access table or view by name, schema and raw type name, and derives a type enum
 * and a German label from that raw name.
 */
using System.Runtime.InteropServices;
using CynoDor.Contracts.Data;
using Microsoft.VisualBasic.CompilerServices;

namespace CynoDor.Data.Access;

[ComVisible(false)]
public class AccTable : ITable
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
    /// CompareString with false compares ordinally, so only an exact "BASE TABLE" or "VIEW" maps to
    /// Table or View; "base table", null or any other text gives Unknown.
    /// </summary>
    public DbTableType TableType
    {
        get
        {
            var result = TableTypeName;

            if (Operators.CompareString(result, "BASE TABLE", false) == 0)
                return DbTableType.Table;
            if (Operators.CompareString(result, "VIEW", false) == 0)
                return DbTableType.View;
            return DbTableType.Unknown;
        }
    }

    /// <summary>
    /// Builds on TableType, so any raw name that is not an exact match yields the Unknown label.
    /// </summary>
    public string TableTypeDescription
    {
        get
        {
            var result = TableType;

            switch (result)
            {
                case DbTableType.Table:
                    return "Access Tabelle";
                case DbTableType.View:
                    return "Access Sicht";
                default:
                    return "Access Unbekannt";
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
