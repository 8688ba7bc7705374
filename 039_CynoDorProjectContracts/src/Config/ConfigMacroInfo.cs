/*
 * Wraps a macro configuration row, with typed getters from the base class and setters that write
 * straight into the same DataRow.
 */
using System.Data;
using CynoDor.Extensions;

namespace CynoDor.Project.Contracts.Config
{
    public class ConfigMacroInfo : ConfigInfoBase
    {
        public ConfigMacroInfo(DataRow cfgRow) : base(cfgRow)
        {
        }

        /// <summary>
        /// Column names here are inline literals rather than table constants, so a renamed column
        /// must be changed in each place by hand.
        /// </summary>
        public int Id { get => GetIntValue("Id"); set => Row.UpdateColumn("Id", value); }

        public string Name { get => GetStringValue("Name", true); set => Row.UpdateColumn("Name", value); }

        public string Text { get => GetStringValue("Text", true); set => Row.UpdateColumn("Text", value); }

        public int Sort { get => GetIntValue("Sort"); set => Row.UpdateColumn("Sort", value); }

        public string Icon { get => GetStringValue("Icon", true); set => Row.UpdateColumn("Icon", value); }
    }
}
