/*
 * Auto-commit scope; GroupMetaDataKey.AutoCommit offers these names, default Group.
 */
namespace CynoDor.Project.Contracts.Enums
{
    public enum GroupMetaDataAutoCommitKey
    {
        Table, Group
    }

}
