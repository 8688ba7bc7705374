using MapInfo.Types;

namespace CynoDor.Gis.MapInfo64.Tools
{
    /// <summary>
    /// Values are explicit from 0 to 8. Changing a number changes which mode a stored value
    /// selects.
    /// </summary>
    public enum WindowOrderMode
    {
        SingleHorizontal = 0,   ///< Each MDI window occupies its own Windows taskbar entry. Windows are arranged horizontally.
        SingleVertical = 1,     ///< Each MDI window occupies its own Windows taskbar entry. Windows are arranged vertically.
        GroupedHorizontal = 2,  ///< All MDI windows occupy one Windows taskbar entry. Windows are arranged horizontally.
        GroupedVertical = 3,    ///< All MDI windows occupy one Windows taskbar entry. Windows are arranged vertically.
        /// <summary>
        /// Typ4 keeps 4 taken, so no other member can reuse it.
        /// </summary>
        Typ4 = 4,
        GroupedVerticalSingleVertical = 5,          ///< The last Window of the group is selected - it occupies its own Windows taskbar entry. Windows are arranged vertically.
        GroupedVerticalSingleHorizontal = 6,        ///< The last Window of the group is selected - it occupies its own Windows taskbar entry. Windows are arranged horizontally.
        GroupedHorizontalSingleVerticalAndHorizontal = 7,   ///< The last Windows is shown, but not maximized - it occupies its own Windows taskbar entry.Windows are arranged horizontally.
        GroupedHorizontalSingleHorizontal = 8,      ///< The last Windows is shown ans maximized - it occupies its own Windows taskbar entry.Windows are arranged horizontally.
        Normal = 9                                  ///< The windows stay as they are.
    };
}
