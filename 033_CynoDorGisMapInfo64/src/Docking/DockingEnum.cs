/*
 * Enumerations for MapInfo Pro's docking manager. MiExtensions.SetDockingProperty sends a
 * DockingProperty member's name as the property string, so renaming a member changes what is sent.
 * DockAbility, DockingState and SideInMode are Enum types that can go in as the value there.
 */
namespace CynoDor.Gis.MapInfo64.Docking
{
    public enum DockAbility
    {
        All,
        Bottom,
        Horizontal,
        Left,
        None,
        Right,
        Tabbed,
        Top,
        Vertical
    }

    public enum DockingProperty
    {
        CanAutoHide,
        CanDock,
        CanClose,
        CanDrag,
        CanFloat,
        DesiredHeightInDockedMode,
        DesiredWidthInDockedMode,
        DockAbility,
        FloatWindowHeight,
        FloatWindowWidth,
        Header,
        Icon,
        IsContextMenuButtonVisible,
        IsContextMenuVisible,
        NoHeader,
        SideInDockedMode,
        SideInFloatMode,
        TargetNameInDockedMode,
        TargetNameInFloatMode,
        SizetoContentInFloat,
        State
    }

    public enum DockingState
    {
        Dock,
        Float,
        Hidden,
        AutoHidden,
        Document
    }

    public enum SideInMode
    {
        Left,
        Top,
        Right,
        Bottom,
        Tabbed
    }
}
