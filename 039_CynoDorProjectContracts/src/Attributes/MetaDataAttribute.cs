using System;
using CynoDor.Project.Contracts.Enums;

namespace CynoDor.Project.Contracts.Attributes
{
    /// <summary>
    /// Beschreibt einen Metadatenschlüssel (Enum-Feld): Beschreibung, Datentyp, Standardwert, Werteliste, ausblenden,
    /// Untergruppe und ob er in der Oberfläche angezeigt wird (C#-Fassung von 041 MetaData.vb).
    /// </summary>
    [AttributeUsage(AttributeTargets.Field)]
    public class MetaDataAttribute : Attribute
    {
        public MetaDataAttribute(string description, string dataType = "", string defaultValue = "", string[] values = null,
            bool hide = false, string subLabel = "", bool showInUi = true)
        {
            Description = description;
            DataType = dataType;
            DefaultValue = defaultValue;
            Values = values ?? new string[] { };
            Hide = hide;
            SubLabel = subLabel;
            ShowInUi = showInUi;
        }

        public string Description { get; }
        public string DataType { get; }
        public string DefaultValue { get; }
        public string[] Values { get; }
        public bool Hide { get; }
        public string SubLabel { get; }
        public bool ShowInUi { get; }
    }

    /// <summary>
    /// Kennzeichnet ein Enum als Metadatenschlüssel der Tabelle <see cref="MetaDataTable"/>.
    /// </summary>
    [AttributeUsage(AttributeTargets.Enum)]
    public class MetaDataEnumAttribute : Attribute
    {
        public MetaDataEnumAttribute(string description, MetaDataTable table = MetaDataTable.None)
        {
            Description = description;
            MetaDataTable = table;
        }

        public string Description { get; }
        public MetaDataTable MetaDataTable { get; }
    }

    /// <summary>
    /// Anzeige eines Enum-Felds in der Oberfläche: Kurztext und Tooltip.
    /// </summary>
    [AttributeUsage(AttributeTargets.Field)]
    public class ToolTipAttribute : Attribute
    {
        public ToolTipAttribute(string description, string toolTip)
        {
            Description = description;
            ToolTip = toolTip;
        }

        public string Description { get; }
        public string ToolTip { get; }
    }
}
