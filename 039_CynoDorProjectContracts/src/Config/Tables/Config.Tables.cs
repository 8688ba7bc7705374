/*
 * Defines three configuration tables, Control, Macro and Dialog, as schema metadata. Each class
 * pairs string constants for the table and column names with a static GetTabInfo method. That
 * method builds a new TableInfo from those constants, giving every column a CLR type name and, for
 * string columns, a size. It then declares Id as the single-column primary key. The classes share
 * no state and need no call order; a column exists in the schema only if GetTabInfo lists it,
 * whatever constants are declared.
 */
namespace CynoDor.Project.Contracts.Config.Tables
{
    using CynoDor.Contracts.Data;

    /// <summary>
    /// Holds the names for the Control table. The types and sizes for these names are set only in
    /// GetTabInfo, so adding a column means adding both a constant here and a ColumnInfo entry
    /// there.
    /// </summary>
    public class ConfigControl
    {
        /// <summary>
        /// Used both as TableName and as the table name handed to the primary key index, so
        /// changing it renames both together.
        /// </summary>
        public const string Name = "Control";

        /// <summary>
        /// These are const, so their values are copied into every assembly that uses them at
        /// compile time. A changed value only reaches another assembly after that assembly is
        /// rebuilt.
        /// </summary>
        public const string ColId = "Id"; // PK 

        /// <summary>
        /// Both are plain int columns in GetTabInfo, with no index or relation declared on them;
        /// only Id is keyed.
        /// </summary>
        public const string ColDialogId = "DialogId";
        public const string ColParentControlId = "ParentControlId";

        /// <summary>
        /// Stored as byte, like the other size-like columns below, so each value must lie between 0
        /// and 255.
        /// </summary>
        public const string ColZeile = "Zeile";
        public const string ColSpalte = "Spalte";


        public const string ColText1 = "Text1";
        public const string ColBreite1 = "Breite1";
        public const string ColOben1 = "Oben1";
        public const string ColDbspalte = "DBSpalte";
        public const string ColHoehe = "Hoehe";
        public const string ColBreite = "Breite";
        public const string ColText2 = "Text2";
        public const string ColBreite2 = "Breite2";


        public const string ColTyp = "Typ";
        public const string ColZugriff = "Zugriff";
        public const string ColStyle = "Style";


        /// <summary>
        /// Funktion gets a size of 536870910, the same size Macro.Text and Dialog.Ueberschrift get;
        /// every other string column in this table is 100 or smaller.
        /// </summary>
        public const string ColFunktion = "Funktion";
        public const string ColFormat = "Format";
        public const string ColSortierung = "Sortierung";
        public const string ColTrigger = "Trigger";
        public const string ColTooltip = "Tooltip";
        #region TableInfo

        /// <summary>
        /// Returns a new TableInfo on every call, so each caller gets its own instance. Columns are
        /// added in the order written, starting with Id and followed by the other 20, which gives
        /// 21 in all.
        /// </summary>
        public static ITableInfo GetTabInfo()
        {
            // Kept in a local so the same ColumnInfo object goes both into ColumnInfos and into
            // the primary key index. Building a second one for the key would give a separate
            // object that only shares the name.
            ColumnInfo _ColId = new ColumnInfo { ColumnName = ColId, DataTypeFullName = typeof(int).FullName };
            var tabInfo = new TableInfo
            {
                TableName = Name,
                ColumnInfos =
                {
                    _ColId ,
                    new ColumnInfo { ColumnName = ColDialogId, DataTypeFullName = typeof(int).FullName   },
                    new ColumnInfo { ColumnName = ColParentControlId, DataTypeFullName = typeof(int).FullName   },

                    new ColumnInfo { ColumnName = ColZeile, DataTypeFullName = typeof(byte).FullName   },
                    new ColumnInfo { ColumnName = ColSpalte, DataTypeFullName = typeof(byte).FullName   },


                    new ColumnInfo { ColumnName = ColText1, DataTypeFullName = typeof(string).FullName, ColumnSize = 100   },
                    new ColumnInfo { ColumnName = ColBreite1, DataTypeFullName = typeof(byte).FullName   },
                    new ColumnInfo { ColumnName = ColOben1, DataTypeFullName = typeof(bool).FullName   },


                    new ColumnInfo { ColumnName = ColDbspalte, DataTypeFullName = typeof(string).FullName, ColumnSize = 70   },
                    new ColumnInfo { ColumnName = ColHoehe, DataTypeFullName = typeof(byte).FullName   },
                    new ColumnInfo { ColumnName = ColBreite, DataTypeFullName = typeof(byte).FullName   },


                    new ColumnInfo { ColumnName = ColText2, DataTypeFullName = typeof(string).FullName, ColumnSize = 100   },
                    new ColumnInfo { ColumnName = ColBreite2, DataTypeFullName = typeof(byte).FullName   },


                    new ColumnInfo { ColumnName = ColTyp, DataTypeFullName = typeof(string).FullName, ColumnSize = 15   },
                    new ColumnInfo { ColumnName = ColZugriff, DataTypeFullName = typeof(bool).FullName   },
                    new ColumnInfo { ColumnName = ColStyle, DataTypeFullName = typeof(string).FullName, ColumnSize = 15   },

                    new ColumnInfo { ColumnName = ColFunktion, DataTypeFullName = typeof(string).FullName, ColumnSize = 536870910},
                    new ColumnInfo { ColumnName = ColFormat, DataTypeFullName = typeof(string).FullName, ColumnSize = 50   },
                    new ColumnInfo { ColumnName = ColSortierung, DataTypeFullName = typeof(short).FullName   },
                    new ColumnInfo { ColumnName = ColTrigger, DataTypeFullName = typeof(short).FullName   },
                    new ColumnInfo { ColumnName = ColTooltip, DataTypeFullName = typeof(string).FullName, ColumnSize = 100   }
                },
                PrimaryKey = IndexInfo.NewPrimaryKeyIndex(Name, _ColId)
            };

            return tabInfo;
        }
        #endregion
    }


    /// <summary>
    /// Holds the names for the Macro table, which has five columns. Sort is declared as int here,
    /// while Control's Sortierung is a short.
    /// </summary>
    public class ConfigMacro
    {
        public const string Name = "Macro";

        public const string ColId = "Id"; // PK

        public const string ColName = "Name";
        public const string ColText = "Text";
        public const string ColIcon= "Icon";
        public const string ColSort= "Sort";
        #region TableInfo

        /// <summary>
        /// Follows the same steps as ConfigControl.GetTabInfo: a new TableInfo per call, Id first,
        /// and Id as the only key column. Name and Icon allow up to 50 characters.
        /// </summary>
        public static ITableInfo GetTabInfo()
        {
            // The same instance is reused as the primary key column further down, just as in the
            // Control table.
            ColumnInfo _ColId = new ColumnInfo { ColumnName = ColId, DataTypeFullName = typeof(int).FullName };
            var tabInfo = new TableInfo
            {
                TableName = Name,
                ColumnInfos =
                {
                    _ColId ,
                    new ColumnInfo { ColumnName = ColName, DataTypeFullName = typeof(string).FullName, ColumnSize = 50   },
                    new ColumnInfo { ColumnName = ColText, DataTypeFullName = typeof(string).FullName, ColumnSize = 536870910   },
                    new ColumnInfo { ColumnName = ColIcon, DataTypeFullName = typeof(string).FullName, ColumnSize = 50   },
                    new ColumnInfo { ColumnName = ColSort, DataTypeFullName = typeof(int).FullName   }
                },
                PrimaryKey = IndexInfo.NewPrimaryKeyIndex(Name, _ColId)
            };

            return tabInfo;
        }
        #endregion
    }

    /// <summary>
    /// Holds the names for the Dialog table. ColStyle has the same value "Style" as
    /// ConfigControl.ColStyle, but it is sized 50 here against 15 there, so the two Style columns
    /// differ in length.
    /// </summary>
    public class ConfigDialog
    {
        public const string Name = "Dialog";

        public const string ColId = "Id"; // PK 

        public const string ColTitel = "Titel";
        public const string ColTabelle = "Tabelle";
        public const string ColZeilenabstand = "ZeilenAbstand";
        public const string ColSpaltenabstand = "SpaltenAbstand";
        public const string ColLfdnrueberschrift = "LfdNrUeberschrift";
        public const string ColUeberschrift = "Ueberschrift";
        public const string ColNurlesen = "NurLesen";
        public const string ColHauptdialog = "HauptDialog";
        public const string ColStyle = "Style";
        public const string ColDocking = "Docking";
        /// <summary>
        /// Despite the constant's name, this is the string column "Schluesselspalte" of size 254
        /// and not the table's key. The primary key is Id, set at the end of GetTabInfo.
        /// </summary>
        public const string ColPrimaryKey = "Schluesselspalte";
        public const string ColGrafiktabelle = "Grafiktabelle";
        public const string ColNodialogopenupdate = "NoDialogOpenUpdate";
        public const string ColAutostylespalte = "AutoStyleSpalte";
        public const string ColHasreport = "HasReport";
        public const string ColDeletable = "Deletable";
        public const string ColHelpid = "HelpId";
        public const string ColMinzoom = "MinZoom";
        public const string ColSizable = "Sizable";
        public const string ColUeberschriftimmer = "UeberschriftImmer";
        public const string ColCondition = "Condition";

        /// <summary>
        /// Declared apart from the other constants, but it is still the last entry in ColumnInfos,
        /// after Condition.
        /// </summary>
        public const string ColReport = "Report";


        #region TableInfo

        /// <summary>
        /// Lists 23 columns, one for each Col constant above, in declaration order. Zeilenabstand,
        /// Spaltenabstand and Docking are bytes and so hold 0 to 255, while HelpId and MinZoom are
        /// int.
        /// </summary>
        public static ITableInfo GetTabInfo()
        {
            // Reused as the key column, so Id appears once in ColumnInfos and once in the index,
            // as the same object.
            ColumnInfo _ColId = new ColumnInfo { ColumnName = ColId, DataTypeFullName = typeof(int).FullName };
            var tabInfo = new TableInfo
            {
                TableName = Name,
                ColumnInfos =
                {
                    _ColId ,
                    new ColumnInfo { ColumnName = ColTitel, DataTypeFullName = typeof(string).FullName, ColumnSize = 50   },
                    new ColumnInfo { ColumnName = ColTabelle, DataTypeFullName = typeof(string).FullName, ColumnSize = 50   },
                    new ColumnInfo { ColumnName = ColZeilenabstand, DataTypeFullName = typeof(byte).FullName   },
                    new ColumnInfo { ColumnName = ColSpaltenabstand, DataTypeFullName = typeof(byte).FullName   },
                    new ColumnInfo { ColumnName = ColLfdnrueberschrift, DataTypeFullName = typeof(bool).FullName   },
                    new ColumnInfo { ColumnName = ColUeberschrift, DataTypeFullName = typeof(string).FullName, ColumnSize = 536870910   },
                    new ColumnInfo { ColumnName = ColNurlesen, DataTypeFullName = typeof(bool).FullName   },
                    new ColumnInfo { ColumnName = ColHauptdialog, DataTypeFullName = typeof(bool).FullName   },
                    new ColumnInfo { ColumnName = ColStyle, DataTypeFullName = typeof(string).FullName, ColumnSize = 50   },
                    new ColumnInfo { ColumnName = ColDocking, DataTypeFullName = typeof(byte).FullName   },
                    new ColumnInfo { ColumnName = ColPrimaryKey, DataTypeFullName = typeof(string).FullName, ColumnSize = 254   },
                    new ColumnInfo { ColumnName = ColGrafiktabelle, DataTypeFullName = typeof(string).FullName, ColumnSize = 50   },
                    new ColumnInfo { ColumnName = ColNodialogopenupdate, DataTypeFullName = typeof(bool).FullName   },
                    new ColumnInfo { ColumnName = ColAutostylespalte, DataTypeFullName = typeof(string).FullName, ColumnSize = 50   },
                    new ColumnInfo { ColumnName = ColHasreport, DataTypeFullName = typeof(bool).FullName   },
                    new ColumnInfo { ColumnName = ColDeletable, DataTypeFullName = typeof(bool).FullName   },
                    new ColumnInfo { ColumnName = ColHelpid, DataTypeFullName = typeof(int).FullName   },
                    new ColumnInfo { ColumnName = ColMinzoom, DataTypeFullName = typeof(int).FullName   },
                    new ColumnInfo { ColumnName = ColSizable, DataTypeFullName = typeof(bool).FullName   },
                    new ColumnInfo { ColumnName = ColUeberschriftimmer, DataTypeFullName = typeof(bool).FullName   },
                    new ColumnInfo { ColumnName = ColCondition, DataTypeFullName = typeof(string).FullName, ColumnSize = 254   },
                    new ColumnInfo { ColumnName = ColReport, DataTypeFullName = typeof(string).FullName, ColumnSize = 254   }
                },
                PrimaryKey = IndexInfo.NewPrimaryKeyIndex(Name, _ColId)
            };

            // The caller receives the table with no rows; it describes only names, types, sizes
            // and the key.
            return tabInfo;
        }
        #endregion


    }
}
