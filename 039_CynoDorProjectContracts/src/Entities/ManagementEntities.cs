using System;
using System.Collections.Generic;
using System.Xml.Serialization;
using CynoDor.Project.Contracts.Enums;

namespace CynoDor.Project.Contracts.Entities
{
    // Entities of the management database that the classes of this part name (navigation collections, permissions,
    // nameof in the *MetaDataKey enums) with only the members they use; their fuller VB forms stand in
    // 041 CynoDor.Project.ManagementData(.Tables).

    public class User
    {
        public Guid Id { get; set; } = Guid.NewGuid();
    }

    public class MacroUser
    {
        public Guid UserId { get; set; }
        public AccessRightType Permission { get; set; }
    }

    public class MacroUserGroup
    {
        public AccessRightType Permission { get; set; }
        public virtual UserGroup UserGroup { get; set; }
    }

    public class GroupCollection { }

    public class GroupMetaData
    {
        public string Key { get; set; }
        public string Value { get; set; }
    }

    public class GroupUser { }

    public class GroupUserGroup { }

    public class GroupFolderMetaData { }

    public class DatabasePathMetaData { }

    public class MultiEditor { }

    public class MultiEditorUserGroup { }

    public class TableRelation { }

    /// <summary>
    /// Spaltenmaske einer Tabelle im Papierkorb (RecycleBinTable.ColumnInfo): &lt;ColumnInfo&gt;&lt;Column Name=".." .../&gt;&lt;/ColumnInfo&gt;.
    /// </summary>
    [XmlRoot("ColumnInfo")]
    public class RecyleBinMetaData
    {
        public static RecyleBinMetaData Deserialize(string xmlstring)
        {
            return Helpers.DeserializeFromString<RecyleBinMetaData>(xmlstring, false);
        }

        public string Serialize()
        {
            return Helpers.SerializeToString<RecyleBinMetaData>(this, false);
        }

        [XmlElement("Column")]
        public List<RecyleBinMetaDataColumn> RecyleBinMetaDataColumns { get; set; } = new List<RecyleBinMetaDataColumn>();
    }

    /// <summary>
    /// Tabellentyp einer Tabelle im Papierkorb (RecycleBinTable.MetaData): &lt;TabType&gt;SEAMLESS&lt;/TabType&gt;.
    /// </summary>
    [XmlRoot("TabType")]
    public class RecyleBinMetaDataTabType
    {
        public static RecyleBinMetaDataTabType Deserialize(string xmlstring)
        {
            return Helpers.DeserializeFromString<RecyleBinMetaDataTabType>(xmlstring, false);
        }

        public string Serialize()
        {
            return Helpers.SerializeToString<RecyleBinMetaDataTabType>(this, false);
        }

        [XmlText]
        public string TabType { get; set; }
    }
}
