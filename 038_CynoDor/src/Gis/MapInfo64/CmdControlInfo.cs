/*
 * Copies a control's name, toggle flag and type into a small standalone object, which
 * DelegateCommand hands to its execute action.
 */
using CynoDor.Gis.MapInfo64.Serializer;

namespace CynoDor.Gis.MapInfo64
{
    public class CmdControlInfo
    {
        public string Name { get; set; }
        public bool IsToggle { get; set; }
        public Control.TypeEnum Type { get; set; }

        public static CmdControlInfo FromControl(Control control)
        {
            var cmd = new CmdControlInfo();
            cmd.Name = control.Name;
            cmd.IsToggle = control.IsToggle;
            cmd.Type = control.Type;
            return cmd;
        }
    }
}
