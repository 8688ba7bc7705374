/*
 * Two window placements; Floating comes first, so it has the value 0 and is the default.
 */
namespace CynoDor.Project.Contracts.Enums
{
    public enum WindowStateKey
    {
        Floating,
        Docked
    }
}
