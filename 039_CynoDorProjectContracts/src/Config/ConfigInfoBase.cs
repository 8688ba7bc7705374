/*
 * Base for the typed row wrappers. It keeps the DataRow and provides getters that turn DBNull into
 * 0, an empty string or false.
 */
using System;
using System.Data;
using CynoDor.Shared.Tools;

namespace CynoDor.Project.Contracts.Config
{
    public abstract class ConfigInfoBase
    {
        protected readonly DataRow Row;

        /// <summary>
        /// Der Konstruktor erlaubt es Config-Informationen direkt lesen/schreiben zu können, ohne dass ein Zwischenschritt eingefügt werden muss.
        /// </summary>
        internal ConfigInfoBase(DataRow cfgRow)
        {
            Row = cfgRow;
        }

        internal string GetStringValue(string columnName, bool trimmed = true)
        {
            // By default only spaces are trimmed, not tabs or line breaks.
            if (Row.IsNull(columnName)) return "";
            var value = Row.GetString(columnName);
            return trimmed ? value.Trim(' ') : value;
        }

        internal long GetLongValue(string columnName)
        {
            if (Row.IsNull(columnName)) return 0;
            return Row.GetLong(columnName);
        }

        internal int GetIntValue(string columnName)
        {
            if (Row.IsNull(columnName)) return 0;
            return Row.GetInt32(columnName);
        }

        internal byte GetByteValue(string columnName)
        {
            if (Row.IsNull(columnName)) return 0;
            return Row.GetByte(columnName);
        }

        internal bool GetBoolValue(string columnName)
        {
            return !Row.IsNull(columnName) && Row.GetBoolean(columnName);
        }

        internal void Delete()
        {
            // DataRow.Delete removes a newly added row at once; any other row is marked Deleted
            // until its changes are accepted.
            Row.Delete();
        }
    }
}
