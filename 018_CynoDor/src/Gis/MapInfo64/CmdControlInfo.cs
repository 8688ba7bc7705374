using CynoDor.Gis.MapInfo64.Serializer;

namespace CynoDor.Gis.MapInfo64
{
    /// <summary>
    /// simple short and good enough for the buttons to and to handle
    /// this is part of the toggle button handling
    /// </summary>
    public class CmdControlInfo
    {
        public string Name { get; set; }
        public bool IsToggle { get; set; }
        public Control.TypeEnum Type { get; set; }

        public static CmdControlInfo FromControl(Control control)
        {
            // Copies only name, toggle flag and type. control must not be null.
            return new CmdControlInfo() { Name = control.Name, IsToggle = control.IsToggle, Type = control.Type };
        }
    }
}
