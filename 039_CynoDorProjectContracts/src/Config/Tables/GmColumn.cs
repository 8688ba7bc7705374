/*
 * Defines a typed DataTable whose constructor fixes a schema of string, boolean and integer
 * columns. The row-type overrides make every row it creates a GmMetaColumnRow, whose properties
 * read and write those columns by name. NewRow hands out these rows already cast to that type.
 */
using System;
using System.Data;
using CynoDor.Extensions;

namespace CynoDor.Project.Contracts.Config.Tables
{
    #region class GmColumn

    public class GmColumn : DataTable
    {
        public const string Name = "gmColumn";
        public const string ColTableId = "TableId";
        public const string ColTableName = "TableName";
        public const string ColColumnName = "ColumnName";
        public const string ColAlias = "Alias";
        public const string ColSearch = "Search";
        public const string ColSearchResult = "SearchResult";
        public const string ColFileCard = "FileCard";
        public const string ColEqualSearch = "EqualSearch";
        public const string ColSort = "Sort";

        #region InitClass
        public GmColumn()
        {
            // The string columns have a MaxLength, so assigning a longer string throws
            // ArgumentException.
            TableName = Name;
            Columns.Add(new DataColumn(ColTableId) { DataType = typeof(string), MaxLength = 40 });
            Columns.Add(new DataColumn(ColTableName) { DataType = typeof(string), MaxLength = 50 });
            Columns.Add(new DataColumn(ColColumnName) { DataType = typeof(string), MaxLength = 50 });
            Columns.Add(new DataColumn(ColAlias) { DataType = typeof(string), MaxLength = 50 });
            Columns.Add(new DataColumn(ColSearch) { DataType = typeof(bool) });
            Columns.Add(new DataColumn(ColSearchResult) { DataType = typeof(bool) });
            Columns.Add(new DataColumn(ColFileCard) { DataType = typeof(bool) });
            Columns.Add(new DataColumn(ColEqualSearch) { DataType = typeof(bool) });
            Columns.Add(new DataColumn(ColSort) { DataType = typeof(int) });
        }
        #endregion

        /// <summary>
        /// Hides the base NewRow instead of overriding it. Through a plain DataTable reference the
        /// result is typed as DataRow, though the object is still a GmMetaColumnRow. The cast holds
        /// only because NewRowFromBuilder returns that type.
        /// </summary>
        public new GmMetaColumnRow NewRow()
        {
            return (GmMetaColumnRow)base.NewRow();
        }
        /// <summary>
        /// Reports the row class that DataTable uses for arrays of rows, such as those returned by
        /// Select.
        /// </summary>
        protected override Type GetRowType()
        {
            return typeof(GmMetaColumnRow);
        }

        protected override DataRow NewRowFromBuilder(DataRowBuilder builder)
        {
            return new GmMetaColumnRow(builder);
        }

        public class GmMetaColumnRow : DataRow
        {
            internal GmMetaColumnRow(DataRowBuilder builder) : base(builder)
            {
            }

            #region Properties

            public string TableId
            {
                get { return this[ColTableId].ConvertToString(); }
                set { this[ColTableId] = value; }
            }

            public string TableName
            {
                get { return this[ColTableName].ConvertToString(); }
                set { this[ColTableName] = value; }
            }

            public string ColumnName
            {
                get { return this[ColColumnName].ConvertToString(); }
                set { this[ColColumnName] = value; }
            }

            public string Alias
            {
                get { return this[ColAlias].ConvertToString(); }
                set { this[ColAlias] = value; }
            }

            /// <summary>
            /// The bool and int getters use Convert, which throws InvalidCastException on DBNull.
            /// New rows start with DBNull in every column, so set these columns before reading
            /// them. The string getters use ConvertToString instead.
            /// </summary>
            public bool Search
            {
                get { return Convert.ToBoolean(this[ColSearch]); }
                set { this[ColSearch] = value; }
            }

            public bool SearchResult
            {
                get { return Convert.ToBoolean(this[ColSearchResult]); }
                set { this[ColSearchResult] = value; }
            }

            public bool FileCard
            {
                get { return Convert.ToBoolean(this[ColFileCard]); }
                set { this[ColFileCard] = value; }
            }

            public bool EqualSearch
            {
                get { return Convert.ToBoolean(this[ColEqualSearch]); }
                set { this[ColEqualSearch] = value; }
            }

            public int Sort
            {
                get { return Convert.ToInt32(this[ColSort]); }
                set { this[ColSort] = value; }
            }
            #endregion
        }
    }
    #endregion
}
