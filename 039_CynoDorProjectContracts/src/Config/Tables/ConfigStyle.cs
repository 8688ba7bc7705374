/*
 * Declares the layout of the Style table. Each row holds a name of up to 15 characters, a font
 * family and size, bold, italic and underline flags, a colour stored as separate red, green and
 * blue parts, and Label and Editor flags. The class carries only the column-name constants and
 * GetTabInfo, and its constructor does nothing.
 */
using CynoDor.Contracts.Data;

namespace CynoDor.Project.Contracts.Config.Tables
{
    public class ConfigStyle
    {
        public const string Name = "Style";
        public const string ColId = "Id";
        public const string ColName = "Name";
        public const string ColFontfamily = "FontFamily";
        public const string ColFontsize = "FontSize";
        public const string ColFontbold = "FontBold";
        public const string ColFontitalic = "FontItalic";
        public const string ColFontunderline = "FontUnderline";
        public const string ColColorred = "ColorRed";
        public const string ColColorgreen = "ColorGreen";
        public const string ColColorblue = "ColorBlue";
        public const string ColLabel = "Label";
        public const string ColEditor = "Editor";

        /// <summary>
        /// Id is the only int column and the only primary-key column. colId is kept in a variable
        /// so the key index can refer to the same column object that is placed first in the list.
        /// </summary>
        public static ITableInfo GetTabInfo()
        {
            var colId = new ColumnInfo()
            {
                ColumnName = ColId,
                DataTypeFullName = typeof(int).FullName
            };

            // FontSize and the three colour parts are byte columns, so each holds 0 to 255. Each
            // default is given as the string "0", so a row without values has size 0 and the
            // colour red 0, green 0, blue 0. A colour such as red 255, green 128, blue 0 fits one
            // byte per part. The five bool columns set no default.
            return new TableInfo
            {
                TableName = Name,
                ColumnInfos = { colId, new ColumnInfo()
                    {
                        ColumnName = ColName,
                        DataTypeFullName = typeof(string).FullName,
                        ColumnSize = 15
                    }, new ColumnInfo()
                    {
                        ColumnName = ColFontfamily,
                        DataTypeFullName = typeof(string).FullName,
                        ColumnSize = 50
                    }, new ColumnInfo()
                    {
                        ColumnName = ColFontsize,
                        DataTypeFullName = typeof(byte).FullName,
                        DefaultValue = "0"
                    }, new ColumnInfo()
                    {
                        ColumnName = ColFontbold,
                        DataTypeFullName = typeof(bool).FullName
                    }, new ColumnInfo()
                    {
                        ColumnName = ColFontitalic,
                        DataTypeFullName = typeof(bool).FullName
                    }, new ColumnInfo()
                    {
                        ColumnName = ColFontunderline,
                        DataTypeFullName = typeof(bool).FullName
                    }, new ColumnInfo()
                    {
                        ColumnName = ColColorred,
                        DataTypeFullName = typeof(byte).FullName,
                        DefaultValue = "0"
                    }, new ColumnInfo()
                    {
                        ColumnName = ColColorgreen,
                        DataTypeFullName = typeof(byte).FullName,
                        DefaultValue = "0"
                    }, new ColumnInfo()
                    {
                        ColumnName = ColColorblue,
                        DataTypeFullName = typeof(byte).FullName,
                        DefaultValue = "0"
                    }, new ColumnInfo()
                    {
                        ColumnName = ColLabel,
                        DataTypeFullName = typeof(bool).FullName
                    }, new ColumnInfo()
                    {
                        ColumnName = ColEditor,
                        DataTypeFullName = typeof(bool).FullName
                    }},
                PrimaryKey = IndexInfo.NewPrimaryKeyIndex(Name, colId)
            };
        }

        /// <summary>
        /// Nothing to set up; the class is used for its constants and its static layout.
        /// </summary>
        public ConfigStyle()
        {
        }
    }
}
