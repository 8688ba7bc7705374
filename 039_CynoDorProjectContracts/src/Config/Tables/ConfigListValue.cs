/*
 * Declares the layout of the ListValue table. Each row is tied to a list by ListId, placed by
 * Sort, and holds a Value of up to 50 characters and a Text of up to 100. The class offers only
 * the name constants and GetTabInfo and keeps no state.
 */
using CynoDor.Contracts.Data;

namespace CynoDor.Project.Contracts.Config.Tables
{
    public class ConfigListValue
    {
        public const string Name = "ListValue";
        public const string ColId = "Id";
        public const string ColListId = "ListId";
        public const string ColSort = "Sort";
        public const string ColValue = "Value";
        public const string ColText = "Text";

        /// <summary>
        /// Id, ListId and Sort are int columns. Only Id forms the primary key, so nothing in this
        /// layout stops several rows from sharing a ListId or Sort value.
        /// </summary>
        public static ITableInfo GetTabInfo()
        {
            var colId = new ColumnInfo()
            {
                ColumnName = ColId,
                DataTypeFullName = typeof(int).FullName
            };

            return new TableInfo
            {
                TableName = Name,
                ColumnInfos = { colId, new ColumnInfo()
                    {
                        ColumnName = ColListId,
                        DataTypeFullName = typeof(int).FullName
                    }, new ColumnInfo
                    {
                        ColumnName = ColSort,
                        DataTypeFullName = typeof(int).FullName
                    }, new ColumnInfo()
                    {
                        ColumnName = ColValue,
                        DataTypeFullName = typeof(string).FullName,
                        ColumnSize = 50
                    }, new ColumnInfo()
                    {
                        ColumnName = ColText,
                        DataTypeFullName = typeof(string).FullName,
                        ColumnSize = 100
                    }
                },
                PrimaryKey = IndexInfo.NewPrimaryKeyIndex(Name, colId)
            };
        }

        /// <summary>
        /// Nothing to set up; the class is used for its constants and its static layout.
        /// </summary>
        public ConfigListValue()
        {
        }
    }
}
