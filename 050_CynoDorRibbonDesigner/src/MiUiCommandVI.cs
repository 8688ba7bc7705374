/*
 * Presents one ribbon command control, held as the XML Control object XmlAsControl, as a set of
 * property-grid properties for the ribbon designer. Its properties read their values from that
 * object and write edits straight back to it, and most setters raise a change notification after
 * storing. The requirement setters also switch the control to disabled once any requirement is
 * set, and the constructor applies the same rule to a freshly loaded control. SetPropertyLayout
 * decides for each property how it appears in the grid, based on the control kind, its Type, its
 * parent and whether Name is empty. The property-changed handler repeats parts of that work when
 * Type or IsToggle change, and pairs of ShouldSerialize and Reset methods let the grid tell
 * default values from set ones.
 */
using CynoDor.Gis.MapInfo64.Contracts;
using CynoDor.Gis.MapInfo64.Serializer;
using CynoDor.SharedUI;
using CynoDor.SharedUI.Commands;
using CynoDor.SharedUI.ViewModel;
using Ookii.CommandLine;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing.Design;
using System.Linq;
using System.Windows;
using System.Windows.Media.Imaging;
using Microsoft.Win32;
using System.IO;
using TextResources = CynoDor.RibbonDesigner.TextResources;

namespace CynoDor.RibbonDesigner
{
    /// <summary>
    /// A tree item view model for ribbon command controls whose Type may be Button, ToolButton or
    /// an edit kind such as Spinner or ComboBox. It adds command, cursor, draw mode and requirement
    /// settings to the image handling it inherits from MiUiImageVI.
    /// </summary>
    public class MiUiCommandVI : MiUiImageVI, INotifyButtonClick
    {
        /// <summary>
        /// Hands the XML node, main window, tree parent and owning group to the base, then
        /// registers the resource texts for each property this class adds.
        /// </summary>
        public MiUiCommandVI(
            Control xml, System.Windows.Window mainWindow, TreeViewItemViewModel parentVI, MiUiGroupVI groupVI)
        : base(xml, mainWindow, parentVI, groupVI)
        {
            // Each call pairs a property with a category, a display name and a description from
            // the XmlResource texts, and the category picks the grid section. For example, Width
            // and KeyGesture go under the common category, while all requirement settings share
            // CategoryRequirements.
            SetPropertyDescription(() => Width, TextResources.XmlResource.CategoryCommon, TextResources.XmlResource.WidthName, TextResources.XmlResource.WidthDesc);
            SetPropertyDescription(() => CursorDLL, TextResources.XmlResource.CategoryCalling, TextResources.XmlResource.CursorDLLName, TextResources.XmlResource.CursorDLLDesc);
            SetPropertyDescription(() => Cursor, TextResources.XmlResource.CategoryCalling, TextResources.XmlResource.CursorName, TextResources.XmlResource.CursorDesc);
            SetPropertyDescription(() => IsToggle, TextResources.XmlResource.CategoryAppearance, TextResources.XmlResource.IsToggleName, TextResources.XmlResource.IsToggleDesc);
            SetPropertyDescription(() => IsButtonSelected, TextResources.XmlResource.CategoryAppearance, TextResources.XmlResource.IsButtonSelectedName, TextResources.XmlResource.IsButtonSelectedDesc);
            SetPropertyDescription(() => KeyGesture, TextResources.XmlResource.CategoryCommon, TextResources.XmlResource.KeyGestureName, TextResources.XmlResource.KeyGestureDesc);
            SetPropertyDescription(() => ModifierKeys, TextResources.XmlResource.CategoryCalling, TextResources.XmlResource.ModifierKeysName, TextResources.XmlResource.ModifierKeysDesc);
            SetPropertyDescription(() => CommandId, TextResources.XmlResource.CategoryCalling, TextResources.XmlResource.CommandIdName, TextResources.XmlResource.CommandIdDesc);
            SetPropertyDescription(() => Calling, TextResources.XmlResource.CategoryCalling, TextResources.XmlResource.CallingName, TextResources.XmlResource.CallingDesc);
            SetPropertyDescription(() => CallingParameters, TextResources.XmlResource.CategoryCalling, TextResources.XmlResource.CallingParameters, TextResources.XmlResource.CallingParametersDesc);
            SetPropertyDescription(() => RunCommand, TextResources.XmlResource.CategoryCalling, TextResources.XmlResource.RunCommand, TextResources.XmlResource.RunCommandDesc);
            SetPropertyDescription(() => DrawMode, TextResources.XmlResource.CategoryCalling, TextResources.XmlResource.DrawModeName, TextResources.XmlResource.DrawModeDesc);
            SetPropertyDescription(() => RequiresEditable, TextResources.XmlResource.CategoryRequirements, TextResources.XmlResource.RequiresEditableName, TextResources.XmlResource.RequiresEditableDesc);
            SetPropertyDescription(() => RequiresMappable, TextResources.XmlResource.CategoryRequirements, TextResources.XmlResource.RequiresMappableName, TextResources.XmlResource.RequiresMappableDesc);
            SetPropertyDescription(() => RequiresSelection, TextResources.XmlResource.CategoryRequirements, TextResources.XmlResource.RequiresSelectionName, TextResources.XmlResource.RequiresSelectionDesc);
            // RequiresWritable takes the RequiresNotReadonly texts because it is the inverted view
            // of the XML RequiresReadOnly value.
            SetPropertyDescription(() => RequiresWritable, TextResources.XmlResource.CategoryRequirements, TextResources.XmlResource.RequiresNotReadonlyName, TextResources.XmlResource.RequiresNotReadonlyDesc);
            SetPropertyDescription(() => RequiresTable, TextResources.XmlResource.CategoryRequirements, TextResources.XmlResource.RequiresTableName, TextResources.XmlResource.RequiresTableDesc);
            SetPropertyDescription(() => RequiresFrontWindow, TextResources.XmlResource.CategoryRequirements, TextResources.XmlResource.RequiresFrontWindowName, TextResources.XmlResource.RequiresFrontWindowDesc);
            // A control loaded with requirements is forced to disabled when its Enabled attribute
            // is true or missing, since a missing value reads as true. An explicit false is left
            // as it is, so a loaded file ends up in the state the requirement setters would
            // produce.
            if ((HasRequirements) && (XmlAsControl != null) && (XmlAsControl.Enabled.GetValueOrDefault(true)))
            {
                XmlAsControl.Enabled = false;
                RaisePropertyChanged(() => Enabled);
            }
        }

        #region MiUiBaseVI Members

        /// <summary>
        /// Picks the icon for the tree node: the small icon first, then the large one, and
        /// otherwise a packaged button image. The fallback builds a new BitmapImage on each read.
        /// </summary>
        public override BitmapImage TreeIconSource
        {
            get
            {
                if (SmallIcon != null)
                {
                    return SmallIcon;
                }
                if (LargeIcon != null)
                {
                    return LargeIcon;
                }
                return new BitmapImage(
                    new System.Uri("/RibbonDesigner;component/View/Images/button.png", UriKind.RelativeOrAbsolute));
            }
        }

        /// <summary>
        /// Setting the parent also switches the command to small when it lands in a drop-down
        /// button or in a group whose type string contains OverlayControlGroup. The test runs after
        /// the base assignment, so it reads the new parent.
        /// </summary>
        public override IMiUiParentVI UiParent
        {
            get => base.UiParent;
            set
            {
                base.UiParent = value;
                // The single | evaluates both comparisons. The drop-down test needs an exact type
                // match, while Contains accepts any type name that includes the overlay group
                // name.
                if (((UiParent.TypeAsString == Control.TypeEnum.DropDownButton.ToString()) |
                     (UiParent.TypeAsString.Contains(Control.TypeEnum.OverlayControlGroup.ToString()))))
                {
                    IsLarge = false;
                }
            }
        }

        #endregion

        /// <summary>
        /// A stored width of 0 counts as unset and reads as 100, so writing 0 stores 0 but the grid
        /// then shows 100 again. Any other value is stored and returned unchanged.
        /// </summary>
        [ReadOnly(false), Browsable(true), Category("x"), DisplayName("x"), Description("x")]
        public int Width
        {
            get { return XmlAsControl.Width != 0 ? XmlAsControl.Width : 100; }
            set
            {
                XmlAsControl.Width = value;
                RaisePropertyChanged(() => Width);
            }
        }

        [ReadOnly(false), Browsable(true), Category("x"), DisplayName("x"), Description("x")]
        public string CursorDLL
        {
            get { return XmlAsControl.CursorDll; }
            set
            {
                // The entered path goes through GetRelativePath with the .dll extension before it
                // is stored, so the getter returns that stored form rather than the text as typed.
                // GetFileEditorInitialDirectory turns it back into a full path with
                // GetFullFilename.
                XmlAsControl.CursorDll = GetRelativePath(value, ".dll");
                RaisePropertyChanged(() => CursorDLL);
            }
        }

        [ReadOnly(false), Browsable(true), Category("x"), DisplayName("x"), Description("x")]
        [Editor(typeof(EnumTypeEditor<MapInfoCursor>), typeof(UITypeEditor)),
         EditorBrowsable(EditorBrowsableState.Advanced)]
        public MapInfoCursor Cursor
        {
            // The XML keeps the cursor as the decimal string of the enum's integer value. An empty
            // string gives the default member, and text that Convert.ToInt32 cannot parse is
            // caught and also gives the default.
            get
            {
                try
                {
                    return (StringExtensions.IsEmpty(XmlAsControl.Cursor))
                        ? default(MapInfoCursor)
                        : (MapInfoCursor)Convert.ToInt32(XmlAsControl.Cursor);
                }
                catch
                {
                    return default(MapInfoCursor);
                }
            }
            set
            {
                // Writes and notifies only when the new numeric string differs. For example, a
                // member with value 3 is stored as "3", and setting the member that is already
                // stored raises no event.
                if (XmlAsControl.Cursor != Convert.ToInt32(value).ToString())
                {
                    XmlAsControl.Cursor = Convert.ToInt32(value).ToString();
                    RaisePropertyChanged(() => Cursor);
                }
            }
        }

        [ReadOnly(false), Browsable(true), Category("x"), DisplayName("x"), Description("x")]
        [Editor(typeof(BoolTypeEditor), typeof(UITypeEditor)), EditorBrowsable(EditorBrowsableState.Advanced)]
        public bool IsToggle
        {
            // A missing IsToggle attribute reads as true, and a value set here is always written
            // explicitly.
            get { return XmlAsControl.IsToggle.GetValueOrDefault(true); }
            set
            {
                XmlAsControl.IsToggle = value;
                RaisePropertyChanged(() => IsToggle);
            }
        }

        [ReadOnly(false), Browsable(true), Category("x"), DisplayName("x"), Description("x")]
        [Editor(typeof(BoolTypeEditor), typeof(UITypeEditor)), EditorBrowsable(EditorBrowsableState.Advanced)]
        public bool IsButtonSelected
        {
            // Maps to the XML IsSelected attribute; like IsToggle, a missing value reads as true.
            get { return XmlAsControl.IsSelected.GetValueOrDefault(true); }
            set
            {
                XmlAsControl.IsSelected = value;
                RaisePropertyChanged(() => IsButtonSelected);
            }
        }

        [ReadOnly(false), Browsable(true), Category("x"), DisplayName("x"), Description("x")]
        public string KeyGesture
        {
            get { return XmlAsControl.KeyGesture; }
            set
            {
                XmlAsControl.KeyGesture = value;
                RaisePropertyChanged(() => KeyGesture);
            }
        }

        [ReadOnly(false), Browsable(true), Category("x"), DisplayName("x"), Description("x")]
        public bool ModifierKeys
        {
            // A missing ModifierKeys value reads as true, and any value set here is written
            // explicitly.
            get { return XmlAsControl.ModifierKeys.GetValueOrDefault(true); }
            set
            {
                XmlAsControl.ModifierKeys = value;
                RaisePropertyChanged(() => ModifierKeys);
            }
        }

        [ReadOnly(false), Browsable(true), Category("x"), DisplayName("x"), Description("x")]
        public int? CommandId
        {
            // The stored id has no empty state, so 0 stands for none: 0 reads as null and null is
            // written as 0. As a result, setting 0 explicitly also reads back as null.
            get { return (XmlAsControl.CommandId == 0) ? new int?() : new int?(XmlAsControl.CommandId); }
            set
            {
                XmlAsControl.CommandId = (value.HasValue) ? value.Value : 0;
                RaisePropertyChanged(() => CommandId);
            }
        }

        [ReadOnly(false), Browsable(true), Category("x"), DisplayName("x"), Description("x")]
        public string Calling
        {
            get { return XmlAsControl.Calling; }
            set
            {
                XmlAsControl.Calling = value;
                RaisePropertyChanged(() => Calling);
            }
        }

        [ReadOnly(false), Browsable(true), Category("x"), DisplayName("x"), Description("x")]
        public string CallingParameters
        {
            get { return XmlAsControl.CallingParameters; }
            set
            {
                XmlAsControl.CallingParameters = value;
                RaisePropertyChanged(() => CallingParameters);
            }
        }

        [ReadOnly(false), Browsable(true), Category("x"), DisplayName("x"), Description("x")]
        public string RunCommand
        {
            get { return XmlAsControl.RunCommand; }
            set
            {
                XmlAsControl.RunCommand = value;
                RaisePropertyChanged(() => RunCommand);
            }
        }

        [ReadOnly(false), Browsable(true), Category("x"), DisplayName("x"), Description("x")]
        [Editor(typeof(EnumTypeEditor<MapInfoDrawMode>), typeof(UITypeEditor)),
         EditorBrowsable(EditorBrowsableState.Advanced)]
        public MapInfoDrawMode DrawMode
        {
            get
            {
                try
                {
                    // Any exception while reading or casting the stored number falls back to Line
                    // rather than to the enum's default member.
                    return (MapInfoDrawMode)XmlAsControl.DrawMode;
                }
                catch
                {
                    return MapInfoDrawMode.Line;
                }
            }
            set
            {
                // Compares the integer forms and only writes and notifies on a real change, so
                // reselecting the current mode raises nothing.
                if (XmlAsControl.DrawMode != Convert.ToInt32(value))
                {
                    XmlAsControl.DrawMode = Convert.ToInt32(value);
                    RaisePropertyChanged(() => DrawMode);
                }
            }
        }

        /// <summary>
        /// Has only a getter and no Browsable attribute. Its value is derived from the other
        /// requirement settings and drives the automatic disabling in the constructor and in the
        /// requirement setters.
        /// </summary>
        [Editor(typeof(BoolTypeEditor), typeof(UITypeEditor)), EditorBrowsable(EditorBrowsableState.Advanced)]
        public bool HasRequirements
        {
            get
            {
                // True when any of seven requirement inputs is set: the general Requires value,
                // any of the four BoolEnum requirements, a non-empty table name, or a front window
                // kind. RequiresWritable is None exactly when the stored RequiresReadOnly is None,
                // so its inversion does not change this test.
                return ((XmlAsControl.Requires != Control.RequiresEnum.None) ||
                        (RequiresWritable != Control.BoolEnum.None) ||
                        (RequiresSelection != Control.BoolEnum.None) ||
                        (RequiresEditable != Control.BoolEnum.None) ||
                        (!String.IsNullOrEmpty(RequiresTable)) ||
                        (RequiresFrontWindow != Control.FrontWindowEnum.None) ||
                        (RequiresMappable != Control.BoolEnum.None));
            }
        }

        [ReadOnly(false), Browsable(true), Category("x"), DisplayName("x"), Description("x")]
        [Editor(typeof(BoolEnumTypeEditor), typeof(UITypeEditor)), EditorBrowsable(EditorBrowsableState.Advanced)]
        public Control.BoolEnum RequiresSelection
        {
            get { return XmlAsControl.RequiresSelection; }
            set
            {
                // The value is stored and announced before HasRequirements is evaluated, so the
                // check below already sees the new requirement.
                XmlAsControl.RequiresSelection = value;
                RaisePropertyChanged(() => RequiresSelection);
                // Once any requirement exists, an enabled or unset Enabled is switched to false
                // and both Enabled and HasRequirements are announced. Clearing the requirement
                // later does not switch Enabled back on, and every requirement setter ends with
                // this same block.
                if ((HasRequirements) && (XmlAsControl.Enabled.GetValueOrDefault(true)))
                {
                    XmlAsControl.Enabled = false;
                    RaisePropertyChanged(() => Enabled);
                    RaisePropertyChanged(() => HasRequirements);
                }
            }
        }

        [ReadOnly(false), Browsable(true), Category("x"), DisplayName("x"), Description("x")]
        [Editor(typeof(BoolEnumTypeEditor), typeof(UITypeEditor)), EditorBrowsable(EditorBrowsableState.Advanced)]
        public Control.BoolEnum RequiresWritable
        {
            // The grid shows the XML RequiresReadOnly inverted: stored True shows as False and
            // stored False shows as True. None, or any other value, shows as None.
            get
            {
                switch (XmlAsControl.RequiresReadOnly)
                {
                    case Control.BoolEnum.True:
                        return Control.BoolEnum.False;
                    case Control.BoolEnum.False:
                        return Control.BoolEnum.True;
                    default:
                        return Control.BoolEnum.None;
                }
            }
            set
            {
                // The inverse mapping on write; for example, choosing True stores RequiresReadOnly
                // False, which the getter turns back into True.
                switch (value)
                {
                    case Control.BoolEnum.True:
                        XmlAsControl.RequiresReadOnly = Control.BoolEnum.False;
                        break;
                    case Control.BoolEnum.False:
                        XmlAsControl.RequiresReadOnly = Control.BoolEnum.True;
                        break;
                    default:
                        XmlAsControl.RequiresReadOnly = Control.BoolEnum.None;
                        break;
                }
                RaisePropertyChanged(() => RequiresWritable);
                if ((HasRequirements) && (XmlAsControl.Enabled.GetValueOrDefault(true)))
                {
                    XmlAsControl.Enabled = false;
                    RaisePropertyChanged(() => Enabled);
                    RaisePropertyChanged(() => HasRequirements);
                }
            }
        }

        [ReadOnly(false), Browsable(true), Category("x"), DisplayName("x"), Description("x")]
        [Editor(typeof(BoolEnumTypeEditor), typeof(UITypeEditor)), EditorBrowsable(EditorBrowsableState.Advanced)]
        public Control.BoolEnum RequiresEditable
        {
            get { return (XmlAsControl.RequiresEditable); }
            set
            {
                XmlAsControl.RequiresEditable = value;
                RaisePropertyChanged(() => RequiresEditable);
                if ((HasRequirements) && (XmlAsControl.Enabled.GetValueOrDefault(true)))
                {
                    XmlAsControl.Enabled = false;
                    RaisePropertyChanged(() => Enabled);
                    RaisePropertyChanged(() => HasRequirements);
                }
            }
        }

        [ReadOnly(false), Browsable(true), Category("x"), DisplayName("x"), Description("x")]
        [Editor(typeof(BoolEnumTypeEditor), typeof(UITypeEditor)), EditorBrowsable(EditorBrowsableState.Advanced)]
        public Control.BoolEnum RequiresMappable
        {
            get { return XmlAsControl.RequiresMappable; }
            set
            {
                XmlAsControl.RequiresMappable = value;
                RaisePropertyChanged(() => RequiresMappable);
                if ((HasRequirements) && (XmlAsControl.Enabled.GetValueOrDefault(true)))
                {
                    XmlAsControl.Enabled = false;
                    RaisePropertyChanged(() => Enabled);
                    RaisePropertyChanged(() => HasRequirements);
                }
            }
        }

        [ReadOnly(false), Browsable(true), Category("x"), DisplayName("x"), Description("x")]
        public String RequiresTable
        {
            get { return XmlAsControl.RequiresTable; }
            set
            {
                // A null or empty table name counts as no requirement in HasRequirements, so only
                // a non-empty name triggers the disabling below.
                XmlAsControl.RequiresTable = value;
                RaisePropertyChanged(() => RequiresTable);
                if ((HasRequirements) && (XmlAsControl.Enabled.GetValueOrDefault(true)))
                {
                    XmlAsControl.Enabled = false;
                    RaisePropertyChanged(() => Enabled);
                    RaisePropertyChanged(() => HasRequirements);
                }
            }
        }

        [ReadOnly(false), Browsable(true), Category("x"), DisplayName("x"), Description("x")]
        [Editor(typeof(NoneableEnumTypeEditor<Control.FrontWindowEnum>), typeof(UITypeEditor)),
         EditorBrowsable(EditorBrowsableState.Advanced)]
        public Control.FrontWindowEnum RequiresFrontWindow
        {
            get { return XmlAsControl.RequiresFrontWindow; }
            set
            {
                // The value is stored before HasRequirements is evaluated, so choosing any front
                // window kind other than None disables the control through the block below.
                XmlAsControl.RequiresFrontWindow = value;
                if ((HasRequirements) && (XmlAsControl.Enabled.GetValueOrDefault(true)))
                {
                    XmlAsControl.Enabled = false;
                    RaisePropertyChanged(() => Enabled);
                    RaisePropertyChanged(() => HasRequirements);
                }
            }
        }

        #region Serialization Methods

        /// <summary>
        /// Follows the ComponentModel naming convention of ShouldSerialize and Reset methods. The
        /// grid treats a CommandId of 0 as the default, and Reset writes 0, which the property
        /// reads back as null.
        /// </summary>
        bool ShouldSerializeCommandId()
        {
            return XmlAsControl.CommandId != 0;
        }

        void ResetCommandId()
        {
            XmlAsControl.CommandId = 0;
        }

        /// <summary>
        /// The requirement pairs treat None as the default, matching the None checks in
        /// HasRequirements.
        /// </summary>
        bool ShouldSerializeRequiresEditable()
        {
            return XmlAsControl.RequiresEditable != Control.BoolEnum.None;
        }

        void ResetRequiresEditable()
        {
            XmlAsControl.RequiresEditable = Control.BoolEnum.None;
        }

        bool ShouldSerializeRequiresMappable()
        {
            return XmlAsControl.RequiresMappable != Control.BoolEnum.None;
        }

        void ResetRequiresMappable()
        {
            XmlAsControl.RequiresMappable = Control.BoolEnum.None;
        }

        bool ShouldSerializeRequiresSelection()
        {
            return XmlAsControl.RequiresSelection != Control.BoolEnum.None;
        }

        void ResetRequiresSelection()
        {
            XmlAsControl.RequiresSelection = Control.BoolEnum.None;
        }

        /// <summary>
        /// This pair works on the stored RequiresReadOnly value itself, not on the inverted
        /// RequiresWritable view.
        /// </summary>
        bool ShouldSerializeRequiresReadOnly()
        {
            return XmlAsControl.RequiresReadOnly != Control.BoolEnum.None;
        }

        void ResetRequiresReadOnly()
        {
            XmlAsControl.RequiresReadOnly = Control.BoolEnum.None;
        }

        bool ShouldSerializeRequiresFrontWindow()
        {
            return XmlAsControl.RequiresFrontWindow != Control.FrontWindowEnum.None;
        }

        void ResetRequiresFrontWindow()
        {
            XmlAsControl.RequiresFrontWindow = Control.FrontWindowEnum.None;
        }

        #endregion

        /// <summary>
        /// True for spinners and combo boxes. SetPropertyLayout folds !IsEditControl into the first
        /// flag for most command, key tip, toggle, cursor, draw mode, help and requirement
        /// settings, so that flag is false for these controls.
        /// </summary>
        public virtual bool IsEditControl
        {
            get
            {
                return ((XmlAsControl.Type == Control.TypeEnum.Spinner) |
                        (XmlAsControl.Type == Control.TypeEnum.ComboBox));
            }
        }

        /// <summary>
        /// Runs the base layout first, then sets two flags for each property through
        /// SetPropertyAppearance. Every second flag either contains StringExtensions.IsEmpty(Name)
        /// or is true, so an item without a name gets that flag set for every property here.
        /// </summary>
        public override void SetPropertyLayout()
        {
            base.SetPropertyLayout();
            // Common
            SetPropertyAppearance(() => Caption, true, ((StringExtensions.IsEmpty(Name))));
            SetPropertyAppearance(() => Visible, true, ((StringExtensions.IsEmpty(Name))));

            // Name, Type, KeyGesture and the three tooltip texts share one second flag: it is true
            // for a MapInfo control that is not a MapInfoRT resource, or when Name is empty.
            SetPropertyAppearance(() => Name, true,
                ((IsMapinfoControl) && (!IsMapInfoRTresource)) || (StringExtensions.IsEmpty(Name)));
            SetPropertyAppearance(() => Type, true,
                ((IsMapinfoControl) && (!IsMapInfoRTresource)) || (StringExtensions.IsEmpty(Name)));
            // MaxIndex gets its first flag for non-MapInfo controls and for MapInfoRT resources,
            // whatever the Application value.
            SetPropertyAppearance(() => MaxIndex, (!IsMapinfoControl) || (IsMapinfoControl && (IsMapInfoRTresource)),
                ((StringExtensions.IsEmpty(Name))));
            SetPropertyAppearance(() => Comment, true, ((StringExtensions.IsEmpty(Name))));
            // Width's first flag holds only for combo boxes. Besides the empty Name case, its
            // second flag holds for a MapInfo control that is not an RT resource while Application
            // is "MapInfoRT".
            SetPropertyAppearance(() => Width, (Type == Control.TypeEnum.ComboBox),
                ((IsMapinfoControl) && (!IsMapInfoRTresource) && (Application == "MapInfoRT")) ||
                (StringExtensions.IsEmpty(Name)));
            // This condition, repeated for many properties below, is true for a control that is
            // not a MapInfo control, or for a MapInfoRT resource while Application is "MapInfoRT".
            // For any MapInfo control under another application it is false.
            SetPropertyAppearance(() => Enabled, (!IsMapinfoControl) ||
                                                 (IsMapinfoControl && (IsMapInfoRTresource) &&
                                                  (Application == "MapInfoRT")), ((StringExtensions.IsEmpty(Name))));
            SetPropertyAppearance(() => KeyGesture, true,
                ((IsMapinfoControl) && (!IsMapInfoRTresource)) || (StringExtensions.IsEmpty(Name)));
            SetPropertyAppearance(() => CommandId, !IsEditControl && (!IsMapinfoControl ||
                                                                      (IsMapinfoControl && (IsMapInfoRTresource) &&
                                                                       (Application == "MapInfoRT"))),
                ((StringExtensions.IsEmpty(Name))));
            SetPropertyAppearance(() => Calling, (!IsMapinfoControl) ||
                                                 (IsMapinfoControl && (IsMapInfoRTresource) &&
                                                  (Application == "MapInfoRT")), ((StringExtensions.IsEmpty(Name))));
            SetPropertyAppearance(() => CallingParameters, !IsEditControl && (!IsMapinfoControl ||
                                                                              (IsMapinfoControl && (IsMapInfoRTresource) &&
                                                                               (Application == "MapInfoRT"))),
                ((StringExtensions.IsEmpty(Name))));
            SetPropertyAppearance(() => RunCommand, !IsEditControl && (!IsMapinfoControl ||
                                                                       (IsMapinfoControl && (IsMapInfoRTresource) &&
                                                                        (Application == "MapInfoRT"))),
                ((StringExtensions.IsEmpty(Name))));
            // KeyTip also requires a ToolButton or Button, and its second flag is set for every
            // MapInfo control, not only the non-RT ones.
            SetPropertyAppearance(() => KeyTip, !IsEditControl && (!IsMapinfoControl ||
                                                                   (IsMapinfoControl && (IsMapInfoRTresource) &&
                                                                    (Application == "MapInfoRT"))) &&
                                                ((Type == Control.TypeEnum.ToolButton) |
                                                 (Type == Control.TypeEnum.Button)),
                (IsMapinfoControl) || (StringExtensions.IsEmpty(Name)));
            // IsToggle applies only to plain Buttons, and IsButtonSelected additionally needs
            // IsToggle to be true. That dependency is why the property-changed handler recomputes
            // IsButtonSelected when IsToggle changes.
            SetPropertyAppearance(() => IsToggle, !IsEditControl && (!IsMapinfoControl ||
                                                                     (IsMapinfoControl && (IsMapInfoRTresource) &&
                                                                      (Application == "MapInfoRT"))) &&
                                                  Type == Control.TypeEnum.Button, ((StringExtensions.IsEmpty(Name))));
            SetPropertyAppearance(() => IsButtonSelected, !IsEditControl && (!IsMapinfoControl ||
                                                                             (IsMapinfoControl && (IsMapInfoRTresource) &&
                                                                              (Application == "MapInfoRT"))) &&
                                                          ((Type == Control.TypeEnum.Button) && (IsToggle)),
                ((StringExtensions.IsEmpty(Name))));
            // ModifierKeys, Cursor and DrawMode are tied to ToolButton. CursorDLL uses the same
            // condition without the IsEditControl test and always gets a true second flag.
            SetPropertyAppearance(() => ModifierKeys, !IsEditControl && (!IsMapinfoControl ||
                                                                         (IsMapinfoControl && (IsMapInfoRTresource) &&
                                                                          (Application == "MapInfoRT"))) &&
                                                      (Type == Control.TypeEnum.ToolButton),
                ((StringExtensions.IsEmpty(Name))));
            SetPropertyAppearance(() => CursorDLL,
                ((!IsMapinfoControl) || (IsMapinfoControl && (IsMapInfoRTresource) && (Application == "MapInfoRT"))) &&
                (Type == Control.TypeEnum.ToolButton), true);
            SetPropertyAppearance(() => Cursor, !IsEditControl && (!IsMapinfoControl ||
                                                                   (IsMapinfoControl && (IsMapInfoRTresource) &&
                                                                    (Application == "MapInfoRT"))) &&
                                                (Type == Control.TypeEnum.ToolButton),
                ((StringExtensions.IsEmpty(Name))));
            SetPropertyAppearance(() => DrawMode, !IsEditControl && (!IsMapinfoControl ||
                                                                     (IsMapinfoControl && (IsMapInfoRTresource) &&
                                                                      (Application == "MapInfoRT"))) &&
                                                  ((Type == Control.TypeEnum.ToolButton)),
                ((StringExtensions.IsEmpty(Name))));
            // TypeAsString always gets a false first flag and a true second flag, whatever the
            // control.
            SetPropertyAppearance(() => TypeAsString, false, true);

            // IsLarge's first flag is false for spinners, for edit boxes, and for children of a
            // drop-down button or an overlay group. These are the same parents for which the
            // UiParent setter forces IsLarge to false.
            SetPropertyAppearance(() => IsLarge,
                !((Type == Control.TypeEnum.Spinner)) &&
                !((Type == Control.TypeEnum.EditBox)) &&
                (UiParent.TypeAsString != Control.TypeEnum.DropDownButton.ToString()) &&
                !(UiParent.TypeAsString.Contains(Control.TypeEnum.OverlayControlGroup.ToString())),
                ((StringExtensions.IsEmpty(Name))));
            SetPropertyAppearance(() => IconDLL, false, ((StringExtensions.IsEmpty(Name))));
            // LargeIconName combines the non-MapInfo-or-MapInfoRT condition with the IsLarge tests
            // and also excludes galleries. SmallIconName excludes only galleries and spinners, so
            // an edit box still gets its first flag for a small icon.
            SetPropertyAppearance(() => LargeIconName,
                ((!IsMapinfoControl) || (IsMapinfoControl && (IsMapInfoRTresource) && (Application == "MapInfoRT"))) &&
                !((Type == Control.TypeEnum.GalleryControl)) &&
                (!((Type == Control.TypeEnum.Spinner)) &&
                 !((Type == Control.TypeEnum.EditBox)) &&
                 (UiParent.TypeAsString != Control.TypeEnum.DropDownButton.ToString()) &&
                 !(UiParent.TypeAsString.Contains(Control.TypeEnum.OverlayControlGroup.ToString()))),
                ((StringExtensions.IsEmpty(Name))));
            SetPropertyAppearance(() => SmallIconName,
                ((!IsMapinfoControl) || (IsMapinfoControl && (IsMapInfoRTresource) && (Application == "MapInfoRT"))) &&
                !((Type == Control.TypeEnum.GalleryControl)) &&
                !((Type == Control.TypeEnum.Spinner)), ((StringExtensions.IsEmpty(Name))));

            SetPropertyAppearance(() => ToolTipDescription, true,
                ((IsMapinfoControl) && (!IsMapInfoRTresource)) || (StringExtensions.IsEmpty(Name)));
            SetPropertyAppearance(() => ToolTipText, true,
                ((IsMapinfoControl) && (!IsMapInfoRTresource)) || (StringExtensions.IsEmpty(Name)));
            SetPropertyAppearance(() => ToolTipDisabledText, true,
                ((IsMapinfoControl) && (!IsMapInfoRTresource)) || (StringExtensions.IsEmpty(Name)));
            SetPropertyAppearance(() => HelpId, !IsEditControl && (!IsMapinfoControl ||
                                                                   (IsMapinfoControl && (IsMapInfoRTresource) &&
                                                                    (Application == "MapInfoRT"))),
                ((StringExtensions.IsEmpty(Name))));
            SetPropertyAppearance(() => RequiresEditable, !IsEditControl && (!IsMapinfoControl ||
                                                                             (IsMapinfoControl && (IsMapInfoRTresource) &&
                                                                              (Application == "MapInfoRT"))),
                ((StringExtensions.IsEmpty(Name))));
            SetPropertyAppearance(() => RequiresMappable, !IsEditControl && (!IsMapinfoControl ||
                                                                             (IsMapinfoControl && (IsMapInfoRTresource) &&
                                                                              (Application == "MapInfoRT"))),
                ((StringExtensions.IsEmpty(Name))));
            SetPropertyAppearance(() => RequiresSelection, !IsEditControl && (!IsMapinfoControl ||
                                                                              (IsMapinfoControl && (IsMapInfoRTresource) &&
                                                                               (Application == "MapInfoRT"))),
                ((StringExtensions.IsEmpty(Name))));
            SetPropertyAppearance(() => RequiresWritable, !IsEditControl && (!IsMapinfoControl ||
                                                                             (IsMapinfoControl && (IsMapInfoRTresource) &&
                                                                              (Application == "MapInfoRT"))),
                ((StringExtensions.IsEmpty(Name))));
            SetPropertyAppearance(() => RequiresTable, !IsEditControl && (!IsMapinfoControl ||
                                                                          (IsMapinfoControl && (IsMapInfoRTresource) &&
                                                                           (Application == "MapInfoRT"))),
                ((StringExtensions.IsEmpty(Name))));
            SetPropertyAppearance(() => RequiresFrontWindow, !IsEditControl && (!IsMapinfoControl ||
                                                                                (IsMapinfoControl && (IsMapInfoRTresource) &&
                                                                                 (Application == "MapInfoRT"))),
                ((StringExtensions.IsEmpty(Name))));
            // Applies the category order only after every appearance above has been set.
            SetCategoryOrder();
        }
        
        
        /// <summary>
        /// For the Cursor property, once a cursor DLL is set, the file editor starts in that DLL's
        /// folder, resolved to a full path by GetFullFilename. The property name is compared as a
        /// literal string, so renaming Cursor means changing this text too; every other case uses
        /// the base choice.
        /// </summary>
        public override string GetFileEditorInitialDirectory(string propertyName)
        {
            if (propertyName == "Cursor" && StringExtensions.IsNotEmpty(CursorDLL))
            {
                return Path.GetDirectoryName(GetFullFilename(CursorDLL, ".dll"));
            }
            return base.GetFileEditorInitialDirectory(propertyName);
        }

        public override string GetFileEditorFilter(string propertyName)
        {
            // Restricts the file picker for CursorDLL to .dll files, using the label|pattern form
            // of a file dialog filter.
            if (propertyName == GetPropertyName(() => CursorDLL))
            {
                return "Ressourcendateien|*.dll";
            }

            return base.GetFileEditorFilter(propertyName);
        }

        /// <summary>
        /// Lists the types this item may be switched to; Button and ToolButton are interchangeable.
        /// For example, a ToolButton gets [Button, ToolButton], while any other type, such as
        /// ComboBox, gets only itself.
        /// </summary>
        public override List<Control.TypeEnum> GetRibbonTypesForChange()
        {
            var lstTypes = new List<Control.TypeEnum>();

            switch (Type)
            {
                case Control.TypeEnum.Button:
                case Control.TypeEnum.ToolButton:
                    lstTypes.Add(Control.TypeEnum.Button);
                    lstTypes.Add(Control.TypeEnum.ToolButton);
                    break;
                default:
                    lstTypes.Add(Type);
                    break;

            }
            return lstTypes;
        }

        /// <summary>
        /// Base handling runs first; after that, changes of Type or IsToggle rebuild this item's
        /// place in the parent's children.
        /// </summary>
        protected override void MiUiBaseVI_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            base.MiUiBaseVI_PropertyChanged(sender, e);
            if (e.PropertyName == GetPropertyName(() => Type))
            {
                // Removing this item and inserting it again at Index makes anything bound to the
                // parent's Children see it leave and come back. Selecting it afterwards and
                // raising the selection reset makes it the current item again.
                UiParent.Children.Remove(this);
                UiParent.Children.Insert(Index, this);
                IsSelected = true;
                RaiseResetSelection();
            }
            if (e.PropertyName == GetPropertyName(() => IsToggle))
            {
                UiParent.Children.Remove(this);
                UiParent.Children.Insert(Index, this);
                IsSelected = true;
                RaiseResetSelection();
                // IsButtonSelected depends on IsToggle, so its appearance is recomputed here. This
                // condition omits the IsEditControl and Application terms that SetPropertyLayout
                // uses.
                SetPropertyAppearance(() => IsButtonSelected, (!IsMapinfoControl || (IsMapinfoControl && IsMapInfoRTresource)) && ((Type == Control.TypeEnum.Button) && (IsToggle)),
                    ((StringExtensions.IsEmpty(Name))));
            }
        }
    }
}
