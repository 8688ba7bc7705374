/*
 * Wraps one MapInfo window by id. Open and Title read the window collection, while Table, Width
 * and Height evaluate MapBasic WindowInfo with a numeric attribute code. The remaining methods
 * send Set Map Window, Update Window or Close Window commands. All commands go through
 * BaseInfo.Exec, so failures are written to the console and not rethrown.
 */
using System.Globalization;
using System.Linq;

namespace CynoDor.Gis.MapInfo64
{
    public class WindowInfo : BaseInfo
    {
        public WindowInfo(int id, MapInfoGis mapInfoGis) : base(null, mapInfoGis)
        {
            WindowId = id;
        }

        public int WindowId { get; }

        /// <summary>
        /// Scans the window collection on each read, so the value becomes false once the window is
        /// gone.
        /// </summary>
        public bool Open => MapInfoGis.MapInfoProfessional.Windows.FirstOrDefault(w => w.WindowId == WindowId) != null;

        public string Title
        {
            get => MapInfoGis.MapInfoProfessional.Windows.FirstOrDefault(w => w.WindowId == WindowId)?.Name;
            // Inner double quotes are doubled so the title stays one MapBasic string: My "A"
            // becomes "My ""A""". A null value gives an empty title.
            set => Exec($@"Set Window {WindowId} Title ""{value?.Replace("\"", "\"\"")}""");
        }

        public string Table => GetWindowInfoString(WindowInfoAttributeEnum.Table);

        public double Width => GetWindowInfoDouble(WindowInfoAttributeEnum.Width);

        public double Height => GetWindowInfoDouble(WindowInfoAttributeEnum.Height);

        private enum WindowInfoAttributeEnum
        {
            Name = 1,
            Type = 3,
            Width = 4,
            Height = 5,
            X = 6,
            Y = 7,
            Table = 10,
            WindowId = 13,
            EnhancedRendering = 45
        }

        /// <summary>
        /// The map command is sent for any window id. For a window that is not a map, MapInfo's
        /// error is only logged.
        /// </summary>
        public void ZoomEntire()
        {
            Exec($@"Set Map Window {WindowId} Zoom Entire");
        }

        /// <summary>
        /// Invariant formatting keeps a dot as the decimal separator, giving 7.5 rather than 7,5
        /// under a German culture, so the comma still separates the two coordinates.
        /// </summary>
        public void SetCenter(double longitude, double latitude)
        {
            Exec($@"Set Map Window {WindowId} Center ({longitude.ToString(CultureInfo.InvariantCulture)},{latitude.ToString(CultureInfo.InvariantCulture)})");
        }

        public void SetRedraw(bool on)
        {
            Exec($@"Set Map Window {WindowId} Redraw {(on ? "On" : "Off")}");
        }

        public void Update()
        {
            Exec($@"Update Window {WindowId}");
        }

        public void Close()
        {
            Exec($@"Close Window {WindowId}");
        }

        private string GetWindowInfoString(WindowInfoAttributeEnum attribute)
        {
            return Eval($@"WindowInfo({WindowId}, {(int)attribute})");
        }

        private double GetWindowInfoDouble(WindowInfoAttributeEnum attribute)
        {
            // Returns 0 when the window does not exist or the result is not a number.
            return EvalDouble($@"WindowInfo({WindowId}, {(int)attribute})");
        }
    }
}
