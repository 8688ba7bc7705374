/*
 * Declares the layout of the MetaData table: an int Id as primary key and five string columns,
 * Type, Ref, Ref2, Key and Value. The class holds no data itself; callers take column names from
 * the constants and the layout from GetTabInfo.
 */
using CynoDor.Contracts.Data;

namespace CynoDor.Project.Contracts.Config.Tables
{
    public class ConfigMetaData
    {
        public const string Name = "MetaData";
        public const string ColId = "Id";
        public const string ColType = "Type";
        public const string ColRef = "Ref";
        public const string ColRef2 = "Ref2";
        public const string ColKey = "Key";
        public const string ColValue = "Value";

        /// <summary>
        /// Only Ref and Ref2 set AllowNull, so they are the columns declared as able to stay empty.
        /// Value allows 254 characters and the other strings 50. colId is built separately so the
        /// same object serves as both column and primary-key column.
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
                        ColumnName = ColType,
                        DataTypeFullName = typeof(string).FullName,
                        ColumnSize = 50
                    }, new ColumnInfo()
                    {
                        ColumnName = ColRef,
                        DataTypeFullName = typeof(string).FullName,
                        ColumnSize = 50,
                        AllowNull = true
                    }, new ColumnInfo()
                    {
                        ColumnName = ColRef2,
                        DataTypeFullName = typeof(string).FullName,
                        ColumnSize = 50,
                        AllowNull = true
                    }, new ColumnInfo
                    {
                        ColumnName = ColKey,
                        DataTypeFullName = typeof(string).FullName,
                        ColumnSize = 50
                    }, new ColumnInfo()
                    {
                        ColumnName = ColValue,
                        DataTypeFullName = typeof(string).FullName,
                        ColumnSize = 254
                    }},
                PrimaryKey = IndexInfo.NewPrimaryKeyIndex(Name, colId)
            };
        }

        /// <summary>
        /// Nothing to initialise; all members that matter are constants or static.
        /// </summary>
        public ConfigMetaData()
        {
        }
    }
}
