/*
 * Defines a typed DataTable whose constructor fixes a schema of group and table identifiers,
 * names, order, boolean flags and integer settings, and makes its default view refuse edits. The
 * row-type overrides make each created row a GmGroupTableRow, whose properties map to these
 * columns by name. Rows are made through NewRow and then filled through those properties.
 */
using System;
using System.Data;
using CynoDor.Extensions;

namespace CynoDor.Project.Contracts.Config.Tables
{
    #region class GmGroupTable

    public class GmGroupTable : DataTable
    {
        public const string Name = "gmGroupTable";
        public const string ColGroupId = "GroupId";
        public const string ColGroupName = "GroupName";
        public const string ColTableId = "TableId";
        public const string ColTableName = "TableName";
        public const string ColTableSchema = "TableSchema";
        public const string ColTableBaseName = "TableBase";
        public const string ColTableOrder = "TableOrder";
        public const string ColTableHide = "TableHide";
        public const string ColTableOpen = "TableOpen";
        public const string ColTableRefresh = "TableRefresh";
        public const string ColTableDbPathId = "TableDbPathId";
        public const string ColApplicationName = "ApplicationName";
        public const string ColConfigFileName = "ConfigFileName";
        public const string ColCopyNewObject = "CopyNewObject";
        public const string ColUserStatus = "UserStatus";
        public const string ColAccessRight = "AccessRight";

        #region InitClass
        public GmGroupTable()
        {
            TableName = Name;
            // With AllowEdit false, editing a row through the DefaultView's DataRowView objects
            // throws a DataException. Rows changed directly through the properties below are not
            // affected by this setting.
            DefaultView.AllowEdit = false;
            Columns.Add(new DataColumn(ColGroupId) { DataType = typeof(string), MaxLength = 40 });
            Columns.Add(new DataColumn(ColGroupName) { DataType = typeof(string), MaxLength = 50 });
            Columns.Add(new DataColumn(ColTableId) { DataType = typeof(string), MaxLength = 40 });
            Columns.Add(new DataColumn(ColTableName) { DataType = typeof(string), MaxLength = 50 });
            Columns.Add(new DataColumn(ColTableSchema) { DataType = typeof(string), MaxLength = 40 });
            Columns.Add(new DataColumn(ColTableBaseName) { DataType = typeof(string), MaxLength = 50 });
            Columns.Add(new DataColumn(ColTableOrder) { DataType = typeof(int) });
            Columns.Add(new DataColumn(ColTableHide) { DataType = typeof(bool) });
            Columns.Add(new DataColumn(ColTableOpen) { DataType = typeof(bool) });
            Columns.Add(new DataColumn(ColTableRefresh) { DataType = typeof(bool) });
            // AllowDBNull is already true by default for every DataColumn, so the other columns
            // accept nulls as well.
            Columns.Add(new DataColumn(ColTableDbPathId) { DataType = typeof(string), MaxLength = 50, AllowDBNull = true });
            Columns.Add(new DataColumn(ColApplicationName) { DataType = typeof(string), MaxLength = 50 });
            Columns.Add(new DataColumn(ColConfigFileName) { DataType = typeof(string), MaxLength = 254 });
            Columns.Add(new DataColumn(ColCopyNewObject) { DataType = typeof(bool) });
            Columns.Add(new DataColumn(ColUserStatus) { DataType = typeof(int) });
            Columns.Add(new DataColumn(ColAccessRight) { DataType = typeof(int) });
        }
        #endregion

        /// <summary>
        /// Shadows the base NewRow. The cast succeeds because NewRowFromBuilder creates a
        /// GmGroupTableRow. Through a base DataTable reference, the same object comes back typed as
        /// DataRow.
        /// </summary>
        public new GmGroupTableRow NewRow()
        {
            return (GmGroupTableRow)(base.NewRow());
        }
        /// <summary>
        /// Reports the row class that DataTable uses for typed row arrays.
        /// </summary>
        protected override Type GetRowType()
        {
            return typeof(GmGroupTableRow);
        }

        protected override DataRow NewRowFromBuilder(DataRowBuilder builder)
        {
            return new GmGroupTableRow(builder);
        }

        public class GmGroupTableRow : DataRow
        {
            internal GmGroupTableRow(DataRowBuilder builder) : base(builder)
            {
            }

            #region Properties

            /// <summary>
            /// These string getters use Convert.ToString, which turns DBNull into an empty string.
            /// ConfigFileName is the only one that uses the ConvertToString extension instead.
            /// </summary>
            public string GroupId
            {
                get { return Convert.ToString(this[ColGroupId]); }
                set { this[ColGroupId] = value; }
            }
            public string GroupName
            {
                get { return Convert.ToString(this[ColGroupName]); }
                set { this[ColGroupName] = value; }
            }
            public string TableId
            {
                get { return Convert.ToString(this[ColTableId]); }
                set { this[ColTableId] = value; }
            }
            public string TableDbPathId
            {
                get { return Convert.ToString(this[ColTableDbPathId]); }
                set { this[ColTableDbPathId] = value; }
            }
            public string TableName
            {
                get { return Convert.ToString(this[ColTableName]); }
                set { this[ColTableName] = value; }
            }
            public string TableSchema
            {
                get { return Convert.ToString(this[ColTableSchema]); }
                set { this[ColTableSchema] = value; }
            }
            public string TableBaseName
            {
                get { return Convert.ToString(this[ColTableBaseName]); }
                set { this[ColTableBaseName] = value; }
            }
            /// <summary>
            /// Convert.ToInt32 and Convert.ToBoolean throw InvalidCastException on DBNull. New rows
            /// from NewRow start with DBNull in every column. So TableOrder, the flags, UserStatus
            /// and AccessRight must be assigned before they are read.
            /// </summary>
            public int TableOrder
            {
                get { return Convert.ToInt32(this[ColTableOrder]); }
                set { this[ColTableOrder] = value; }
            }
            public bool TableHide
            {
                get { return Convert.ToBoolean(this[ColTableHide]); }
                set { this[ColTableHide] = value; }
            }
            public bool TableOpen
            {
                get { return Convert.ToBoolean(this[ColTableOpen]); }
                set { this[ColTableOpen] = value; }
            }
            public bool TableRefresh
            {
                get { return Convert.ToBoolean(this[ColTableRefresh]); }
                set { this[ColTableRefresh] = value; }
            }
            public string ApplicationName
            {
                get { return Convert.ToString(this[ColApplicationName]); }
                set { this[ColApplicationName] = value; }
            }
            /// <summary>
            /// The column allows up to 254 characters; a longer value throws ArgumentException on
            /// assignment.
            /// </summary>
            public string ConfigFileName
            {
                get { return this[ColConfigFileName].ConvertToString(); }
                set { this[ColConfigFileName] = value; }
            }
            public bool CopyNewObject
            {
                get { return Convert.ToBoolean(this[ColCopyNewObject]); }
                set { this[ColCopyNewObject] = value; }
            }
            public int UserStatus
            {
                get { return Convert.ToInt32(this[ColUserStatus]); }
                set { this[ColUserStatus] = value; }
            }
            public int AccessRight
            {
                get { return Convert.ToInt32(this[ColAccessRight]); }
                set { this[ColAccessRight] = value; }
            }
            #endregion
        }
    }
#endregion
}
