/*
 * Rearranges MapInfo's map and browser windows by kind, using the docking manager to turn them
 * into documents and tab groups. SetWindows picks a layout. The grouped modes first call
 * GroupedByType to reset both kinds into documents and gather all browsers into one tab group.
 * Some modes then call GroupedSingle, which splits every map or browser after the first into its
 * own group with the given orientation. Typ4 instead sets the docking side and state of each
 * window, and Normal leaves the layout as it is.
 */
using System.Windows;
using System.Windows.Controls;
using CynoDor.Gis.MapInfo64;
using CynoDor.Gis.MapInfo64.Docking;
using CynoDor.Gis.MapInfo64.Extensions;
using MapInfo.Types;

namespace CynoDor.Gis.MapInfo64.Tools
{
    public class WindowManager
    {
        public WindowManager(IMapInfoPro mapInfoApplication)
        {
            MapInfoApplication = mapInfoApplication;
        }

        private IMapInfoPro MapInfoApplication { get; set; }

        /// <summary>
        /// In the combined modes GroupedByType runs first, and GroupedSingle then works on the
        /// windows as GroupedByType left them.
        /// </summary>
        public void SetWindows(WindowOrderMode type)
        {
            switch (type)
            {
                case WindowOrderMode.Normal:
                    break;
                case WindowOrderMode.GroupedVertical:
                    GroupedByType(Orientation.Vertical);
                    break;
                case WindowOrderMode.GroupedHorizontal:
                    GroupedByType(Orientation.Horizontal);
                    break;
                case WindowOrderMode.GroupedVerticalSingleVertical:
                    GroupedByType(Orientation.Vertical);
                    GroupedSingle(Orientation.Vertical, Orientation.Vertical);
                    break;
                case WindowOrderMode.GroupedVerticalSingleHorizontal:
                    GroupedByType(Orientation.Vertical);
                    GroupedSingle(Orientation.Horizontal, Orientation.Horizontal);
                    break;
                case WindowOrderMode.GroupedHorizontalSingleVerticalAndHorizontal:
                    GroupedByType(Orientation.Horizontal);
                    GroupedSingle(Orientation.Vertical, Orientation.Horizontal);
                    break;
                case WindowOrderMode.GroupedHorizontalSingleHorizontal:
                    GroupedByType(Orientation.Horizontal);
                    GroupedSingle(Orientation.Horizontal, Orientation.Horizontal);
                    break;
                // Both kinds are docked to the right side, with maps given the Document state and
                // browsers the Dock state.
                case WindowOrderMode.Typ4:
                    foreach (var w in MapInfoApplication.Windows)
                    {
                        if (w.WindowType == WindowType.Mapper)
                        {
                            MapInfoApplication.SetDockingProperty(w, DockingProperty.SideInDockedMode, SideInMode.Right);
                            MapInfoApplication.SetDockingProperty(w, DockingProperty.State, DockingState.Document);
                        }
                        if (w.WindowType == WindowType.Browser)
                        {
                            MapInfoApplication.SetDockingProperty(w, DockingProperty.SideInDockedMode, SideInMode.Right);
                            MapInfoApplication.SetDockingProperty(w, DockingProperty.State, DockingState.Dock);
                        }

                    }
                    break;
            }
        }

        /// <summary>
        /// Take 2 maps and 3 browsers as an example: all five are set to Document and removed from
        /// any tab group, browser 1 starts a new group, and browsers 1 to 3 are added to it. With
        /// no maps or no browsers, only the reset happens.
        /// </summary>
        public void GroupedByType(Orientation orientation)
        {
            var viewCount = 0;
            var dataCount = 0;
            var mapperCount = 0;
            IWindowInfo startWindow = null;
            foreach (var w in MapInfoApplication.Windows)
            {
                if (w.WindowType == WindowType.Mapper) mapperCount++;
                if (w.WindowType == WindowType.Browser) viewCount++;
                if (w.WindowType == WindowType.Browser || w.WindowType == WindowType.Mapper)
                {
                    MapInfoApplication.SetDockingProperty(w, DockingProperty.State, DockingState.Document);
                    MapInfoApplication.DockingManager.RemoveFromTabGroup(w);
                }
            }

            if (mapperCount > 0 && viewCount > 0)
            {
                foreach (var w in MapInfoApplication.Windows)
                {
                    if (w.WindowType == WindowType.Browser)
                    {
                        dataCount++;
                        // The first browser creates the group and becomes its anchor. It is also
                        // passed to AddToExistingTabGroup as both the anchor and the window.
                        if (dataCount == 1)
                        {
                            startWindow = w;
                            MapInfoApplication.DockingManager.CreateTabGroup(w, orientation);
                        }
                        MapInfoApplication.DockingManager.AddToExistingTabGroup(startWindow, w);
                    }
                }
            }
        }

        /// <summary>
        /// Leaves the first map and the first browser in place and gives each later one its own tab
        /// group. With 3 maps, for example, maps 2 and 3 are each activated and split off with
        /// viewOrientation.
        /// </summary>
        public void GroupedSingle(Orientation viewOrientation, Orientation datagridOrientation)
        {
            var viewCount = 0;
            var dataCount = 0;
            var mapCount = 0;
            var mapOpenCount = 0;

            foreach (var w in MapInfoApplication.Windows)
            {
                if (w.WindowType == WindowType.Mapper)
                    mapCount++;

                if (w.WindowType == WindowType.Browser)
                    viewCount++;

            }

            if (mapCount > 1)
            {
                foreach (var w in MapInfoApplication.Windows)
                {
                    if (w.WindowType == WindowType.Mapper)
                    {

                        mapOpenCount++;
                        if (mapOpenCount > 1)
                        {
                            MapInfoApplication.DockingManager.ActiveWindow = w;
                            MapInfoApplication.DockingManager.CreateTabGroup(w, viewOrientation);
                        }
                    }
                }
            }

            // Browsers get the same treatment with datagridOrientation, but only when there are at
            // least two.
            if (viewCount > 1)
            {
                foreach (var w in MapInfoApplication.Windows)
                {
                    if (w.WindowType == WindowType.Browser)
                    {
                        dataCount++;
                        if (dataCount > 1)
                        {
                            MapInfoApplication.DockingManager.ActiveWindow = w;
                            MapInfoApplication.DockingManager.CreateTabGroup(w, datagridOrientation);
                        }
                    }
                }
            }
        }
    }
}
