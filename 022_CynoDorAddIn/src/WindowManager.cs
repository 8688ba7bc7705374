/*
 * Arranges the open map and document windows of MapInfo Pro into one of four layouts picked by a
 * number. Each layout walks the application's window list and sets docking-manager properties by
 * name, taken from the WindowsDockingProperties enum as strings such as "State" and
 * "SideInDockedMode". Layout 2 also groups document windows into a tab group. The instance only
 * keeps the application it was built with, and any number other than 1 to 4 changes nothing.
 */
using System.Windows.Controls;
using CynoDor.RibbonSDK.ViewModel;
using MapInfo.Types;

namespace CynoDor.AddIn
{
    class WindowManager
    {
        public WindowManager(IMapInfoPro mapInfoApplication)
        {
            MapInfoApplication = mapInfoApplication;
        }

        IMapInfoPro MapInfoApplication { get; set; }

        /// <summary>
        /// Windows that are neither map nor document windows are left alone in every layout.
        /// </summary>
        public void SetWindows(int type)
        {
            switch (type)
            {
                // Documents are docked right in a first pass and maps in a second, so all
                // documents get their properties before any map does.
                case 1: //docken rechts
                    foreach (var window in MapInfoApplication.Windows)
                    {
                        if (window.WindowType == WindowType.Document)
                        {
                            MapInfoApplication.DockingManager.SetDockingManagerProperty(window,
                                WindowsDockingProperties.PropertyEnum.SideInDockedMode.ToString(), "Right");
                            MapInfoApplication.DockingManager.SetDockingManagerProperty(window,
                                WindowsDockingProperties.PropertyEnum.State.ToString(), "Dock");
                        }
                    }
                    foreach (var window in MapInfoApplication.Windows)
                    {
                        if (window.WindowType == WindowType.Map)
                        {
                            MapInfoApplication.DockingManager.SetDockingManagerProperty(window,
                                WindowsDockingProperties.PropertyEnum.SideInDockedMode.ToString(), "Right");
                            MapInfoApplication.DockingManager.SetDockingManagerProperty(window,
                                WindowsDockingProperties.PropertyEnum.State.ToString(), "Dock");
                        }
                    }
                    break;

                // The counters decide whether tab grouping happens; every map and document window
                // is first set to the Document state.
                case 2: //docken tab

                    var DocumentCounter = 0;
                    var MapCounter = 0;
                    var tabCounter = 0;
                    IWindowInfo firstOfTab = null;

                    foreach (var window in MapInfoApplication.Windows)
                    {
                        if (window.WindowType == WindowType.Map)
                        {
                            MapCounter = MapCounter + 1;
                        }

                        if (window.WindowType == WindowType.Document)
                        {
                            DocumentCounter = DocumentCounter + 1;
                        }

                        if (window.WindowType == WindowType.Document || window.WindowType == WindowType.Map)
                        {
                            MapInfoApplication.DockingManager.SetDockingManagerProperty(window,
                                WindowsDockingProperties.PropertyEnum.State.ToString(), "Document");
                        }
                    }

                    // Grouping needs at least one map and one document. For example, with 2 maps
                    // and 3 documents, a horizontal tab group is created on the first document and
                    // the documents are added to it; with no maps, nothing is grouped.
                    if (MapCounter > 0 && DocumentCounter > 0)
                    {
                        foreach (var window in MapInfoApplication.Windows)
                        {
                            if (window.WindowType == WindowType.Document)
                            {
                                // tabCounter counts document windows only, so the group is created
                                // on the first document found in the list.
                                tabCounter = tabCounter + 1;
                                if (tabCounter == 1)
                                {
                                    firstOfTab = window;
                                    MapInfoApplication.DockingManager.CreateTabGroup(window, Orientation.Horizontal);
                                }

                                MapInfoApplication.DockingManager.AddToExistingTabGroup(firstOfTab, window);
                            }
                        }
                    }
                    break;

                // One pass sets maps to the Document state and docks documents to the right.
                case 3: //docket gleichmäßig
                    foreach (var window in MapInfoApplication.Windows)
                    {
                        if (window.WindowType == WindowType.Map)
                        {
                            MapInfoApplication.DockingManager.SetDockingManagerProperty(window,
                                WindowsDockingProperties.PropertyEnum.SideInDockedMode.ToString(), "Right");
                            MapInfoApplication.DockingManager.SetDockingManagerProperty(window,
                                WindowsDockingProperties.PropertyEnum.State.ToString(), "Document");
                        }

                        if (window.WindowType == WindowType.Document)
                        {
                            MapInfoApplication.DockingManager.SetDockingManagerProperty(window,
                                WindowsDockingProperties.PropertyEnum.SideInDockedMode.ToString(), "Right");
                            MapInfoApplication.DockingManager.SetDockingManagerProperty(window,
                                WindowsDockingProperties.PropertyEnum.State.ToString(), "Dock");
                        }
                    }
                    break;

                // Documents get the Dock state and then the bottom side, in the reverse of layout
                // 1's property order.
                case 4: //docken unten
                    foreach (var window in MapInfoApplication.Windows)
                    {
                        if (window.WindowType == WindowType.Document)
                        {
                            MapInfoApplication.DockingManager.SetDockingManagerProperty(window,
                                WindowsDockingProperties.PropertyEnum.State.ToString(), "Dock");
                            MapInfoApplication.DockingManager.SetDockingManagerProperty(window,
                                WindowsDockingProperties.PropertyEnum.SideInDockedMode.ToString(), "Bottom");
                        }
                    }

                    // In a second pass, maps get the Document state with their docked side set to
                    // left.
                    foreach (var window in MapInfoApplication.Windows)
                    {
                        if (window.WindowType == WindowType.Map)
                        {
                            MapInfoApplication.DockingManager.SetDockingManagerProperty(window,
                                WindowsDockingProperties.PropertyEnum.State.ToString(), "Document");
                            MapInfoApplication.DockingManager.SetDockingManagerProperty(window,
                                WindowsDockingProperties.PropertyEnum.SideInDockedMode.ToString(), "Left");
                        }
                    }
                    break;
            }
        }
    }
}
