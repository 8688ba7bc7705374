/*
 * Base class for a MapInfo Pro add-in that builds its ribbon from an XML resource file and lets
 * MapBasic code create, alter, remove and run ribbon controls by name at runtime. Startup runs
 * Initialize, then CreateGui, then CreateRibbon, then InitRibbonBuilder, which fills the static
 * RibbonBuilder and the static add-in name and version fields. The static control methods read
 * those statics, so they only work after that chain has run and until Unload clears the builder.
 * Host events are forwarded to the builder, filtered by RegisteredEvents. Ribbon commands go first
 * to the HandleCommand override and otherwise to a MapBasic subroutine, with event subscriptions
 * suspended around that call.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Runtime.Remoting;
using System.Text.RegularExpressions;
using System.Windows;
using System.Windows.Input;
using System.Xml;
using System.Xml.Linq;
using System.Xml.XPath;
using CynoDor.Gis.MapInfo64.AddIn;
using CynoDor.Gis.MapInfo64.Contracts;
using CynoDor.Gis.MapInfo64.Error;
using CynoDor.Gis.MapInfo64.Extensions;
using CynoDor.Gis.MapInfo64.Licensing;
using CynoDor.Gis.MapInfo64.Ribbon;
using CynoDor.Gis.MapInfo64.Serializer;
using static CynoDor.Gis.MapInfo64.Serializer.Control;
using Group = CynoDor.Gis.MapInfo64.Serializer.Group;
using MapInfo.Types;
using MapInfo.Types.Data;

namespace CynoDor.RibbonSDK
{
    /// <summary>
    /// .NET Class for MapInfo MapBasic
    /// </summary>
    public class Addin : MapInfoProAddInBase
    {
        #region MapInfo Eventhandling

        /// <summary>
        /// Lazily created by AppInfo from Name and Gis on first read; it stays null until then.
        /// </summary>
        private ApplicationInfo _appInfo;

        /// <summary>
        /// Caches the MapInfo locale read by Culture. If that read throws, the cache stays null and
        /// the next read tries again.
        /// </summary>
        private string _culture;

        /// <summary>
        /// Caches the OS culture read by CultureInfo, with the same lazy rule as the locale cache.
        /// </summary>
        private CultureInfo _cultureInfo;

        /// <summary>
        /// Holds the result of RibbonFileName. Once set, the file search is not repeated, so a more
        /// specific file added later is not picked up by this instance.
        /// </summary>
        private string _ribbonFileName;

        /// <summary>
        /// Parses a shortcut text with the WPF KeyGestureConverter and wraps the gesture in a
        /// collection, which stays empty when the converter yields null. A text the converter
        /// rejects is not caught here, so its exception reaches the caller.
        /// </summary>
        public static InputGestureCollection GetGesture(string shortcut)
        {
            var gesture = new InputGestureCollection();
            var k = (KeyGesture)new KeyGestureConverter().ConvertFromString(shortcut);
            if (k != null)
                gesture.Add(k);

            return gesture;
        }

        /// <summary>
        /// XmlVersion defaults to "3.0" and is passed to every RibbonBuilder created below. A
        /// subclass must change it before CreateRibbon runs for the change to apply.
        /// </summary>
        public Addin()
        {
            XmlVersion = "3.0";
        }

        /// <summary>
        /// Records which subscription set is active. The table and close-all handlers return early
        /// on None or NoTable, and the workspace handler returns early on None only.
        /// </summary>
        private RegisterTypesEnum RegisteredEvents { get; set; }

        public string XmlVersion { get; set; }

        /// <summary>
        /// Passed unchanged to each RibbonBuilder constructor; it is null unless a subclass sets
        /// it.
        /// </summary>
        public string ResourceNameSpace { get; set; }

        /// <summary>
        /// Passed unchanged to each RibbonBuilder constructor, alongside ResourceNameSpace.
        /// </summary>
        public FrameworkElement AboutUserControl { get; set; }

        /// <summary>
        /// Builder for the runtime ribbon, created at most once by CreateMiRuntimeRibbon. It is
        /// static, so every Addin instance in the AppDomain shares it, and Unload does not clear
        /// it.
        /// </summary>
        protected static RibbonBuilder RibbonBuilderParent { get; set; }
        
        /// <summary>
        /// Builder for this add-in's ribbon, set by InitRibbonBuilder and cleared by Unload and
        /// RefreshRdrFile. It is static, so it is shared by every Addin instance in the AppDomain.
        /// Static methods that dereference it without ?. fail while it is null, and most of them
        /// catch and show that error.
        /// </summary>
        protected static RibbonBuilder RibbonBuilder { get; set; }

        public ApplicationInfo AppInfo => _appInfo ?? (_appInfo = new ApplicationInfo(Name, Gis));

        /// <summary>
        /// With Name "Foo" this gives "Foo.Resources.xml", which is the base name RibbonFileName
        /// searches for.
        /// </summary>
        protected virtual string RibbonBaseFileName => Name + ".Resources.xml";

        /// <summary>
        /// Reads the locale from the host on first access and caches it. RibbonFileName uses it as
        /// the culture folder and file suffix.
        /// </summary>
        public string Culture => _culture ?? (_culture = Gis.SystemInfo.MiLocale);

        public CultureInfo CultureInfo => _cultureInfo ?? (_cultureInfo = Gis.SystemInfo.OsCulture);

        /// <summary>
        /// Resolves the ribbon XML path by trying four candidates under the current directory in a
        /// fixed order and caching the first that exists. With Name "Foo", culture "de" and
        /// directory D, the order is D\de\Foo.Resources.xml, D\Foo.Resources.de.xml,
        /// D\Foo.Resources.xml, then D\Resources.xml.
        /// </summary>
        protected virtual string RibbonFileName
        {
            get
            {
                // A cached path is returned without checking that the file still exists.
                if (_ribbonFileName != null)
                {
                    return _ribbonFileName;
                }

                var resourceFile = RibbonBaseFileName;

                // CurrentCulture
                var culture = "en";
                // If reading the locale throws, the error is shown and the search goes on with the
                // "en" default.
                try { culture = Culture; }
                catch (Exception e)
                {
                    ErrorHandler.Show(new CultureNotFoundException("Error detecting CurrentCulture.", e));
                }

                var currentDir = "";
                // A failure here is shown but not fatal on its own. The empty-directory check that
                // follows then throws, so a missing directory always aborts the lookup.
                try { currentDir = AppInfo.CurrentDirectory; }
                catch (Exception e)
                {
                    ErrorHandler.Show(new DirectoryNotFoundException("Error detecting CurrentDirectory.", e));
                }

                if (string.IsNullOrEmpty(currentDir))
                {
                    throw new DirectoryNotFoundException("Error detecting CurrentDirectory.");
                }

                // 1.)
                var cDir = System.IO.Path.Combine(currentDir, culture);
                // First candidate: a subfolder named after the culture. It is taken only when both
                // the folder and the file inside it exist.
                if (Directory.Exists(cDir))
                {
                    var cultureFile = System.IO.Path.Combine(cDir, resourceFile);
                    if (File.Exists(cultureFile))
                    {
                        _ribbonFileName = cultureFile;
                    }
                }

                // 2.)
                if (string.IsNullOrEmpty(_ribbonFileName))
                {
                    // Second candidate puts the culture inside the file name, e.g.
                    // "Foo.Resources.de.xml".
                    var cultureFile = System.IO.Path.Combine(currentDir, Name + ".Resources." + culture + ".xml");
                    if (File.Exists(cultureFile))
                    {
                        _ribbonFileName = cultureFile;
                    }
                }

                // 3.)
                if (string.IsNullOrEmpty(_ribbonFileName))
                {
                    var cultureFile = System.IO.Path.Combine(currentDir, resourceFile);
                    if (File.Exists(cultureFile))
                    {
                        _ribbonFileName = cultureFile;
                    }
                }

                // 4.)
                if (string.IsNullOrEmpty(_ribbonFileName))
                {
                    // Last candidate is a generic name that does not depend on the add-in name or
                    // the culture.
                    var cultureFile = System.IO.Path.Combine(currentDir, "Resources.xml");
                    if (File.Exists(cultureFile))
                    {
                        _ribbonFileName = cultureFile;
                    }
                }

                // When nothing matched, the cache stays null, so the next read repeats the whole
                // search before throwing again.
                if (string.IsNullOrEmpty(_ribbonFileName))
                {
                    throw new FileNotFoundException(Name.Highlight() + " No resource file found. Please contact your Administrator.", _ribbonFileName);
                }
                return _ribbonFileName;
            }
        }

        /// <summary>
        /// Guard flag that limits AddinLoaded to the first ProgramsChanged event this instance
        /// receives.
        /// </summary>
        private bool AddinLoadedExecuted { get; set; }
        /// <summary>
        /// Hook run once from the first ProgramsChanged event after events are subscribed. The
        /// default does nothing.
        /// </summary>
        protected virtual void AddinLoaded() { }

        /// <summary>
        /// While false, which is the default, LogEvent returns without logging.
        /// </summary>
        protected bool LogEvents { get; set; }

        /// <summary>
        /// Host entry point. It rejects MBX names that fail CheckMbxName, then builds the full GUI.
        /// Exceptions are shown to the user, not rethrown.
        /// </summary>
        public override void Initialize(IMapInfoPro mapInfoApplication, string mbxName)
        {
            try
            {
                if (!CheckMbxName(mbxName))
                {
                    return;
                }
                Initialize(mapInfoApplication, mbxName, true); // Line needed to be compatible with MapInfo Ribbons
            }
            catch (Exception e)
            {
                ErrorHandler.Show(e);
            }
        }

        /// <summary>
        /// Runs base initialization, then reads the MapBasic function AddIn_Name into the static
        /// MapBasic name that InitRibbonBuilder later passes to the builder. With createGui false,
        /// no ribbon is built; only ProgramsChanged is wired, which runs AddinLoaded and refreshes
        /// controls when a builder exists.
        /// </summary>
        public void Initialize(IMapInfoPro mapInfoApplication, string mbxName, bool createGui, EditionFlagsEnum currentEdition = EditionFlagsEnum.None)
        {
            try
            {
                base.Initialize(mapInfoApplication, mbxName);

                LogEvent("Initialize " + mbxName);

                // If base initialization left no application, the method stops here and the
                // MapBasic name is not read.
                if (ThisApplication == null)
                {
                    return;
                }

                // Must run before CreateGui, because InitRibbonBuilder passes this value into the
                // RibbonBuilder constructor.
                _mapBasicAddinName = ThisApplication.EvaluateMapBasicFunction("AddIn_Name");

                if (createGui)
                    CreateGui(true, currentEdition);
                else
                    // in case no menu
                    MapInfoEvent.ProgramsChanged += MapInfoEventOnProgramsChanged;
            }
            catch (Exception e)
            {
                ErrorHandler.Show(e);
            }
        }

        // Initialize, passing a developer tab name
        public void InitializeCynoDorAddin(IMapInfoPro mapInfoApplication, string mbxName, string tabDeveloperName, int accessRight)
        {
            // A null or empty name falls back to "Fachmodule". Every later DEVELOPER lookup builds
            // the host tab name from this value.
            TabDeveloperName = !string.IsNullOrEmpty(tabDeveloperName) ? tabDeveloperName : "Fachmodule";

            if (!CheckMbxName(mbxName))
            {
                return;
            }

            // Values above 2 are clamped to 2 before the cast, e.g. 5 becomes 2. Values of 2 or
            // less, including negative ones, pass through unchanged.
            accessRight = accessRight > 2 ? 2 : accessRight;

            Initialize(mapInfoApplication, mbxName, true, (EditionFlagsEnum)accessRight); // Line needed to be compatible with MapInfo Ribbons
        }
        #endregion

        #region Ribbon Building Stuff
        #region MapInfo UI
        /// <summary>
        /// Builds the backstage, then the mini toolbar, then the ribbon. The first exception stops
        /// the remaining steps and is shown to the user.
        /// </summary>
        protected void CreateGui(bool checkLicense = true, EditionFlagsEnum currentEdition = EditionFlagsEnum.None, List<RibbonBuilder.ExcludeControl> excludeControls = null)
        {
            try
            {
                BuildBackstage();
                BuildMiniToolbar();
                CreateRibbon(checkLicense, currentEdition, excludeControls);
            }
            catch (Exception e)
            {
                ErrorHandler.Show(e);
            }
        }

        /// <summary>
        /// Hook for adding backstage entries. It runs before the ribbon and before
        /// InitRibbonBuilder, so the static builder may still be null at that point.
        /// </summary>
        protected virtual void BuildBackstage()
        {
            // Overwrite to create your backstage options in an inheriting class
        }

        /// <summary>
        /// Hook called from Unload after the builder has been cleaned up and cleared.
        /// </summary>
        protected virtual void RemoveBackstage()
        {
            // Overwrite to remove your backstage options in an inheriting class
        }

        /// <summary>
        /// Hook for adding mini toolbar entries. It runs before CreateRibbon.
        /// </summary>
        protected virtual void BuildMiniToolbar()
        {
            // Overwrite to create your miniToolbar options in an inheriting class
        }

        protected virtual void RemoveMiniToolbar()
        {
            // Overwrite to remove your miniToolbar options in an inheriting class
        }

        /// <summary>
        /// Tears down in order: builder cleanup, backstage and mini toolbar removal hooks, then
        /// removal of every event handler. After this, static control methods see a null builder.
        /// </summary>
        public override void Unload()
        {
            try
            {
                LogEvent("Unload");

                // The builder is set to null after CleanUp so that later calls hit the null checks
                // and a new InitRibbonBuilder can create a fresh one.
                if (RibbonBuilder != null)
                {
                    RibbonBuilder.CleanUp();
                    RibbonBuilder = null;
                }

                RemoveBackstage();

                RemoveMiniToolbar();

                // MapInfo releases all resources associated with ribbon elements
                UnSubscribeEvents(RegisterTypesEnum.All);
            }
            catch (Exception e)
            {
                ErrorHandler.Show(e);
            }
        }

        /// <summary>
        /// Looks up the WPF control by name within this add-in. A TextBox gets its text replaced,
        /// while a ComboBox gets the value appended as a new item without a duplicate check. The
        /// type check is exact, so subclasses of these controls and all other types are left
        /// unchanged.
        /// </summary>
        public static void AddControlValue(string name, string value)
        {
            try
            {
                var ctrl = RibbonBuilder.GetWindowsControl(name, AddinName());

                if (ctrl == null)
                {
                    return;
                }

                if (ctrl.GetType() == typeof(System.Windows.Controls.TextBox))
                {
                    ((System.Windows.Controls.TextBox)ctrl).Text = value;
                }
                else if (ctrl.GetType() == typeof(System.Windows.Controls.ComboBox))
                {
                    ((System.Windows.Controls.ComboBox)ctrl).Items.Add(value);
                }
            }
            catch (Exception exception)
            {
                ErrorHandler.Show(exception);
            }
        }

        /// <summary>
        /// Returns the TextBox text or the ComboBox SelectedValue as a string. A missing control,
        /// another control type or an exception all give an empty string.
        /// </summary>
        public static string ReadControlValue(string name)
        {
            try
            {
                var ctrl = RibbonBuilder.GetWindowsControl(name, AddinName());

                if (ctrl == null)
                {
                    return "";
                }

                if (ctrl.GetType() == typeof(System.Windows.Controls.TextBox))
                {
                    return ((System.Windows.Controls.TextBox)ctrl).Text;
                }
                if (ctrl.GetType() == typeof(System.Windows.Controls.ComboBox))
                {
                    // This gives null rather than an empty string when nothing is selected.
                    return ((System.Windows.Controls.ComboBox)ctrl).SelectedValue?.ToString();
                }
            }
            catch (Exception exception)
            {
                ErrorHandler.Show(exception);
            }
            return "";
        }

        #endregion

        #region Control Handling

        /// <summary>
        /// Searches a fresh snapshot of the serialized ribbon for the first element whose
        /// Application attribute followed by its Name attribute matches the given name. The search
        /// starts below the root's direct children. A second pass prefixes AddinName(), so with
        /// Application "Foo" and Name "Btn", both "FooBtn" and "Btn" match when the add-in name is
        /// "Foo".
        /// </summary>
        public static XElement GetApplicationRibbonElement(string name)
        {
            var xEleRibbon = GetCurrentApplicationRibbon;

            return xEleRibbon.XPathSelectElements("*/*").Descendants().FirstOrDefault(e => (e.Attribute("Application")?.Value + e.Attribute("Name")?.Value).IsEqual(name, true)) ??
                   xEleRibbon.XPathSelectElements("*/*").Descendants().FirstOrDefault(e => (e.Attribute("Application")?.Value + e.Attribute("Name")?.Value).IsEqual(AddinName() + name, true));
        }

        /// <summary>
        /// Serializes the builder's ribbon to a string and parses it again on each call, so the
        /// returned document is a snapshot. Editing the snapshot does not change the live ribbon.
        /// </summary>
        public static XDocument GetCurrentApplicationRibbon
        {
            get
            {
                var doc = new XmlDocument();
                doc.LoadXml(GetCurrentApplicationRibbonAsString);
                return XDocument.Parse(doc.InnerXml);
            }
        }

        public static string GetCurrentApplicationRibbonAsString => RibbonBuilder.ApplicationRibbon.Serialize("");

        /// <summary>Writes the live ribbon to fileName (042's ribbon tree reads it back).</summary>
        public void SaveCurrentRibbons(string fileName) => GetCurrentApplicationRibbon.Save(fileName);

        /// <summary>
        /// Thin wrapper over the builder call. Failures, including a null builder, are shown to the
        /// user rather than thrown.
        /// </summary>
        public static void AlterControlEnable(string controlName, bool enable)
        {
            try
            {
                RibbonBuilder.AlterControlEnable(controlName, enable);
            }
            catch (Exception exception)
            {
                ErrorHandler.Show(exception);
            }
        }

        /// <summary>
        /// Throws inside the try, and the error is shown, when GetMapInfoControl finds no host
        /// control of that name.
        /// </summary>
        public static void AlterControlIsChecked(string controlName, bool isChecked)
        {
            try
            {
                RibbonBuilder.GetMapInfoControl(controlName).SetIsChecked(isChecked);
            }
            catch (Exception exception)
            {
                ErrorHandler.Show(exception);
            }
        }

        public static void AlterControlIsSelected(string controlName, bool isSelected)
        {
            try
            {
                RibbonBuilder.GetMapInfoControl(controlName).SetIsSelected(isSelected);
            }
            catch (Exception exception)
            {
                ErrorHandler.Show(exception);
            }
        }

        /// <summary>
        /// Converts the bool to the builder's BoolEnum, e.g. false becomes BoolEnum.False.
        /// </summary>
        public static void AlterControlVisible(string controlName, bool enable)
        {
            try
            {
                RibbonBuilder.AlterControlVisible(controlName, enable ? BoolEnum.True : BoolEnum.False);
            }
            catch (Exception exception)
            {
                ErrorHandler.Show(exception);
            }
        }

        /// <summary>
        /// Returns true when a control of the same name is already in ControlList. Tabs and groups
        /// count as handled without any change, and controls are altered in place. Returns false
        /// when no match is found, which tells CreateControl(string) to go on and create the
        /// control.
        /// </summary>
        public static bool AlterControl(Control control)
        {
            try
            {
                // Test whether the control exists and should be modified
                var ctrl = RibbonBuilder.ControlList.FirstOrDefault(c => c.Name.IsEqual(control.Name, true));
                if (ctrl != null)
                {
                    if (ctrl is Tab || ctrl is Group)
                    {
                        return true;
                    }

                    var tmpCtrl = ctrl as Control;
                    if (tmpCtrl != null)
                    {
                        // Keeps the stored type when the update does not give one, e.g. a fragment
                        // with only Name and Enabled keeps the existing Type.
                        if (control.Type == Control.TypeEnum.Unknown)
                        {
                            control.Type = tmpCtrl.Type;
                        }

                        RibbonBuilder.AlterControl(control, true);

                        return true;
                    }
                }

                return false;
            }
            catch (Exception exception)
            {
                ErrorHandler.Show(exception);
            }
            return false;
        }

        /// <summary>
        /// Same as CreateControl(string): it alters an existing control or creates a new one, and
        /// returns that method's code.
        /// </summary>
        public static int AlterControl(string xml)
        {
            return CreateControl(xml);
        }

        /// <summary>
        /// Brings a control's child list in line with newControl by name. Children found only in
        /// the existing control are removed, and children found only in newControl are created
        /// under newControl.Name. Children present in both keep their current properties, so
        /// property changes on them are not applied here.
        /// </summary>
        public static void ReplaceChildren(Control newControl, string parentControlName)
        {
            var controlToReplace = (Control)GetControl(newControl.Name);
            // When no control of that name exists, the whole newControl, children included, is
            // created under the given parent.
            if (controlToReplace == null)
            {
                //no children to replace; create control
                CreateControl(newControl, parentControlName);
                return;
            }
            // Visibility is the only property of the control itself that is synced. A null Visible
            // on newControl becomes false.
            if (controlToReplace.Visible != newControl.Visible)
            {
                AlterControlVisible(newControl.Name, newControl.Visible.GetValueOrDefault());
            }
            var childControl = controlToReplace.Controls.FirstOrDefault();
            // A first child of type StackPanel makes the panel's children the compared set.
            // Example: existing [StackPanel{A,B}] against new [StackPanel{B,C}] removes A and
            // creates C.
            var existingChildControls = childControl == null ? new List<Control>() : childControl.Type == Control.TypeEnum.StackPanel ? childControl.Controls : controlToReplace.Controls;
            var newChildControl = newControl.Controls.FirstOrDefault();
            var newChildControls = newChildControl == null ? new List<Control>() : newChildControl.Type == Control.TypeEnum.StackPanel ? newChildControl.Controls : newControl.Controls;
            var toAdd = newChildControls.Where(c => existingChildControls.All(ec => ec.Name != c.Name));
            // The removal list is built into a list before any removal starts. The add list is
            // built when the second loop begins, after the removals.
            var toDelete = existingChildControls.Where(ec => newChildControls.All(nc => nc.Name != ec.Name)).ToList();
            foreach (var existing in toDelete)
            {
                RemoveControl(existing.Name);
            }

            foreach (var newChild in toAdd.ToList())
            {
                CreateControl(newChild, newControl.Name);
            }
        }

        /// <summary>
        /// Uses the static add-in name as the application part of the unique name.
        /// </summary>
        public static void RemoveControl(string name)
        {
            RemoveControl(name, AddinName());
        }

        /// <summary>
        /// Finds the element in the serialized ribbon by unique name and removes it through the
        /// builder method for its tag. An unknown tag makes Enum.Parse throw, and that is not
        /// caught here. Tags of other enum members pass through the switch without effect.
        /// </summary>
        public static void RemoveControl(string name, string app)
        {
            if (RibbonBuilder == null)
            {
                return;
            }

            var element = GetApplicationRibbonElement(RibbonBuilder.GetUniqueName(name, app));
            if (element == null)
                return;

            switch ((RibbonElementTypesEnum)Enum.Parse(typeof(RibbonElementTypesEnum), element.Name.ToString()))
            {
                case RibbonElementTypesEnum.Tab:
                    RibbonBuilder.RemoveRibbonTab(name, app);
                    break;
                case RibbonElementTypesEnum.Group:
                    // A group needs a grandparent (the Groups wrapper's parent) before the owning
                    // tab is looked up by walking ancestors.
                    if (element.Parent?.Parent != null)
                    {
                        var ribbonTabName = GetTabElement(element)?.Attribute("Name")?.Value;
                        RibbonBuilder.RemoveRibbonGroup(name, ribbonTabName, app);
                    }
                    break;
                case RibbonElementTypesEnum.Control:
                    if (element.Parent?.Parent != null)
                    {
                        IMapInfoControlCollection miControls;
                        string parentGroup;

                        // When the grandparent element is a StackPanel or DropDownButton, the
                        // control lives in that control group. Otherwise it sits in a ribbon group
                        // on a tab, found by walking ancestors.
                        var gType = element.Parent.Parent.Attribute("Type")?.Value;
                        if (gType == MapInfo.Types.ControlType.StackPanel.ToString() || gType == MapInfo.Types.ControlType.DropDownButton.ToString())
                        {
                            var ribbonGroupName = element.Parent.Parent.Attribute("Name")?.Value;
                            parentGroup = ribbonGroupName;
                            miControls = RibbonBuilder.GetMIRibbonControlGroup(ribbonGroupName, app);
                        }
                        else
                        {
                            var ribbonTabName = GetTabElement(element)?.Attribute("Name")?.Value;
                            parentGroup = GetParentGroupElement(element)?.Attribute("Name")?.Value;
                            var miTab = RibbonBuilder.GetMIRibbonTab(ribbonTabName, app);
                            miControls = RibbonBuilder.GetMIRibbonGroup(parentGroup, miTab, app)?.Controls;
                        }

                        // The host collection may be null when the tab or group was not found.
                        // What happens then is decided by RemoveRibbonControl.
                        RibbonBuilder.RemoveRibbonControl(name, app, parentGroup, miControls);
                    }
                    break;
            }
        }

        /// <summary>
        /// Walks up the ancestors until an element named Tab (case ignored) is found, or returns
        /// null at the root.
        /// </summary>
        private static XElement GetTabElement(XElement element)
        {
            if (string.Equals(element.Name.LocalName, "Tab", StringComparison.CurrentCultureIgnoreCase))
                return element;

            if (element.Parent == null)
                return null;

            return GetTabElement(element.Parent);
        }

        /// <summary>
        /// Walks up the ancestors until an element named Group (case ignored) is found, or returns
        /// null at the root.
        /// </summary>
        private static XElement GetParentGroupElement(XElement element)
        {
            if (string.Equals(element.Name.LocalName, "Group", StringComparison.CurrentCultureIgnoreCase))
                return element;

            if (element.Parent == null)
                return null;

            return GetParentGroupElement(element.Parent);
        }

        /// <summary>
        /// Matches on Name, not UniqueName, so when two applications' tabs share a Name, the
        /// earlier one is returned.
        /// </summary>
        public static Tab GetRibbonTab(string name)
        {
            return RibbonBuilder.ApplicationRibbon.Tabs.FirstOrDefault(c => c.Name.IsEqual(name, true));
        }

        ///<summary>
        /// Access a control or a group
        ///</summary>
        public static int CreateControl(string xml)
        {
            // Wrap the new control within a ribbon, create control and retrieve it again
            var ctrl = CynoDor.Gis.MapInfo64.Serializer.Ribbon.Load(@"<?xml version=""1.0"" encoding=""utf-16""?><Ribbon xmlns:xsd=""http://www.w3.org/2001/XMLSchema"" xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"" >" +
                "<Controls><Control " + xml.Replace("'", "\"") + @"/></Controls></Ribbon>").Controls.FirstOrDefault();

            // Control is modified
            if (AlterControl(ctrl))
            {
                // The xml argument is a list of attributes wrapped into a Control element, with
                // single quotes turned into double quotes, e.g. "Name='B1' Enabled='false'". A
                // true result here means an existing control was updated.
                return 0;
            }
            // A parent name on a control that is not a group means a new control. Missing values
            // are filled in, so "Name='B1' ParentControlName='G1'" becomes an enabled, visible
            // Button captioned "B1".
            if (ctrl?.ParentControlName != null && ctrl.Type != Control.TypeEnum.RibbonGroup)
            {
                // Parent name was given; Control must be new
                if (string.IsNullOrEmpty(ctrl.Caption))
                {
                    ctrl.Caption = ctrl.Name;
                }

                if (ctrl.Type == Control.TypeEnum.Unknown)
                {
                    ctrl.Type = Control.TypeEnum.Button;
                }

                if (!ctrl.Enabled.HasValue)
                {
                    ctrl.Enabled = true;
                }
                if (!ctrl.Visible.HasValue)
                {
                    ctrl.Visible = true;
                }
                // Goes through SetDeveloperGroup, so a parent naming the model's developer group
                // is redirected to the host developer group.
                CreateControl(ctrl);
                return 0;
            }
            // No parent and no type means the same attributes are parsed again, this time as a
            // Tab.
            if (ctrl?.ParentControlName == null)
            {
                // Parent name not given
                if (ctrl != null && ctrl.Type == Control.TypeEnum.Unknown)
                {
                    // It is a tab
                    var tab = CynoDor.Gis.MapInfo64.Serializer.Ribbon.Load(@"<?xml version=""1.0"" encoding=""utf-16""?><Ribbon xmlns:xsd=""http://www.w3.org/2001/XMLSchema"" xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"" >" +
                        "<Tabs><Tab " + xml.Replace("'", "\"") + @"/></Tabs></Ribbon>").Tabs.FirstOrDefault();
                    if (tab == null)
                    {
                        return -1;
                    }
                    // Visible traced: a null value gives "" as text, TryParse fails and the result
                    // is true. "False" parses to v = false and gives false. The single | evaluates
                    // both sides, so v is always assigned.
                    CreateRibbonTab(new Tab
                    {
                        Name = tab.Name,
                        Index = tab.Index,
                        Caption = tab.Caption ?? tab.Name,
                        Application = tab.Application ?? AddinName(),
                        Visible = !bool.TryParse(tab.Visible.ToString(), out var v) | v
                    });
                    return 0;
                }
            }

            // A parent name with type RibbonGroup means a group. TabName is set to the parent
            // name, so that parent must be a tab.
            if (ctrl?.ParentControlName != null)
            {
                // Parent name given
                if (ctrl.Type == Control.TypeEnum.Unknown || ctrl.Type == Control.TypeEnum.RibbonGroup)
                {
                    // It is a group
                    var group = CynoDor.Gis.MapInfo64.Serializer.Ribbon.Load(@"<?xml version=""1.0"" encoding=""utf-16""?><Ribbon xmlns:xsd=""http://www.w3.org/2001/XMLSchema"" xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"" >" +
                        "<Groups><Group " + xml.Replace("'", "\"") + @"/></Groups></Ribbon>").Groups.FirstOrDefault();
                    // Returns -1 only when the re-parse yields no element. Every other path in
                    // this method returns 0.
                    if (group == null)
                    {
                        return -1;
                    }
                    CreateRibbonGroup(new Group
                    {
                        Name = group.Name,
                        Index = group.Index,
                        Caption = group.Caption ?? group.Name,
                        Application = group.Application ?? _AddinName,
                        Visible = !bool.TryParse(group.Visible.ToString(), out var v) | v,
                        ParentControlName = group.ParentControlName,
                        TabName = group.ParentControlName
                    }, group.ParentControlName);
                    return 0;
                }
            }
            // Other combinations return 0 without creating anything: no parent with a known type,
            // or a fragment that parsed to null.
            return 0;
        }

        /// <summary>
        /// changes are only asserted if we have new info compared to the existing RibbonTab.
        /// </summary>
        public static void CreateRibbonTab(Tab tab)
        {
            // The application defaults to the add-in name before the lookups below.
            tab.Application = tab.Application ?? _AddinName;
            var existingTab = GetRibbonTab(tab.Name);

            // A new tab is added to the model. Only tabs other than DEVELOPER are inserted into
            // the host. For DEVELOPER, the host's project developer tab is only checked for
            // existence, and a missing one writes a debug line.
            if (existingTab == null)
            {
                RibbonBuilder.ApplicationRibbon.AddChild(tab);

                if (tab.Name.IsEqual("DEVELOPER", true))
                {
                    if (RibbonBuilder.GetMIRibbonTab(RibbonBuilder.GetUniqueName(TabDeveloperName, "Project")) == null)
                    {
                        CynoDor.Gis.MapInfo64.Error.ErrorHandler.WriteDebug("Tab " + TabDeveloperName.Highlight() + " konnte nicht gefunden", "Create RibbonTab");
                        return;
                    }
                }
                else
                    RibbonBuilder.InsertRibbonTab(tab);
            }
            else
            {
                // For an existing DEVELOPER tab, the host name is the application followed by
                // "TabDeveloper" and TabDeveloperName. Any other tab is found by its UniqueName.
                // Only caption and visibility are updated.
                IRibbonTab miTab = RibbonBuilder.GetMIRibbonTab(tab.Name.IsEqual("DEVELOPER", true) ? tab.Application + "TabDeveloper" + TabDeveloperName : tab.UniqueName);

                if (miTab == null)
                {
                    // Error missing tab
                    return;
                }

                // The caption is updated only when the host caption is set, differs from the new
                // one, the new one is not empty, and the tab is not a developer tab. It is stored
                // in upper case, e.g. "Tools" becomes "TOOLS".
                if (miTab.Caption != null && miTab.Caption != tab.Caption && !string.IsNullOrEmpty(tab.Caption) && !existingTab.Name.ContainsIC("DEVELOPER"))
                {
                    miTab.Caption = tab.Caption?.ToUpper();
                }

                // A null Visible on the incoming tab leaves the host visibility unchanged.
                if (miTab.Visible != tab.Visible && tab.Visible.HasValue)
                {
                    miTab.Visible = tab.Visible.Value;
                }
            }
        }

        /// <summary>
        /// Adds or replaces the group on the parent tab in the model, then inserts it into the host
        /// tab. When the model has no such tab, a model tab is first created from the host tab of
        /// that name. When the host has no such tab either, nothing is created.
        /// </summary>
        public static void CreateRibbonGroup(Group group, string parentName)
        {
            // The parent is matched by Name, not UniqueName, the same way GetRibbonTab matches.
            var existingTab = RibbonBuilder.ApplicationRibbon.Tabs.FirstOrDefault(c => c.Name.IsEqual(parentName, true));
            group.Application = group.Application ?? _AddinName;

            if (existingTab != null)
            {
                // A same-named group already on the tab is replaced. Otherwise the group is
                // appended.
                if (existingTab.Children?.FirstOrDefault(rg => rg?.Name == group.Name) == null)
                    existingTab.AddChild(group);
                else
                    existingTab.ReplaceChild(group);

                // Walks the group's controls and their nested children. GetControlsRecursive runs
                // AddChild on each level before the control is added to the group again.
                foreach (Control control in group.Children)
                {
                    if ((control?.Controls?.Count) > 0)
                    {
                        foreach (var child in control.Controls)
                        {
                            if (child.Controls?.Count > 0)
                            {
                                control.AddChild(GetControlsRecursive(child));
                            }
                        }
                    }
                    if (control != null) group.AddChild(control);
                }

                RibbonBuilder.ClearControlList();
                // From here on the parent name holds the form the host lookup below expects: Name
                // for DEVELOPER, UniqueName for any other tab.
                parentName = parentName.IsEqual("DEVELOPER", true) ? existingTab.Name : existingTab.UniqueName;
            }
            else
            {
                // An unknown parent must exist in the host; otherwise no group is created.
                var curTab = RibbonBuilder.GetMIRibbonTab(parentName.IsEqual("DEVELOPER", true) ? RibbonBuilder.GetUniqueName(TabDeveloperName, "Project") : parentName);
                // The host has no tab of that name, so nothing is added to the model or the host.
                if (curTab == null)
                {
                    return;
                }

                // The model tab copies the host caption and visibility. For a host tab with
                // Visible false, the text "False" parses and gives false.
                var tab = new Tab() { Name = parentName, Caption = curTab.Caption, Visible = !bool.TryParse(curTab.Visible.ToString(), out var v) | v };

                RibbonBuilder.ApplicationRibbon.AddChild(tab);

                // The group is added only when the new tab reports no child with the same name.
                if (tab.Children?.Count(c => c?.Name == group.Name) == 0)
                    tab.AddChild(group);
                parentName = parentName.IsEqual("DEVELOPER", true) ? tab.Name : tab.UniqueName;
            }

            // The host tab is found again by name. DEVELOPER is mapped to the project developer
            // tab built from TabDeveloperName.
            var tabCaption = RibbonBuilder.GetMIRibbonTab(parentName.IsEqual("DEVELOPER", true) ? RibbonBuilder.GetUniqueName(TabDeveloperName, "Project") : parentName);

            RibbonBuilder.InsertRibbonGroup(group, tabCaption);
        }

        /// <summary>
        /// Depth-first walk over nested Controls that calls AddChild on each parent for each of its
        /// children, deepest levels first. The same object is returned; null input is returned
        /// unchanged.
        /// </summary>
        private static IMiXml GetControlsRecursive(Control child2)
        {
            if (child2?.Controls != null)
            {
                foreach (var child3 in child2.Controls)
                {
                    if ((child3.Controls?.Count) > 0)
                    {
                        child3.AddChild(GetControlsRecursive(child3));
                    }
                    child2.AddChild(child3);
                }
            }

            return child2;
        }

        /// <summary>
        /// Maps a serialized element back to the model object: a group, or a control inside a
        /// group. Tab elements and other types return null. Tab and group lookups each try the raw
        /// name first and then the unique name with the add-in name.
        /// </summary>
        public static BaseControl GetControl(string name)
        {
            var element = GetApplicationRibbonElement(name);
            if (element == null)
                return null;

            // Enum.Parse throws, uncaught here, when the tag is not a member of
            // RibbonElementTypesEnum.
            var type = (RibbonElementTypesEnum)Enum.Parse(typeof(RibbonElementTypesEnum), element.Name.ToString());

            var ribbonTabName = string.Empty;
            var ribbonGroupName = string.Empty;
            switch (type)
            {
                case RibbonElementTypesEnum.Group:
                    ribbonGroupName = name;
                    ribbonTabName = element.Parent?.Parent?.Attribute("Name")?.Value;
                    break;
                case RibbonElementTypesEnum.Control:
                    if (element.Parent != null)
                    {
                        ribbonGroupName = element.Parent.Parent?.Attribute("Name")?.Value;
                        // The nesting read here is Control, Controls wrapper, Group, Groups
                        // wrapper, Tab. So the group is two levels up and the tab is four levels
                        // up.
                        ribbonTabName = element.Parent.Parent?.Parent?.Parent?.Attribute("Name")?.Value;
                    }
                    break;
            }

            var tab = RibbonBuilder.ApplicationRibbon.Tabs.FirstOrDefault(c => c.UniqueName.IsEqual(ribbonTabName, true)) ??
                      RibbonBuilder.ApplicationRibbon.Tabs.FirstOrDefault(c => c.UniqueName.IsEqual(RibbonBuilder.GetUniqueName(ribbonTabName, _AddinName), true));
            if (tab != null)
            {
                var group = tab.Groups?.FirstOrDefault(c => c.UniqueName.IsEqual(ribbonGroupName, true)) ??
                            tab.Groups?.FirstOrDefault(c => c.UniqueName.IsEqual(RibbonBuilder.GetUniqueName(ribbonGroupName, _AddinName), true));

                switch (type)
                {
                    case RibbonElementTypesEnum.Group:
                        return group;
                    case RibbonElementTypesEnum.Control:
                        // The control is matched by its unique name, first as given and then with
                        // the add-in name prefixed.
                        return group?.Controls?.FirstOrDefault(c => c.UniqueName.IsEqual(name, true)) ??
                               group?.Controls?.FirstOrDefault(c => c.UniqueName.IsEqual(RibbonBuilder.GetUniqueName(name, _AddinName), true));
                }
            }
            return null;
        }

        /// <summary>
        /// Sets the add-in name on the passed control when its Application is null, so the caller's
        /// object is changed. The check itself is done against host controls by UniqueName.
        /// </summary>
        public static bool ExistsControl(Control ctrl)
        {
            ctrl.Application = ctrl.Application ?? _AddinName;
            return RibbonBuilder.GetMapInfoControl(ctrl.UniqueName) != null;
        }

        /// <summary>
        /// Returns a tab only for "DEVELOPER", looked up as "Project" followed by TabDeveloperName,
        /// e.g. "ProjectFachmodule". Any other name gives null.
        /// </summary>
        public static IRibbonTab GetMiRibbonTab(string tabname)
        {
            return tabname.IsEqual("DEVELOPER", true) ? RibbonBuilder.GetMIRibbonTab("Project" + TabDeveloperName) : null;
        }

        /// <summary>
        /// Only "DEVELOPER" resolves, to the project developer group inside the given host tab. Any
        /// other name gives null.
        /// </summary>
        public static IRibbonControlGroup GetMiRibbonGroup(string grpname, IRibbonTab miTab)
        {
            return grpname.IsEqual("DEVELOPER", true) ? RibbonBuilder.GetMIRibbonGroup("Project" + TabDeveloperName, miTab, "Project") : null;
        }

        /// <summary>
        /// Creates a control under a named parent. A group parent delegates to the four-argument
        /// overload. A DropDownButton control parent adds the control to both the model and the
        /// host drop-down. Every other case, including a missing parent, returns 0 without creating
        /// anything.
        /// </summary>
        public static int CreateControl(Control ctrl, string parentControlName)
        {
            ctrl.Application = ctrl.Application ?? _AddinName;
            var ptype = ParentTypesEnum.RibbonTab;

            var parentElement = GetApplicationRibbonElement(parentControlName);
            if (parentElement == null)
            {
                return 0;
            }

            var parentControlNameUniqueName = RibbonBuilder.GetUniqueName(parentControlName, AddinName());

            var type = (RibbonElementTypesEnum)Enum.Parse(typeof(RibbonElementTypesEnum), parentElement.Name.ToString());
            var cType = parentElement.Attribute("Type");
            // Enum.Parse throws when the parent's Type attribute is not a member of
            // CreateControlTypesEnum.
            if (cType != null && (CreateControlTypesEnum)Enum.Parse(typeof(CreateControlTypesEnum), cType.Value) == CreateControlTypesEnum.DropDownButton)
            {
                ptype = ParentTypesEnum.RibbonGroupControl;
            }

            if (type == RibbonElementTypesEnum.Control)
            {
                if (parentElement.Parent != null)
                {
                    // The group is two levels up and the tab four levels up. Each uses its own
                    // Application attribute to build its unique name.
                    var parentGroup = parentElement.Parent.Parent?.Attribute("Name")?.Value;
                    var parentGroupApplication = parentElement.Parent.Parent?.Attribute("Application")?.Value;
                    var parentTab = parentElement.Parent.Parent?.Parent?.Parent?.Attribute("Name")?.Value;
                    var parentTabApplication = parentElement.Parent.Parent?.Parent?.Parent?.Attribute("Application")?.Value;

                    if (ptype == ParentTypesEnum.RibbonGroupControl)
                    {
                        var tab = RibbonBuilder.ApplicationRibbon.Tabs.FirstOrDefault(c => string.Equals(c.UniqueName, RibbonBuilder.GetUniqueName(parentTab, parentTabApplication), StringComparison.CurrentCultureIgnoreCase));
                        if (tab != null)
                        {
                            var group = tab.Groups?.FirstOrDefault(c => string.Equals(c.UniqueName, RibbonBuilder.GetUniqueName(parentGroup, parentGroupApplication), StringComparison.CurrentCultureIgnoreCase));
                            var control = group?.Controls?.FirstOrDefault(c => string.Equals(c.UniqueName, parentControlNameUniqueName, StringComparison.CurrentCultureIgnoreCase));
                            control?.AddChild(ctrl);
                            // The host group is resolved from the model group and the host tab,
                            // and the drop-down inside it is then matched by its unique name.
                            var miCtrl = RibbonBuilder.GetMIRibbonGroup(group, RibbonBuilder.GetMIRibbonTab(tab.UniqueName)).Controls?.FirstOrDefault(c => string.Equals(c.Name, parentControlNameUniqueName, StringComparison.CurrentCultureIgnoreCase));
                            if (miCtrl != null && miCtrl.ControlType == MapInfo.Types.ControlType.DropDownButton)
                            {
                                var dropDown = (IControlGroup)miCtrl;
                                if (dropDown.Controls.Count > 0)
                                {
                                    var miControl = dropDown.Controls.FirstOrDefault();
                                    // When the drop-down's first host child is a
                                    // DropDownMenuGroup, the new item goes into that menu group.
                                    // Otherwise it goes directly into the drop-down.
                                    if (miControl != null && miControl.ControlType == MapInfo.Types.ControlType.DropDownMenuGroup)
                                        return RibbonBuilder.AddChildren(miControl, ctrl);
                                    return RibbonBuilder.AddChildren(miCtrl, ctrl);
                                }
                                return RibbonBuilder.AddChildren(miCtrl, ctrl);
                            }
                        }
                    }
                }
            }
            else if (type == RibbonElementTypesEnum.Group)
            {
                var parentTab = parentElement.Parent?.Parent?.Attribute("Name")?.Value;
                var parentTabApplication = parentElement.Parent?.Parent?.Attribute("Application")?.Value;
                // The tab name comes from two levels above the group element and is passed as a
                // unique name together with the group's unique name.
                return CreateControl(ctrl, ParentTypesEnum.RibbonGroup, RibbonBuilder.GetUniqueName(parentTab, parentTabApplication), parentControlNameUniqueName);
            }
            return 0;
        }

        /// <summary>
        /// When insertControl's parent is the model's developer group, the parent is renamed to the
        /// host's project developer group. Only the first group on the DEVELOPER tab whose
        /// ParentControlName is DEVELOPER is considered.
        /// </summary>
        private static Control SetDeveloperGroup(Control insertControl)
        {
            // Fix Dev-Group
            var developerTab = RibbonBuilder.ApplicationRibbon.Tabs.FirstOrDefault(c => c.Name.IsEqual("DEVELOPER", true));
            if (developerTab == null || developerTab.Groups == null)
            {
                return insertControl;
            }
            var developerGroup = developerTab.Groups.FirstOrDefault(c => c.ParentControlName.IsEqual("DEVELOPER", true));
            if (developerGroup?.Name == null || !developerGroup.Name.IsEqual(insertControl.ParentControlName, true))
            {
                return insertControl;
            }

            var miTab = GetMiRibbonTab("DEVELOPER");
            var miGrp = GetMiRibbonGroup("DEVELOPER", miTab);
            insertControl.ParentControlName = miGrp.Name;

            return insertControl;
        }

        /// <summary>
        /// Always returns 0. Whether the insert succeeds is left to InsertRibbonControl.
        /// </summary>
        public static int CreateControl(Control insertControl)
        {
            insertControl = SetDeveloperGroup(insertControl);
            insertControl.Application = insertControl.Application ?? _AddinName;
            RibbonBuilder.InsertRibbonControl(insertControl);
            return 0;
        }

        /// <summary>
        /// Adds a control under a backstage tab, ribbon group, context menu or mini toolbar. The
        /// control is created only when its Type name is a member of the enum allowed for that
        /// parent; other types are skipped. Only the ribbon-group path returns the builder's
        /// result; all other paths return 0.
        /// </summary>
        public static int CreateControl(Control ctrl, ParentTypesEnum parentType, string parentTab, string parentGroup)
        {
            ctrl.Application = ctrl.Application ?? _AddinName;
            switch (parentType)
            {
                case ParentTypesEnum.BackstageOptionTab:
                    if (GetAllowedChildrentypes(typeof(BackstageOptionTabControlsEnum), ctrl.Type.ToString()))
                        RibbonBuilder.CreateBackStageTabs(ctrl, null);
                    break;
                case ParentTypesEnum.RibbonGroup:
                    {
                        var ribbonTab = RibbonBuilder.ApplicationRibbon.Tabs.FirstOrDefault(c => c.UniqueName.IsEqual(parentTab, true))
                                    ?? RibbonBuilder.ApplicationRibbon.Tabs.FirstOrDefault(c => c.UniqueName.IsEqual(RibbonBuilder.GetUniqueName(parentTab, _AddinName), true));
                        if (ribbonTab != null)
                        {
                            var ribbonGroup = ribbonTab.Groups?.FirstOrDefault(c => c.UniqueName.IsEqual(parentGroup, true))
                                              ?? ribbonTab.Groups?.FirstOrDefault(c => c.UniqueName.IsEqual(RibbonBuilder.GetUniqueName(parentGroup, _AddinName), true));
                            // The model group is updated only when both tab and group are found,
                            // while the host insert below runs either way.
                            ribbonGroup?.AddChild(ctrl);
                        }

                        var tabCaption = RibbonBuilder.GetMIRibbonTab(parentTab);
                        // The host group is looked up with a Group that carries only the name,
                        // inside the host tab found by parentTab.
                        var ribbonGroupCaption = RibbonBuilder.GetRibbonGroup(new Group { Name = parentGroup }, tabCaption);

                        if (GetAllowedChildrentypes(typeof(RibbonGroupControlsEnum), ctrl.Type.ToString()))
                            return RibbonBuilder.AddChildren(ribbonGroupCaption, new List<Control> { ctrl });
                        break;
                    }
                case ParentTypesEnum.ContextMenu:
                    if (GetAllowedChildrentypes(typeof(ContextMenuControlsEnum), ctrl.Type.ToString()))
                        RibbonBuilder.CreateContextMenus(ctrl, parentTab, null);
                    break;
                case ParentTypesEnum.MiniToolbarGroup:
                    if (GetAllowedChildrentypes(typeof(MiniToolbarGroupControlsEnum), ctrl.Type.ToString()))
                        RibbonBuilder.CreateMiniToolbars(ctrl, null);
                    break;
            }

            return 0;
        }

        /// <summary>
        /// Uses the static add-in name as the application part of the unique name.
        /// </summary>
        public static void ExecuteControl(string name)
        {
            ExecuteControl(name, AddinName());
        }

        /// <summary>
        /// This resolves the parent the same way as RemoveControl and then runs the control's
        /// command with its command parameter, as a click does.
        /// </summary>
        private static void ExecuteControl(string name, string app)
        {
            var element = GetApplicationRibbonElement(RibbonBuilder.GetUniqueName(name, app));
            if (element == null)
                return;

            // Only Control elements can be run; tabs and groups return without effect.
            if ((RibbonElementTypesEnum)Enum.Parse(typeof(RibbonElementTypesEnum), element.Name.ToString()) != RibbonElementTypesEnum.Control)
                return;

            IMapInfoControlCollection miControls;

            var controlType = element.Parent?.Parent?.Attribute("Type")?.Value;
            if (controlType == MapInfo.Types.ControlType.StackPanel.ToString() || controlType == MapInfo.Types.ControlType.DropDownButton.ToString())
            {
                var ribbonGroupName = element.Parent.Parent.Attribute("Name")?.Value;
                miControls = RibbonBuilder.GetMIRibbonControlGroup(ribbonGroupName, app);
            }
            else
            {
                var ribbonTabName = element.Parent?.Parent?.Parent?.Parent?.Attribute("Name")?.Value;
                var ribbonGroupName = element.Parent?.Parent?.Attribute("Name")?.Value;
                var miTab = RibbonBuilder.GetMIRibbonTab(ribbonTabName, app);
                miControls = RibbonBuilder.GetMIRibbonGroup(ribbonGroupName, miTab, app)?.Controls;
            }

            // Tries the bare name, then the unique name. A control that is not an ICommandControl,
            // or has no Command, does nothing.
            var miControl = (miControls?.FirstOrDefault(c => c.Name.IsEqual(name)) ?? miControls?.FirstOrDefault(c => c.Name.IsEqual(RibbonBuilder.GetUniqueName(name, app)))) as ICommandControl;
            miControl?.Command?.Execute(miControl.CommandParameter);
        }

        /// <summary>
        /// The ?. makes this a no-op while no builder exists.
        /// </summary>
        public static void UpdateToleranceCursor(string cursor)
        {
            try
            {
                RibbonBuilder?.UpdateToleranceCursor(cursor);
            }
            catch (Exception e)
            {
                ErrorHandler.Show(e);
            }
        }

        public static void AlterControlCursor(string controlName, string cursor, string cursorDll)
        {
            try
            {
                RibbonBuilder.AlterControlCursor(controlName, cursor, cursorDll);
            }
            catch (Exception exception)
            {
                ErrorHandler.Show(exception);
            }
        }
        #endregion
        #endregion

        #region Event Handling
        /// <summary>
        /// SubscribeEvents wires only table events for Table, and the full set for any other value.
        /// UnSubscribeEvents records NoTable or None, which the handlers check.
        /// </summary>
        public enum RegisterTypesEnum
        {
            All,
            Table,
            None,
            NoTable,
        }

        /// <summary>
        /// Each handler is removed before being added, so repeated calls never attach it twice.
        /// Afterwards the MapBasic global DisableWindowHandler is set to "False", and a failure
        /// there is only logged.
        /// </summary>
        public void SubscribeEvents(RegisterTypesEnum registerTypes)
        {
            // Not data, typically MIPUUTIL.MB, GDSCRIPT.MB, or RUNTKEYB.MB
            if (!ThisApplication.IsActive)
            {
                return;
            }

            RegisteredEvents = registerTypes;

            // Table wires only the close-all, opened and closed table events.
            if (registerTypes == RegisterTypesEnum.Table)
            {
                MapInfoEvent.CloseAllExecuted -= MapInfoEvent_CloseAllExecuted;
                MapInfoEvent.CloseAllExecuted += MapInfoEvent_CloseAllExecuted;

                MapInfoEvent.TableOpened -= MapInfoEvent_TableOpened;
                MapInfoEvent.TableOpened += MapInfoEvent_TableOpened;

                MapInfoEvent.TableClosed -= MapInfoEvent_TableClosed;
                MapInfoEvent.TableClosed += MapInfoEvent_TableClosed;
            }
            else
            {
                MapInfoEvent.SelectionChanged -= MapInfoEvent_SelectionChanged;
                MapInfoEvent.SelectionChanged += MapInfoEvent_SelectionChanged;

                MapInfoEvent.LayerUpdated -= MapInfoEvent_LayerUpdated;
                MapInfoEvent.LayerUpdated += MapInfoEvent_LayerUpdated;

                MapInfoEvent.HelpExecuted -= MapInfoEvent_HelpExecuted;
                MapInfoEvent.HelpExecuted += MapInfoEvent_HelpExecuted;

                MapInfoEvent.FrontWindowChanged -= MapInfoEvent_FrontWindowChanged;
                MapInfoEvent.FrontWindowChanged += MapInfoEvent_FrontWindowChanged;

                MapInfoEvent.WorkspacesOpened -= MapInfoEvent_WorkspacesOpened;
                MapInfoEvent.WorkspacesOpened += MapInfoEvent_WorkspacesOpened;

                MapInfoEvent.CloseAllExecuted -= MapInfoEvent_CloseAllExecuted;
                MapInfoEvent.CloseAllExecuted += MapInfoEvent_CloseAllExecuted;

                MapInfoEvent.TableOpened -= MapInfoEvent_TableOpened;
                MapInfoEvent.TableOpened += MapInfoEvent_TableOpened;

                MapInfoEvent.TableClosed -= MapInfoEvent_TableClosed;
                MapInfoEvent.TableClosed += MapInfoEvent_TableClosed;

                MapInfoEvent.ProgramsChanged -= MapInfoEventOnProgramsChanged;
                MapInfoEvent.ProgramsChanged += MapInfoEventOnProgramsChanged;

                MapInfoEvent.PreviewWindowClosing -= MapInfoEventPreWindowClosedInMapInfoPro;
                MapInfoEvent.PreviewWindowClosing += MapInfoEventPreWindowClosedInMapInfoPro;
            }

            try
            {
                ThisApplication.GetGlobalVariable("DisableWindowHandler").Value = "False";
            }
            catch (Exception e)
            {
                ErrorHandler.Write(e);
            }
        }

        /// <summary>
        /// Table removes only the three table handlers, records NoTable and returns without
        /// touching the global. Any other value removes every handler, records None and sets
        /// DisableWindowHandler to "True".
        /// </summary>
        public void UnSubscribeEvents(RegisterTypesEnum registerTypes)
        {
            // This!=null because the event may engage at anytime (also before GUI is created)
            if (ThisApplication == null)
            {
                return;
            }

            // No data, typically MIPUUTIL.MB, GDSCRIPT.MB, or RUNTKEYB.MB
            if (!ThisApplication.IsActive)
            {
                return;
            }

            if (registerTypes == RegisterTypesEnum.Table)
            {
                RegisteredEvents = RegisterTypesEnum.NoTable;
                MapInfoEvent.CloseAllExecuted -= MapInfoEvent_CloseAllExecuted;
                MapInfoEvent.TableOpened -= MapInfoEvent_TableOpened;
                MapInfoEvent.TableClosed -= MapInfoEvent_TableClosed;
                return;
            }
            else
            {
                RegisteredEvents = RegisterTypesEnum.None;
                MapInfoEvent.SelectionChanged -= MapInfoEvent_SelectionChanged;
                MapInfoEvent.LayerUpdated -= MapInfoEvent_LayerUpdated;
                MapInfoEvent.HelpExecuted -= MapInfoEvent_HelpExecuted;
                MapInfoEvent.FrontWindowChanged -= MapInfoEvent_FrontWindowChanged;
                MapInfoEvent.WorkspacesOpened -= MapInfoEvent_WorkspacesOpened;
                MapInfoEvent.CloseAllExecuted -= MapInfoEvent_CloseAllExecuted;
                MapInfoEvent.TableOpened -= MapInfoEvent_TableOpened;
                MapInfoEvent.TableClosed -= MapInfoEvent_TableClosed;
                MapInfoEvent.ProgramsChanged -= MapInfoEventOnProgramsChanged;
                MapInfoEvent.PreviewWindowClosing -= MapInfoEventPreWindowClosedInMapInfoPro;
            }

            try
            {
                ThisApplication.GetGlobalVariable("DisableWindowHandler").Value = "True";
            }
            catch (Exception e)
            {
                ErrorHandler.Write(e);
            }
        }

        /// <summary>
        /// The debug line is written even when the call is filtered out. The call is forwarded only
        /// when the state is All or Table.
        /// </summary>
        private void MapInfoEvent_CloseAllExecuted(object sender, EventArgs e)
        {
            AppInfo.Debug.Write("MapInfoEvent_CloseAllExecuted");
            if (RegisteredEvents == RegisterTypesEnum.None || RegisteredEvents == RegisterTypesEnum.NoTable)
            {
                return;
            }
            RibbonBuilder.MapInfoEvent_CloseAllExecuted(sender, e);
        }

        /// <summary>
        /// Override and return true to consume a ribbon command; false sends it to MapBasic. The
        /// control argument is the host control only for toggles and checkboxes, and null
        /// otherwise.
        /// </summary>
        public virtual bool HandleCommand(IMapInfoControl control, string functionName, params string[] parameters)
        {
            return false;
        }

        /// <summary>
        /// Splits the command text into a name and parameters, and appends the checkbox state as
        /// the last parameter. Example: "SetLayer(roads)" on a checked box gives Command "SetLayer"
        /// with parameters "roads" and "True". When the command is not handled, the original text
        /// is re-parsed by CallMapBasicSubroutine, so the checkbox state is not passed to MapBasic.
        /// </summary>
        protected void RibbonBuilder_CommandEvent(object sender, RibbonBuilder.CommandEventArgs e)
        {
            try
            {
                AppInfo.Debug.Write("RibbonBuilder_CommandEvent: " + e.FunctionName);

                var ret = ExtractFunctionParams(e.FunctionName);

                // The host control is fetched only for toggles and checkboxes.
                var ctrl = e.ControlInfo.IsToggle || e.ControlInfo.Type == Control.TypeEnum.CheckBox ? RibbonBuilder.GetMapInfoControl(e.ControlInfo.Name) : null;

                if (e.ControlInfo.Type == Control.TypeEnum.CheckBox)
                {
                    var cb = ctrl as IRibbonCheckBox;
                    ret.Parameters.Add(cb?.IsChecked.ToString());
                }

                if (!HandleCommand(ctrl, ret.Command, ret.Parameters.ToArray()))
                {
                    CallMapBasicSubroutine(e.FunctionName);
                }
            }
            catch (Exception ex)
            {
                ErrorHandler.Show(ex);
            }
        }

        /// <summary>
        /// Finds the control first through the builder, then among the ribbon controls by Name or
        /// by Application plus Name. Host controls open host help by HelpId; others call the
        /// MapBasic "ShowHelp" routine with the id. Errors are logged, not shown.
        /// </summary>
        private void MapInfoEvent_HelpExecuted(object sender, IMapInfoControl e)
        {
            try
            {
                var ctrlName = e.Name;
                // The converted id is used only in the debug line; the help calls use the model's
                // HelpId.
                var contextHelpID = e.ContextHelpIdentifier.ConvertTo(0);
                AppInfo.Debug.Write($"MapInfoEvent_HelpExecuted Name={ctrlName} ContextHelpIdentifier={contextHelpID}");

                var hctrl = RibbonBuilder.GetControl(e);
                if (hctrl != null)
                {
                    if (hctrl.IsMapInfoControl)
                    {
                        MapInfoApplication.OpenHelp(hctrl.HelpId);
                    }
                    else
                    {
                        CallMapBasicSubroutine("ShowHelp", hctrl.HelpId.ToString());
                    }

                    return;
                }

                var hhctrl = RibbonBuilder.ApplicationRibbon.Controls.FirstOrDefault(c => c.Application + c.Name == ctrlName || c.Name == ctrlName);
                if (hhctrl != null)
                {
                    if (hhctrl.IsMapInfoControl)
                    {
                        MapInfoApplication.OpenHelp(hhctrl.HelpId);
                    }
                    else
                    {
                        CallMapBasicSubroutine("ShowHelp", hhctrl.HelpId.ToString());
                    }
                }
            }
            catch (Exception ex)
            {
                ErrorHandler.Write(ex);
            }
        }

        /// <summary>
        /// Forwards to the builder. Errors are written to the log rather than shown, so a failing
        /// handler does not interrupt the host.
        /// </summary>
        private void MapInfoEvent_FrontWindowChanged(object sender, IWindowInfo e)
        {
            try
            {
                RibbonBuilder.MapInfoEvent_FrontWindowChanged(sender, e);
            }
            catch (Exception ex)
            {
                ErrorHandler.Write(ex);
            }
        }

        /// <summary>
        /// Forwards to the builder and writes any exception to the log, whether a RemotingException
        /// or any other.
        /// </summary>
        private void MapInfoEvent_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            try
            {
                RibbonBuilder.MapInfoEvent_SelectionChanged(sender, e);
            }
            catch (RemotingException ex)
            {
                ErrorHandler.Write(ex);
            }
            catch (Exception ex)
            {
                ErrorHandler.Write(ex);
            }
        }

        /// <summary>
        /// Same forwarding and logging as the selection handler.
        /// </summary>
        private void MapInfoEvent_LayerUpdated(object sender, LayerEventArgs e)
        {
            try
            {
                RibbonBuilder.MapInfoEvent_LayerUpdated(sender, e);
            }
            catch (RemotingException ex)
            {
                ErrorHandler.Write(ex);
            }
            catch (Exception ex)
            {
                ErrorHandler.Write(ex);
            }
        }

        /// <summary>
        /// Only None blocks this handler; NoTable still lets workspace events through. Paths that
        /// are empty or not present on disk are skipped.
        /// </summary>
        private void MapInfoEvent_WorkspacesOpened(object sender, WorkSpaceEventArgs e)
        {
            try
            {
                if (RegisteredEvents == RegisterTypesEnum.None)
                {
                    return;
                }

                if (string.IsNullOrEmpty(e.Path) || !System.IO.File.Exists(e.Path))
                {
                    return;
                }

                AppInfo.Debug.Write("MapInfoEvent_WorkspacesOpened Name=" + e.Path);

                RibbonBuilder.MapInfoEvent_WorkspacesOpened(sender, e);
            }
            catch (RemotingException ex)
            {
                ErrorHandler.Write(ex);
            }
            catch (Exception ex)
            {
                ErrorHandler.Write(ex);
            }
        }

        /// <summary>
        /// Skipped while table events are off and for tables matched by IgnoreTable. Exceptions go
        /// to the console.
        /// </summary>
        private void MapInfoEvent_TableClosed(object sender, TableEventArgs e)
        {
            try
            {
                if (RegisteredEvents == RegisterTypesEnum.None || RegisteredEvents == RegisterTypesEnum.NoTable)
                {
                    return;
                }

                if (IgnoreTable(e.TableAlias))
                {
                    return;
                }

                AppInfo.Debug.Write("MapInfoEvent_TableClosed Name=" + e.TableAlias);

                RibbonBuilder.MapInfoEvent_TableClosed(sender, e);
            }
            catch (Exception ex)
            {
                Console.WriteLine(ex);
            }
        }

        /// <summary>
        /// Same filters as the table-closed handler before forwarding.
        /// </summary>
        private void MapInfoEvent_TableOpened(object sender, TableEventArgs e)
        {
            try
            {
                if (RegisteredEvents == RegisterTypesEnum.None || RegisteredEvents == RegisterTypesEnum.NoTable)
                {
                    return;
                }

                if (IgnoreTable(e.TableAlias))
                {
                    return;
                }

                AppInfo.Debug.Write("MapInfoEvent_TableOpened Name=" + e.TableAlias);

                RibbonBuilder.MapInfoEvent_TableOpened(sender, e);
            }
            catch (Exception ex)
            {
                Console.WriteLine(ex);
            }
        }

        /// <summary>
        /// Skips helper and temporary tables: names starting with "query", "~", "gmtemp" or
        /// "gmmeta" (case ignored), three exact names, and open tables that are temporary, hidden,
        /// or stored under the system temp path. Example: "Query3" is skipped. An empty name is
        /// also skipped.
        /// </summary>
        private bool IgnoreTable(string name)
        {
            var ignoreTables = new List<string>
            {
                "gmGroupTable",
                "gmLink",
                "gmStaticLabel"
            };
            if (string.IsNullOrEmpty(name) ||
                name.ToLower().StartsWith("query") ||
                name.ToLower().StartsWith("~") ||
                name.ToLower().StartsWith("gmtemp") ||
                name.ToLower().StartsWith("gmmeta") ||
                ignoreTables.Any(t => t.Equals(name, StringComparison.OrdinalIgnoreCase)))
                return true;

            ITable table = MapInfoApplication.Catalog.Tables[name];

            // A null result from the catalog counts as not ignored. The temp-path test compares
            // lower-cased full paths by prefix.
            return table != null && (table.IsTemporary || table.IsHidden || table.FullPath.ToLower().StartsWith(System.IO.Path.GetTempPath().ToLower()));
        }

        /// <summary>
        /// The first call runs AddinLoaded once, and every call refreshes host controls when a
        /// builder exists. With createGui false this is the only event wired.
        /// </summary>
        private void MapInfoEventOnProgramsChanged(object sender, ProgramsChangedEventArgs e)
        {
            try
            {
                if (!AddinLoadedExecuted)
                {
                    AddinLoadedExecuted = true;
                    AddinLoaded();
                }

                RibbonBuilder?.RefreshMIControls();
            }
            catch (Exception ex)
            {
                ErrorHandler.Write(ex);
            }
        }

        public delegate void PreWindowClosedEventHandler(object sender, IWindowInfo e);

        /// <summary>
        /// Raised from the host's PreviewWindowClosing event. That event is wired only by a full
        /// subscription, so Table-only mode never raises it.
        /// </summary>
        public event PreWindowClosedEventHandler PreWindowClosedEvent;

        private void MapInfoEventPreWindowClosedInMapInfoPro(object sender, IWindowInfo e)
        {
            PreWindowClosedEvent?.Invoke(sender, e);
        }
        #endregion

        #region call MapBasic

        /// <summary>
        /// The ?. makes this a no-op without a builder; the debug lines are written either way.
        /// </summary>
        public void ResetRibbon(FrontWindowEnum windowtype)
        {
            AppInfo.Debug.Write("ResetRibbon Start");
            RibbonBuilder?.ResetRibbon(windowtype);
            AppInfo.Debug.Write("ResetRibbon End");
        }

        /// <summary>
        /// Removes all event handlers while MapBasic runs, then subscribes the full set again, even
        /// if only table events were on before, and resets the ribbon for a map window. A name
        /// starting with "RunCommand:" (case ignored) runs the rest as a MapBasic statement, e.g.
        /// "RunCommand:Close All" runs "Close All".
        /// </summary>
        public void CallMapBasicSubroutine(string methodName, params string[] parameters)
        {
            UnSubscribeEvents(RegisterTypesEnum.All);
            if (methodName.ToLower().StartsWith("runcommand:"))
            {
                // The prefix is cut by its length, 11 characters. The case-insensitive check above
                // means "runcommand:" is cut the same way.
                var command = methodName.Substring("RunCommand:".Length);
                AppInfo.Debug.Write("RunCommand: \"" + command + "\"");
                Gis.Exec(command);
            }
            else
            {
                var ret = ExtractFunctionParams(methodName, parameters);

                if (ret.Parameters.Any())
                {
                    AppInfo.Debug.Write("CallMapBasicSubroutine: " + ret.Command + "(" + ret.Parameters.Join(", ") + ")");

                    ThisApplication.CallMapBasicSubroutine(ret.Command, ret.Parameters.ToArray());
                }
                else
                {
                    AppInfo.Debug.Write("CallMapBasicSubroutine: " + ret.Command);

                    ThisApplication.CallMapBasicSubroutine(ret.Command);
                }
            }

            SubscribeEvents(RegisterTypesEnum.All);
            ResetRibbon(FrontWindowEnum.Map);
        }

        /// <summary>
        /// A single parameter in braces names a control whose current value is passed instead.
        /// Example: "{txtName}" becomes ReadControlValue("txtName"), and an unknown control gives
        /// "".
        /// </summary>
        protected ParamCommand ExtractFunctionParams(string methodName, params string[] parameters)
        {
            var ret = new ParamCommand
            {
                Command = methodName
            };

            if (parameters.Length == 1 && parameters[0].StartsWith("{") && parameters[0].EndsWith("}"))
            {
                var controlName = parameters[0].Substring(1, parameters[0].Length - 2);
                ret.Parameters.Add(ReadControlValue(controlName));
            }
            else
            {
                ret.Parameters.AddRange(parameters);
            }

            // A method name with parentheses carries inline arguments, e.g. "Zoom(1, 'a')" gives
            // Command "Zoom" and parameters "1" and "a", appended after any parameters passed
            // separately; quotes and &quot; are stripped from each argument.
            var funcSplit = methodName.Split('(');
            if (funcSplit.Length > 1)
            {
                ret.Command = funcSplit[0].Trim();

                // Arguments are taken only from the text after the first '(' and up to any next
                // '('. They are split on every comma, so a comma inside quotes starts a new
                // argument.
                ret.Parameters.AddRange(funcSplit[1].Trim(')').Split(',').Select(p => p.Trim().Replace("&quot;", "\"").Trim('"').Trim('\'')).ToArray());
            }

            return ret;
        }

        /// <summary>
        /// Parameters is created in the constructor and has no setter, so it is never null and
        /// callers add to it directly.
        /// </summary>
        protected class ParamCommand
        {
            public string Command { get; set; }

            public List<string> Parameters { get; }

            public ParamCommand()
            {
                Parameters = new List<string>();
            }
        }
        #endregion

        #region Delegates
        /// <summary>
        /// Parameterless entry that keeps the license check on.
        /// </summary>
        protected virtual void CreateRibbon()
        {
            CreateRibbon(true);
        }

        /// <summary>
        /// In the runtime host, unless this add-in is the runtime ribbon itself, the runtime ribbon
        /// is built first. Then come the builder, the license check, the full event subscription,
        /// ribbon creation, hiding excluded host controls, and command defaults. A license failure
        /// becomes a notification; any other error becomes a message box.
        /// </summary>
        protected virtual void CreateRibbon(bool checkLicense, EditionFlagsEnum currentEdition = EditionFlagsEnum.None, List<RibbonBuilder.ExcludeControl> excludeControls = null)
        {
            try
            {
                if (Gis.IsRuntime && !AppInfo.AppName.IsEqual("MapInfoRT", true))
                    CreateMiRuntimeRibbon();

                InitRibbonBuilder(currentEdition, excludeControls);
                if (checkLicense)
                {
                    RibbonBuilder.CheckRibbonXmlLicense(Name);
                }

                SubscribeEvents(RegisterTypesEnum.All);

                RibbonBuilder.CreateRibbons(TabDeveloperName);

                // Only excluded controls with Application "MapInfo" are hidden here. The whole
                // exclude list has already been passed to the builder.
                if (excludeControls != null && excludeControls.Any())
                {
                    foreach (var excludeControl in excludeControls.Where(c => c.Application == "MapInfo"))
                    {
                        RibbonBuilder.AlterControlVisible(excludeControl.ControlName, BoolEnum.False);
                    }
                }

                RibbonBuilder.SetCommandDefaults();
            }
            catch (LicenseInvalidException licex)
            {
                ShowNotification(licex.Message, Name);
            }
            catch (Exception ex)
            {
                ShowMessage(ex.Message, "");
            }
        }

        /// <summary>
        /// Calls InitRibbonBuilder, which returns at once when a builder already exists. Errors are
        /// both logged and shown.
        /// </summary>
        protected void SaveRibbon()
        {
            try
            {
                InitRibbonBuilder();
            }
            catch (Exception e)
            {
                ErrorHandler.Write(e);
                ShowMessage(e.Message, "");
            }
        }

        /// <summary>
        /// Builds a temporary builder over MapInfoResources.rdr in the current directory, saves
        /// ribbons to that same file, then sets the static builder to null. Any existing builder is
        /// replaced without CleanUp, and static control methods lose their builder until
        /// InitRibbonBuilder runs again.
        /// </summary>
        public void RefreshRdrFile(IMapInfoPro mapInfoApplication, string mbxname)
        {
            try
            {
                base.Initialize(mapInfoApplication, mbxname);
                var filename = System.IO.Path.Combine(AppInfo.CurrentDirectory, "MapInfoResources.rdr");
                RibbonBuilder = new RibbonBuilder(MapInfoApplication, ThisApplication, AppInfo.AppName, AppInfo.Gis, filename, _mapBasicAddinName, ResourceNameSpace, AboutUserControl, XmlVersion);
                RibbonBuilder.SaveRibbons(filename, ResourceNameSpace);
                RibbonBuilder = null;
            }
            catch (Exception e)
            {
                ErrorHandler.Write(e);
            }
        }

        /// <summary>
        /// Creates the builder once and fills the static name, image, version and description
        /// values that the static methods use. With the City flag, "Project." in the path becomes
        /// "Project.City.", e.g. "Project.Resources.xml" becomes "Project.City.Resources.xml", with
        /// every occurrence replaced. Of the edition flags, only Read and Edit are passed on, so
        /// City|Edit becomes Edit.
        /// </summary>
        protected virtual void InitRibbonBuilder(EditionFlagsEnum currentEdition = EditionFlagsEnum.None, List<RibbonBuilder.ExcludeControl> excludeControls = null)
        {
            if (RibbonBuilder != null)
            {
                return;
            }
            
            var appName = AppInfo.AppName;
            var resourceFile = currentEdition.HasFlag(EditionFlagsEnum.City) ? RibbonFileName.Replace("Project.", "Project.City.") : RibbonFileName;
            var edition = EditionFlagsEnum.None |
                          (currentEdition.HasFlag(EditionFlagsEnum.Read) ? EditionFlagsEnum.Read : 0) |
                          (currentEdition.HasFlag(EditionFlagsEnum.Edit) ? EditionFlagsEnum.Edit : 0);

            AppInfo.Gis.PrintDebug("InitRibbonBuilder: appName " + appName + " resourceFile " + resourceFile);

            RibbonBuilder = new RibbonBuilder(MapInfoApplication, ThisApplication, appName, AppInfo.Gis, resourceFile, _mapBasicAddinName, ResourceNameSpace, AboutUserControl, XmlVersion, edition, excludeControls);

            // Ribbon commands reach HandleCommand and MapBasic only through this subscription.
            RibbonBuilder.CommandEvent += RibbonBuilder_CommandEvent;

            _AddinName = AppInfo.AppName;
            // The image path is relative to the process working directory, not
            // AppInfo.CurrentDirectory. A null ImageUri gives "".
            _AddinImageUri = RibbonBuilder.AppInfo.ImageUri != null ? System.IO.Path.Combine(Directory.GetCurrentDirectory(), RibbonBuilder.AppInfo.ImageUri) : "";
            _AddinVersion = RibbonBuilder.AppInfo.Version ?? string.Empty;
            _AddinDescription = RibbonBuilder.AppInfo.Description ?? string.Empty;
        }

        /// <summary>
        /// Builds the runtime ribbon from MapInfoRT.Resources.xml beside the add-in's ribbon file,
        /// and builds it only once. The path is computed before the guard, so RibbonFileName is
        /// resolved, and can throw, even when the runtime builder already exists.
        /// </summary>
        protected virtual void CreateMiRuntimeRibbon()
        {
            var filename = Path.Combine(Path.GetDirectoryName(RibbonFileName), "MapInfoRT.Resources.xml");

            if (RibbonBuilderParent != null)
            {
                return;
            }

            Console.WriteLine("CreateMiRuntimeRibbon");
            RibbonBuilderParent = new RibbonBuilder(MapInfoApplication, ThisApplication, "MapInfoRT", AppInfo.Gis, filename, _mapBasicAddinName, ResourceNameSpace, AboutUserControl, XmlVersion);
            RibbonBuilderParent.CommandEvent += RibbonBuilder_CommandEvent;
            RibbonBuilderParent.CreateRibbons();
        }

        protected FrontWindowEnum GetGisFrontType()
        {
            // A front window id of zero or less means no front window. Otherwise the host's window
            // type is converted by the builder.
            return Gis.FrontWindowId <= 0 ? FrontWindowEnum.None : RibbonBuilder.ConvertFrontWindowType(Gis.FrontWindowType);
        }

        /// <summary>
        /// An empty title falls back to Name.
        /// </summary>
        protected void ShowMessage(string message, string title)
        {
            MessageBox.Show(message,
                string.IsNullOrEmpty(title) ? Name : title,
                MessageBoxButton.OK,
                MessageBoxImage.Asterisk);
        }

        /// <summary>
        /// An empty title falls back to "Ribbon SDK".
        /// </summary>
        public static void ShowNotification(string message, string title)
        {
            MapInfoApplication.ShowNotification(new NotificationObject
            {
                Message = message,
                Title = string.IsNullOrEmpty(title) ? "Ribbon SDK" : title,
                Type = NotificationType.Information
            });
        }

        /// <summary>
        /// Enum.IsDefined with a string matches member names exactly, case included. For example,
        /// "Button" is allowed under BackstageOptionTabControlsEnum, but "TextBox" is not.
        /// </summary>
        public static bool GetAllowedChildrentypes(Type parentEnum, string control)
        {
            return Enum.IsDefined(parentEnum, control);
        }

        public static void SetCurrentCustomTool(int toolId)
        {
            MapInfoApplication.SetCurrentCustomTool(toolId);
        }

        public static int RegisterCustomTool(int drawMode, int cursorId, string callingHandler)
        {
            // Reorders the arguments for the host call: handler first, then draw mode, then the
            // cursor id as text.
            return MapInfoApplication.RegisterCustomTool(callingHandler, drawMode, cursorId.ToString());
        }

        public static void UnRegisterCustomTool(int toolId)
        {
            MapInfoApplication.UnRegisterCustomTool(toolId);
        }

        /// <summary>
        /// Calls "Refresh" on every loaded MapBasic application whose MBX path contains
        /// "quicksearch.mbx", case ignored. Any error is swallowed.
        /// </summary>
        private void RefreshQuickSearch()
        {
            try
            {
                foreach (var ctrl in MapInfoApplication.MapBasicApplications)
                {
                    if (ctrl.MbxFileName.ToLower().Contains("quicksearch.mbx"))
                    {
                        LogEvent("Refresh", ctrl.MbxFileName);
                        ctrl.CallMapBasicSubroutine("Refresh");
                    }
                }
            }
            catch
            {
                // ignore
            }
        }

        /// <summary>
        /// Does nothing unless LogEvents is true. A missing MBX name defaults to Name.
        /// </summary>
        private void LogEvent(string eventType, string mbxName = null)
        {
            if (!LogEvents)
                return;

            if (string.IsNullOrEmpty(mbxName))
                mbxName = Name;

            MapInfoApplication.LogEvent(mbxName, eventType);
        }

        /// <summary>
        /// Returns null, not defaultValue, while no builder exists.
        /// </summary>
        public string GetResourceString(string key, string defaultValue = "")
        {
            return RibbonBuilder?.GetResourceString(key, defaultValue);
        }

        /// <summary>
        /// The MBX file name without its extension must start with a letter (including umlauts and
        /// ß) or an underscore, followed only by letters, digits or underscores. "My_Tool.mbx"
        /// passes; "my-tool.mbx" and "2Tool.mbx" fail. A failure, including a null name, is shown
        /// and returns false.
        /// </summary>
        private bool CheckMbxName(string mbxName)
        {
            try
            {
                var resourceName = System.IO.Path.GetFileNameWithoutExtension(mbxName);
                Regex reg = new Regex("^[a-zA-ZäöüÄÖÜß_][a-zA-ZäöüÄÖÜß0-9_]*$");
                if (reg.Match(resourceName).Success)
                {
                    return true;
                }
                else
                {
                    throw new Exception("Der Anwendungsname [" + resourceName + "] enthält ungültige Zeichen. Die Anwendung konnte nicht geladen werden.");
                }
            }
            catch (Exception ex)
            {
                ErrorHandler.Show(ex);
                return false;
            }
        }
        #endregion

        #region statics
        /// <summary>
        /// Set by InitRibbonBuilder, so AddinName() returns null until the builder exists. The
        /// static methods use it to prefix unique names.
        /// </summary>
        private static string _AddinName { get; set; }
        public static string AddinName()
        {
            return _AddinName;
        }

        private static string _AddinVersion { get; set; }
        public static string AddinVersion()
        {
            return _AddinVersion;
        }

        private static string _AddinImageUri { get; set; }
        public static string AddinImageUri()
        {
            return _AddinImageUri;
        }

        private static string _AddinDescription { get; set; }
        public static string AddinDescription()
        {
            return _AddinDescription;
        }

        /// <summary>
        /// Set in Initialize from the MapBasic AddIn_Name function before the GUI is built.
        /// </summary>
        private static string _mapBasicAddinName { get; set; }
        public static string MapBasicAddinName()
        {
            return _mapBasicAddinName;
        }

        #endregion

        #region enums
        protected enum RibbonTabControlsEnum
        {
            RibbonGroup
        }

        /// <summary>
        /// Member names are compared as text with Control.Type names by GetAllowedChildrentypes.
        /// Renaming a member changes which controls can go into a ribbon group.
        /// </summary>
        protected enum RibbonGroupControlsEnum
        {
            RibbonTab,
            RibbonGroup,
            Button,
            ToolButton,
            RibbonButtonPanel,
            RibbonSeparator,
            SplitButton,
            DropDownButton,
            CustomControl,
            TextBox,
            ComboBox,
            RibbonMenuItem
        }

        protected enum ContextMenuControlsEnum
        {
            ContextMenuItem,
            ContextMenuSeparator,
        }

        protected enum BackstageOptionTabControlsEnum
        {
            Button,
            ToolButton
        }

        protected enum MiniToolbarGroupControlsEnum
        {
            Button,
            DropDownButton
        }

        /// <summary>
        /// Parsed from the Type attribute of parent elements in CreateControl. A Type value not
        /// named here makes Enum.Parse throw.
        /// </summary>
        protected enum CreateControlTypesEnum
        {
            RibbonTab,
            RibbonGroup,
            Button,
            ToolButton,
            RibbonButtonPanel,
            RibbonSeparator,
            SplitButton,
            DropDownButton,
            ContextMenuItem,
            ContextMenuSeparator,

            // additional MapInfo only types
            MenuItemSeparator,
            DropDownMenuGroup,

            // additional types
            StackPanel,
            TextBox,
            ComboBox,
            CustomControl,
            RibbonMenuItem
        }

        /// <summary>
        /// Parsed from the tag names of serialized ribbon elements, so members must match those tag
        /// names exactly.
        /// </summary>
        public enum RibbonElementTypesEnum
        {
            Tab,
            Group,
            Control,
            Tabs,
            Groups,
            Controls,
            BackstageOptionTab,
            ContextMenu,
            MiniToolbarGroup
        }

        /// <summary>
        /// Selects the branch in the four-argument CreateControl. RibbonGroupControl marks a
        /// DropDownButton parent.
        /// </summary>
        public enum ParentTypesEnum
        {
            RibbonTab,
            RibbonGroup,
            BackstageOptionTab,
            ContextMenu,
            MiniToolbarGroup,
            RibbonGroupControl
        }
        #endregion
    }
}
