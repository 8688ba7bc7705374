/*
 * Runs a WPF login screen built on Caliburn.Micro. It works out who is logging in: typed
 * credentials, integrated security, or a name mapped from the Windows account. It then shows
 * notices for that user, remembers the last application and group collection used, and starts the
 * chosen application. The constructor fills state from Globals.AppInfo.UserSettings and then calls
 * CheckManagementSelection, SetMapInfoExecutable, CheckWindowsLogin and CheckLoginVisible, in that
 * order. Setting UserName calls InitUser, which loads the User and re-raises the many properties
 * that depend on it. StartApp validates through CheckLogin and then either waits for the GIS
 * process through MapInfoGis or starts an external program.
 */
namespace CynoDor.ViewModels
{
    using CynoDor.Project.Management.Client;
    using CynoDor.Project.Management.Client.UserManagement;
    using CynoDor.Project.Management.Client.UserManagement.ViewModel;
    using CynoDor.Project.Management.Client.ViewModel;
    using CynoDor.Project.Management.Client.Windows;
    using CynoDor.Project.Management.Shared;
    using CynoDor.Project.Management.Shared.Extensions;
    using CynoDor.Project.ManagementData;
    using CynoDor.Shared.Error;
    using CynoDor.SharedUI.Windows.TaskDialog;
    using CynoDor.Tools;
    using static CynoDor.Tools.MapInfoGis;
    using System;
    using System.Collections;
    using System.Collections.Generic;
    using System.Collections.ObjectModel;
    using System.ComponentModel;
    using System.Diagnostics;
    using System.IO;
    using System.Linq;
    using System.Net;
    using System.Reflection;
    using System.Text.RegularExpressions;
    using System.Threading;
    using System.Windows;
    using System.Windows.Data;
    using System.Windows.Input;
    // The starter's Globals (on top of CynoDor.Project.Management.Shared.Globals).
    using Globals = CynoDor.Globals;
    using GroupCollection = CynoDor.Project.ManagementData.GroupCollection;
    using Helper = CynoDor.Project.Management.Shared.Helper;

    /// <summary>
    /// Screen base class from Caliburn.Micro, which supplies NotifyOfPropertyChange and GetView.
    /// Most setters below return early when the value is unchanged, so change notifications and
    /// side effects fire only on a real change.
    /// </summary>
    internal class LoginControlViewModel : Caliburn.Micro.Screen
    {
        #region Members

        /// <summary>
        /// True when the account comes from the Windows login, directly or through an alias. In
        /// that case the credential fields are hidden and no password is checked.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private bool _useWindowsLogin;

        /// <summary>
        /// Cached path of the header image. It stays empty until the ImageHeaderSource getter first
        /// resolves it.
        /// </summary>
        private string _imageHeaderSource;

        /// <summary>
        /// Backing field for IntegratedSecurity. The setter also writes the value into the user
        /// settings.
        /// </summary>
        private bool _integratedSecurity;

        /// <summary>
        /// Loaded by CheckLoginVisible from the UseAuthSelection metadata of the data store. The
        /// constructor first fills it from AppInfo.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private bool _integratedAuthenticationEnabled;

        private string _userName;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private bool _userNameHasFocus;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string _password;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private bool _passwordHasFocus;

        /// <summary>
        /// Cache for GetLatestTenGroupCollections. InitUser sets it back to null so that the list
        /// is rebuilt for the next user.
        /// </summary>
        private List<CynoDor.Project.Management.Client.ViewModel.GroupCollectionVM> _latestTenGroupCollections;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private Tuple<string, string> _appInternetCitySelectedComboBoxItem;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private AppInfoType _selectedAppType;

        /// <summary>
        /// Current user, or null while the typed name matches no user. Many Enabled and Selected
        /// flags test it.
        /// </summary>
        private User _user;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private bool _loginVisible;

        /// <summary>
        /// Names offered when more than one management configuration is in use. It is filled from
        /// Config.ConfigurationNameList.
        /// </summary>
        private List<string> _configurationData;

        /// <summary>
        /// Default collection view over _configurationData. Its current item drives
        /// ConfigurationName through ConfigurationDataViewCurrentChanged.
        /// </summary>
        private CollectionView _configurationDataView;

        private string _configurationName;

        private List<MapInfoExecutable> _mapInfoExecutableData;

        /// <summary>
        /// Default collection view over _mapInfoExecutableData. Its current item drives
        /// MapInfoExecutable once SetMapInfoExecutable has subscribed to it.
        /// </summary>
        private CollectionView _mapInfoExecutableDataView;

        private MapInfoExecutable _mapInfoExecutable;
        /// <summary>
        /// Starts true. It is set to false when a running GIS instance, or a version from the
        /// command line, has been matched.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private bool _noMapinfoStarted = true;

        /// <summary>
        /// Empty means the ini file has not been read yet; the getter then loads it lazily.
        /// </summary>
        private string _lastSelectedMapinfoVersion = string.Empty;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private LoginControlViewModel.FeedTypeEnum _feedType;
        #endregion

        #region Construction/Destruction
        public LoginControlViewModel()
        {
            // These assignments go through the property setters. If IntegratedSecurity is true and
            // integrated auth is enabled, the setter already fills UserName, and so the user is
            // loaded this early.
            this.IntegratedAuthenticationEnabled = Globals.AppInfo.UseAuthSelection;
            this.IntegratedSecurity = Globals.AppInfo.UserSettings.IntegratedSecurity;
            // The configuration list must be set before ConfigurationName. The list setter
            // positions its view on the saved name, and the name setter then sees that the saved
            // name is unchanged, so the config is not refreshed again.
            if (Globals.AppInfo.UserSettings.UseMultiCynoDorManagement)
            {
                this.ConfigurationData = Globals.AppInfo.Config.ConfigurationNameList;
                this.ConfigurationName = Globals.AppInfo.UserSettings.CynoDorManagement;
            }
            // A stored InternetCity URL is matched against the tuple titles (Item1), because
            // SetLoadGroupCollection stores Item1. With no match, the selection stays null.
            if (!Globals.AppInfo.UserSettings.InternetCityLastUrl.IsNullOrEmpty<char>())
            {
                foreach (Tuple<string, string> tuple in this.GetUserUrls())
                {
                    if (tuple.Item1 == Globals.AppInfo.UserSettings.InternetCityLastUrl)
                    {
                        this.AppInternetCitySelectedComboBoxItem = tuple;
                        break;
                    }
                }
            }
            else
            {
                // With no stored value, the first user URL is taken. When the user has no URL
                // metadata, this is the single built-in default entry.
                this.AppInternetCitySelectedComboBoxItem = this.GetUserUrls().FirstOrDefault<Tuple<string, string>>();
            }
            // The four checks depend on each other's state. CheckWindowsLogin sets UseWindowsLogin
            // and UserName, and CheckLoginVisible then reads them. Any exception is shown to the
            // user instead of ending construction.
            try
            {
                this.CheckManagementSelection();
                this.SetMapInfoExecutable();
                this.CheckWindowsLogin();
                this.CheckLoginVisible();
            }
            catch (Exception ex)
            {
                Globals.AppInfo.Message.Show(ex);
            }
        }

        #endregion

        #region Properties
        /// <summary>
        /// Notices shown on the login screen. Both InitUser and CheckLogin clear it before adding
        /// new entries.
        /// </summary>
        public ObservableCollection<Feed> Feeds { get; } = new ObservableCollection<Feed>();

        public bool UseWindowsLogin
        {
            get => _useWindowsLogin;
            set
            {
                if (_useWindowsLogin == value) return;
                _useWindowsLogin = value;
                OnPropertyChanged(new PropertyChangedEventArgs(nameof(UseWindowsLogin)));
            }
        }

        /// <summary>
        /// The image is resolved once, in this order: the configured logo path if the file exists,
        /// then LoginLogo.jpg in the help directory, then the relative fallback
        /// "Images\Header.jpg". The result is cached in the field until the setter replaces it.
        /// </summary>
        public string ImageHeaderSource
        {
            get
            {
                if (_imageHeaderSource.IsEmpty())
                {
                    string path = Globals.AppInfo.LogoPath;
                    if (!File.Exists(path)) path = Path.Combine(Globals.AppInfo.HelpDirectory, "LoginLogo.jpg");
                    _imageHeaderSource = File.Exists(path) ? path : "Images\\Header.jpg";
                }
                return _imageHeaderSource;
            }
            set
            {
                if (string.Equals(_imageHeaderSource, value, StringComparison.Ordinal)) return;
                _imageHeaderSource = value;
                OnPropertyChanged(new PropertyChangedEventArgs(nameof(ImageHeaderSource)));
            }
        }

        /// <summary>
        /// On a real change, this setter can fill in the user name, switch the visibility of the
        /// credential fields, and save the choice to the user settings.
        /// </summary>
        public bool IntegratedSecurity
        {
            get => _integratedSecurity;
            set
            {
                if (_integratedSecurity == value) return;
                _integratedSecurity = value;
                OnPropertyChanged(new PropertyChangedEventArgs(nameof(IntegratedSecurity)));
                // Turning integrated security on pre-fills the Windows account name, unless the
                // Windows-login path supplies the name. Setting UserName loads that user through
                // InitUser.
                if (value && IntegratedAuthenticationEnabled && !UseWindowsLogin)
                {
                    UserName = Environment.UserName;
                }
                // Visibility only follows this flag when integrated auth is offered at all.
                // Otherwise LoginVisible is left as it was.
                if (IntegratedAuthenticationEnabled)
                {
                    LoginVisible = !_integratedSecurity;
                }
                Globals.AppInfo.UserSettings.IntegratedSecurity = value;
            }
        }

        public bool IntegratedAuthenticationEnabled
        {
            get => _integratedAuthenticationEnabled;
            set
            {
                if (_integratedAuthenticationEnabled == value) return;
                _integratedAuthenticationEnabled = value;
                OnPropertyChanged(new PropertyChangedEventArgs(nameof(IntegratedAuthenticationEnabled)));
            }
        }

        /// <summary>
        /// Each distinct new name triggers InitUser, which looks up the user, rebuilds notices and
        /// reselects the last application. Assigning the same name does nothing, which is why
        /// CheckWindowsLogin calls InitUser explicitly.
        /// </summary>
        public string UserName
        {
            get => _userName;
            set
            {
                if (_userName == value) return;
                _userName = value;
                OnPropertyChanged(new PropertyChangedEventArgs(nameof(UserName)));
                InitUser();
            }
        }

        public bool UserNameHasFocus
        {
            get => _userNameHasFocus;
            set
            {
                if (_userNameHasFocus == value) return;
                _userNameHasFocus = value;
                OnPropertyChanged(new PropertyChangedEventArgs(nameof(UserNameHasFocus)));
            }
        }

        public string Password
        {
            get => _password;
            set
            {
                if (string.Equals(_password, value, StringComparison.Ordinal)) return;
                _password = value;
                OnPropertyChanged(new PropertyChangedEventArgs(nameof(Password)));
            }
        }

        public bool PasswordHasFocus
        {
            get => _passwordHasFocus;
            set
            {
                if (_passwordHasFocus == value) return;
                _passwordHasFocus = value;
                OnPropertyChanged(new PropertyChangedEventArgs(nameof(PasswordHasFocus)));
            }
        }

        /// <summary>
        /// The Enabled flags come from the permission flags of the loaded user. The Selected flags
        /// combine a loaded user with SelectedAppType. With no user, all of them are false.
        /// </summary>
        public bool CanChangePassword => User != null;
        /// <summary>
        /// Each App getter builds a new AppInfo on every read. Any SelectedItem set on one instance
        /// is therefore not seen through a later read.
        /// </summary>
        public AppInfo AppProject => new AppInfo(AppInfoType.Project);
        public bool AppProjectEnabled => User != null && User.Project;
        public bool AppProjectSelected => User != null && SelectedAppType == AppInfoType.Project;
        public AppInfo AppCity => new AppInfo(AppInfoType.City);
        public bool AppCityEnabled => User != null && User.City;
        public bool AppCitySelected => User != null && SelectedAppType == AppInfoType.City;
        public AppInfo AppManagement => new AppInfo(AppInfoType.Management);
        public bool AppManagementEnabled => User != null && User.Admin;
        public bool AppManagementSelected => User != null && SelectedAppType == AppInfoType.Management;
        public AppInfo AppInternetCity => new AppInfo(AppInfoType.InternetCity);
        public bool AppInternetCitySelected => User != null && SelectedAppType == AppInfoType.InternetCity;

        /// <summary>
        /// Builds the list for the Project and City combo boxes once per user. When the user has no
        /// start group collection, the list holds two pseudo entries (All and FromDb) followed by
        /// the data store's latest collections ordered by Name. When the user has a start group
        /// collection, the cached list stays empty. With no user, an empty list is cached until
        /// InitUser clears it.
        /// </summary>
        private List<GroupCollectionVM> GetLatestTenGroupCollections
        {
            get
            {
                if (_latestTenGroupCollections != null) return _latestTenGroupCollections;
                if (User != null)
                {
                    _latestTenGroupCollections = new List<GroupCollectionVM>();
                    if (User.GetStartGroupCollection(false).IsEmpty())
                    {
                        _latestTenGroupCollections.Add(new GroupCollectionVM { Type = GroupCollectionVM.CollectionType.All });
                        _latestTenGroupCollections.Add(new GroupCollectionVM { Type = GroupCollectionVM.CollectionType.FromDb });
                        // The data store object is disposed after the query, so each rebuild opens
                        // and releases its own instance.
                        using (ProjektManagementDataStoreBL bl = Globals.AppInfo.ProjektManagementDataStoreBL)
                        {
                            foreach (GroupCollection groupCollection in bl.GetLatestTenGroupCollections(User).Select(g => g).OrderBy(g => g.Name))
                            {
                                _latestTenGroupCollections.Add(new GroupCollectionVM { GroupCollection = groupCollection });
                            }
                        }
                        return _latestTenGroupCollections;
                    }
                }
                else
                {
                    _latestTenGroupCollections = new List<GroupCollectionVM>();
                }
                return _latestTenGroupCollections;
            }
        }

        /// <summary>
        /// Returns (title, url) pairs built from the user's metadata entries whose key equals "URL"
        /// (IsEqual with true). When the user is null or has no such entry, a single built-in
        /// default pair is returned instead. Building the pairs calls GetHtmlTitle, which can
        /// download each page.
        /// </summary>
        private List<Tuple<string, string>> GetUserUrls()
        {
            User user = User;
            if ((user?.UserMetaData?.Count((UserMetaData i) => i.Key.IsEqual("URL", true)) ?? 0) == 0) return new List<Tuple<string, string>> { new Tuple<string, string>("CynoDor 365 City", "https://webgis.example:444/demo/geoascity") };
            return User.UserMetaData.Where(i => i.Key.IsEqual("URL", true)).Select(i => i.Value).Select(item => new Tuple<string, string>(GetHtmlTitle(item.Trim()), GetUrl(item))).ToList();
        }

        private string GetUrl(string uriString)
        {
            string str = uriString.Trim().Split('|')[0].Trim();
            return str.StartsWithIC("http") ? str : "http://" + str;
        }

        /// <summary>
        /// A title written after '|' wins: for "x | Portal", the result is "Portal" and no download
        /// happens. Otherwise the page is fetched through the system proxy, and the contents of its
        /// first title element are returned.
        /// </summary>
        private string GetHtmlTitle(string uriString)
        {
            if (uriString.Contains('|')) return uriString.Split('|')[1].Trim();
            var uri = new Uri(uriString.StartsWithIC("http") ? uriString : "http://" + uriString);
            try
            {
                var webClient = new WebClient { Proxy = WebRequest.GetSystemWebProxy() };
                // Named group Title takes the shortest text between an opening title tag (with any
                // attributes) and the closing tag. Leading whitespace is skipped and case is
                // ignored.
                string value = Regex.Match(webClient.DownloadString(uri), "\\<title\\b[^>]*\\>\\s*(?<Title>[\\s\\S]*?)\\</title\\>", RegexOptions.IgnoreCase).Groups["Title"].Value;
                if (!string.IsNullOrEmpty(value)) return value;
            }
            catch (Exception ex)
            {
                // A failed download is only written to the debug log, and the code then falls back
                // to the URL path.
                Globals.AppInfo.Debug.Write(ex);
            }
            // Fallback title: the last path segment with its first letter upper-cased. For
            // example, a path ending in "geo" gives "Geo".
            var str = uri.Segments.LastOrDefault();
            return str.Substring(0, 1).ToUpper() + str.Substring(1);
        }

        public IEnumerable AppProjectComboBoxSource => GetLatestTenGroupCollections;

        /// <summary>
        /// Picks the entry whose Id equals the stored ProjectLastGroupCollectionId. It is null when
        /// no loaded user exists or no entry matches.
        /// </summary>
        public object AppProjectSelectedComboBoxItem
        {
            get
            {
                if (User == null || AppProjectComboBoxSource == null) return null;
                var collections = (List<GroupCollectionVM>)AppProjectComboBoxSource;
                return collections
                    .Where(item => item.Id == GetLastGroupCollection(AppInfoType.Project))
                    .FirstOrDefault();
            }
        }

        public IEnumerable AppCityComboBoxSource => GetLatestTenGroupCollections;

        /// <summary>
        /// Same lookup as the Project item, but against CityLastGroupCollectionId.
        /// </summary>
        public object AppCitySelectedComboBoxItem
        {
            get
            {
                if (User == null || AppCityComboBoxSource == null)
                    return null;
                var collections = (List<GroupCollectionVM>)AppCityComboBoxSource;
                return collections
                    .Where(item => item.Id == GetLastGroupCollection(AppInfoType.City))
                    .FirstOrDefault();
            }
        }

        public Tuple<string, string> AppInternetCitySelectedComboBoxItem
        {
            get => _appInternetCitySelectedComboBoxItem;
            set
            {
                if (Equals(_appInternetCitySelectedComboBoxItem, value)) return;
                _appInternetCitySelectedComboBoxItem = value;
                OnPropertyChanged(new PropertyChangedEventArgs(nameof(AppInternetCitySelectedComboBoxItem)));
            }
        }

        /// <summary>
        /// Calls GetUserUrls on every read, so each binding refresh rebuilds the pairs and may
        /// fetch the titles again.
        /// </summary>
        public IEnumerable UserUrlsSource => GetUserUrls();

        /// <summary>
        /// Maps SelectedAppType to a fresh AppInfo. Unknown and any other value give null, which
        /// callers such as KeyPressed test for.
        /// </summary>
        public AppInfo SelectedAppInfo
        {
            get
            {
                switch (SelectedAppType)
                {
                    case AppInfoType.Project:
                        return AppProject;
                    case AppInfoType.City:
                        return AppCity;
                    case AppInfoType.Management:
                        return AppManagement;
                    case AppInfoType.InternetCity:
                        return AppInternetCity;
                    default:
                        return null;
                }
            }
        }

        public AppInfoType SelectedAppType
        {
            get => _selectedAppType;
            // All Selected flags and SelectedAppInfo are derived from this value, so each of them
            // is re-raised here.
            set
            {
                if (_selectedAppType == value) return;
                _selectedAppType = value;
                OnPropertyChanged(new PropertyChangedEventArgs(nameof(AppProjectSelected)));
                OnPropertyChanged(new PropertyChangedEventArgs(nameof(AppCitySelected)));
                OnPropertyChanged(new PropertyChangedEventArgs(nameof(AppManagementSelected)));
                OnPropertyChanged(new PropertyChangedEventArgs(nameof(AppInternetCitySelected)));
                OnPropertyChanged(new PropertyChangedEventArgs(nameof(SelectedAppInfo)));
                OnPropertyChanged(new PropertyChangedEventArgs(nameof(SelectedAppType)));
            }
        }

        /// <summary>
        /// The instance is replaced only when it goes from null to non-null, from non-null to null,
        /// or to a different UserID. A different object with the same UserID keeps the old
        /// instance, and nothing is raised.
        /// </summary>
        internal User User
        {
            get => _user;
            set
            {
                if (Equals(_user, value)) return;
                if (_user == null && value != null || _user != null && value == null || _user != null && value != null && _user.UserID != value.UserID)
                {
                    _user = value;
                    OnPropertyChanged(new PropertyChangedEventArgs(nameof(CanChangePassword)));
                    OnPropertyChanged(new PropertyChangedEventArgs(nameof(AppProjectEnabled)));
                    OnPropertyChanged(new PropertyChangedEventArgs(nameof(AppProjectSelected)));
                    OnPropertyChanged(new PropertyChangedEventArgs(nameof(AppCityEnabled)));
                    OnPropertyChanged(new PropertyChangedEventArgs(nameof(AppCitySelected)));
                    OnPropertyChanged(new PropertyChangedEventArgs(nameof(AppManagementEnabled)));
                    OnPropertyChanged(new PropertyChangedEventArgs(nameof(AppManagementSelected)));
                    OnPropertyChanged(new PropertyChangedEventArgs(nameof(AppInternetCitySelected)));
                    OnPropertyChanged(new PropertyChangedEventArgs(nameof(GetLatestTenGroupCollections)));
                    OnPropertyChanged(new PropertyChangedEventArgs(nameof(AppProjectComboBoxSource)));
                    OnPropertyChanged(new PropertyChangedEventArgs(nameof(AppProjectSelectedComboBoxItem)));
                    OnPropertyChanged(new PropertyChangedEventArgs(nameof(AppCityComboBoxSource)));
                    OnPropertyChanged(new PropertyChangedEventArgs(nameof(AppCitySelectedComboBoxItem)));
                    OnPropertyChanged(new PropertyChangedEventArgs(nameof(User)));
                    // Loads the user's metadata, which GetUserUrls reads. The new user is also
                    // published to Globals.AppInfo.User for the rest of the program.
                    _user?.UserMetaData.LazyLoad();
                    Globals.AppInfo.User = value;
                    NotifyOfPropertyChange("UserUrlsSource");
                }
            }
        }

        public bool LoginVisible
        {
            get => _loginVisible;
            set
            {
                if (_loginVisible == value) return;
                _loginVisible = value;
                OnPropertyChanged(new PropertyChangedEventArgs(nameof(LoginVisible)));
            }
        }

        /// <summary>
        /// The getter never returns null: it creates an empty list on first read.
        /// </summary>
        public List<string> ConfigurationData
        {
            get => _configurationData ?? (_configurationData = new List<string>());
            set
            {
                if (Equals(_configurationData, value)) return;
                _configurationData = value;
                OnPropertyChanged(new PropertyChangedEventArgs(nameof(ConfigurationDataVisible)));
                OnPropertyChanged(new PropertyChangedEventArgs(nameof(ConfigurationData)));
                // The view is positioned on the saved management name (or on the first item)
                // before the handler is attached. That initial positioning therefore does not call
                // ConfigurationDataViewCurrentChanged.
                _configurationDataView = (CollectionView)CollectionViewSource.GetDefaultView(_configurationData);
                if (Globals.AppInfo.UserSettings.CynoDorManagement.IsNotEmpty()) _configurationDataView.MoveCurrentTo(Globals.AppInfo.UserSettings.CynoDorManagement); else _configurationDataView.MoveCurrentToFirst();
                _configurationDataView.CurrentChanged += ConfigurationDataViewCurrentChanged;
            }
        }

        public bool ConfigurationDataVisible => ConfigurationData.Count > 0;

        /// <summary>
        /// A name different from the saved setting is stored. The config is then refreshed, the
        /// database is checked, and the Windows login is resolved again, because the user store may
        /// differ per configuration. CheckLoginVisible runs in both cases.
        /// </summary>
        public string ConfigurationName
        {
            get => _configurationName;
            set
            {
                if (string.Equals(_configurationName, value, StringComparison.Ordinal)) return;
                _configurationName = value;
                OnPropertyChanged(new PropertyChangedEventArgs(nameof(ConfigurationName)));
                if (Globals.AppInfo.UserSettings.CynoDorManagement != value)
                {
                    Globals.AppInfo.UserSettings.CynoDorManagement = value;
                    Globals.AppInfo.RefreshConfig();
                    UpdateDatabaseWorker.CheckDataBase();
                    CheckWindowsLogin();
                }
                CheckLoginVisible();
            }
        }

        /// <summary>
        /// Reads UseAuthSelection from the data store through ConvertTo&lt;bool&gt; with false as
        /// the fallback. The credential fields are hidden when integrated security is active and
        /// offered, or when the Windows login is used. In those cases an empty UserName is filled
        /// with the Windows account name.
        /// </summary>
        private void CheckLoginVisible()
        {
            IntegratedAuthenticationEnabled = Globals.AppInfo.ProjektManagementDataStoreBL.GetCynoDorMetaData(CynoDorMetaDataKey.UseAuthSelection).ConvertTo<bool>(false);
            // Case check: IntegratedSecurity=true and enabled gives hidden fields.
            // UseWindowsLogin=true and not enabled gives hidden fields. Both flags false gives
            // visible fields.
            if (IntegratedSecurity && IntegratedAuthenticationEnabled || UseWindowsLogin && !IntegratedAuthenticationEnabled || UseWindowsLogin && IntegratedSecurity && IntegratedAuthenticationEnabled)
            {
                LoginVisible = false;
                if (UserName.IsNullOrEmpty()) UserName = Convert.ToString(Environment.UserName);
            }
            else
            {
                LoginVisible = true;
            }
            // Raised again unconditionally so that bindings pick up the values, even when the
            // setters skipped notification because nothing changed.
            NotifyOfPropertyChange(() => LoginVisible);
            NotifyOfPropertyChange(() => IntegratedSecurity);
            NotifyOfPropertyChange(() => IntegratedAuthenticationEnabled);
        }

        /// <summary>
        /// Starts from the last user name saved in the settings. It is replaced by the
        /// Windows-login name when one resolves, or by the Windows account when integrated security
        /// is active. UseWindowsLogin is only ever set to true here, never back to false.
        /// </summary>
        private void CheckWindowsLogin()
        {
            string s = Globals.AppInfo.UserSettings.LastUser;
            string windowsLoginUserName = GetWindowsLoginUserName();
            if (windowsLoginUserName.IsNotEmpty())
            {
                UseWindowsLogin = true;
                s = windowsLoginUserName;
            }
            if (!UseWindowsLogin)
            {
                if (IntegratedSecurity && IntegratedAuthenticationEnabled) s = Environment.UserName;
            }
            UserName = s;
            NotifyOfPropertyChange(() => UseWindowsLogin);
            // Called explicitly because the UserName setter skips InitUser when the name did not
            // change.
            InitUser();
            if (UseWindowsLogin)
            {
                FeedType = LoginControlViewModel.FeedTypeEnum.MessageBox;
            }
            FeedType = LoginControlViewModel.FeedTypeEnum.Default;
            // The credential fields are hidden exactly when the Windows login applies. Focus then
            // goes to the first empty field through SetFocus(true).
            LoginVisible = !UseWindowsLogin;
            NotifyOfPropertyChange(() => LoginVisible);
            SetFocus(true);
        }

        /// <summary>
        /// Starts the preselected app without input only for a Windows login with Project or City
        /// selected. It returns true when a start was attempted, whatever its outcome.
        /// </summary>
        public bool CheckAutoStart()
        {
            if (!UseWindowsLogin || SelectedAppType != AppInfoType.Project && SelectedAppType != AppInfoType.City) return false;
            Globals.SetWaitCursor();
            StartApp(SelectedAppInfo);
            Globals.SetDefaultCursor();
            return true;
        }
        /// <summary>
        /// Returns the Windows account name itself when aliases are switched off for it and it has
        /// no AliasOfUser value. Otherwise it returns whatever GetUserNameFromAlias resolves for
        /// the account, which CheckWindowsLogin treats as "no Windows login" when empty.
        /// </summary>
        private string GetWindowsLoginUserName()
        {
            bool flag = UserAppDataBL.GetUserAppDataValue(Environment.UserName, UserAppDataKey.DontUseAliases).ConvertTo(false) && UserAppDataBL.GetUserAppDataValue(Environment.UserName, UserAppDataKey.AliasOfUser).IsEmpty(true);
            if (flag)
            {
                return Environment.UserName;
            }
            return UserAppDataBL.GetUserNameFromAlias(Environment.UserName);
        }

        /// <summary>
        /// Reacts to the user picking another configuration. Setting ConfigurationName refreshes
        /// config and login state, and the header is then pointed at the configuration's logo path.
        /// </summary>
        private void ConfigurationDataViewCurrentChanged(object sender, EventArgs e)
        {
            try
            {
                if (_configurationDataView.CurrentItem != null)
                {
                    ConfigurationName = (string)_configurationDataView.CurrentItem;
                    ImageHeaderSource = Globals.AppInfo.LogoPath;
                }
                NotifyOfPropertyChange("ImageHeaderSource");
            }
            catch (Exception ex)
            {
                Globals.AppInfo.Message.Show(ex);
            }
        }

        /// <summary>
        /// The setter is private: only SetMapInfoExecutable fills the list. The setter also
        /// rebuilds the collection view, which the later MoveCurrentTo calls rely on.
        /// </summary>
        public List<MapInfoExecutable> MapInfoExecutableData
        {
            get => _mapInfoExecutableData ?? (_mapInfoExecutableData = new List<MapInfoExecutable>());
            private set
            {
                if (Equals(_mapInfoExecutableData, value)) return;
                _mapInfoExecutableData = value;
                OnPropertyChanged(new PropertyChangedEventArgs(nameof(MapInfoExecutableData)));
                _mapInfoExecutableDataView = (CollectionView)CollectionViewSource.GetDefaultView(_mapInfoExecutableData);
                NotifyOfPropertyChange(() => MapInfoExecutableDataVisible);
            }
        }

        public bool MapInfoExecutableDataVisible => MapInfoExecutableData.Count > 0;

        /// <summary>
        /// Preselects Management when the last user in the settings last used it. Later, InitUser
        /// replaces this through GetLastCalledApplication whenever a user loads.
        /// </summary>
        private void CheckManagementSelection()
        {
            using (ProjektManagementDataStoreBL projectManagementDataStoreBL = Globals.AppInfo.ProjektManagementDataStoreBL)
            {
                User user = projectManagementDataStoreBL.GetUser(Globals.AppInfo.UserSettings.LastUser);
                if (user != null)
                {
                    if (ProjektManagementDataStoreBL.GetLastApplicationType(user) == ApplicationTypeEnum.Management)
                    {
                        SelectedAppType = AppInfoType.Management;
                    }
                }
            }
        }

        /// <summary>
        /// Chooses which GIS executable is current. When several executables are offered, the
        /// priority is: the running instance's short name, then the version from the command line,
        /// then the last version chosen here, then the default executable or the first list entry.
        /// A final step prefers the entry whose full name matches the running instance.
        /// </summary>
        private void SetMapInfoExecutable()
        {
            if (Globals.AppInfo.UserSettings.UseMultiMapInfoExecutable)
            {
                MapInfoExecutableData = MapInfoGis.GetMapInfoExecutables();
                bool flag = false;
                string currentMapInfoShortName = MapInfoGis.CurrentMapInfoShortName;
                if (!string.IsNullOrEmpty(currentMapInfoShortName))
                {
                    NoMapinfoStarted = false;
                    MapInfoExecutable mapInfoExecutable = MapInfoExecutableData.Where(m => m.Name.IsEqual(currentMapInfoShortName, true)).FirstOrDefault();
                    if (mapInfoExecutable != null)
                    {
                        // Only the view is moved here. MapInfoExecutable stays unset, because the
                        // handler is attached later.
                        flag = _mapInfoExecutableDataView.MoveCurrentTo(mapInfoExecutable);
                    }
                }
                else if (Globals.AppInfo.UserSettings.CommandArgsMapinfoVersion.IsNotEmpty())
                {
                    MapInfoExecutable mapInfoExecutable2 = MapInfoExecutableData.Where(m => m.Name.IsEqual(Globals.AppInfo.UserSettings.CommandArgsMapinfoVersion, true)).FirstOrDefault();
                    if (mapInfoExecutable2 != null)
                    {
                        flag = _mapInfoExecutableDataView.MoveCurrentTo(mapInfoExecutable2);
                        if (flag)
                        {
                            NoMapinfoStarted = false;
                            MapInfoExecutable = mapInfoExecutable2;
                        }
                    }
                }
                else if (this.LastSelectedMapinfoVersion.IsNotEmpty() && Globals.AppInfo.UserSettings.CommandArgsMapinfoVersion.IsEmpty())
                {
                    MapInfoExecutable mapInfoExecutable3 = MapInfoExecutableData.Where(m => m.Name.IsEqual(LastSelectedMapinfoVersion, true)).FirstOrDefault();
                    if (mapInfoExecutable3 != null)
                    {
                        flag = _mapInfoExecutableDataView.MoveCurrentTo(mapInfoExecutable3);
                        if (flag)
                        {
                            // A saved choice does not mean the process is running, so
                            // NoMapinfoStarted stays true, unlike the two branches above.
                            NoMapinfoStarted = true;
                            MapInfoExecutable = mapInfoExecutable3;
                        }
                    }
                }
                // The fallback uses the default executable from MapInfoGis and matches it by full
                // name, ignoring case. When it is not in the list, the first entry becomes
                // current.
                if (!flag)
                {
                    MapInfoExecutable mapInfoExecutable4 = MapInfoGis.GetMapInfoExecutable();
                    NoMapinfoStarted = true;
                    MapInfoExecutable mapInfoExecutable5 = MapInfoExecutableData.Where(item => item.FullName.IsEqual(mapInfoExecutable4.FullName, true)).FirstOrDefault();
                    if (mapInfoExecutable5 != null)
                    {
                        _mapInfoExecutableDataView.MoveCurrentTo(mapInfoExecutable5);
                    }
                    else
                    {
                        _mapInfoExecutableDataView.MoveCurrentToFirst();
                    }
                }
                MapInfoExecutable mapInfoExecutable6 = MapInfoExecutableData.Where(item => item.FullName.IsEqual(MapInfoGis.CurrentMapInfoName, true)).FirstOrDefault();
                if (mapInfoExecutable6 != null && (MapInfoExecutable == null || mapInfoExecutable6.FullName != MapInfoExecutable.FullName))
                {
                    _mapInfoExecutableDataView.MoveCurrentTo(mapInfoExecutable6);
                }
                // Attached only after all the positioning above. Later user picks then set
                // MapInfoExecutable and save the version, but the initial moves do not.
                _mapInfoExecutableDataView.CurrentChanged += MapInfoExecutableDataViewCurrentChanged;
            }
            else
            {
                // Single-executable mode: uses the command-line version when it resolves.
                // Otherwise a running process's short name marks it as started, and the default
                // executable is used when there is no process or no name.
                string currentMapInfoShortName2 = string.Empty;
                if (Globals.AppInfo.UserSettings.CommandArgsMapinfoVersion.IsNotEmpty())
                {
                    MapInfoExecutable = MapInfoGis.GetMapInfoExecutable(Globals.AppInfo.UserSettings.CommandArgsMapinfoVersion);
                    if (MapInfoExecutable != null)
                    {
                        currentMapInfoShortName2 = MapInfoExecutable.Name;
                    }
                }
                if (currentMapInfoShortName2.IsNullOrEmpty())
                {
                    if (MapInfoGis.GetMapInfoProcess() == null) MapInfoExecutable = MapInfoGis.GetMapInfoExecutable(); else
                    {
                        currentMapInfoShortName2 = MapInfoGis.CurrentMapInfoShortName;
                        if (!string.IsNullOrEmpty(currentMapInfoShortName2))
                        {
                            NoMapinfoStarted = false;
                        }
                        else
                        {
                            MapInfoExecutable = MapInfoGis.GetMapInfoExecutable();
                        }
                    }
                }
            }
            NotifyOfPropertyChange("MapInfoExecutableData");
        }

        /// <summary>
        /// Copies the picked entry into MapInfoExecutable, which may start the GIS program in
        /// advance. The name is saved as the last selected version, and the ini file is written
        /// only when the name differs ignoring case.
        /// </summary>
        private void MapInfoExecutableDataViewCurrentChanged(object sender, EventArgs e)
        {
            try
            {
                if (_mapInfoExecutableDataView.CurrentItem != null)
                {
                    MapInfoExecutable = (MapInfoExecutable)_mapInfoExecutableDataView.CurrentItem;
                    if (!LastSelectedMapinfoVersion.IsEqual(MapInfoExecutable.Name, true)) LastSelectedMapinfoVersion = MapInfoExecutable.Name;
                }
            }
            catch (Exception ex)
            {
                Globals.AppInfo.Message.Show(ex);
            }
        }

        public MapInfoExecutable MapInfoExecutable
        {
            get => _mapInfoExecutable;
            // Besides reference equality, MapInfoExecutable.IsEqual must also report a difference
            // before anything changes. A real change with preloading enabled starts the chosen
            // executable at once, except when Management is selected.
            set
            {
                if (Equals(_mapInfoExecutable, value)) return;
                if (!MapInfoExecutable.IsEqual(value, _mapInfoExecutable))
                {
                    _mapInfoExecutable = value;
                    OnPropertyChanged(new PropertyChangedEventArgs(nameof(MapInfoExecutable)));
                    if (value != null && SelectedAppType != AppInfoType.Management && Globals.PreloadMi)
                    {
                        MapInfoGis.StartMapInfo(value, true);
                    }
                }
            }
        }

        public bool NoMapinfoStarted
        {
            get => _noMapinfoStarted;
            private set
            {
                if (_noMapinfoStarted == value) return;
                _noMapinfoStarted = value;
                OnPropertyChanged(new PropertyChangedEventArgs(nameof(NoMapinfoStarted)));
            }
        }

        /// <summary>
        /// Lazily reads section "Allgemein", key "LastMapinfoVersion" from the ini file. An empty
        /// stored value leaves the field empty, so every read goes back to the ini. The setter
        /// writes straight back to the ini.
        /// </summary>
        public string LastSelectedMapinfoVersion
        {
            get
            {
                if (_lastSelectedMapinfoVersion.IsEmpty()) _lastSelectedMapinfoVersion = Convert.ToString(Globals.AppInfo.Ini.GetString("Allgemein", "LastMapinfoVersion", ""));
                return _lastSelectedMapinfoVersion;
            }
            set
            {
                if (string.Equals(_lastSelectedMapinfoVersion, value, StringComparison.Ordinal)) return;
                _lastSelectedMapinfoVersion = value;
                OnPropertyChanged(new PropertyChangedEventArgs(nameof(LastSelectedMapinfoVersion)));
                Globals.AppInfo.Ini.WriteString("Allgemein", "LastMapinfoVersion", value);
            }
        }

        #endregion

        #region Runtime
        private LoginControlViewModel.FeedTypeEnum FeedType
        {
            get => _feedType;
            set
            {
                if (_feedType == value) return;
                _feedType = value;
                OnPropertyChanged(new PropertyChangedEventArgs(nameof(FeedType)));
            }
        }
        #endregion

        #region Methods

        /// <summary>
        /// In MessageBox mode only the description is shown, and title and type are ignored.
        /// Otherwise a Feed entry is appended to the list shown on the screen.
        /// </summary>
        private void AddMessage(string title, string description, Feed.FeedType type = Feed.FeedType.Information)
        {
            if (FeedType == LoginControlViewModel.FeedTypeEnum.MessageBox) Helper.MessageBoxOk(description, TaskDialogIcon.Information); else Feeds.Add(new Feed { Title = title, Description = description, Type = type });
        }

        /// <summary>
        /// Adds up to four notices in a fixed order: the lock message, the user's own message, the
        /// Project message and the City message. Each is gated by its flag, and the last two also
        /// need the matching permission. Empty texts are skipped.
        /// </summary>
        private void AddMessages(ProjektManagementDataStoreBL bl)
        {
            if (Globals.AppInfo.IsLocked && !string.IsNullOrEmpty(Globals.AppInfo.LockMessage))
            {
                AddMessage("CynoDor", Globals.AppInfo.LockMessage, Feed.FeedType.Error);
            }
            if (UserAppDataBL.GetUserAppDataValue(User, UserAppDataKey.ShowMessage).ConvertTo(false))
            {
                string userAppDataValue = UserAppDataBL.GetUserAppDataValue(User, UserAppDataKey.MessageText);
                if (userAppDataValue.IsNotEmpty()) AddMessage("CynoDor", userAppDataValue, Feed.FeedType.Information);
            }
            if (AppProjectEnabled && bl.GetCynoDorMetaData(CynoDorMetaDataKey.ShowProjectMessage).ConvertTo(false))
            {
                string cynoDorMetaData = bl.GetCynoDorMetaData(CynoDorMetaDataKey.ProjectMessageText);
                if (cynoDorMetaData.IsNotEmpty()) AddMessage("Project", cynoDorMetaData, Feed.FeedType.Information);
            }
            if (AppCityEnabled && bl.GetCynoDorMetaData(CynoDorMetaDataKey.ShowCityMessage).ConvertTo(false))
            {
                string cynoDorMetaData2 = bl.GetCynoDorMetaData(CynoDorMetaDataKey.CityMessageText);
                if (cynoDorMetaData2.IsNotEmpty()) AddMessage("City", cynoDorMetaData2, Feed.FeedType.Information);
            }
        }

        /// <summary>
        /// Clears old notices and resolves the user. Integrated security (when offered) or the
        /// Windows login looks the user up by name alone. Otherwise a non-empty password is
        /// required, and an empty one leaves the user null, which fails the login. On success with
        /// an AppInfo, the group collection and the last application type are stored. LastUser is
        /// saved whenever the method returns true, including when info is null.
        /// </summary>
        protected bool CheckLogin(AppInfo info)
        {
            Feeds.Clear();
            if (UseWindowsLogin)
            {
                // Re-derives the name for Windows logins. A changed name reloads the user through
                // the UserName setter.
                UserName = GetWindowsLoginUserName();
            }
            if (UserName.IsNotEmpty() && (!(IntegratedSecurity && IntegratedAuthenticationEnabled) || (IntegratedSecurity || !Password.IsNotEmpty())))
            {
                using (ProjektManagementDataStoreBL projektManagementDataStoreBL = Globals.AppInfo.ProjektManagementDataStoreBL)
                {
                    User user = null;
                    if (IntegratedSecurity && IntegratedAuthenticationEnabled || UseWindowsLogin) user = Globals.AppInfo.ProjektManagementDataStoreBL.GetUser(UserName); else if (Password.IsNotEmpty()) user = projektManagementDataStoreBL.GetUser(UserName, Password);
                    if (user == null)
                    {
                        AddMessage("CynoDor", "Login nicht erfolgreich.", Feed.FeedType.Warning);
                        return false;
                    }
                    // The last application type is written under user.Name as returned by the
                    // store, not the typed UserName.
                    if (info != null)
                    {
                        SetLoadGroupCollection(info);
                        switch (info.Type)
                        {
                            case AppInfoType.Project:
                                projektManagementDataStoreBL.SetLastApplicationType(user.Name, ApplicationTypeEnum.Project);
                                break;
                            case AppInfoType.City:
                                projektManagementDataStoreBL.SetLastApplicationType(user.Name, ApplicationTypeEnum.City);
                                break;
                            case AppInfoType.Management:
                                projektManagementDataStoreBL.SetLastApplicationType(user.Name, ApplicationTypeEnum.Management);
                                break;
                            case AppInfoType.InternetCity:
                                projektManagementDataStoreBL.SetLastApplicationType(user.Name, ApplicationTypeEnum.InternetCity);
                                break;
                        }
                    }
                }
            }
            else
            {
                AddMessage("CynoDor", "Login nicht erfolgreich.", Feed.FeedType.Warning);
                return false;
            }
            Globals.AppInfo.UserSettings.LastUser = UserName;
            return true;
        }

        public void ClickHeader() => Process.Start($"http://help.example/Help/{Globals.AppInfo.UserSettings.CynoDorVersion}/CynoDor_Project/index.html?cynodor_7.htm");

        /// <summary>
        /// Stores the Id of the GroupCollectionVM picked in the combo box as the group collection
        /// to load, or "" when none is picked. Project and City also keep it as their last-used id.
        /// InternetCity instead saves the title (Item1) of the selected URL, which the constructor
        /// matches on the next start.
        /// </summary>
        private void SetLoadGroupCollection(AppInfo info)
        {
            if (info.SelectedItem != null && info.SelectedItem is GroupCollectionVM)
            {
                GroupCollectionVM groupCollection = (GroupCollectionVM)info.SelectedItem;
                Globals.AppInfo.UserSettings.LoadGroupCollectionId = groupCollection.Id;
            }
            else
            {
                Globals.AppInfo.UserSettings.LoadGroupCollectionId = "";
            }
            switch (info.Type)
            {
                case AppInfoType.Project:
                    Globals.AppInfo.UserSettings.ProjectLastGroupCollectionId = Globals.AppInfo.UserSettings.LoadGroupCollectionId;
                    break;
                case AppInfoType.InternetCity:
                    Globals.AppInfo.UserSettings.InternetCityLastUrl = AppInternetCitySelectedComboBoxItem.Item1;
                    break;
                case AppInfoType.City:
                    Globals.AppInfo.UserSettings.CityLastGroupCollectionId = Globals.AppInfo.UserSettings.LoadGroupCollectionId;
                    break;
            }
        }

        /// <summary>
        /// Returns true only when the login succeeds and the app was started or handed over. Every
        /// exception is shown and turns into false.
        /// </summary>
        public bool StartApp(AppInfo appInfo)
        {
            try
            {
                if (!CheckLogin(appInfo)) return false;
                switch (appInfo.Type)
                {
                    case AppInfoType.Project:
                    case AppInfoType.City:
                        {
                            // Shows the splash screen while waiting for the GIS process to become
                            // idle.
                            SplashScreen splashScreen = new SplashScreen("Images/SplashMapInfo.png");
                            splashScreen.Show(true);
                            MapInfoGis mapInfoGis = new MapInfoGis();
                            const int delay = 500;
                            // Polls every 500 ms up to the returned number of times. With 10
                            // tries, for example, it gives up after about 5 seconds. A count of 0
                            // skips the loop and fails at once, because num stays 0.
                            int num = MapInfoGis.GetNumberOfEfforts(delay);
                            while (num > 0)
                            {
                                if (mapInfoGis.MapInfoIdle(true)) break;
                                num--;
                                Thread.Sleep(delay);
                            }
                            if (num == 0)
                            {
                                AddMessage("CynoDor", "MapInfo konnte nicht gestartet werden.", Feed.FeedType.Information);
                                Globals.AppInfo.Protocol.Write(new InfoException("MapInfo konnte nicht gestartet werden."));
                                return false;
                            }
                            try
                            {
                                return mapInfoGis.StartCynoDor(MapInfoExecutable);
                            }
                            catch (Exception ex)
                            {
                                Globals.AppInfo.Protocol.Write(ex);
                                return false;
                            }
                        }
                    case AppInfoType.Management:
                        {
                            // The external program does not need the GIS process, so it is ended
                            // before the start. The program is found next to the app when the name
                            // does not exist as given.
                            MapInfoGis.TerminateMapInfo(false);
                            string filePath = GetFilePath(appInfo.FileName);
                            // Double quotes are removed from the user name before it is wrapped
                            // with Quote, so the value passed after "-user" cannot carry its own
                            // quote characters. When the file is missing, nothing starts, but true
                            // is still returned.
                            if (File.Exists(filePath)) Process.Start(filePath.Quote("\"", "\""), "-user " + (UserName ?? string.Empty).Replace("\"", string.Empty).Quote("\"", "\""));
                            return true;
                        }
                    case AppInfoType.InternetCity:
                        {
                            MapInfoGis.TerminateMapInfo(false);
                            string filePath2 = GetFilePath(appInfo.FileName);
                            // A present launcher gets the URL and title as quoted arguments.
                            // Without it, the URL itself is passed to Process.Start, which lets
                            // the shell open it.
                            if (File.Exists(filePath2)) Process.Start(filePath2.Quote("\"", "\""), "-url " + AppInternetCitySelectedComboBoxItem.Item2.Quote("\"", "\"") + " -title " + AppInternetCitySelectedComboBoxItem.Item1.Quote("\"", "\"")); else Process.Start(AppInternetCitySelectedComboBoxItem.Item2);
                            return true;
                        }
                    default:
                        return false;
                }
            }
            catch (Exception ex2)
            {
                Globals.AppInfo.Message.Show(ex2);
                return false;
            }
        }

        /// <summary>
        /// Only a forced call moves focus: to the user name when it is empty, else to the password
        /// field.
        /// </summary>
        public void SetFocus(bool forced)
        {
            if (!forced) return;
            if (string.IsNullOrEmpty(UserName)) UserNameHasFocus = true; else PasswordHasFocus = true;
        }

        /// <summary>
        /// Handles a click on an application tile and starts that application. For InternetCity the
        /// clicked item is the (title, url) pair. For the other types the item is copied onto the
        /// fresh AppInfo that is passed to StartApp, because SelectedAppInfo builds a new instance
        /// on every read. Success shuts the program down, and failure clears the password.
        /// </summary>
        public void AppSelectionChanged(AppInfo appInfo)
        {
            SelectedAppType = appInfo?.Type ?? AppInfoType.Unknown;
            Globals.SetWaitCursor();
            AppInfo appInfo2 = SelectedAppInfo;
            if (SelectedAppType == AppInfoType.InternetCity) AppInternetCitySelectedComboBoxItem = (Tuple<string, string>)appInfo.SelectedItem; else appInfo2.SelectedItem = appInfo?.SelectedItem;
            bool flag = StartApp(appInfo2);
            Globals.SetDefaultCursor();
            if (flag) Globals.Shutdown(true); else Password = "";
        }

        /// <summary>
        /// Opens the change-password dialog only for a loaded user with visible credential fields,
        /// so Windows and integrated logins cannot use it.
        /// </summary>
        public void ChangePassword()
        {
            try
            {
                if (User == null || !LoginVisible) return;
                NewPasswordWindow newPasswordWindow = new NewPasswordWindow(User, NewPasswordWindowVM.Mode.ChangePassword)
                {
                    Owner = GetView(null) as Window,
                    WindowStartupLocation = WindowStartupLocation.CenterScreen
                };
                newPasswordWindow.ShowDialog();
            }
            catch (Exception ex)
            {
                Globals.AppInfo.Message.Show(ex);
            }
        }

        public void KeyPressed(Key key)
        {
            try
            {
                switch (key)
                {
                    // CheckLogin runs here and again inside StartApp, so an early failure adds its
                    // notice before any wait cursor or splash screen appears. The password is
                    // cleared after every attempt that is not followed by a shutdown.
                    case Key.Return:
                        if (!CheckLogin(SelectedAppInfo)) return;
                        if (SelectedAppInfo != null)
                        {
                            SetFocus(false);
                            Globals.SetWaitCursor();
                            bool flag = StartApp(SelectedAppInfo);
                            Globals.SetDefaultCursor();
                            if (flag) Globals.Shutdown(true);
                        }
                        Password = "";
                        break;
                    case Key.F1:
                        // Opens a fixed help topic. F2 shows an about dialog with database
                        // version, connection and system details.
                        Globals.AppInfo.ShowHelp(20042, "CynoDor_Project");
                        break;
                    case Key.F2:
                        {
                            AboutWindow aboutWindow = new AboutWindow(Assembly.GetExecutingAssembly());
                            aboutWindow.AddInfo("Datenbankversion", Globals.AppInfo.DbVersionString);
                            aboutWindow.AddInfo("Datenbank", Globals.AppInfo.ConnectionInfoString);
                            aboutWindow.AddDirectoryPath();
                            aboutWindow.AddSystemAndSupportInfo();
                            aboutWindow.Owner = GetView(null) as Window;
                            aboutWindow.ShowDialog();
                            break;
                        }
                }
            }
            catch (Exception ex) 
            { Globals.AppInfo.Message.Show(ex); }
        }

        /// <summary>
        /// The group collection cache is reset before User is assigned. This way, the combo box
        /// notifications raised by the User setter rebuild the list for the new user. Failures are
        /// shown rather than thrown, because the method runs from inside property setters.
        /// </summary>
        private void InitUser()
        {
            try
            {
                _latestTenGroupCollections = null;
                Feeds.Clear();
                using (ProjektManagementDataStoreBL bl = Globals.AppInfo.ProjektManagementDataStoreBL)
                {
                    User = bl.GetUser(UserName);
                    if (User != null) AddMessages(bl);
                }
                // Runs even when no user was found. It then sets Unknown, which clears every
                // Selected flag.
                SelectedAppType = GetLastCalledApplication();
            }
            catch (Exception ex) { Globals.AppInfo.Message.Show(ex); }
        }

        /// <summary>
        /// Collapses the stored application types onto the four tiles, with each GeoRPR3 variant
        /// counted as its base type. Anything unmapped, or no user at all, gives Unknown.
        /// </summary>
        private AppInfoType GetLastCalledApplication()
        {
            if (User == null)
            {
                return AppInfoType.Unknown;
            }
            switch (ProjektManagementDataStoreBL.GetLastApplicationType(User))
            {
                case ApplicationTypeEnum.Project:
                case ApplicationTypeEnum.ProjectGeoRPR3:
                    return AppInfoType.Project;
                case ApplicationTypeEnum.City:
                case ApplicationTypeEnum.CityGeoRPR3:
                    return AppInfoType.City;
                case ApplicationTypeEnum.Management:
                    return AppInfoType.Management;
                case ApplicationTypeEnum.InternetCity:
                    return AppInfoType.InternetCity;
            }
            return AppInfoType.Unknown;
        }

        /// <summary>
        /// Only Project and City remember a group collection. Every other type gives null, which
        /// matches no combo box entry.
        /// </summary>
        private string GetLastGroupCollection(AppInfoType type)
        {
            switch (type)
            {
                case AppInfoType.Project:
                    return Globals.AppInfo.UserSettings.ProjectLastGroupCollectionId;
                case AppInfoType.City:
                    return Globals.AppInfo.UserSettings.CityLastGroupCollectionId;
            }
            return null;
        }

        /// <summary>
        /// A name that exists as given (absolute, or relative to the working directory) is used
        /// unchanged. Otherwise it is resolved under AppInfo.AppPath, whether or not that file
        /// exists.
        /// </summary>
        private string GetFilePath(string fileName)
        {
            if (!File.Exists(fileName))
            {
                return Path.Combine(Globals.AppInfo.AppPath, fileName);
            }
            return fileName;
        }
        #endregion

        /// <summary>
        /// Default appends notices to Feeds, and MessageBox shows them in a dialog instead, as
        /// chosen in AddMessage.
        /// </summary>
        private enum FeedTypeEnum
        { Default, MessageBox }
    }
}
