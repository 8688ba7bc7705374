/*
 * Five application name keys; Unknown is zero, the default value.
 */
namespace CynoDor.Project.Contracts.Enums
{
    public enum ApplicationNameKey
    {
        Unknown,
        Project,
        City,
        All,
        Management
    }
}
