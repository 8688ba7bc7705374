/*
 * Wraps one dialog row of the configuration tables in typed properties, which read through
 * ConfigInfoBase and write back with UpdateColumn. Two columns hold packed text. Ueberschrift
 * lists grid columns separated by ";", and GetColListFromString parses them into Column objects
 * with a name, a format and an optional alias. Report holds ";"-separated NAME=value items, which
 * GetReportItemValue reads. ConfigControlInfo parses its Fields item with the same routine, using
 * "," as separator.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using CynoDor.Contracts.Developer;
using CynoDor.Shared.Error;
using CynoDor.Shared.Tools;

namespace CynoDor.Project.Contracts.Config
{
    public class ConfigDialogInfo : ConfigInfoBase, IGcfDialogInfo
    {
        public ConfigDialogInfo(DataRow cfgRow)
            : base(cfgRow)
        {
        }

        /// <summary>
        /// One parsed column entry. Alias falls back to Name when no alias was set.
        /// </summary>
        public class Column
        {
            private string _alias;

            public string Name { get; set; }

            public string Format { get; set; }

            public string Alias
            {
                get => _alias.IsNotEmpty() ? _alias : Name;
                set => _alias = value;
            }

            public Column()
            {
            }

            public Column(string name)
            {
                Name = name;
            }
        }

        public int Id
        {
            get => GetIntValue("Id");
            set => Row.UpdateColumn("Id", value);
        }

        public string Titel
        {
            get => GetStringValue("Titel");
            set => Row.UpdateColumn("Titel", value);
        }

        public string Tabelle
        {
            get => GetStringValue("Tabelle");
            set => Row.UpdateColumn("Tabelle", value);
        }

        public byte ZeilenAbstand
        {
            get => GetByteValue("ZeilenAbstand");
            set => Row.UpdateColumn("ZeilenAbstand", value);
        }

        public byte ZeilenAbstandOriginal
        {
            // Divides the stored spacing by 1.6 and rounds to even, e.g. 16 gives 10, and 20 gives
            // 12.5, which rounds to 12.
            get => Convert.ToByte(Convert.ToInt32(Math.Round(GetByteValue("ZeilenAbstand") / 1.6)));
        }

        public byte SpaltenAbstand
        {
            get => GetByteValue("SpaltenAbstand");
            set => Row.UpdateColumn("SpaltenAbstand", value);
        }

        public bool LfdNrUeberschrift
        {
            get => GetBoolValue("LfdNrUeberschrift");
            set => Row.UpdateColumn("LfdNrUeberschrift", value);
        }

        public string Ueberschrift
        {
            get => GetStringValue("Ueberschrift");
            set => Row.UpdateColumn("Ueberschrift", value);
        }

        public bool IsReadOnly
        {
            // The read-only flag is stored in the NurLesen column, which the interface member
            // NurLesen also uses.
            get => GetBoolValue("NurLesen");
            set => Row.UpdateColumn("NurLesen", value);
        }

        public bool HauptDialog
        {
            get => GetBoolValue("HauptDialog");
            set => Row.UpdateColumn("HauptDialog", value);
        }

        public string Style
        {
            get => GetStringValue("Style");
            set => Row.UpdateColumn("Style", value);
        }

        public IGcfDialogInfo.DockingType Docking
        {
            // Stored as a byte and cast to the enum; a number with no enum member still casts
            // without error.
            get => (IGcfDialogInfo.DockingType)GetByteValue("Docking");
            set => Row.UpdateColumn("Docking", value.GetEnumValue());
        }

        public string Schluesselspalte
        {
            get => GetStringValue("Schluesselspalte");
            set => Row.UpdateColumn("Schluesselspalte", value);
        }

        public string Grafiktabelle
        {
            get => GetStringValue("Grafiktabelle");
            set => Row.UpdateColumn("Grafiktabelle", value);
        }

        public bool NoDialogOpenUpdate
        {
            get => GetBoolValue("NoDialogOpenUpdate");
            set => Row.UpdateColumn("NoDialogOpenUpdate", value);
        }

        public string AutoStyleSpalte
        {
            get => GetStringValue("AutoStyleSpalte");
            set => Row.UpdateColumn("AutoStyleSpalte", value);
        }

        public bool HasReport
        {
            get => GetBoolValue("HasReport");
            set => Row.UpdateColumn("HasReport", value);
        }

        public bool Deletable
        {
            get => GetBoolValue("Deletable");
            set => Row.UpdateColumn("Deletable", value);
        }

        public int HelpId
        {
            get => GetIntValue("HelpId");
            set => Row.UpdateColumn("HelpId", value);
        }

        public long MinZoom
        {
            get => GetLongValue("MinZoom");
            set => Row.UpdateColumn("MinZoom", value);
        }

        public bool Sizable
        {
            get => GetBoolValue("Sizable");
            set => Row.UpdateColumn("Sizable", value);
        }

        public bool UeberschriftImmer
        {
            get => GetBoolValue("UeberschriftImmer");
            set => Row.UpdateColumn("UeberschriftImmer", value);
        }

        public string Condition
        {
            get => GetStringValue("Condition");
            set => Row.UpdateColumn("Condition", value);
        }

        public string Report
        {
            get => GetStringValue("Report");
            set => Row.UpdateColumn("Report", value);
        }

        public string DisplayName
        {
            // Falls back to the table name when no title is set.
            get => Titel.IsEmpty() ? Tabelle : Titel;
        }

        private List<Column> _colList;

        public List<Column> ColList
        {
            // Parsed on first read and then kept, so later changes to Ueberschrift are not seen.
            // An empty heading yields null, which is not cached and is parsed again on the next
            // read.
            get => _colList ?? (_colList = GetColListFromString(Ueberschrift, ';'));
        }

        public static List<Column> GetColListFromString(string colString, char separator)
        {
            var list = new List<Column>();
            var alias = "";

            // Empty input returns null rather than an empty list.
            if (colString.IsEmpty())
                return null;

            foreach (var colItem in colString.Split(separator))
            {
                // An item starting with a double quote is the alias for the column that follows
                // it. An alias with no column after it is dropped.
                if (!colItem.StartsWithIC(@""""))
                {
                    var col = new Column();
                    // Everything from the first "{" on is the format, e.g. "Betrag {0:N2}" gives
                    // Name "Betrag" and Format "{0:N2}". Without "{", the name is kept untrimmed.
                    if (colItem.Contains("{"))
                    {
                        var index = colItem.IndexOf("{", StringComparison.Ordinal);
                        col.Name = colItem.Remove(index).Trim();
                        col.Format = colItem.Substring(index);
                    }
                    else
                    {
                        col.Name = colItem;
                        col.Format = "";
                    }

                    // The pending alias applies only to this column and is then cleared. E.g.
                    // "\"Nr\";Id;Name" gives Id with alias Nr, and Name, whose Alias reads back as
                    // Name.
                    col.Alias = alias;
                    alias = "";
                    list.Add(col);
                }
                else //ist alias
                {
                    alias = colItem.Trim('"');
                }
            }

            return list;
        }

        internal string[] ReportList
        {
            // Same packing as FunktionList in ConfigControlInfo: an empty column reads as one
            // empty item, and writing strips ";" from each item before joining with ";".
            get => GetStringValue("Report").Split(';');
            set
            {
                var val = value.Aggregate("", (current, s) => current + ";" + s.Replace(";", ""));
                if (val != "")
                    val = val.Remove(0, 1);

                Row.UpdateColumn("Report", val);
            }
        }

        public string GetReportItemValue(IGcfDialogInfo.ReportItemType itemName)
        {
            var reportList = ReportList;
            string itemNameUpperCase = itemName.ToString().ToUpper() + "=";
            int itemNameLength = itemName.ToString().Length + 1;

            // Matches items the way GetFunktionItemValue does: the upper-cased name plus "=" is
            // compared with each trimmed item, and too-short items are skipped. The first match's
            // trimmed value is returned, or "" if there is none.
            foreach (var itemValue in reportList)
            {
                if (itemValue.Trim().Length <= itemNameLength) continue;
                if (itemValue.Trim().Substring(0, itemNameLength).IsEqual(itemNameUpperCase, true))
                {
                    return itemValue.Trim().Substring(itemNameLength).Trim();
                }
            }
            return "";
        }

        #region Interfacemethoden

        [Obsolete]
        long IGcfDialogInfo.Id
        {
            // Interface view of the Id column as a long.
            get => GetLongValue("Id");
            set => Row.UpdateColumn("Id", value);
        }

        [Obsolete]
        bool IGcfDialogInfo.NurLesen
        {
            get => GetBoolValue("NurLesen");
            set => Row.UpdateColumn("NurLesen", value);
        }

        #endregion
    }
}
