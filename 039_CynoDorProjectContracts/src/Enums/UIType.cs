/*
 * Five user-interface kinds; None is zero, the default value.
 */
namespace CynoDor.Project.Contracts.Enums
{
    public enum UIType
    {
        None,
        City,
        CityFloating,
        Info,
        Project
    }
}
