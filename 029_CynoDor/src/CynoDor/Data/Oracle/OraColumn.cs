/*
 * Describes one Oracle column. Whenever its DataType is assigned, it derives the .NET Type,
 * display format and searchability from the type name together with the length and decimal places
 * already stored. Equality and hashing go by Name alone, compared case-sensitively, so a column
 * also equals a plain string holding its name.
 */
using System;
using System.Runtime.InteropServices;
using CynoDor.Contracts.Data;
using CynoDor.GlobalObjects.Tools.Extensions;
using Microsoft.VisualBasic.CompilerServices;

namespace CynoDor.Data.Oracle;

[ComVisible(false)]
public class OraColumn : IColumn
{
    private string _Name;
    private string _DisplayName;
    private string _dataType;
    private Type _Type;
    private int _DataTypeLength;
    private int _DataTypeDecimalplaces;
    private int _DefaultOrder;
    private bool _IsPrimaryKey;
    private string _Format;
    private bool _Searchable;

    #region Properties

    public string Name
    {
        get => _Name;
        set => _Name = value;
    }

    public string DisplayName
    {
        get => _DisplayName;
        set => _DisplayName = value;
    }

    public string DataType
    {
        get => _dataType;
        // The setter runs GetFormat, which reads DataTypeLength and DataTypeDecimalplaces as they
        // stand at that moment; set those two first, or a NUMBER column is classified from earlier
        // values.
        set
        {
            _dataType = value;
            GetFormat();
        }
    }

    public Type Type
    {
        get => _Type;
        set => _Type = value;
    }

    public int DataTypeLength
    {
        get => _DataTypeLength;
        set => _DataTypeLength = value;
    }

    public int DataTypeDecimalplaces
    {
        get => _DataTypeDecimalplaces;
        set => _DataTypeDecimalplaces = value;
    }

    public int DefaultOrder
    {
        get => _DefaultOrder;
        set => _DefaultOrder = value;
    }

    public bool IsPrimaryKey
    {
        get => _IsPrimaryKey;
        set => _IsPrimaryKey = value;
    }

    /// <summary>
    /// Only the date branches of GetFormat assign this; other types leave whatever was stored
    /// before.
    /// </summary>
    public string Format
    {
        get => _Format;
        set => _Format = value;
    }

    public bool Searchable
    {
        get => _Searchable;
        set => _Searchable = value;
    }

    #endregion

    #region Constructors

    /// <summary>
    /// Chains to an empty name and display name; every constructor ends by setting DefaultOrder to
    /// -1.
    /// </summary>
    public OraColumn() : this("")
    {
    }

    /// <summary>
    /// The name doubles as the display name, so ToString shows it until DisplayName is changed.
    /// </summary>
    public OraColumn(string pName) : this(pName, pName)
    {
    }

    public OraColumn(string pName, string pDisplayName)
    {
        Name = pName;
        DisplayName = pDisplayName;
        DefaultOrder = -1;
    }

    #endregion

    #region Methods

    public override string ToString()
    {
        return DisplayName;
    }


    public bool Equals(IColumn col)
    {
        // Returns false on null, true for the same instance, and otherwise compares names
        // ordinally, so "ID" and "id" differ.
        return !ObjectExtensions.IsNull(col) && (ReferenceEquals(this, col) || Operators.CompareString(col.Name, Name, false) == 0);
    }

    public bool Equals(string col)
    {
        return Operators.CompareString(col, Name, false) == 0;
    }

    #endregion

    #region Overrides

    public override bool Equals(object obj)
    {
        // A string argument is compared with Name; anything else is cast to OraColumn, so other
        // IColumn types become null and compare false.
        return obj == null ? false : obj is string ? Equals(Conversions.ToString(obj)) : Equals(obj as OraColumn);
    }

    /// <summary>
    /// Hashing the name matches the name-based Equals; a null name hashes like an empty one.
    /// </summary>
    public override int GetHashCode() => (Name ?? "").GetHashCode();

    #endregion

    #region Helper

    private void GetFormat()
    {
        // Lower-casing makes the type match case-insensitive, so "NUMBER" and "number" take the
        // same branch.
        var str = DataType.ToLower();
        if (Operators.CompareString(str, "date", false) == 0)
        {
            Type = typeof(DateTime);
            Format = "{0:d}";
            Searchable = true;
            return;
        }

        if (Operators.CompareString(str, "datetime", false) == 0 || Operators.CompareString(str, "datetime2", false) == 0)
        {
            Type = typeof(DateTime);
            Format = "{0:G}";
            Searchable = true;
            return;
        }

        else if (Operators.CompareString(str, "number", false) == 0)
        {
            // A NUMBER with decimal places becomes decimal; otherwise the length picks the type,
            // e.g. length 10 gives int, 19 gives long, and 1 is read as bool.
            if (DataTypeDecimalplaces.IsNotEmpty())
            {
                Type = typeof(decimal);
                Searchable = true;
                return;
            }

            switch (DataTypeLength)
            {
                case 1:
                    Type = typeof(bool);
                    Searchable = true;
                    break;

                case 3:
                    Type = typeof(byte);
                    Searchable = true;
                    break;

                case 6:
                    Type = typeof(short);
                    Searchable = true;
                    break;

                case 10:
                    Type = typeof(int);
                    Searchable = true;
                    break;

                case 19:
                    Type = typeof(long);
                    Searchable = true;
                    break;
            }

            // Lengths other than 1, 3, 6, 10 and 19 return without touching Type or Searchable, so
            // those keep their earlier values.
            return;
        }

        else if (Operators.CompareString(str, "decimal", false) == 0 || Operators.CompareString(str, "numeric", false) == 0)
        {
            Type = typeof(decimal);
            Searchable = true;
            return;
        }

        else if (Operators.CompareString(str, "float", false) == 0)
        {
            Type = typeof(double);
            Searchable = true;
            return;
        }

        else if (Operators.CompareString(str, "int", false) == 0 || Operators.CompareString(str, "smallint", false) == 0 || Operators.CompareString(str, "integer", false) == 0 || Operators.CompareString(str, "bigint", false) == 0)
        {
            Type = typeof(int);
            Searchable = true;
            return;
        }

        else if (Operators.CompareString(str, "varchar2", false) == 0 || Operators.CompareString(str, "char", false) == 0 || Operators.CompareString(str, "varchar", false) == 0 || Operators.CompareString(str, "nchar", false) == 0 || Operators.CompareString(str, "nvarchar", false) == 0 || Operators.CompareString(str, "nvarchar2", false) == 0)
        {
            Type = typeof(string);
            Searchable = true;
            return;
        }

        else if (Operators.CompareString(str, "sdo_geometry", false) == 0 || Operators.CompareString(str, "geometry", false) == 0 || Operators.CompareString(str, "geography", false) == 0 || Operators.CompareString(str, "st_annotation_text", false) == 0)
        {
            // Spatial and annotation types are carried as strings but marked not searchable.
            Type = typeof(string);
            Searchable = false;
            return;
        }

        // Any unlisted type falls back to a non-searchable string.
        Type = typeof(string);
        Searchable = false;
    }

    #endregion
}
