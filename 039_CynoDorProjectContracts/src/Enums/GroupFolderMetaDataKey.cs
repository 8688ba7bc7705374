using CynoDor.Project.Contracts.Attributes;

namespace CynoDor.Project.Contracts.Enums
{
    /// <summary>
    ///     Metadatenkey für alle Gruppenfolder
    /// </summary>
    [MetaDataEnum(nameof(GroupFolderMetaData), MetaDataTable.GroupFolder)]
    public enum GroupFolderMetaDataKey
    {
        /// <summary>
        ///     Nicht definiert
        /// </summary>
        Unknown
    }
}
