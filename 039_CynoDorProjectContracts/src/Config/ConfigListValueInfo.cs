/*
 * Wraps one entry of a value list: its list id, its sort key and its text, where a null column
 * reads as 0 or an empty string.
 */
using System.Data;
using CynoDor.Shared.Tools;

namespace CynoDor.Project.Contracts.Config
{
    public class ConfigListValueInfo : ConfigInfoBase
    {
        public ConfigListValueInfo(DataRow cfgRow)
            : base(cfgRow)
        {
        }

        public int ListId
        {
            get => GetIntValue("ListId");
            set => Row.UpdateColumn("ListId", value);
        }

        public long Sort
        {
            get => GetLongValue("Sort");
            set => Row.UpdateColumn("Sort", value);
        }

        public string Value
        {
            get => GetStringValue("Value");
            set => Row.UpdateColumn("Value", value);
        }
    }
}
