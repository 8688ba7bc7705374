/*
 * Three debug targets: none, file or database; None is default.
 */
namespace CynoDor.Project.Contracts.Enums
{
    public enum DebugType
    {
        None,
        File,
        Database
    }
}
