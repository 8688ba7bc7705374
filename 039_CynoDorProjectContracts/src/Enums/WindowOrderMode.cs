/*
 * Enum listing window ordering modes, each pinned to an explicit integer value.
 */
namespace CynoDor.Project.Contracts.Enums
{
    public enum WindowOrderMode
    {
        SingleHorizontal = 0,
        SingleVertical = 1,
        GroupedHorizontal = 2,
        GroupedVertical = 3,
        Typ4 = 4
    }
}
