// Stand-in for MapInfo Pro's .NET API (MapInfo.Types.dll, namespace MapInfo.Commands): the host's commands and
// key shortcuts as the command editor reads and writes them (commands.xml / the .mnu file, by XmlSerializer).
using System.Collections.Generic;
using MapInfo.Types;

namespace MapInfo.Commands
{
    public class MapInfoProCommand
    {
        public string Name { get; set; }
        public int MenuId { get; set; }
        public string DisplayText { get; set; }
        public string KeyGesture { get; set; }
        public string SmallIcon { get; set; }
        public string LargeIcon { get; set; }
        public string MenuItemText { get; set; }
        public string MenuItemToggleText { get; set; }
        public string ToolTipText { get; set; }
        public string ToolTipDescription { get; set; }
        public string ToolTipDisabledText { get; set; }
    }

    public class MapInfoProKeyShortcut
    {
        public int CommandId { get; set; }
        public string Key { get; set; }
        public char CharCode { get; set; }
        public bool Control { get; set; }
        public bool Shift { get; set; }
        public WindowType WindowType { get; set; }
    }

    /// <summary>The command a key runs in a window of the host.</summary>
    public class MappedKeyCommand
    {
        public int Command { get; set; }
        public bool Control { get; set; }
        public bool Shift { get; set; }
    }

    public class MapInfoDictionary<TKey, TValue> : Dictionary<TKey, TValue>
    {
    }

    public enum WindowCommandID
    {
        RotateMapWindow = 1,
        RotateLayout = 2,
        LoadKeyGestures = 3,
    }
}

namespace MapInfo.Types.Properties
{
    /// <summary>The host's texts the add-ins show.</summary>
    public static class Resources
    {
        public static string ViewWindow_Label => "Map Window";
    }
}
