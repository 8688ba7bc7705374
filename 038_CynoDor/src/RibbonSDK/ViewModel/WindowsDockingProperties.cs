/*
 * Reads the docking settings of one MapInfo Pro window from the application's docking manager and
 * exposes them as typed, read-only properties. Each getter asks the docking manager for a value by
 * name and gets back a string. That string is returned as it is or converted to a bool or to an
 * int through a double. Nothing is cached, so every access makes a fresh call and a value that
 * does not parse throws when that property is read.
 */
using System;

namespace CynoDor.RibbonSDK.ViewModel
{
    using System;
    using System.Globalization;
    using MapInfo.Types;

    public class WindowsDockingProperties
    {

        /// <summary>
        /// Stores the window and application without checks; a null only shows up when a property
        /// is read.
        /// </summary>
        public WindowsDockingProperties(IWindowInfo windowInfo, IMapInfoPro mapinfoPro)
        {
            WindowInfo = windowInfo;
            MapInfoApplication = mapinfoPro;
        }

        /// <summary>
        /// ToString of a member is the key sent to the docking manager, so renaming one, such as
        /// SizetoContentInFloat, changes the key requested.
        /// </summary>
        public enum PropertyEnum
        {
            CanAutoHide,
            CanDock,
            CanClose,
            CanDrag,
            CanFloat,
            DesiredHeightInDockedMode,
            DesiredWidthInDockedMode,
            DockAbility,
            FloatWindowHeight,
            FloatWindowWidth,
            Header,
            Icon,
            IsContextMenuButtonVisible,
            IsContextMenuVisible,
            NoHeader,
            SideInDockedMode,
            SideInFloatMode,
            TargetNameInDockedMode,
            TargetNameInFloatMode,
            SizetoContentInFloat,
            State
        };

        /// <summary>
        /// Every typed getter goes through here, passing the window and the member's name, and
        /// receives the raw string.
        /// </summary>
        private string GetDockingManagerProperty(PropertyEnum property)
        {
            return MapInfoApplication.DockingManager.GetDockingManagerProperty(WindowInfo, property.ToString());
        }

        private bool GetDockingManagerPropertyBoolean(PropertyEnum property)
        {
            // bool.Parse accepts "True" or "False" in any letter case with surrounding white
            // space. Any other text throws FormatException, and null throws ArgumentNullException.
            return bool.Parse(this.GetDockingManagerProperty(property));
        }

        private double GetDockingManagerPropertyDouble(PropertyEnum property)
        {
            // Parses with en-US rules whatever the current culture, so "123.5" reads as 123.5 even
            // where the local decimal separator is a comma.
            return double.Parse((this.GetDockingManagerProperty(property)), CultureInfo.GetCultureInfoByIetfLanguageTag("en-US"));
        }

        private int GetDockingManagerPropertyInt(PropertyEnum property)
        {
            // Math.Round with no mode rounds halves to even: 120.5 gives 120, 121.5 gives 122, and
            // 120.6 gives 121.
            return (int)Math.Round(this.GetDockingManagerPropertyDouble(property), 0);
        }

        // Property of the IMapInfoPro application
        private IMapInfoPro MapInfoApplication { get; set; }

        // Property of the IWindow object in MapInfo
        private IWindowInfo WindowInfo { get; set; }

        // Properties of the window
        public bool CanAutoHide
        {
            get
            {
                // Each of these getters makes its own docking-manager call, so reading several
                // properties means several calls.
                return GetDockingManagerPropertyBoolean(PropertyEnum.CanAutoHide);
            }
        }

        public bool CanDock
        {
            get
            {
                return GetDockingManagerPropertyBoolean(PropertyEnum.CanDock);
            }
        }

        public bool CanClose
        {
            get
            {
                return GetDockingManagerPropertyBoolean(PropertyEnum.CanClose);
            }
        }

        public bool CanDrag
        {
            get
            {
                return GetDockingManagerPropertyBoolean(PropertyEnum.CanDrag);
            }
        }

        public bool CanFloat
        {
            get
            {
                return GetDockingManagerPropertyBoolean(PropertyEnum.CanFloat);
            }
        }

        public int DesiredHeightInDockedMode
        {
            get
            {
                // Sizes come back as text that may hold a fraction and are rounded to whole
                // numbers here.
                return GetDockingManagerPropertyInt(PropertyEnum.DesiredHeightInDockedMode);
            }
        }

        public int DesiredWidthInDockedMode
        {
            get
            {
                return GetDockingManagerPropertyInt(PropertyEnum.DesiredWidthInDockedMode);
            }
        }

        public string DockAbility
        {
            get
            {
                // Returned as the raw string; its possible values come from the docking manager,
                // not from this class.
                return GetDockingManagerProperty(PropertyEnum.DockAbility);
            }
        }

        public int FloatWindowHeight
        {
            get
            {
                return GetDockingManagerPropertyInt(PropertyEnum.FloatWindowHeight);
            }
        }

        public int FloatWindowWidth
        {
            get
            {
                return GetDockingManagerPropertyInt(PropertyEnum.FloatWindowWidth);
            }
        }

        public string Header
        {
            get
            {
                return GetDockingManagerProperty(PropertyEnum.Header);
            }
        }

        public string Icon
        {
            get
            {
                return GetDockingManagerProperty(PropertyEnum.Icon);
            }
        }

        public bool IsContextMenuButtonVisible
        {
            get
            {
                return GetDockingManagerPropertyBoolean(PropertyEnum.IsContextMenuButtonVisible);
            }
        }

        public bool IsContextMenuVisible
        {
            get
            {
                return GetDockingManagerPropertyBoolean(PropertyEnum.IsContextMenuVisible);
            }
        }

        public bool NoHeader
        {
            get
            {
                return GetDockingManagerPropertyBoolean(PropertyEnum.NoHeader);
            }
        }

        /// <summary>
        /// Side and target names are passed through unparsed, so callers compare the text
        /// themselves.
        /// </summary>
        public string SideInDockedMode
        {
            get
            {
                return GetDockingManagerProperty((PropertyEnum.SideInDockedMode));
            }
        }

        public string SideInFloatMode
        {
            get
            {
                return GetDockingManagerProperty(PropertyEnum.SideInFloatMode);
            }
        }

        public string TargetNameInDockedMode
        {
            get
            {
                return GetDockingManagerProperty(PropertyEnum.TargetNameInDockedMode);
            }
        }

        public string TargetNameInFloatMode
        {
            get
            {
                return GetDockingManagerProperty(PropertyEnum.TargetNameInFloatMode);
            }
        }

        public bool SizetoContentInFloat
        {
            get
            {
                return GetDockingManagerPropertyBoolean(PropertyEnum.SizetoContentInFloat);
            }
        }

        public string State
        {
            get
            {
                // State also stays a string, with no mapping to an enum here.
                return GetDockingManagerProperty(PropertyEnum.State);
            }
        }

    }
}
