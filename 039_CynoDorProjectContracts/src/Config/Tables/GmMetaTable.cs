/*
 * Stores key/value entries per table name and category, with typed rows built through
 * NewRowFromBuilder. KeyPrimaryKey, KeyMainTable and CatApplication hold literal values rather
 * than column names. A filter such as Key = 'PrimaryKey' AND Category = 'Application' matches them
 * against the Key and Category columns.
 */
using CynoDor.Extensions;
using System;
using System.Data;

namespace CynoDor.Project.Contracts.Config.Tables
{
    public class GmMetaTable : DataTable
    {
        public const string Name = "gmMetaTable";

        public const string ColTableName = "TableName";
        public const string ColKey = "Key";
        public const string ColValue = "Value";
        public const string ColCategory = "Category";

		public const string KeyPrimaryKey = "PrimaryKey";
		public const string KeyMainTable = "MainTable";

		public const string CatApplication = "Application";

		public GmMetaTable() : base()
        {
            // This sets the DataTable's own name; the column called TableName is a separate value
            // stored in each row.
            TableName = Name;

            Columns.Add(new DataColumn(ColTableName, typeof(string)) { MaxLength = 50 });
            Columns.Add(new DataColumn(ColKey, typeof(string)) { MaxLength = 100 });
            Columns.Add(new DataColumn(ColValue, typeof(string)) { MaxLength = 254 });
            Columns.Add(new DataColumn(ColCategory, typeof(string)) { MaxLength = 150 });
        }

        #region Typed DataRow
        public GmMetaTableRow NewRow()
        {
            return (GmMetaTableRow)base.NewRow();
        }

        protected override Type GetRowType()
        {
            return typeof(GmMetaTableRow);
        }

        protected override DataRow NewRowFromBuilder(DataRowBuilder builder)
        {
            return new GmMetaTableRow(builder);
        }

        public class GmMetaTableRow : DataRow
        {
            internal GmMetaTableRow(DataRowBuilder builder) : base(builder)
            {
            }

            /// <summary>
            /// Reads the TableName column of this row, not the name of the owning DataTable.
            /// </summary>
            public string TableName { get => this[ColTableName].ConvertToString(); set => this[ColTableName] = value; }
            public string Key { get => this[ColKey].ConvertToString(); set => this[ColKey] = value; }
            public string Value { get => this[ColValue].ConvertToString(); set => this[ColValue] = value; }
            public string Category { get => this[ColCategory].ConvertToString(); set => this[ColCategory] = value; }
        }
        #endregion
    }
}
