/*
 * Stores key/value entries tagged with a group name and a category, using the typed-row pattern:
 * NewRowFromBuilder makes each row a GmMetaGroupRow, whose properties read and write the columns
 * by name through the indexer. No unique constraint is added, so the same key can appear more than
 * once for a group.
 */
using CynoDor.Extensions;
using System;
using System.Data;

namespace CynoDor.Project.Contracts.Config.Tables
{
    public class GmMetaGroup : DataTable
    {
        public const string Name = "gmMetaGroup";

        public const string ColGroupName = "GroupName";
        public const string ColKey = "Key";
        public const string ColValue = "Value";
        public const string ColCategory = "Category";

        public GmMetaGroup() : base()
        {
            TableName = Name;

            // Stored text is capped at 50, 100, 254 and 150 characters, and a longer value throws
            // ArgumentException when assigned.
            Columns.Add(new DataColumn(ColGroupName, typeof(string)) { MaxLength = 50 });
            Columns.Add(new DataColumn(ColKey, typeof(string)) { MaxLength = 100 });
            Columns.Add(new DataColumn(ColValue, typeof(string)) { MaxLength = 254 });
            Columns.Add(new DataColumn(ColCategory, typeof(string)) { MaxLength = 150 });
        }

        #region Typed DataRow
        public GmMetaGroupRow NewRow()
        {
            return (GmMetaGroupRow)base.NewRow();
        }

        protected override Type GetRowType()
        {
            return typeof(GmMetaGroupRow);
        }

        protected override DataRow NewRowFromBuilder(DataRowBuilder builder)
        {
            return new GmMetaGroupRow(builder);
        }

        public class GmMetaGroupRow : DataRow
        {
            internal GmMetaGroupRow(DataRowBuilder builder) : base(builder)
            {
            }

            /// <summary>
            /// All four getters go through the ConvertToString extension, and the setters store the
            /// value as given.
            /// </summary>
            public string GroupName { get => this[ColGroupName].ConvertToString(); set => this[ColGroupName] = value; }
            public string Key { get => this[ColKey].ConvertToString(); set => this[ColKey] = value; }
            public string Value { get => this[ColValue].ConvertToString(); set => this[ColValue] = value; }
            public string Category { get => this[ColCategory].ConvertToString(); set => this[ColCategory] = value; }
        }
        #endregion
    }
}
