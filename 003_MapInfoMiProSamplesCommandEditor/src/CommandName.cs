namespace MapInfo.MiPro.Samples.CommandEditor
{
    /// <summary>A command a window shortcut can run, as the shortcut list's command column offers it.</summary>
    public class CommandName
    {
        public string Name { get; set; }

        public int CommandId { get; set; }

        public string ToolTip { get; set; }
    }

    /// <summary>A window type whose shortcuts can be edited, with the header the dialog shows for it.</summary>
    public class WindowName
    {
        public MapInfo.Types.WindowType WindowType { get; set; }

        public string Header { get; set; }
    }
}
