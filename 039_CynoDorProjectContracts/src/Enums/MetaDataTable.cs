/*
 * Names the metadata tables referenced by MetaDataEnum attributes; Group, not None, is value 0.
 */
namespace CynoDor.Project.Contracts.Enums
{
    /// <summary>
    ///    Die Metatabellen
    /// </summary>
    public enum MetaDataTable
    {
        Group,
        GroupFolder,
        Table,
        User,
        UserAppData,
        None,
        CynoDor,
        DatabasePath
    }
}
