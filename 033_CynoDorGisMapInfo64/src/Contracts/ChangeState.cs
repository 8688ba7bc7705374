namespace CynoDor.Gis.MapInfo64.Contracts
{
    // Each member is a bit of its own; there are more than 32, so the enum is a long.
    [System.Flags]
    public enum ChangeState : long
    {
        /// <summary>
        /// Unchanged is 0 and the default value. HasFlag(Unchanged) is always true, and GetFlags
        /// leaves it out.
        /// </summary>
        Unchanged,
        Visibility=1,
        Caption=2,
        New=4,
        IsLarge =8,
        Application = 1L << 4,
        SmallIconName = 1L << 5,
        LargeIconName = 1L << 6,
        Index = 1L << 7,
        KeyTip = 1L << 8,
        Enabled = 1L << 9,
        CommandId = 1L << 10,
        DrawMode = 1L << 11,
        IsToggle = 1L << 12,
        IsSelected = 1L << 13,
        ModifierKeys = 1L << 14,
        IconDll = 1L << 15,
        Requires = 1L << 16,
        HelpId = 1L << 17,
        Orientation = 1L << 18,
        RequiresSelection = 1L << 19,
        RequiresReadOnly = 1L << 20,
        RequiresEditable = 1L << 21,
        RequiresMappable = 1L << 22,
        RequiresFrontWindow = 1L << 23,
        Width = 1L << 24,
        Height = 1L << 25,
        Calling = 1L << 26,
        CallingParameters = 1L << 27,
        RunCommand = 1L << 28,
        Cursor = 1L << 29,
        OriginalCursor = 1L << 30,
        CursorDll = 1L << 31,
        KeyGesture = 1L << 32,
        Comment = 1L << 33,
        Type = 1L << 34,
        ToolTipDescription = 1L << 35,
        ToolTipText = 1L << 36,
        ToolTipDisabledText = 1L << 37,
        ParentControlName = 1L << 38,
        ParentControlType = 1L << 39,
        MaxIndex = 1L << 40,
        HideInEdition = 1L << 41,
        Inline = 1L << 42,
        IsContextual = 1L << 43,
        // A change of a property that alters the ribbon's layout (Ribbon Designer, 050: IsLarge).
        StructurePropertiesChange = 1L << 44
    }
}
