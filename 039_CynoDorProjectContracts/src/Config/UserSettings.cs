/*
 * Reads and writes per-user settings in an ini file, mostly in the Allgemein section and a few in
 * the GroupSwitcher section. Most properties go straight to the file on each get and set through
 * the IniFile base helpers, each with its own default. LastUser, LastGroupCollectionId and
 * DebugType keep a cached copy in a field, so later changes made to the file by others are not
 * seen once the value has been loaded.
 */
using System;
using System.Text.RegularExpressions;
using CynoDor.Project.Contracts.Enums;
using CynoDor.Extensions;

namespace CynoDor.Project.Contracts.Config
{
    public class UserSettings : Shared.Tools.IniFile
    {
        #region fields

        /// <summary>
        /// Management name returned whenever multi-management is off or the ini holds no value.
        /// </summary>
        private const string DefaultCynoDorManagement = "Standard";
        private string _lastUser;
        private string _lastGroupCollectionId;
        private bool _debugTypeInitialized;
        private DebugType _debugType;

        #endregion

        #region constructor

        public UserSettings(string filename) : base(filename)
        {
        }

        #endregion

        #region Properties

        public bool CloseMiOnExit { get => GetBoolean(UserSettingsSection.Allgemein, UserSettingsKey.CloseMiOnExit, true); set => WriteBoolean(UserSettingsSection.Allgemein, UserSettingsKey.CloseMiOnExit, value); }

        public bool UseMultiCynoDorManagement { get => GetBoolean(UserSettingsSection.Allgemein, UserSettingsKey.UseMultiCynoDorManagement, false); set => WriteBoolean(UserSettingsSection.Allgemein, UserSettingsKey.UseMultiCynoDorManagement, value); }

        public string CynoDorManagement
        {
            // With UseMultiCynoDorManagement false the stored value is ignored and "Standard" is
            // always returned; the setter still writes the value, but skips null or empty input.
            get => UseMultiCynoDorManagement ? GetString(UserSettingsSection.Allgemein, UserSettingsKey.CynoDorManagement, DefaultCynoDorManagement) : DefaultCynoDorManagement;
            set { if (!string.IsNullOrEmpty(value)) WriteString(UserSettingsSection.Allgemein, UserSettingsKey.CynoDorManagement, value); }
        }

        public string LastUser
        {
            // The cache counts as empty for null and for "", so an empty ini value is read again
            // on every get.
            get => string.IsNullOrEmpty(_lastUser) ? _lastUser = GetString(UserSettingsSection.Allgemein, UserSettingsKey.LastUser) : _lastUser;
            set
            {
                // Compares with the cached field, not the getter, so a set before any get writes
                // to the file even if it already holds that value.
                if (_lastUser != value)
                {
                    _lastUser = value;
                    WriteString(UserSettingsSection.Allgemein, UserSettingsKey.LastUser, value);
                }
            }
        }

        public string LastGroupCollectionId
        {
            get => string.IsNullOrEmpty(_lastGroupCollectionId) ? _lastGroupCollectionId = GetString(UserSettingsSection.Allgemein, UserSettingsKey.LastGroupCollectionId) : _lastGroupCollectionId;
            set
            {
                if (_lastGroupCollectionId != value)
                {
                    _lastGroupCollectionId = value;
                    WriteString(UserSettingsSection.Allgemein, UserSettingsKey.LastGroupCollectionId, value);
                }
            }
        }

        /// <summary>
        /// Uses a literal key instead of a UserSettingsKey constant.
        /// </summary>
        public string CynoDorDir { get => GetString(UserSettingsSection.Allgemein, "CynoDorDir"); set => WriteString(UserSettingsSection.Allgemein, "CynoDorDir", value); }

        public bool IntegratedSecurity { get => GetBoolean(UserSettingsSection.Allgemein, UserSettingsKey.IntegratedSecurity, false); set => WriteBoolean(UserSettingsSection.Allgemein, UserSettingsKey.IntegratedSecurity, value); }

        public DebugType DebugType
        {
            get
            {
                if (!_debugTypeInitialized)
                {
                    // Stored integer 1 maps to File, 2 to Database, and any other value, including
                    // a missing key read as 0, to None. The result is read once and cached.
                    switch (GetInteger(UserSettingsSection.Allgemein, UserSettingsKey.DebugType, 0))
                    {
                        case 1:
                            _debugType = DebugType.File;
                            break;
                        case 2:
                            _debugType = DebugType.Database;
                            break;
                        default:
                            _debugType = DebugType.None;
                            break;
                    }
                    _debugTypeInitialized = true;
                }
                return _debugType;
            }
            set
            {
                // Compares with the getter, so the ini value is read before the first set.
                if (DebugType != value)
                {
                    _debugType = value;
                    WriteInteger(UserSettingsSection.Allgemein, UserSettingsKey.DebugType, (int)value);
                }
            }
        }

        public bool DeveloperMode { get => GetBoolean(UserSettingsSection.Allgemein, UserSettingsKey.DeveloperMode, false); set => WriteBoolean(UserSettingsSection.Allgemein, UserSettingsKey.DeveloperMode, value); }

        #endregion

        #region Methods

        /// <summary>
        /// The fallback version uses key/100 for keys above 1000, else the key itself: key 1650
        /// reads "MapInfo1650" with fallback 16.0, key 11 falls back to 11.0.
        /// </summary>
        public Version GetMiVersion(int key)
        {
            try
            {
                var v = GetString(UserSettingsSection.Allgemein, string.Format("MapInfo{0}", key), key > 1000 ? key / 100 : key);
                // Only a "major.minor" value such as "16.0" is parsed; "16" or "16.0.1" falls back
                // to the default version, as does any exception.
                if (!new Regex(@"^(0|[1-9][0-9]*)\.(0|[1-9][0-9]*)$").IsMatch(v)) return new Version(key > 1000 ? key / 100 : key, 0);
                return v.ToVersion();
            }
            catch (Exception) { return new Version(key > 1000 ? key / 100 : key, 0); }
        }

        public void SetMiVersion(int key, Version value)
        {
            WriteString(UserSettingsSection.Allgemein, string.Format("MapInfo{0}", key), value);
        }

        public WindowStateKey GroupSwitcherState
        {
            // Reads the stored enum name, and both a missing key and an unknown name give
            // Floating.
            get => EnumExtensions.GetEnum<WindowStateKey>(WindowStateKey.Floating, GetString(UserSettingsSection.GroupSwitcher, UserSettingsKey.WindowState, WindowStateKey.Floating));
            // Stores the enum's name rather than its number, matching how the getter parses it.
            set => WriteString(UserSettingsSection.GroupSwitcher, UserSettingsKey.WindowState, value.GetEnumName());
        }

        public bool GroupSwitcherCloseOnLoad { get => GetBoolean(UserSettingsSection.GroupSwitcher, UserSettingsKey.CloseOnLoad, false); set => WriteBoolean(UserSettingsSection.GroupSwitcher, UserSettingsKey.CloseOnLoad, value); }

        public bool GroupSwitcherVisible { get => GetBoolean(UserSettingsSection.GroupSwitcher, UserSettingsKey.Visible, true); set => WriteBoolean(UserSettingsSection.GroupSwitcher, UserSettingsKey.Visible, value); }

        #endregion
    }
}
