/*
 * Gives typed access to one control row of a dialog configuration table. Each property reads its
 * column through ConfigInfoBase, which turns DBNull into 0, "" or false, and writes the value back
 * with UpdateColumn. The Funktion column holds a ";"-separated list of NAME=value items.
 * FunktionList splits and joins that list, and GetFunktionItemValue and SetFunktionItemValue read
 * or replace a single item. Filter, DockFill, Border, GetColumns and GetTables are all built on
 * those items.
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
    public class ConfigControlInfo : ConfigInfoBase, IGcfControlInfo
    {
        public ConfigControlInfo(DataRow cfgRow)
            : base(cfgRow)
        {
        }

        public int Id
        {
            get => GetIntValue("Id");
            set => Row.UpdateColumn("Id", value);
        }

        public long DialogId
        {
            get => GetLongValue("DialogId");
            set => Row.UpdateColumn("DialogId", value);
        }

        public long ParentControlId
        {
            get => GetLongValue("ParentControlId");
            set => Row.UpdateColumn("ParentControlId", value);
        }

        public byte Zeile
        {
            get => GetByteValue("Zeile");
            set => Row.UpdateColumn("Zeile", value);
        }

        public byte Spalte
        {
            get => GetByteValue("Spalte");
            set => Row.UpdateColumn("Spalte", value);
        }

        public string Text1
        {
            get => GetStringValue("Text1");
            set => Row.UpdateColumn("Text1", value);
        }

        public byte Breite1
        {
            get => GetByteValue("Breite1");
            set => Row.UpdateColumn("Breite1", value);
        }

        public bool Oben1
        {
            get => GetBoolValue("Oben1");
            set => Row.UpdateColumn("Oben1", value);
        }

        public string DbSpalte
        {
            get => GetStringValue("DBSpalte");
            set => Row.UpdateColumn("DBSpalte", value);
        }

        public byte Hoehe
        {
            get => GetByteValue("Hoehe");
            set => Row.UpdateColumn("Hoehe", value);
        }

        public byte Breite
        {
            get => GetByteValue("Breite");
            set => Row.UpdateColumn("Breite", value);
        }

        public string Text2
        {
            get => GetStringValue("Text2");
            set => Row.UpdateColumn("Text2", value);
        }

        public byte Breite2
        {
            get => GetByteValue("Breite2");
            set => Row.UpdateColumn("Breite2", value);
        }

        public string Typ
        {
            get => GetStringValue("Typ");
            set => Row.UpdateColumn("Typ", value);
        }

        public bool IsReadOnly
        {
            // The read-only flag is stored in the Zugriff column, which the interface member
            // Zugriff also uses.
            get => GetBoolValue("Zugriff");
            set => Row.UpdateColumn("Zugriff", value);
        }

        public string Style
        {
            get => GetStringValue("Style");
            set => Row.UpdateColumn("Style", value);
        }

        public string Format
        {
            get => GetStringValue("Format");
            set => Row.UpdateColumn("Format", value);
        }

        public int Sortierung
        {
            get => GetIntValue("Sortierung");
            set => Row.UpdateColumn("Sortierung", value);
        }

        public int Trigger
        {
            get => GetIntValue("Trigger");
            set => Row.UpdateColumn("Trigger", value);
        }

        public string Funktion
        {
            get => GetStringValue("Funktion");
            set => Row.UpdateColumn("Funktion", value);
        }

        internal string[] FunktionList
        {
            // An empty column reads as a single empty item, because splitting "" yields one
            // element.
            get => GetStringValue("Funktion").Split(';');
            set
            {
                // Joins the items with ";" after stripping ";" from each one, e.g. ["A=1","B;2"]
                // builds ";A=1;B2", and removing the leading ";" leaves "A=1;B2".
                var val = value.Aggregate("", (current, s) => current + ";" + s.Replace(";", ""));
                if (val != "")
                    val = val.Remove(0, 1);
                Row.UpdateColumn("Funktion", val);
            }
        }

        public string GetFunktionItemValue(IGcfControlInfo.ItemNameEnum itemName)
        {
            // The prefix is the enum name upper-cased plus "=", e.g. Filter gives "FILTER=" with
            // length 7.
            string itemNameUpperCase = itemName.ToString().ToUpper() + "=";
            int itemNameLength = itemName.ToString().Length + 1;

            foreach (var itemValue in FunktionList)
            {
                // Items no longer than the prefix are skipped, so "Filter=" with nothing after it
                // counts as absent and yields "".
                if (itemValue.Trim().Length <= itemNameLength) continue;
                // The first matching item wins, e.g. for "Filter=Typ=1" the text after the prefix,
                // "Typ=1", is returned trimmed.
                if (itemValue.Trim().Substring(0, itemNameLength).IsEqual(itemNameUpperCase, true))
                {
                    return itemValue.Trim().Substring(itemNameLength).Trim();
                }
            }
            return "";
        }

        public void SetFunktionItemValue(IGcfControlInfo.ItemNameEnum itemName, string value)
        {
            bool found = false;
            var funktionList = FunktionList;
            string itemNameUpperCase = itemName.ToString().ToUpper() + "=";
            int itemNameLength = itemName.ToString().Length + 1;

            int currentPosition = -1;
            foreach (var itemValue in funktionList)
            {
                currentPosition++;
                // Unlike the reader, this compares the items untrimmed, and an item holding only
                // the prefix is not a match.
                if (itemValue.Length > itemNameLength
                    && itemValue.Substring(0, itemNameLength).IsEqual(itemNameUpperCase, true))
                {
                    found = true;
                    break;
                }
            }
            // With no match, the array grows by one and the new item goes at the end. On an empty
            // column the list is [""], so setting Filter to x stores ";Filter=x", and the reader
            // skips the empty first item.
            if (!found)
            {
                currentPosition = funktionList.Length;
                var currentList = funktionList;
                funktionList = new string[currentPosition + 1];
                if (currentList != null)
                    Array.Copy(currentList, funktionList, Math.Min(currentPosition + 1, currentList.Length));
            }
            // The item is written with the enum name in its own casing and replaces a found item
            // in place.
            funktionList[currentPosition] = $"{itemName}={value}";

            FunktionList = funktionList;
        }

        public string ToolTip
        {
            get => GetStringValue("Tooltip");
            set => Row.UpdateColumn("Tooltip", value);
        }

        public string Filter
        {
            get { return GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.Filter); }
            set { SetFunktionItemValue(IGcfControlInfo.ItemNameEnum.Filter, value); }
        }
        public bool DockFill
        {
            // Setting false writes "Dock=" with no value, which the reader treats as absent, so
            // DockFill then reads false.
            get { return GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.Dock).IsEqual("Fill", true); }
            set { SetFunktionItemValue(IGcfControlInfo.ItemNameEnum.Dock, value ? "Fill":""); }
        }

        public string Border {
            get
            {
                string border = GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.Border);
                // An empty or missing Border item reads as "all".
                if (!border.IsEmpty(true))
                    return border;
                return "all";
            }
            set { SetFunktionItemValue(IGcfControlInfo.ItemNameEnum.Border, value); }
        }

        public IEnumerable<KeyValuePair<string, object>> GetFilterValues()
        {
            var list = new List<KeyValuePair<string, object>>();
            // For "Typ='A'" the split gives "Typ" and "'A'", and quotes are trimmed to give the
            // pair (Typ, A). Text after a second "=" is dropped.
            string[] filterList = Filter.Split('=');
            // An empty filter, or one without "=", throws.
            if (filterList.Length < 2)
                throw new NotImplementedException("Dieser Operator im Filter wird nicht unterstützt");

            list.Add(new KeyValuePair<string, object>(filterList[0], filterList[1].Trim('"', '\'')));
            return list;
        }

        public List<ConfigDialogInfo.Column> GetColumns()
        {
            // The Fields item is split on "," and parsed like dialog headings, quoted aliases
            // included; an empty item gives null, not an empty list.
            return ConfigDialogInfo.GetColListFromString(GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.Fields), ',');
        }

        public List<string> GetTables()
        {
            string fieldsList = GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.Table);
            // Table names are split on "," without trimming; an empty item gives an empty list.
            return fieldsList.IsEmpty(true) ? new List<string>() : fieldsList.Split(',').ToList();
        }

        #region Interfacemethoden

        /// <summary>
        /// Reads the same Id column, but as a long.
        /// </summary>
        [Obsolete]
        long IGcfControlInfo.Id
        {
            get { return GetLongValue("Id"); }
            set { Row.UpdateColumn("Id", value); }
        }

        [Obsolete]
        bool IGcfControlInfo.Zugriff
        {
            get { return GetBoolValue("Zugriff"); }
            set { Row.UpdateColumn("Zugriff", value); }
        } 

        #endregion
    }
}
