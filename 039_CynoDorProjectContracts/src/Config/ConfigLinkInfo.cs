/*
 * Wraps a row that links tables Tab1 and Tab2 through the columns Link1 and Link2. For a given
 * table, it finds the table at the other end.
 */
using System.Data;
using CynoDor.Shared.Tools;

namespace CynoDor.Project.Contracts.Config
{
    public class ConfigLinkInfo : ConfigInfoBase
    {
        public ConfigLinkInfo(DataRow cfgRow)
            : base(cfgRow)
        {
        }

        public int Id
        {
            get => GetIntValue("Id");
            set => Row.UpdateColumn("Id", value);
        }

        public string Verbindung
        {
            get => GetStringValue("Verbindung");
            set => Row.UpdateColumn("Verbindung", value);
        }

        public string Tab1
        {
            get => GetStringValue("Tab1");
            set => Row.UpdateColumn("Tab1", value);
        }

        public string Link1
        {
            get => GetStringValue("Link1");
            set => Row.UpdateColumn("Link1", value);
        }

        public string Tab2
        {
            get => GetStringValue("Tab2");
            set => Row.UpdateColumn("Tab2", value);
        }

        public string Link2
        {
            get => GetStringValue("Link2");
            set => Row.UpdateColumn("Link2", value);
        }

        public string GetLinkedTableName(string tableName)
        {
            // Tab1 is checked first, so a link whose two ends name the same table returns that
            // table. With no match the result is empty.
            if (Tab1.IsEqual(tableName, true)) return Tab2;
            if (Tab2.IsEqual(tableName, true)) return Tab1;
            return string.Empty;
        }
    }
}
