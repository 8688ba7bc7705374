namespace CynoDor.Gis.MapInfo64.Contracts
{
    [System.Flags]
    public enum ChangeState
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
        Application=9,
        SmallIconName=10,
        LargeIconName=11,
        Index=12,
        KeyTip=13,
        Enabled = 14,
        CommandId = 15,
        DrawMode = 16,
        IsToggle = 17,
        IsSelected = 18,
        ModifierKeys =19,
        IconDll = 20,
        Requires = 21,
        HelpId = 22,
        Orientation = 23,
        RequiresSelection = 24,
        RequiresReadOnly = 25,
        RequiresEditable = 26,
        RequiresMappable = 27,
        RequiresFrontWindow = 28,
        Width = 29,
        Height = 30,
        Calling = 31,
        CallingParameters = 32,
        RunCommand = 33,
        Cursor = 34,
        OriginalCursor = 35,
        CursorDll = 36,
        KeyGesture = 37,
        Comment = 38,
        Type = 39,
        ToolTipDescription = 40,
        ToolTipText =41,
        ToolTipDisabledText = 42,
        ParentControlName = 43,
        ParentControlType = 44,
        MaxIndex = 45,
        HideInEdition = 46,
        Inline = 47,
        IsContextual = 48,
        // A change of a property that alters the ribbon's layout (Ribbon Designer, 050: IsLarge).
        StructurePropertiesChange = 49
    }
}
