/*
 * Carries a control's name with its display, tooltip and key-gesture strings as plain settable
 * properties, with no validation or behavior.
 */
namespace CynoDor.Gis.MapInfo64.SerializerV2
{
    public class MapInfoControlResource
    {

        public string Name { get; set; }

        public string DisplayText { get; set; }

        public string TooltipDescription { get; set; }

        public string ToolTipDisabledText { get; set; }

        public string TooltipText { get; set; }

        public string KeyGesture { get; set; }
    }
}
