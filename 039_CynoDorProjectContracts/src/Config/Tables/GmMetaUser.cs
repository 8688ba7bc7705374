/*
 * Stores user-level key/value entries that are grouped only by category, with no table or group
 * column, and gives typed access to rows built through NewRowFromBuilder. The Key, Cat and Prop
 * constants hold literal values for matching rows, not column names.
 */
using CynoDor.Extensions;
using System;
using System.Data;

namespace CynoDor.Project.Contracts.Config.Tables
{
    public class GmMetaUser : DataTable
    {
        public const string Name = "gmMetaUser";

        public const string ColKey = "Key";
        public const string ColValue = "Value";
        public const string ColCategory = "Category";

        public const string KeyUserName = "UserName";
        public const string KeyIsAdmin = "IsAdmin";
        public const string KeyUIType = "UIType";

        public const string CatUser = "User";
        public const string CatAddress = "Address";

        public const string PropAddressColumn = "AddressColumn";
        

        public GmMetaUser() : base()
        {
            TableName = Name;

            // Only Key, Value and Category exist, so Key and Category together are what tell
            // entries apart. Value is capped at 254 characters, and a longer assignment throws
            // ArgumentException.
            Columns.Add(new DataColumn(ColKey, typeof(string)) { MaxLength = 100 });
            Columns.Add(new DataColumn(ColValue, typeof(string)) { MaxLength = 254 });
            Columns.Add(new DataColumn(ColCategory, typeof(string)) { MaxLength = 150 });
        }

        #region Typed DataRow
        public GmMetaUserRow NewRow()
        {
            // The cast holds because the base NewRow goes through NewRowFromBuilder, and the row
            // stays detached until it is added to Rows.
            return (GmMetaUserRow)base.NewRow();
        }

        protected override Type GetRowType()
        {
            return typeof(GmMetaUserRow);
        }

        protected override DataRow NewRowFromBuilder(DataRowBuilder builder)
        {
            return new GmMetaUserRow(builder);
        }

        public class GmMetaUserRow : DataRow
        {
            internal GmMetaUserRow(DataRowBuilder builder) : base(builder)
            {
            }

            public string Key { get => this[ColKey].ConvertToString(); set => this[ColKey] = value; }
            public string Value { get => this[ColValue].ConvertToString(); set => this[ColValue] = value; }
            public string Category { get => this[ColCategory].ConvertToString(); set => this[ColCategory] = value; }
        }
        #endregion
    }
}
