/*
 * Turns the host's live ribbon into serializer objects and saves them to an XML file. SaveRibbons
 * walks the main tabs, two chosen contextual tabs, every context menu and the map mini toolbar,
 * turning each host control into a Serializer.Control through the recursive GetControl/GetControls
 * pair. The same class also has helpers that the loading side uses: applying saved settings to
 * existing controls, building cursor strings and icon URIs, and finding WPF or host controls by
 * name, with or without an application prefix. Two cached fields are shared: _resourceReader is
 * created lazily for icon lookups, and _miControlList is dropped by RefreshMIControls or by a
 * remoting failure.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Windows.Controls;
using System.IO;
using CynoDor.Gis.MapInfo64.Serializer;
using CynoDor.Gis.MapInfo64.Error;
using System.Windows;

namespace CynoDor.Gis.MapInfo64
{
    public partial class RibbonBuilder
    {
        #region properties
        public CynoDor.Gis.MapInfo64.SerializerV2.CynoDor.Gis.MapInfo64.Serializer.ApplicationInfo AppInfo { get; set; }
        #endregion

        #region Modify Control
        /// <summary>
        /// Any serialized orientation other than Horizontal, including an unset default, becomes
        /// Vertical on the host panel.
        /// </summary>
        private void ModifyWrapPanel(MapInfo.Types.IWrapPanel miCtrl, Serializer.Control control)
        {
            miCtrl.Orientation = (control.Orientation == CynoDor.Gis.MapInfo64.Serializer.Control.OrientationEnum.Horizontal) ? Orientation.Horizontal : Orientation.Vertical;
        }

        private void ModifyControl(MapInfo.Types.IMapInfoControl miCtrl, CynoDor.Gis.MapInfo64.Serializer.Control control)
        {
            // Nothing happens unless the serialized control asks to change an existing control.
            if (!control.ModifyExistingControl) return;
            try
            {
                // The caption is replaced only when it differs and the new one is non-empty, so an
                // empty saved caption keeps the host's current text.
                if (miCtrl.Caption != control.Caption)
                    if (!string.IsNullOrEmpty(control.Caption))
                        miCtrl.Caption = control.Caption;

                // Image controls get their extra settings from ModifyImageControl. Any exception
                // is logged and not rethrown, so a caption already changed above stays changed.
                if (miCtrl is MapInfo.Types.IImageControl)
                    ModifyImageControl((MapInfo.Types.IImageControl)miCtrl, control);
            }
            catch (Exception ex)
            {
                ErrorHandler.Write(ex);
            }
        }

        /// <summary>
        /// Clamps a wanted position to the collection size, so an index past the end becomes the
        /// append position. For example, index 7 with 3 controls gives 3. Negative values pass
        /// through unchanged.
        /// </summary>
        private int GetIndex(int controlIndex, int controlsCount)
        {
            return Math.Min(controlIndex, controlsCount);
        }
        #endregion

        #region save
        /// <summary>
        /// Saves to ResourcesSDK.xml in the directory of the executing assembly, using a fixed
        /// default resource namespace.
        /// </summary>
        public void SaveRibbons()
        {
            var activeAssembly = System.Reflection.Assembly.GetExecutingAssembly();
            var directoryPath = System.IO.Path.GetDirectoryName(activeAssembly.Location);

            string resourceDefaultNameSpace = "http://www.vendor.example/Resources";
            var path = System.IO.Path.Combine(directoryPath, "ResourcesSDK.xml");
            SaveRibbons(path, resourceDefaultNameSpace);
        }

        /// <summary>
        /// Builds one Serializer.Ribbon in a fixed order (main tabs, filtered contextual tabs,
        /// context menus, mini toolbar, then version and locale) before a single Save call writes
        /// it to path. The backstage option tab is created with an empty control list and is not
        /// filled here.
        /// </summary>
        public void SaveRibbons(string path, string resourceDefaultNameSpace = null)
        {
            // Create the Ribbon container to hold all the items being serialized.
            var ribbon = new CynoDor.Gis.MapInfo64.Serializer.Ribbon
            {
                BackStageOptionTab = new CynoDor.Gis.MapInfo64.Serializer.BackStageOptionTab
                {
                    Controls = new List<Serializer.Control>()
                }

            };

            // Each tab's Index is its position in the host's main tab collection.
            ribbon.Tabs = new List<Serializer.Tab>();
            for (var i = 0; i < MapInfoApplication.Ribbon.Tabs.Count; i++)
            {
                var tab = MapInfoApplication.Ribbon.Tabs[i];
                var tabToAdd = new CynoDor.Gis.MapInfo64.Serializer.Tab
                {
                    Index = i,
                    Name = tab.Name,
                    Caption = tab.Caption,
                    KeyTip = tab.KeyTip,
                    Application = RibbonBuilder.AppMapInfo,
                    Groups = new List<CynoDor.Gis.MapInfo64.Serializer.Group>()
                };

                for (var j = 0; j < tab.Groups.Count; j++)
                {
                    var group = tab.Groups[j];
                    // Substring(3) drops the first three characters of the tab name to form the
                    // tab key for icon lookups; for example, "TabHome" gives "Home". A tab name
                    // shorter than three characters would throw ArgumentOutOfRangeException.
                    var groupToAdd = new CynoDor.Gis.MapInfo64.Serializer.Group
                    {
                        Index = j,
                        Name = group.Name,
                        Caption = group.Caption,
                        KeyTip = GetValue(group.KeyTip),
                        Application = RibbonBuilder.AppMapInfo,
                        Controls = GetControls(group.Controls, group.Name, tabToAdd.Name.Substring(3))
                    };
                    tabToAdd.Groups.Add(groupToAdd);
                }

                ribbon.Tabs.Add(tabToAdd);
            }

            // Only the contextual tabs named TabLayerStyle and TabLayerLabeling are saved, with a
            // case-sensitive match. Their Index is their position inside their own contextual
            // group, not across the whole ribbon.
            for (var k = 0; k < MapInfoApplication.Ribbon.ContextualTabGroups.Count; k++)
            {
                var contextualTabGroup = MapInfoApplication.Ribbon.ContextualTabGroups[k];
                for (var j = 0; j < contextualTabGroup.Tabs.Count; j++)
                {
                    var tab = contextualTabGroup.Tabs[j];
                    if (!tab.Name.Equals("TabLayerStyle") && !tab.Name.Equals("TabLayerLabeling")) continue;
                    var tabToAdd = new CynoDor.Gis.MapInfo64.Serializer.Tab
                    {
                        Index = j,
                        Name = tab.Name,
                        Caption = tab.Caption,
                        KeyTip = tab.KeyTip,
                        Application = RibbonBuilder.AppMapInfo,
                        Groups = new List<CynoDor.Gis.MapInfo64.Serializer.Group>()
                    };

                    for (var i = 0; i < tab.Groups.Count; i++)
                    {
                        var group = tab.Groups[i];
                        // These four groups are skipped, but the kept groups keep their original
                        // positions as Index. If group 1 is skipped, the saved indices run 0, 2,
                        // and so on.
                        if (group.Name.Equals("LayerStyleTranslucency") || group.Name.Equals("LayerStyleImageStyles") || group.Name.Equals("LabelContent") || group.Name.Equals("LabelFont")) continue;
                        var groupToAdd = new CynoDor.Gis.MapInfo64.Serializer.Group
                        {
                            Index = i,
                            Name = group.Name,
                            Caption = group.Caption,
                            KeyTip = GetValue(group.KeyTip),
                            Application = RibbonBuilder.AppMapInfo,
                            Controls = GetControls(group.Controls, group.Name, tabToAdd.Name.Substring(3))
                        };
                        tabToAdd.Groups.Add(groupToAdd);
                    }

                    ribbon.Tabs.Add(tabToAdd);
                }
            }

            // One context menu is saved for each value of ContextMenuId, in the order
            // Enum.GetValues returns them, with Index counted by value. Because GetControls
            // returns null for an empty collection, a menu with no items is saved with null
            // Controls.
            ribbon.ContextMenus = new List<CynoDor.Gis.MapInfo64.Serializer.ContextMenu>();
            var value = 0;
            foreach(MapInfo.Types.ContextMenuId item in Enum.GetValues(typeof(MapInfo.Types.ContextMenuId)))
            {
                var miContextMenu = MapInfoApplication.ContextMenus.GetContextMenu(item);
                var contextMenu = new CynoDor.Gis.MapInfo64.Serializer.ContextMenu
                {
                    Name = item.ToString(),
                    Index = value,
                    Controls = GetControls(miContextMenu.Controls, item.ToString(),"")
                };

                ribbon.ContextMenus.Add(contextMenu);
                value++;
            }

            // The counter is reset for the mini toolbar. It is increased before the Unknown check,
            // so skipped controls still use up an index and the saved indices can have gaps, such
            // as 0, 1, 3.
            value = 0;
            ribbon.MapMiniToolBar = new CynoDor.Gis.MapInfo64.Serializer.MiniToolbar
            {
                Controls = new List<CynoDor.Gis.MapInfo64.Serializer.Control>()
            };
            foreach(var item in MapInfoApplication.ContextMenus.MapMiniToolBar.Controls)
            {
                var control = GetControl(item, value, "","");
                value++;
                if (control.Type == Serializer.Control.TypeEnum.Unknown) continue;
                ribbon.MapMiniToolBar.Controls.Add(control);
            }

            // Stamps the host version and locale into the file beside the ribbon data.
            ribbon.VersionMapInfo = MapInfoGis.GetVersion().ToString();
            ribbon.CultureMapInfo = Gis.GetLocale();
            ribbon.Save(path, null, null, null, resourceDefaultNameSpace);
        }

        /// <summary>
        /// The resource reader is built on first use from the host program directory, found by
        /// evaluating a MapBasic command, plus the style-resources DLL name. Later calls reuse the
        /// cached _resourceReader.
        /// </summary>
        private ResourceReader ResourceReader
        {
            get
            {
                if (_resourceReader.IsNull())
                {
                    string resourceStyleFileName = Path.Combine(MapInfoApplication.EvalMapBasicCommand("ProgramDirectory$( ) "), "MapInfo.StyleResources.dll");
                    _resourceReader = new ResourceReader() { FileName = resourceStyleFileName };
                }

                return _resourceReader;
            }
        }

        /// <summary>
        /// Copies one host control into a serializer Control. Icon names come from the resource
        /// reader, keyed by control name, parent name, tab key and control type, and all Requires*
        /// flags start as None. The checks below test interfaces independently, so a control that
        /// implements several interfaces gets every matching block. Group and gallery controls
        /// recurse through GetControls.
        /// </summary>
        private CynoDor.Gis.MapInfo64.Serializer.Control GetControl(MapInfo.Types.IMapInfoControl miControl, int index, string parentName, string tabName)
        {
            var control = new CynoDor.Gis.MapInfo64.Serializer.Control
            {
                Index = index,
                Name = miControl.Name,
                Caption = miControl.Caption,
                KeyTip = GetValue(miControl.KeyTip),
                Enabled = miControl.Enabled,
                SmallIconName = ResourceReader.GetSmallIconName(miControl.Name, parentName, tabName, miControl.ControlType),
                LargeIconName = ResourceReader.GetLargeIconName(miControl.Name, parentName, tabName, miControl.ControlType),
                Application = RibbonBuilder.AppMapInfo,
                Type = GetControlType(miControl.ControlType),
                RequiresEditable = CynoDor.Gis.MapInfo64.Serializer.Control.BoolEnum.None,
                RequiresMappable = CynoDor.Gis.MapInfo64.Serializer.Control.BoolEnum.None,
                RequiresReadOnly = CynoDor.Gis.MapInfo64.Serializer.Control.BoolEnum.None,
                RequiresSelection = CynoDor.Gis.MapInfo64.Serializer.Control.BoolEnum.None,
                RequiresFrontWindow = CynoDor.Gis.MapInfo64.Serializer.Control.FrontWindowEnum.None
            };


            // Visible is assigned only when true; a hidden host control leaves the serializer's
            // default in place.
            if (miControl.Visible)
                control.Visible = miControl.Visible;

            int controlHelpIdentifier;
            // The help identifier is converted to text and parsed; a null or non-integer value
            // leaves HelpId unset.
            if (miControl.ContextHelpIdentifier != null && int.TryParse(miControl.ContextHelpIdentifier.ToString(), out controlHelpIdentifier))
                control.HelpId = controlHelpIdentifier;

            if (miControl is MapInfo.Types.IRibbonButtonControl)
            {
                var mc = (MapInfo.Types.IRibbonButtonControl)miControl;
                control.IsToggle = mc.IsToggle;
                control.IsSelected = mc.IsSelected;
            }

            if (miControl is MapInfo.Types.ICommandControl)
            {
                var mc = (MapInfo.Types.ICommandControl)miControl;
                control.KeyGesture = GetValue(mc.KeyGesture);
                // Reading CallingHandler can throw for some controls. The exception is swallowed
                // so the control is still saved, just without a Calling value.
                try
                {
                    control.Calling = GetValue(mc.CallingHandler);
                }
                catch
                {
                    //do nothing
                }
            }

            if (miControl is MapInfo.Types.IRibbonToolButtonControl)
            {
                var mc = (MapInfo.Types.IRibbonToolButtonControl)miControl;
                control.Cursor = mc.Cursor;
                control.ModifierKeys = mc.BModifierKeys;
                control.DrawMode = mc.DrawMode;
            }

            if (miControl is MapInfo.Types.IImageControl)
            {
                var mc = (MapInfo.Types.IImageControl)miControl;
                control.IsLarge = mc.IsLarge;
                // Every image control is recorded as using the style-resources assembly for its
                // icons, whatever the reader found.
                control.IconDLL = "MapInfo.StyleResources";
            }

            if (miControl is MapInfo.Types.IStackPanel)
            {
                var mc = (MapInfo.Types.IStackPanel)miControl;
                // Only the two WPF orientations are mapped; any other value leaves Orientation
                // unset.
                switch (mc.Orientation)
                {
                    case System.Windows.Controls.Orientation.Horizontal:
                        {
                            control.Orientation = CynoDor.Gis.MapInfo64.Serializer.Control.OrientationEnum.Horizontal;
                            break;
                        }
                    case System.Windows.Controls.Orientation.Vertical:
                        {
                            control.Orientation = CynoDor.Gis.MapInfo64.Serializer.Control.OrientationEnum.Vertical;
                            break;
                        }
                }
            }
            if (miControl is MapInfo.Types.IControlGroup)
            {
                var mc = (MapInfo.Types.IControlGroup)miControl;
                // Children are named with this control as their parent, while the tab key is
                // passed down unchanged.
                control.Controls = GetControls(mc.Controls, miControl.Name, tabName);
            }

            if (miControl is MapInfo.Types.IRibbonGalleryControl)
            {
                var mc = (MapInfo.Types.IRibbonGalleryControl)miControl;
                // Gallery children are the gallery groups followed by the menu items. If a control
                // were both a group and a gallery, this assignment would replace the one above.
                control.Controls = GetControls(mc, miControl.Name, tabName);
            }
           
            // Gallery items are always marked large, which overrides any IsLarge value copied by
            // the image block.
            if (miControl is MapInfo.Types.IRibbonGalleryItem)
                control.IsLarge = true;

            // Empty names and comments are normalized to null, so an empty string is never stored
            // in these fields.
            if (string.IsNullOrEmpty(control.Name))
                control.Name = null;

            if (string.IsNullOrEmpty(control.Comment))
                control.Comment = null;

            return control;
        }

        private List<CynoDor.Gis.MapInfo64.Serializer.Control> GetControls(MapInfo.Types.IRibbonGalleryControl ribbonGalleryControl, string parentName, string tabName)
        {
            // Passes the gallery's two collections to the overload that joins them.
            return GetControls(ribbonGalleryControl.Groups, ribbonGalleryControl.MenuItems, parentName, tabName);
        }


        /// <summary>
        /// Groups come first, then menu items, and each part is numbered from 0 on its own, so
        /// indices repeat. For example, two groups and two items give 0, 1, 0, 1. Unlike the
        /// single-collection overload, this one returns an empty list rather than null when both
        /// parts are empty.
        /// </summary>
        private List<CynoDor.Gis.MapInfo64.Serializer.Control> GetControls(MapInfo.Types.IMapInfoGalleryGroupCollection mapInfoGalleryControlCollection,
            MapInfo.Types.IMapInfoControlCollection mapInfoControlCollection, string parentName, string tabName)
        {
            var controlArray = mapInfoGalleryControlCollection.Select((c, i) => GetControl(c, i, parentName, tabName)).ToList();
            controlArray.AddRange(mapInfoControlCollection.Select((c, i) => GetControl(c, i, parentName, tabName)));

            return controlArray;
        }

        private List<CynoDor.Gis.MapInfo64.Serializer.Control> GetControls(MapInfo.Types.IMapInfoControlCollection mapInfoControlCollection, string parentName, string tabName)
        {
            // Returns null rather than an empty list, so callers store null Controls for empty
            // menus, groups or containers.
            if (mapInfoControlCollection == null || mapInfoControlCollection.Count == 0)
                return null;

            var controlArray = new List<CynoDor.Gis.MapInfo64.Serializer.Control>();

            // Each child's Index is its position in the host collection, and each child is
            // converted with the same parent and tab keys.
            for (int i = 0; i < mapInfoControlCollection.Count; i++)
            {
                var button = mapInfoControlCollection[i];
                var controlToAdd = GetControl(button, i, parentName, tabName);

                controlArray.Add(controlToAdd);

            }

            return controlArray;
        }

        /// <summary>
        /// Maps host control types one to one onto serializer types. Any type not listed maps to
        /// Unknown, which the mini toolbar loop drops.
        /// </summary>
        private CynoDor.Gis.MapInfo64.Serializer.Control.TypeEnum GetControlType(MapInfo.Types.ControlType controlType)
        {
            switch (controlType)
            {
                case MapInfo.Types.ControlType.CommandButton:
                    {
                        return CynoDor.Gis.MapInfo64.Serializer.Control.TypeEnum.Button;
                    }
                case MapInfo.Types.ControlType.CommandButtonTool:
                    {
                        return CynoDor.Gis.MapInfo64.Serializer.Control.TypeEnum.ToolButton;
                    }
                case MapInfo.Types.ControlType.RibbonMenuItem:
                    {
                        return CynoDor.Gis.MapInfo64.Serializer.Control.TypeEnum.RibbonMenuItem;
                    }
                case MapInfo.Types.ControlType.RibbonButtonPanel:
                    {
                        return CynoDor.Gis.MapInfo64.Serializer.Control.TypeEnum.RibbonButtonPanel;
                    }
                case MapInfo.Types.ControlType.RibbonSeparator:
                    {
                        return CynoDor.Gis.MapInfo64.Serializer.Control.TypeEnum.RibbonSeparator;
                    }
                case MapInfo.Types.ControlType.ContextMenuItem:
                    {
                        return CynoDor.Gis.MapInfo64.Serializer.Control.TypeEnum.ContextMenuItem;
                    }
                case MapInfo.Types.ControlType.ContextMenuSeparator:
                    {
                        return CynoDor.Gis.MapInfo64.Serializer.Control.TypeEnum.ContextMenuSeparator;
                    }
                case MapInfo.Types.ControlType.RibbonMenuSeparator:
                    {
                        return CynoDor.Gis.MapInfo64.Serializer.Control.TypeEnum.MenuItemSeparator;
                    }
                case MapInfo.Types.ControlType.RibbonDropDownButton:
                    {
                        return CynoDor.Gis.MapInfo64.Serializer.Control.TypeEnum.DropDownButton;
                    }
                case MapInfo.Types.ControlType.RibbonSplitButton:
                    {
                        return CynoDor.Gis.MapInfo64.Serializer.Control.TypeEnum.SplitButton;
                    }
                case MapInfo.Types.ControlType.RibbonDropDownMenuGroup:
                    {
                        return CynoDor.Gis.MapInfo64.Serializer.Control.TypeEnum.DropDownMenuGroup;
                    }
                case MapInfo.Types.ControlType.RibbonGallery:
                    {
                        return CynoDor.Gis.MapInfo64.Serializer.Control.TypeEnum.GalleryControl;
                    }
                case MapInfo.Types.ControlType.RibbonGalleryItem:
                    {
                        return CynoDor.Gis.MapInfo64.Serializer.Control.TypeEnum.GalleryItem;
                    }
                case MapInfo.Types.ControlType.RibbonGalleryGroup:
                    {
                        return CynoDor.Gis.MapInfo64.Serializer.Control.TypeEnum.GalleryGroup;
                    }
                case MapInfo.Types.ControlType.CustomControlTool:
                    {
                        return CynoDor.Gis.MapInfo64.Serializer.Control.TypeEnum.CustomControl;
                    }
                case MapInfo.Types.ControlType.RibbonLabel:
                    {
                        return CynoDor.Gis.MapInfo64.Serializer.Control.TypeEnum.TextBlock;
                    }
                case MapInfo.Types.ControlType.RibbonImage:
                    {
                        return CynoDor.Gis.MapInfo64.Serializer.Control.TypeEnum.Image;
                    }
                case MapInfo.Types.ControlType.BackStageTabItem:
                    {
                        return CynoDor.Gis.MapInfo64.Serializer.Control.TypeEnum.BackStageTabItem;
                    }
                case MapInfo.Types.ControlType.BackStageButton:
                    {
                        return CynoDor.Gis.MapInfo64.Serializer.Control.TypeEnum.BackStageButton;
                    }
                case MapInfo.Types.ControlType.BackStageTabSection:
                    {
                        return CynoDor.Gis.MapInfo64.Serializer.Control.TypeEnum.BackStageTabSection;
                    }
                case MapInfo.Types.ControlType.BackStageTabSeparator:
                    {
                        return CynoDor.Gis.MapInfo64.Serializer.Control.TypeEnum.BackStageSeparator;
                    }
                case MapInfo.Types.ControlType.RibbonStackPanel:
                    {
                        return CynoDor.Gis.MapInfo64.Serializer.Control.TypeEnum.StackPanel;
                    }
                case MapInfo.Types.ControlType.RibbonCheckBox:
                    {
                        return CynoDor.Gis.MapInfo64.Serializer.Control.TypeEnum.CheckBox;
                    }
            }
            return CynoDor.Gis.MapInfo64.Serializer.Control.TypeEnum.Unknown;
        }

        /// <summary>
        /// Returns the control itself when it is a Button or ToolButton with Index 0. Otherwise it
        /// descends only into the child with the lowest Index. For example, with children at
        /// indices 1 and 0 it follows child 0, and returns null when that path ends without a
        /// match. A button whose Index is not 0 is not returned; the search goes on into its
        /// children instead.
        /// </summary>
        private CynoDor.Gis.MapInfo64.Serializer.Control GetFirstCommandButton(CynoDor.Gis.MapInfo64.Serializer.Control control)
        {
            if (control.IsNull())
                return null;

            if (control.Type == CynoDor.Gis.MapInfo64.Serializer.Control.TypeEnum.ToolButton || control.Type == CynoDor.Gis.MapInfo64.Serializer.Control.TypeEnum.Button)
                if (control.Index == 0)
                    return control;

            if (control.Controls == null)
                return null;

            return GetFirstCommandButton(control.Controls.OrderBy(x => x.Index).FirstOrDefault());
        }
        #endregion

        #region Used From Serializer
        private string GetCursor(string cursor, string cursorDll)
        {
            // The tolerance cursor name is swapped for its replacement value when IsEqual matches.
            if (cursor.IsEqual(ToleranceCursorString, true))
                cursor = ToleranceCursor;

            // When a cursor DLL is given, a FILE clause with the DLL name in double quotes is
            // appended. For example, cursor X with DLL c.dll gives X FILE "c.dll". Without a DLL,
            // the cursor is returned as it is.
            return !string.IsNullOrEmpty(cursorDll) ? cursor + " FILE \"" + cursorDll + "\"" : cursor;
        }

        private Uri GetUri(string iconName, string iconDll)
        {
            // A missing icon name gives no image.
            if (string.IsNullOrEmpty(iconName))
                return null;

            // Without an icon DLL, the icon is looked for as a loose file, first beside
            // ResourceFilePath and then beside ResourceFileParentPath. A file: URI is returned
            // only if one of them exists; otherwise the result is null.
            if (string.IsNullOrEmpty(iconDll))
            {
                string path = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(ResourceFilePath), iconName);
                if (!System.IO.File.Exists(path))
                    path = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(ResourceFileParentPath), iconName);

                return System.IO.File.Exists(path) ? new Uri("file:" + path) : null;
            }

            try
            {
                // With a DLL, a WPF pack URI is built that points to the icon as a component of
                // that assembly. If building the URI fails, the error is logged with the icon name
                // and null is returned.
                return new Uri("pack://application:,,,/" + iconDll + ";component/" + iconName, UriKind.RelativeOrAbsolute);
            }
            catch (Exception ex)
            {
                ErrorHandler.Write(new Exception("Error for Image " + iconName.Highlight() + ": ", ex));
                return null;
            }
        }

        public System.Windows.Controls.Control GetWindowsControl(string name, string app = null)
        {
            try
            {
                // The name prefixed with the application and a dot is tried first, ignoring case,
                // and the bare name second. With a null app, the first try looks for ".name" and
                // normally falls through to the bare name.
                var item = WindowsControlList.FirstOrDefault(x => (x.Name != null) && x.Name.Equals(app + "." + name, StringComparison.CurrentCultureIgnoreCase));
                if (item == null)
                    item = WindowsControlList.FirstOrDefault(x => (x.Name != null) && x.Name.Equals(name, StringComparison.CurrentCultureIgnoreCase));
                return item;
            }
            catch (Exception ex)
            {
                ErrorHandler.Write(ex);
                return null;
            }
        }
        /// <summary>
        /// Looks up host controls the same way as GetWindowsControl. A remoting failure clears the
        /// cached _miControlList so that MiControlList can be built again, then retries once with
        /// the order reversed: bare name first, prefixed name second. A second remoting failure is
        /// logged and gives null; other exceptions are not caught.
        /// </summary>
        private MapInfo.Types.IMapInfoControl GetMIRibbonControl(string name, string app = null)
        {
            try
            {
                var item = MiControlList.FirstOrDefault(x => (x.Name != null) && x.Name.Equals(app + "." + name, StringComparison.CurrentCultureIgnoreCase));
                if (item.IsNull())
                    item = MiControlList.FirstOrDefault(x => (x.Name != null) && x.Name.Equals(name, StringComparison.CurrentCultureIgnoreCase));
                return item;
            }
            catch (System.Runtime.Remoting.RemotingException ex)
            {
                _miControlList = null;
                ErrorHandler.Write(ex);
            }
            try
            {
                var item = MiControlList.FirstOrDefault(x => (x.Name != null) && x.Name.Equals(name, StringComparison.CurrentCultureIgnoreCase));
                if (item.IsNull())
                    item = MiControlList.FirstOrDefault(x => (x.Name != null) && x.Name.Equals(app + "." + name, StringComparison.CurrentCultureIgnoreCase));
                return item;
            }
            catch (System.Runtime.Remoting.RemotingException ex)
            {
                ErrorHandler.Write(ex);
            }
            return null;
        }

        /// <summary>
        /// A snapshot of the loaded MapBasic application names, used to detect changes between
        /// refreshes.
        /// </summary>
        private IList<string> MapBasicApplications { get; set; }

        /// <summary>
        /// The cached host control list is cleared only on the first call or when the set of
        /// MapBasic application names has changed. For example, a snapshot [A, B] against a current
        /// list [a, B] counts as no change, so the method returns early.
        /// </summary>
        public void RefreshMIControls()
        {
            var newMapBasicAppList = MapInfoApplication.MapBasicApplications.Select(x => x.Name).ToList();
            if (MapBasicApplications != null)
            {
                // Except compares case-insensitively with set semantics, so changes in order or
                // duplicates alone never trigger a refresh.
                var removed = MapBasicApplications.Except(newMapBasicAppList, StringComparer.OrdinalIgnoreCase).ToList();
                var added = newMapBasicAppList.Except(MapBasicApplications, StringComparer.OrdinalIgnoreCase).ToList();
                if (removed.Any() || added.Any())
                    MapBasicApplications = null;
            }

            if (MapBasicApplications != null)
                return;

            // The new snapshot is stored before the cache is cleared, so the next call compares
            // against this list.
            MapBasicApplications = newMapBasicAppList;
            _miControlList = null;
        }
        #endregion
    }
}
