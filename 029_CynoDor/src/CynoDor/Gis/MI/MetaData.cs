using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;

namespace CynoDor.Gis.MI
{
    using MetaDataItemVB = CynoDor.Gis.MI.MetaData.MetaDataItem;

    /// <summary> 
    /// Definiert eine Klasse, die eine MIF/MID-Metadatei verwaltet. Dabei können beliebige Metadatenelemente hinzugefügt, entfernt und bestehende Elemente verändert werden.
    /// Das Klasseninstrument soll unter verschiedenen Umgebungen benutzt werden können, es ist daher unabhängig von MapyX und MapBasic aufgebaut.
    /// </summary> 
    [System.Runtime.InteropServices.ComVisible(false)]
    public class MetaData
    {

        // Constants 
        // --- MetaData ---
        const string MiMetaReadonly = @"\IsReadOnly"; // intern
        const string MiMetaActiveobject = @"\ActiveObject"; // intern

        // Structures 
        // --- MetaData for one item ---
        public struct MetaDataItem
        {
            public string Key;
            public string Value;
            public bool IsReadOnly;
        }

        // Variables 
        MetaDataItemVB[] _items; // MetaData items
        string _tabFile; // The name of the Tab/Mif/Mid file (if initialized from file)
        string _tabText; // The data in the Tab file (if any)
        string _metaText; // The metadata text inside the Tab file (if any - else the standard header)

        // Methods and Functions 
        /// <summary> 
        /// Erzeugt eine Metadatenklasse und initialisiert sie mit der Metadatei einer existierenden Tab-/MIF-Datei
        /// </summary> 
        public MetaData(string tabFile)
        {
            // The file is read at once; a file not starting with !table or lacking !version makes
            // the constructor throw.
            _tabFile = tabFile;
            InitFromFile();
        }

        /// <summary> 
        /// Gibt den Wert eines Metadatenelements zurück (leer, wenn das Element nicht existiert)
        /// </summary> 
        public string GetValue(string key)
        {
            // Returns "" when no items exist, the key is empty or nothing matches. The comparison
            // is case-sensitive and the first match wins.
            string getValueRet = "";
            if (_items != null && key.Length > 0)
            {
                FormatKey(ref key);
                for (int i = 0, loopTo = _items.GetUpperBound(0); i <= loopTo; i++)
                {
                    if (Operators.CompareString(_items[i].Key, key, false) == 0)
                    {
                        getValueRet = _items[i].Value;
                        break;
                    }
                }
            }
            return getValueRet;
        }

        /// <summary> 
        /// Setzt ein Metadatenelement auf einen Wert - wenn das Element nicht existiert, so wird es angelegt (es wird nicht in reservierte Keys geschrieben)
        /// </summary> 
        public void SetValue(string key, string value)
        {
            FormatKey(ref key);
            // After FormatKey an empty key is just "\", so a length above 1 requires a name.
            // Internal keys are never written here, and when no items were loaded nothing is
            // added.
            if (_items != null && key.Length > 1 && !IsInternal(key))
            {
                int upperBound = this._items.GetUpperBound(0);
                bool found = false;
                for (var i = 0; i <= upperBound; i++)
                {
                    if (Operators.CompareString(_items[i].Key, key, false) == 0)
                    {
                        _items[i].Value = value;
                        found = true;
                        break;
                    }
                }

                if (!found)
                {
                    int num = (_items.GetUpperBound(0) + 1);

                    // CopyArray keeps the existing items and grows the array by one slot for the
                    // new item.
                    _items = (MetaData.MetaDataItem[])Utils.CopyArray(_items, new MetaData.MetaDataItem[num + 1]);

                    _items[num].Key = key;
                    _items[num].Value = value;
                }
            }
        }

        /// <summary>
        /// Stores the flag as the \IsReadOnly item, creating it when missing. SetValue and
        /// RemoveKey refuse this key, so this method is the only way to change it.
        /// </summary>
        public void SetValueReadOnly(bool value)
        {
            string metaReadonly = MiMetaReadonly.ToString();
            FormatKey(ref metaReadonly);
            if (_items != null && metaReadonly.Length > 1)
            {
                bool found = false;
                int upperBound = _items.GetUpperBound(0);
                for (int i = 0; i <= upperBound; i++)
                {
                    if (Operators.CompareString(_items[i].Key, metaReadonly, false) == 0)
                    {
                        _items[i].Value = Conversions.ToString(value);
                        found = true;
                        break;
                    }
                }

                if (!found)
                {
                    int num = (_items.GetUpperBound(0) + 1);

                    _items = (MetaData.MetaDataItem[])Utils.CopyArray(_items, new MetaData.MetaDataItem[num + 1]);

                    _items[num].Key = metaReadonly;
                    _items[num].Value = Conversions.ToString(value);
                }
            }
        }

        /// <summary> 
        /// Entfernt ein Element aus der Metadatenliste
        /// </summary> 
        public void RemoveKey(string key)
        {
            int index = -1;
            FormatKey(ref key);
            if (_items != null && key.Length > 1 && !IsInternal(key))
            {
                for (int i = 0, loopTo = _items.GetUpperBound(0); i <= loopTo; i++)
                {
                    if (Operators.CompareString(_items[i].Key, key, false) == 0)
                    {
                        index = i;
                        break;
                    }
                }

                if (index >= 0)
                {
                    // The slot is only reset, not removed: its Key becomes null and the array
                    // keeps its length. Update skips such slots.
                    Array.Clear(_items, index, 1);
                }
            }
        }


        /// <summary> 
        /// Gibt die Liste der benutzerdefinierten Metadatenelemente aus, der führende Backslash wird entfernt (Array of MetaDataItem)
        /// </summary> 
        public MetaData.MetaDataItem[] GetItems()
        {
            MetaData.MetaDataItem[] getItemsRet = null;
            int k = 0;
            checked
            {
                if (_items != null)
                {
                    int num = _items.GetUpperBound(0);
                    for (int i = 0; i <= num; i++)
                    {
                        if (_items[i].Key == null)
                            continue;
                        getItemsRet = (MetaData.MetaDataItem[])Utils.CopyArray(getItemsRet, new MetaData.MetaDataItem[k + 1]);
                        // Drops the backslash that FormatKey and the parser put in front of every
                        // key. Internal items are included too, with their IsReadOnly flag; the
                        // result is null when there are no items.
                        getItemsRet[k].Key = _items[i].Key.Remove(0, 1);
                        getItemsRet[k].Value = _items[i].Value;
                        getItemsRet[k].IsReadOnly = _items[i].IsReadOnly;
                        k++;
                    }
                }
            }

            return getItemsRet;
        }

        /// <summary> 
        /// Speichert das aktuelle Metadaten-Set in der Tab-Datei
        /// </summary> 
        public bool Update()
        {
            string newMetaText = "ReadOnly" + Environment.NewLine + "begin_metadata" + Environment.NewLine;
            foreach (var item in _items)
            {
                if (item.Key != null)
                {
                    // Quotes in values are doubled, which InitFromMetaText reverses when the file
                    // is read again.
                    newMetaText += @"""" + item.Key + @""" = """ + item.Value.Replace("\"", "\"\"") + @"""" + Environment.NewLine;
                }
            }
            newMetaText += "end_metadata" + Environment.NewLine;
            // Code page 1252 is used both for reading and for writing the file.
            var enc = Encoding.GetEncoding(1252);
            StreamWriter sw = new StreamWriter(_tabFile, false, enc);
            sw.Write(_tabText);
            sw.Write(newMetaText);
            sw.Close();
            return true;
        }

        /// <summary> 
        /// Stellt fest, ob ein gegebener Key als benutzerdefiniertes Metaelement eingesetzt werden darf.
        /// </summary> 
        public static bool IsInternal(string key)
        {
            FormatKey(ref key);
            // Only the exact \IsReadOnly key matches, but any key starting with \ActiveObject
            // counts as internal. The key is formatted first, so a name given without the
            // backslash is caught as well.
            if (key.IsEqual(MiMetaReadonly, true))
                return true;
            else
                return key.StartsWithIC(MiMetaActiveobject);
        }

        /// <summary> 
        /// Initialisiert die Metadatenklasse aus der Metadatei der Tab-Datei
        /// </summary> 
        bool InitFromFile()
        {
            var enc = Encoding.GetEncoding(1252);
            System.IO.StreamReader sr = new System.IO.StreamReader(_tabFile, enc);
            _tabText = sr.ReadToEnd();
            sr.Close();

            if (Strings.InStr(_tabText, "!table", CompareMethod.Text) != 1) // 1-basiert!
                throw new Exception("Unbekanntes Tab-Format!");
            if (Strings.InStr(_tabText, @"!version", CompareMethod.Text) < 1)
                throw new Exception("Unbekanntes Tab-Format!");

            string metaDataIntro = Environment.NewLine + "begin_metadata" + Environment.NewLine;
            checked
            {
                // InStr is 1-based and returns 0 when absent, so subtracting 1 gives a 0-based
                // index or -1. The match starts at the line break before begin_metadata.
                int metaDataStart = Strings.InStr(_tabText, metaDataIntro, CompareMethod.Binary) - 1;
                if (metaDataStart > 0)
                {
                    _metaText = _tabText.Substring(metaDataStart);
                    // _tabText keeps only the text before the metadata block, so Update can append
                    // a freshly built block in its place.
                    _tabText = _tabText.Substring(0, metaDataStart + Environment.NewLine.Length);
                    if (_tabText.EndsWith(Environment.NewLine + "ReadOnly" + Environment.NewLine))
                        _tabText = _tabText.Substring(0, _tabText.Length - "ReadOnly".Length - Environment.NewLine.Length);
                }
                else
                {
                    // Without a block, the whole file stays in _tabText and a default block
                    // holding only \IsReadOnly is parsed instead.
                    _metaText = "ReadOnly" + Environment.NewLine + "begin_metadata" + Environment.NewLine + @"""\IsReadOnly"" = ""FALSE""" + Environment.NewLine + "end_metadata" + Environment.NewLine;
                }

                return InitFromMetaText();
            }
        }

        /// <summary> 
        /// Initialisiert die Metadatenklasse durch einen im Parameter übergebenem Metadaten-Text
        /// </summary> 
        bool InitFromMetaText()
        {
            checked
            {
                string[] sRecords = Strings.Split(_metaText, "end_metadata", -1, CompareMethod.Binary);
                // Every key is written as "\Key", so splitting on a quote followed by a backslash
                // starts each record right after the opening quote; record 0 holds only the header
                // and is skipped.
                sRecords = Strings.Split(sRecords[0], "\"\\", -1, CompareMethod.Binary);

                int count = -1;
                _items = null; // Reset the items
                if (sRecords.GetUpperBound(0) > 0)
                {
                    int upperBound = sRecords.GetUpperBound(0);
                    for (int i = 1; i <= upperBound; i++)
                    {
                        string[] sItems = Strings.Split(sRecords[i], "\" = \"", -1, CompareMethod.Binary);
                        if (sItems.GetUpperBound(0) > 0)
                        {
                            string sKey = @"\" + sItems[0];
                            string sVal = "";
                            int upperBound2 = sItems.GetUpperBound(0);
                            for (int j = 1; j <= upperBound2; j++)
                            {
                                sVal += sItems[j];
                            }

                            // Example: the record Author" = "Ann ""X"""\r\n gives key \Author and,
                            // after dropping the line break, the closing quote and the doubled
                            // quotes, the value Ann "X". Two characters are cut, matching a CR LF
                            // line break.
                            if (sVal.EndsWith(Environment.NewLine))
                            {
                                sVal = sVal.Substring(0, sVal.Length - 2); // whitespace am Schluss herausprügeln
                            }

                            if (sVal.EndsWith(@""""))
                            {
                                sVal = Strings.Left(sVal, sVal.Length - 1);
                            }

                            sVal = sVal.Replace("\"\"", "\"");
                            MetaDataItemVB mdItem = new MetaDataItemVB();
                            count++;

                            _items = (MetaDataItemVB[])Utils.CopyArray(_items, new MetaDataItemVB[count + 1]);
                            mdItem.Key = sKey;
                            // Internal keys are flagged read-only; all others keep false.
                            if (IsInternal(sKey))
                            {
                                mdItem.IsReadOnly = true;
                            }

                            mdItem.Value = sVal;
                            _items[count] = mdItem;
                        }
                    }
                }
                return true;
            }
        }

        /// <summary>
        /// Normalises a key: quotes are removed and a leading backslash is added; the length is
        /// kept, as keys read from the file keep theirs.
        /// </summary>
        static void FormatKey(ref string key)
        {
            key = key.Replace("\"", "");
            if (!key.StartsWithIC(@"\"))
                key = @"\" + key;
        }
    }
}
