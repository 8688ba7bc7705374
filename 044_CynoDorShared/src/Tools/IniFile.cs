using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Text;

namespace CynoDor.Shared.Tools
{
    /// <summary>
    /// Reads and writes values of an ini file ([Section] / Key=Value lines, ANSI text).
    /// Sections and keys match without regard to case; a missing file, section or key gives the default.
    /// Sections and keys may be given as text or as enum values (their names are used).
    /// </summary>
    public class IniFile
    {
        private static readonly Encoding IniEncoding = Encoding.GetEncoding(1252);

        /// <summary>
        /// Ini file with its full path. Nothing is read or created until the first call.
        /// </summary>
        public IniFile(string fileName)
        {
            FileName = fileName;
        }

        public string FileName { get; }

        #region Read

        public string GetString(object section, object key, object @default = null)
        {
            return ReadValue(Convert.ToString(section), Convert.ToString(key)) ?? Convert.ToString(@default, CultureInfo.InvariantCulture) ?? "";
        }

        public int GetInteger(object section, object key, int @default = 0)
        {
            int value;
            return int.TryParse(ReadValue(Convert.ToString(section), Convert.ToString(key)), NumberStyles.Integer, CultureInfo.InvariantCulture, out value) ? value : @default;
        }

        public bool GetBoolean(object section, object key, bool @default = false)
        {
            string text = ReadValue(Convert.ToString(section), Convert.ToString(key));
            bool value;
            int number;
            if (bool.TryParse(text, out value)) return value;
            if (int.TryParse(text, out number)) return number != 0;
            return @default;
        }

        #endregion

        #region Write

        public void WriteString(object section, object key, object value)
        {
            WriteValue(Convert.ToString(section), Convert.ToString(key), Convert.ToString(value, CultureInfo.InvariantCulture) ?? "");
        }

        public void WriteInteger(object section, object key, int value)
        {
            WriteString(section, key, value);
        }

        public void WriteBoolean(object section, object key, bool value)
        {
            WriteString(section, key, value);
        }

        #endregion

        #region File

        /// <summary>
        /// Value of the key in the section (trimmed), or null when the file, section or key is missing.
        /// </summary>
        protected virtual string ReadValue(string section, string key)
        {
            if (!File.Exists(FileName)) return null;
            bool inSection = false;
            foreach (string raw in File.ReadAllLines(FileName, IniEncoding))
            {
                string line = raw.Trim();
                if (line.StartsWith("[") && line.EndsWith("]"))
                {
                    inSection = string.Equals(line.Substring(1, line.Length - 2).Trim(), section, StringComparison.OrdinalIgnoreCase);
                    continue;
                }
                int pos = line.IndexOf('=');
                if (inSection && pos > 0 && string.Equals(line.Substring(0, pos).Trim(), key, StringComparison.OrdinalIgnoreCase))
                    return line.Substring(pos + 1).Trim();
            }
            return null;
        }

        /// <summary>
        /// Sets the key in the section; the section is added at the end and the file created when missing.
        /// </summary>
        protected virtual void WriteValue(string section, string key, string value)
        {
            var lines = new List<string>(File.Exists(FileName) ? File.ReadAllLines(FileName, IniEncoding) : new string[0]);
            int sectionLine = -1, insertAt = -1, keyLine = -1;
            for (int i = 0; i < lines.Count && keyLine < 0; i++)
            {
                string line = lines[i].Trim();
                if (line.StartsWith("[") && line.EndsWith("]"))
                {
                    if (sectionLine >= 0) break;
                    if (string.Equals(line.Substring(1, line.Length - 2).Trim(), section, StringComparison.OrdinalIgnoreCase)) sectionLine = insertAt = i;
                    continue;
                }
                if (sectionLine < 0 || line.Length == 0) continue;
                insertAt = i;
                int pos = line.IndexOf('=');
                if (pos > 0 && string.Equals(line.Substring(0, pos).Trim(), key, StringComparison.OrdinalIgnoreCase)) keyLine = i;
            }

            string entry = key + "=" + value;
            // An existing entry keeps the spelling of its key.
            if (keyLine >= 0) lines[keyLine] = lines[keyLine].Substring(0, lines[keyLine].IndexOf('=')).Trim() + "=" + value;
            else if (sectionLine >= 0) lines.Insert(insertAt + 1, entry);
            else
            {
                lines.Add("[" + section + "]");
                lines.Add(entry);
            }

            string dir = Path.GetDirectoryName(Path.GetFullPath(FileName));
            if (!Directory.Exists(dir)) Directory.CreateDirectory(dir);
            File.WriteAllLines(FileName, lines, IniEncoding);
        }

        #endregion
    }
}
