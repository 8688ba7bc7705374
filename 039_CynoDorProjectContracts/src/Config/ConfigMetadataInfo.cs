/*
 * Wraps a metadata row of Type, Ref, Ref2, Key and Value columns, with typed getters from the base
 * class and setters that write straight into the same DataRow.
 */
using System.Data;
using CynoDor.Extensions;

namespace CynoDor.Project.Contracts.Config
{
    public class ConfigMetaDataInfo : ConfigInfoBase
    {
        /// <summary>
        /// PrimaryKey is 0 and Hide is explicitly 6; values 1 to 5 have no name in this enum.
        /// </summary>
        public enum Keys
        {
            PrimaryKey,
            Hide = 6
        }

        public ConfigMetaDataInfo(DataRow cfgRow) : base(cfgRow)
        {
        }

        public int Id { get => GetIntValue("Id"); set => Row.UpdateColumn("Id", value); }

        public string Type { get => GetStringValue("Type", true); set => Row.UpdateColumn("Type", value); }

        public string Ref { get => GetStringValue("Ref", true); set => Row.UpdateColumn("Ref", value); }

        public string Ref2 { get => GetStringValue("Ref2", true); set => Row.UpdateColumn("Ref2", value); }

        /// <summary>
        /// Key is held as free text here, not as the Keys enum, so any conversion between the two
        /// happens outside this class.
        /// </summary>
        public string Key { get => GetStringValue("Key", true); set => Row.UpdateColumn("Key", value); }

        public string Value { get => GetStringValue("Value", true); set => Row.UpdateColumn("Value", value); }
    }
}
