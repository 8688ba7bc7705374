/*
 * Runs a modal editor for the host application's command texts and per-window key shortcuts.
 * Commands come from CommandsXmlFile and shortcuts from MnuFile, both under
 * CurrentProcessAppDataPath, which must be set before the first dialog is built. InitDialog loads
 * both into static backup lists once per process. Each constructor then copies those lists into
 * editable working lists that the XAML list views show, filter and sort. On Update, the working
 * data is compared with the backups and written into MnuFile, and the host's in-memory shortcut
 * tables are rebuilt. The static lists, the init flag and the saved window size are shared by
 * every dialog instance.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;
using System.Windows.Input;
using System.Windows.Interop;
using System.Windows.Media;
using System.Xml;
using System.Xml.Serialization;
using MapInfo.Commands;
using MapInfo.MiPro.Samples.CommandEditor.Properties;
using MapInfo.Types;
using Key = System.Windows.Input.Key;
using ListViewItem = System.Windows.Controls.ListViewItem;
using SelectionChangedEventArgs = System.Windows.Controls.SelectionChangedEventArgs;

namespace MapInfo.MiPro.Samples.CommandEditor
{
    public partial class CommandEditorDialog : Window, INotifyPropertyChanged
    {
        // ReSharper disable once InconsistentNaming
        public static int GWL_STYLE = -16;
        /// <summary>
        /// OnSourceInitialized clears the minimize and maximize box flags and sets DS_MODALFRAME
        /// and WS_POPUP in the window's GWL_STYLE value, which drops the minimize and maximize
        /// buttons.
        /// </summary>
        public static int DS_MODALFRAME = 0x80;
        /// <summary>
        /// The literal 0x80000000 is above int.MaxValue, so the cast to int needs unchecked to
        /// compile; the bit pattern is kept and the value becomes negative.
        /// </summary>
        public static int WS_POPUP = unchecked((int)0x80000000);
        public static int WS_MINIMIZEBOX = 0x20000;
        public static int WS_MAXIMIZEBOX = 0x10000;

        /// <summary>
        /// Every file path in the class is combined from this folder; if it is null, Path.Combine
        /// throws and InitDialog returns false without a message.
        /// </summary>
        internal static string CurrentProcessAppDataPath;
        /// <summary>
        /// Read only when MnuFile in the app data folder has no shortcut section; its shortcuts are
        /// then copied into MnuFile.
        /// </summary>
        internal static string CurrentProcessMnuFile;
        private const string CommandsXmlFile = "commands.xml";
        internal const string MnuFile = "MAPINFOPRO.MNU";
        /// <summary>
        /// Created from MnuFile by the first successful Update when no backup exists yet, and never
        /// refreshed by Update after that; Restore and a failed Update copy it back over MnuFile.
        /// </summary>
        private const string MnuBackupFile = "MAPINFOPRO.MNU_BACKUP";
        private bool _isAdvancedSectionEnabled;
        /// <summary>
        /// Assigned only when the constructor gets past initialization; otherwise it stays null,
        /// which is why Help and Update check it before use.
        /// </summary>
        private readonly IMapInfoPro _mapInfoApplication;

        /// <summary>
        /// Last clicked header and sort direction for each list view; clicking the same header
        /// again flips the direction, and any other header starts ascending.
        /// </summary>
        private GridViewColumnHeader _lastWinShortcutHeaderClicked;
        private ListSortDirection _lastWinShortcutDirection;
        private GridViewColumnHeader _lastCommandHeaderClicked;
        private ListSortDirection _lastCommandDirection;

        //cache the original width and heights, so they can be restored
        private static double _savedWidth = double.NaN;
        /// <summary>
        /// NaN until the first dialog closes; because the fields are static, a later dialog in the
        /// same process reopens at that size.
        /// </summary>
        private static double _savedHeight = double.NaN;

        /// <summary>
        /// Win32 calls used only in OnSourceInitialized to read, change and write back the window
        /// style value.
        /// </summary>
        [DllImport("user32.dll")]
        public static extern int SetWindowLong(IntPtr hWnd, int nIndex, int dwNewLong);

        [DllImport("user32.dll")]
        public static extern int GetWindowLong(IntPtr hWnd, int nIndex);

        /// <summary>
        /// Working copies that the dialog edits; each constructor rebuilds them from
        /// BackUpCommandsData, so edits made in a cancelled dialog are dropped.
        /// </summary>
        public static List<MapInfoProCommand> MapInfoCommandsData { get; private set; }

        /// <summary>
        /// Built once in InitDialog from the commands file, plus two rotate entries appended at the
        /// end.
        /// </summary>
        public static List<CommandName> CommandNamesList { get; private set; }

        /// <summary>
        /// Commands as last read from or written to disk; null if CommandsXmlFile could not be
        /// deserialized. GetDiffCommandXml pairs its items with MapInfoCommandsData by index.
        /// </summary>
        public static List<MapInfoProCommand> BackUpCommandsData { get; private set; }

        // Modified from List<> to ObservableCollection<> so that adding/removing from the data source
        // would automatically refresh data rows in UI.
        public static ObservableCollection<MapInfoProKeyShortcut> WindowShortcutsData { get; private set; }

        /// <summary>
        /// Not null after a successful InitDialog; GetDiffWindowShortcutXml rebuilds it from the
        /// working rows on every Update.
        /// </summary>
        public static List<MapInfoProKeyShortcut> WindowShortcutsBackup { get; private set; }

        /// <summary>
        /// Holds a single map window entry; Update clears the host shortcut tables only for the
        /// window types listed here.
        /// </summary>
        public static List<WindowName> WindowTypesList { get; private set; }

        /// <summary>
        /// Set only when InitDialog succeeds; later dialogs reuse the static lists and do not read
        /// the files again.
        /// </summary>
        private static bool _isInitialized;

        /// <summary>
        /// Flipped by OnShowAdvCommand; raising PropertyChanged keeps any binding to it current.
        /// </summary>
        public bool IsAdvancedSectionEnabled
        {
            get => _isAdvancedSectionEnabled;
            internal set
            {
                _isAdvancedSectionEnabled = value;
                OnPropertyChanged(nameof(IsAdvancedSectionEnabled));
            }
        }

        private WindowType _selectedWindowType = WindowType.MapWindow;

        /// <summary>
        /// Drives WindowShortcutUserFilter. A real change refreshes the shortcut view so the filter
        /// runs again; before the list view has an ItemsSource, only the value is stored.
        /// </summary>
        public WindowType SelectedWindowType
        {
            get => _selectedWindowType;
            set
            {
                if (_selectedWindowType != value)
                {
                    _selectedWindowType = value;
                    OnPropertyChanged(nameof(SelectedWindowType));

                    if (ListViewWinShortcut.ItemsSource != null)
                    {
                        CollectionViewSource.GetDefaultView(ListViewWinShortcut.ItemsSource).Refresh();
                    }
                }
            }
        }

        /// <summary>
        /// Created in the constructor after initialization succeeds, so they stay null on a dialog
        /// whose initialization failed.
        /// </summary>
        public DelegateCommand RestoreCommand { get; private set; }

        public DelegateCommand UpdateCommand { get; private set; }

        public DelegateCommand ShowAdvancedCommand { get; private set; }

        public DelegateCommand RemoveShortcutCommand { get; private set; }

        #region File Path

        /// <summary>
        /// Loads the commands file into BackUpCommandsData and CommandNamesList, then the shortcut
        /// section from MnuFile or, failing that, from CurrentProcessMnuFile, and last the window
        /// type list. A missing file shows a message and returns false. Any other uncaught
        /// exception returns false silently and leaves _isInitialized unset, so the next
        /// constructor tries again.
        /// </summary>
        private static bool InitDialog()
        {
            if (_isInitialized)
            {
                return true;
            }

            try
            {
                // If this file is missing, nothing else is loaded and a message names the file and
                // folder.
                var commandsXmlPath = Path.Combine(CurrentProcessAppDataPath, CommandsXmlFile);
                if (File.Exists(commandsXmlPath))
                {
                    // A null XmlResolver stops the reader from resolving external DTDs or entities
                    // while parsing.
                    using (var reader = new XmlTextReader(commandsXmlPath) {XmlResolver = null})
                    {
                        try
                        {
                            var xmlCommandSerializer = new XmlSerializer(typeof(List<MapInfoProCommand>));
                            BackUpCommandsData = (List<MapInfoProCommand>)xmlCommandSerializer.Deserialize(reader);
                        }
                        catch
                        {
                            BackUpCommandsData = null;
                        }
                    }
                    CommandNamesList = new List<CommandName>();
                    if (BackUpCommandsData != null)
                    {
                        foreach (var command in BackUpCommandsData)
                        {
                            var commandName = new CommandName
                            {
                                Name = command.Name,
                                CommandId = command.MenuId,
                                ToolTip = command.ToolTipText
                            };
                            CommandNamesList.Add(commandName);
                        }
                    }

                    // The rotate entries take their id from the WindowCommandID value cast to int
                    // and their name from the enum member name; they are not in
                    // BackUpCommandsData, so they are never edited or written back.
                    CommandNamesList.Add(new CommandName
                    {
                        Name = WindowCommandID.RotateMapWindow.ToString(),
                        CommandId = (int)WindowCommandID.RotateMapWindow,
                        ToolTip = Properties.Resources.RotateMapMiniToolbar_ToolTip
                    });
                    CommandNamesList.Add(new CommandName
                    {
                        Name = WindowCommandID.RotateLayout.ToString(),
                        CommandId = (int)WindowCommandID.RotateLayout,
                        ToolTip = Properties.Resources.RotateLayoutMiniToolbar_ToolTip
                    });
                }
                else
                {
                    MessageBox.Show(string.Format(Properties.Resources.KeyGestureEditorDialog_Error_CommandXml, CommandsXmlFile,
                                        CurrentProcessAppDataPath), Properties.Resources.Notification_Title);
                    return false;
                }

                // Read the key shortcuts xml document from mnu file in askme.
                var mnuPath = Path.Combine(CurrentProcessAppDataPath, MnuFile);
                if (File.Exists(mnuPath))
                {
                    // Editing of window shortcuts is added in MapInfo17.
                    // For the version before MapInfo17, the shortcuts are read from the current process's mnu file. (previous behavior)
                    bool foundShortcutsOnCommonMnu = false;
                    // MnuFile in the app data folder is searched first; the other menu file is
                    // only a fallback.
                    using (var reader = new XmlTextReader(mnuPath) {XmlResolver = null})
                    {
                        try
                        {
                            // ReadToDescendant moves the reader onto the first element with this
                            // name, and ReadSubtree limits the serializer to that element and its
                            // children.
                            if (reader.ReadToDescendant("ArrayOfMapInfoProKeyShortcut"))
                            {
                                var keyShortcutSerializer =
                                    new XmlSerializer(typeof(List<MapInfoProKeyShortcut>));
                                WindowShortcutsBackup =
                                    (List<MapInfoProKeyShortcut>)
                                        keyShortcutSerializer.Deserialize(reader.ReadSubtree());
                            }
                            else if (!string.IsNullOrWhiteSpace(CurrentProcessMnuFile))
                            {
                                // Taken only when MnuFile lacks the section and a second menu file
                                // path is set; the flag below records that the shortcuts came from
                                // that file.
                                using (var editDialogReader = new XmlTextReader(CurrentProcessMnuFile) {XmlResolver = null})
                                {
                                    if (editDialogReader.ReadToDescendant("ArrayOfMapInfoProKeyShortcut"))
                                    {
                                        var keyShortcutSerializer =
                                            new XmlSerializer(typeof(List<MapInfoProKeyShortcut>));
                                        WindowShortcutsBackup =
                                            (List<MapInfoProKeyShortcut>)
                                                keyShortcutSerializer.Deserialize(editDialogReader.ReadSubtree());

                                        foundShortcutsOnCommonMnu = true;
                                    }
                                }
                            }
                        }
                        catch
                        {
                            // Any read or parse error leaves the list null, so the copy step below
                            // is skipped and the dialog starts with no shortcuts.
                            WindowShortcutsBackup = null;
                        }
                    }

                    // Shortcuts found only in the second menu file are copied into MnuFile as a
                    // new section under its MapInfoPro root, so the next read finds them in
                    // MnuFile itself.
                    if (foundShortcutsOnCommonMnu && WindowShortcutsBackup != null)
                    {
                        //add it to the common MNU file
                        try
                        {
                            var xmlDoc = new XmlDocument();
                            xmlDoc.Load(mnuPath);

                            XmlNode root = null;
                            foreach (XmlNode child in xmlDoc.ChildNodes)
                            {
                                if (child.Name == "MapInfoPro")
                                {
                                    root = child;
                                    break;
                                }
                            }

                            // If MnuFile has no top-level MapInfoPro element, nothing is written
                            // and the shortcuts stay in memory only.
                            if (root != null)
                            {
                                var windowShortcuts = ListToXmlDocument(WindowShortcutsBackup);
                                if (windowShortcuts != null)
                                {
                                    XmlNode windowShortcutsNode = null;
                                    foreach (XmlNode child in windowShortcuts.ChildNodes)
                                    {
                                        if (child.Name == "ArrayOfMapInfoProKeyShortcut")
                                        {
                                            windowShortcutsNode = child;
                                            break;
                                        }
                                    }

                                    if (windowShortcutsNode != null)
                                    {
                                        // The node belongs to the document made by
                                        // ListToXmlDocument; ImportNode makes a deep copy owned by
                                        // xmlDoc, since a node from another document cannot be
                                        // appended directly.
                                        windowShortcutsNode = root.OwnerDocument.ImportNode(windowShortcutsNode, true);
                                        root.AppendChild(windowShortcutsNode);
                                        xmlDoc.Save(mnuPath);
                                    }
                                }
                            }
                        }
                        catch
                        {
                            //we don't want to bothered by issues
                        }
                    }

                    // No shortcut list was read (no section in either menu file, or none readable):
                    // the dialog starts with none.
                    WindowShortcutsBackup = WindowShortcutsBackup ?? new List<MapInfoProKeyShortcut>();
                }
                else
                {
                    MessageBox.Show(string.Format(Properties.Resources.KeyGestureEditorDialog_Error_CommandXml, MnuFile,
                                        CurrentProcessAppDataPath), Properties.Resources.Notification_Title);
                    return false;
                }

                // Only the map window is offered; its header text comes from the types library's
                // resources.
                WindowTypesList = new List<WindowName> {new WindowName {WindowType = WindowType.MapWindow, Header = MapInfo.Types.Properties.Resources.ViewWindow_Label}};
            }
            catch
            {
                // Reached, for example, when CurrentProcessAppDataPath is null; no message is
                // shown.
                return false;
            }
            // Set only after both files were found and processed.
            _isInitialized = true;
            return true;
        }

        #endregion

        #region Constructor

        /// <summary>
        /// On first use, asks the host to run the LoadKeyGestures menu command and then runs
        /// InitDialog. If either throws or InitDialog returns false, the constructor returns early:
        /// the commands, working lists, application reference and XAML are never set up.
        /// </summary>
        public CommandEditorDialog(IMapInfoPro proInterface)
        {
            if (!_isInitialized)
            {
                // initialize the key binding in commands.xml, in case of mapbasic editing.
                try
                {
                    // The statement is built as "run menu command N", where N is the integer value
                    // of WindowCommandID.LoadKeyGestures.
                    proInterface.RunMapBasicCommand($"run menu command {(int)WindowCommandID.LoadKeyGestures}", false);

                    if (!InitDialog())
                    {
                        return;
                    }
                }
                catch (Exception)
                {
                    return;
                }
            }

            // Prepare the commands, initialize class variables and events to be listened
            RestoreCommand = new DelegateCommand(OnRestoreCommand);
            // ShowAdvancedCommand gets a CanExecute check that is true only on the application
            // shortcuts tab; MainTabControl_SelectionChanged asks for it to be checked again.
            UpdateCommand = new DelegateCommand(OnUpdateCommand);
            ShowAdvancedCommand = new DelegateCommand(OnShowAdvCommand, CanExecuteShowAdvCommand);
            RemoveShortcutCommand = new DelegateCommand(OnRemoveShortcutCommand);

            // The working list holds separate copies, so edits do not touch BackUpCommandsData
            // until GetDiffCommandXml compares and copies them back.
            MapInfoCommandsData = new List<MapInfoProCommand>();
            // BackUpCommandsData is null when commands.xml could not be parsed: the list then stays empty.
            foreach (var command in BackUpCommandsData ?? new List<MapInfoProCommand>())
            {
                var tmpCommandData = new MapInfoProCommand();
                DeepCopyMapInfoProCommand(tmpCommandData, command);
                MapInfoCommandsData.Add(tmpCommandData);
            }

            // Rows are copied with DeepCopyMapInfoProKeyShortcut, so a row whose CharCode is an
            // upper-case letter gets Shift set in the working copy even when the backup had it
            // unset.
            WindowShortcutsData = new ObservableCollection<MapInfoProKeyShortcut>();
            foreach (var item in WindowShortcutsBackup)
            {
                var tmpData = new MapInfoProKeyShortcut();
                DeepCopyMapInfoProKeyShortcut(tmpData, item);
                WindowShortcutsData.Add(tmpData);
            }

            _mapInfoApplication = proInterface;

            // Called after the static lists are filled, so they already exist when the XAML is
            // loaded.
            InitializeComponent();
            // Only the width is tested because Closing always stores width and height together.
            if (!double.IsNaN(_savedWidth))
            {
                Width = _savedWidth;
                Height = _savedHeight;
            }
        }

        #endregion

        #region Validation

        /// <summary>
        /// Number of binding validation errors currently shown; the Update button is enabled only
        /// while it is zero.
        /// </summary>
        private int _errorCount;

        /// <summary>
        /// Added raises the count and Removed lowers it. For example, two errors added and one
        /// removed leave a count of 1, so Update stays disabled. Any other event args or action
        /// throws.
        /// </summary>
        private void OnErrorEvent(object sender, RoutedEventArgs e)
        {
            var args = e as ValidationErrorEventArgs;

            if (!(e is ValidationErrorEventArgs))
            {
                throw new Exception("Unexpected event args");
            }

            switch (args.Action)
            {
                case ValidationErrorEventAction.Added:
                    _errorCount++;
                    break;
                case ValidationErrorEventAction.Removed:
                    _errorCount--;
                    break;
                default:
                    throw new Exception("Unknown action");
            }

            UpdateButton.IsEnabled = _errorCount == 0;
        }

        #endregion

        #region XML Document Handling

        /// <summary>
        /// Pairs working and backup commands by index, and only when both lists have the same
        /// count. Each pair that differs adds a diff entry. When MnuFile exists, the edited values
        /// are also copied into the backup, so a second Update with no new edits finds nothing.
        /// Returns null when either list is null or nothing differs.
        /// </summary>
        private XmlDocument GetDiffCommandXml()
        {
            if (MapInfoCommandsData == null || BackUpCommandsData == null)
            {
                return null;
            }
            var orgDocCommands = BackUpCommandsData;
            var newDocCommands = MapInfoCommandsData;

            // Get the nodes, which are added or modified
            var commandDiffData = new List<MapInfoProCommand>();

            if (orgDocCommands != null && newDocCommands != null && orgDocCommands.Count == newDocCommands.Count)
            {
                for (var i = 0; i < orgDocCommands.Count; i++)
                {
                    if (!AreEqualMapInfoProCommand(newDocCommands[i], orgDocCommands[i]))
                    {
                        // A change to only an icon still counts as a difference, but the diff
                        // entry carries no icon fields, only the identity fields and any changed
                        // text.
                        commandDiffData.Add(GetDiffMapInfoProCommandNode(newDocCommands[i], orgDocCommands[i]));
                        //we only want to update the original in Askme.  We should not do this for the new behaviour
                        if (File.Exists(Path.Combine(CurrentProcessAppDataPath, MnuFile)))
                        {
                            DeepCopyMapInfoProCommand(orgDocCommands[i], newDocCommands[i]);
                        }
                    }
                }
            }

            // Save the diffNode to xmlDocument
            XmlDocument xmlDocData = null;
            // With no differences, no document is built and OnUpdateCommand skips the command
            // merge.
            if (commandDiffData.Any())
            {
                using (var ms = new MemoryStream())
                {
                    var serializer = new XmlSerializer(typeof(List<MapInfoProCommand>));
                    serializer.Serialize(ms, commandDiffData);
                    ms.Position = 0;
                    var xmlReader = XmlReader.Create(ms);
                    xmlDocData = new XmlDocument();
                    xmlDocData.Load(xmlReader);
                }
            }
            return xmlDocData;
        }

        /// <summary>
        /// This is not a diff. The backup list is rebuilt from every working row that has CommandId
        /// above zero and a non-zero CharCode, and the whole list is serialized. For example, a
        /// newly added row with no character set is dropped. An empty result still yields an empty
        /// section, which replaces every stored shortcut.
        /// </summary>
        private XmlDocument GetDiffWindowShortcutXml()
        {
            if (WindowShortcutsData == null)
            {
                return null;
            }

            // Save the current keygesture settings to backup list
            WindowShortcutsBackup.Clear();
            foreach (var keyShortcut in WindowShortcutsData)
            {
                if (keyShortcut.CommandId > 0 && keyShortcut.CharCode != '\0')
                {
                    var tmpData = new MapInfoProKeyShortcut();
                    DeepCopyMapInfoProKeyShortcut(tmpData, keyShortcut);
                    WindowShortcutsBackup.Add(tmpData);
                }
            }

            // Save the diffNode to xmlDocument
            var xmlDocData = ListToXmlDocument(WindowShortcutsBackup);

            return xmlDocData;
        }

        /// <summary>
        /// Serializes the list into memory and loads it back as an XmlDocument. The stream is
        /// rewound first because serializing leaves the position at the end. For a list of
        /// MapInfoProKeyShortcut, the root element is the ArrayOfMapInfoProKeyShortcut that the
        /// callers search for.
        /// </summary>
        private static XmlDocument ListToXmlDocument<T>(List<T> list)
        {
            XmlDocument xmlDocData;
            using (var ms = new MemoryStream())
            {
                var serializer = new XmlSerializer(typeof(List<T>));
                serializer.Serialize(ms, list);
                ms.Position = 0;
                var xmlReader = XmlReader.Create(ms);
                xmlDocData = new XmlDocument();
                xmlDocData.Load(xmlReader);
            }

            return xmlDocData;
        }

        /// <summary>
        /// Compares the nine editable fields with !=. Name and MenuId are not compared, because
        /// callers pair commands by index.
        /// </summary>
        private static bool AreEqualMapInfoProCommand(MapInfoProCommand node, MapInfoProCommand compareTo)
        {
            if (node.DisplayText != compareTo.DisplayText ||
                node.KeyGesture != compareTo.KeyGesture ||
                node.LargeIcon != compareTo.LargeIcon ||
                node.SmallIcon != compareTo.SmallIcon ||
                node.MenuItemText != compareTo.MenuItemText ||
                node.MenuItemToggleText != compareTo.MenuItemToggleText ||
                node.ToolTipDescription != compareTo.ToolTipDescription ||
                node.ToolTipDisabledText != compareTo.ToolTipDisabledText ||
                node.ToolTipText != compareTo.ToolTipText)
            {
                return false;
            }
            return true;
        }

        /// <summary>
        /// Assigns every property one by one, including Name and MenuId, which the equality check
        /// ignores.
        /// </summary>
        private static void DeepCopyMapInfoProCommand(MapInfoProCommand copyTo, MapInfoProCommand copyFrom)
        {
            copyTo.Name = copyFrom.Name;
            copyTo.DisplayText = copyFrom.DisplayText;
            copyTo.KeyGesture = copyFrom.KeyGesture;
            copyTo.LargeIcon = copyFrom.LargeIcon;
            copyTo.MenuId = copyFrom.MenuId;
            copyTo.MenuItemText = copyFrom.MenuItemText;
            copyTo.MenuItemToggleText = copyFrom.MenuItemToggleText;
            copyTo.SmallIcon = copyFrom.SmallIcon;
            copyTo.ToolTipDescription = copyFrom.ToolTipDescription;
            copyTo.ToolTipDisabledText = copyFrom.ToolTipDisabledText;
            copyTo.ToolTipText = copyFrom.ToolTipText;
        }

        /// <summary>
        /// Copies the shortcut fields and derives Shift. Char codes 65 to 90 are 'A' to 'Z', so for
        /// example a CharCode of 'S' (83) sets Shift even if the source had it unset, while 's'
        /// (115) keeps the source's Shift value.
        /// </summary>
        private static void DeepCopyMapInfoProKeyShortcut(MapInfoProKeyShortcut copyTo,
            MapInfoProKeyShortcut copyFrom)
        {
            var charCode = copyFrom.CharCode;
            copyTo.CommandId = copyFrom.CommandId;
            copyTo.Control = copyFrom.Control;
            copyTo.Key = copyFrom.Key;
            // For Key == "S", user intent could be (Shift + S) or (S). 
            // MapInfoProKeyShortcut defines the user key gesture in CharCode and Shift properties.
            // MapInfoProKeyShortcut.Key should always be in lower case. Here copyTo.Shift = true means the user
            // gesture includes the Shift key.
            // If CharCode is a an upper case character, definitely we know user gesture is Shift + XXX.
            copyTo.Shift = (charCode >= 65 && charCode <= 90) || copyFrom.Shift;
            copyTo.WindowType = copyFrom.WindowType;
        }

        /// <summary>
        /// Name, MenuId and KeyGesture are always copied so the entry can be matched and the
        /// gesture written. Each text field is set only when it changed and is null otherwise.
        /// </summary>
        private static MapInfoProCommand GetDiffMapInfoProCommandNode(MapInfoProCommand cmd,
            MapInfoProCommand cmpTo)
        {
            return new MapInfoProCommand
            {
                Name = cmd.Name,
                MenuId = cmd.MenuId,
                KeyGesture = cmd.KeyGesture,
                MenuItemText = cmd.MenuItemText != cmpTo.MenuItemText ? cmd.MenuItemText : null,
                MenuItemToggleText = cmd.MenuItemToggleText != cmpTo.MenuItemToggleText
                    ? cmd.MenuItemToggleText
                    : null,
                ToolTipDescription =
                    cmd.ToolTipDescription != cmpTo.ToolTipDescription ? cmd.ToolTipDescription : null,
                ToolTipDisabledText =
                    cmd.ToolTipDisabledText != cmpTo.ToolTipDisabledText ? cmd.ToolTipDisabledText : null,
                ToolTipText = cmd.ToolTipText != cmpTo.ToolTipText ? cmd.ToolTipText : null
            };
        }

        #endregion

        #region Dialog Event Handling

        /// <summary>
        /// Backs up MnuFile once, merges the command diff under its MapInfoPro root, and replaces
        /// its shortcut section with the rebuilt list, then saves. The host's key tables are then
        /// refilled and a message is shown. The dialog closes with a true result even when MnuFile
        /// is missing. Any exception copies MnuBackupFile back over MnuFile and leaves the dialog
        /// open without a message.
        /// </summary>
        private void OnUpdateCommand(object param)
        {
            var mnuPath = Path.Combine(CurrentProcessAppDataPath, MnuFile);
            var mnuBackupPath = Path.Combine(CurrentProcessAppDataPath, MnuBackupFile);
            try
            {
                if (File.Exists(mnuPath))
                {
                    // Back up MAPINFOPRO.MNU
                    if (!File.Exists(mnuBackupPath))
                    {
                        File.Copy(mnuPath, mnuBackupPath, true);
                    }

                    // Write command properties to mnu
                    var moduleDocument = new XmlDocument();
                    moduleDocument.Load(mnuPath);
                    XmlNode root = null;
                    foreach (XmlNode child in moduleDocument.ChildNodes)
                    {
                        if (child.Name == "MapInfoPro")
                        {
                            root = child;
                            break;
                        }
                    }

                    var xmlCommandDoc = GetDiffCommandXml();
                    if (xmlCommandDoc != null)
                    {
                        // Only commands that differed are in the diff document, so the merge sees
                        // only those entries.
                        XmlMerge.UpdateExistingElementsAndAttribsRecurse(xmlCommandDoc.ChildNodes, root);
                    }

                    // Write window shortcut properties to mnu
                    var xmlShortcutDoc = GetDiffWindowShortcutXml();
                    if (xmlShortcutDoc != null)
                    {
                        XmlNode windowShortcuts = null;
                        foreach (XmlNode child in root.ChildNodes)
                        {
                            if (child.Name == "ArrayOfMapInfoProKeyShortcut")
                            {
                                windowShortcuts = child;
                                break;
                            }
                        }

                        // If MnuFile has no shortcut section, the file keeps none, although the
                        // host tables below are still refilled from the rebuilt list.
                        if (windowShortcuts != null)
                        {
                            XmlNode windowShortcutsData = null;
                            foreach (XmlNode child in xmlShortcutDoc.ChildNodes)
                            {
                                if (child.Name == "ArrayOfMapInfoProKeyShortcut")
                                {
                                    windowShortcutsData = child;
                                    break;
                                }
                            }

                            if (windowShortcutsData != null)
                            {
                                // The imported copy takes the old section's place, so its position
                                // among the root's children does not change.
                                windowShortcutsData = root.OwnerDocument.ImportNode(windowShortcutsData, true);
                                root.ReplaceChild(windowShortcutsData, windowShortcuts);
                            }
                        }
                    }

                    moduleDocument.Save(mnuPath);

                    // Update all loaded MapWindows
                    if (_mapInfoApplication != null)
                    {
                        // Clear the previous WindowKeyShortcuts
                        foreach (var window in WindowTypesList)
                        {
                            IDictionary<char, MappedKeyCommand> cmds = null;
                            if (_mapInfoApplication.WindowKeyShortcuts.TryGetValue(window.WindowType, out cmds))
                            {
                                cmds?.Clear();
                            }
                        }

                        foreach (var item in WindowShortcutsBackup)
                        {
                            IDictionary<char, MappedKeyCommand> cmds = null;
                            if (_mapInfoApplication.WindowKeyShortcuts.TryGetValue(item.WindowType, out cmds) && cmds != null)
                            {
                                // CharCode is the dictionary key: a later row with the same character
                                // for one window type, or an entry still in a table not cleared above
                                // (window types other than the map window), is replaced.
                                cmds[item.CharCode] = new MappedKeyCommand
                                {
                                    Command = item.CommandId,
                                    Control = item.Control,
                                    Shift = item.Shift
                                };
                            }
                            else
                            {
                                // A window type with no table yet, or a null one, gets a new one
                                // registered before its first shortcut is added.
                                cmds = new MapInfoDictionary<char, MappedKeyCommand>();
                                _mapInfoApplication.WindowKeyShortcuts[item.WindowType] = cmds;
                                cmds.Add(item.CharCode, new MappedKeyCommand
                                {
                                    Command = item.CommandId,
                                    Control = item.Control,
                                    Shift = item.Shift
                                });
                            }
                        }

                        // The text of the success message depends on which tab is selected when
                        // Update is pressed.
                        MessageBox.Show(
                            MainTabControl.SelectedItem == TabApplicationShortcuts
                                ? Properties.Resources.KeyGestureEditorDialog_Msg_Update_Success
                                : Properties.Resources.KeyGestureEditorDialog_Msg_Update, Properties.Resources.Notification_Title,
                            MessageBoxButton.OK,
                            MessageBoxImage.Asterisk);
                    }
                }
                else
                {
                    MessageBox.Show(string.Format(Properties.Resources.KeyGestureEditorDialog_Error_MnuMissing, MnuFile,
                        CurrentProcessAppDataPath), Properties.Resources.Notification_Title);
                }
                // Clear the selected row
                ListViewCommand.UnselectAll();
                // WPF allows DialogResult only on a window opened with ShowDialog; otherwise it
                // throws, and the catch below then restores MnuFile from the backup.
                DialogResult = true;
                Close();
            }
            catch (Exception)
            {
                // The backup holds MnuFile as it was before the first Update, so any later edits
                // are lost as well.
                if (File.Exists(mnuBackupPath))
                {
                    File.Copy(mnuBackupPath, mnuPath, true);
                }
            }
        }

        /// <summary>
        /// Copies MnuBackupFile over MnuFile and closes the dialog. With no backup file, nothing
        /// happens and nothing is shown. The in-memory lists and the host tables are not reloaded.
        /// Copy errors are swallowed and the dialog stays open.
        /// </summary>
        private void OnRestoreCommand(object param)
        {
            try
            {
                var mnuPath = Path.Combine(CurrentProcessAppDataPath, MnuFile);
                var mnuBackupPath = Path.Combine(CurrentProcessAppDataPath, MnuBackupFile);
                if (File.Exists(mnuBackupPath))
                {
                    File.Copy(mnuBackupPath, mnuPath, true);
                    MessageBox.Show(Properties.Resources.KeyGestureEditorDialog_Msg_Restore_Success,
                        Properties.Resources.Notification_Title, MessageBoxButton.OK, MessageBoxImage.Asterisk);
                    DialogResult = true;
                    Close();
                }
            }
            catch
            {
                //Just in case a read only file for example
            }
        }

        /// <summary>
        /// Toggling also shows or hides the advanced columns: 200 for the two menu text columns,
        /// 300 for the three tooltip columns, and 0 to hide them.
        /// </summary>
        private void OnShowAdvCommand(object param)
        {
            IsAdvancedSectionEnabled = !IsAdvancedSectionEnabled;
            MenuItemTextGridViewColumn.Width = IsAdvancedSectionEnabled ? 200 : 0;
            MenuItemToggleTextGridViewColumn.Width = IsAdvancedSectionEnabled ? 200 : 0;
            ToolTipDescriptionGridViewColumn.Width = IsAdvancedSectionEnabled ? 300 : 0;
            ToolTipTextGridViewColumn.Width = IsAdvancedSectionEnabled ? 300 : 0;
            ToolTipDisabledTextGridViewColumn.Width = IsAdvancedSectionEnabled ? 300 : 0;
        }

        /// <summary>
        /// Re-queried through RaiseCanExecuteChanged whenever the tab changes.
        /// </summary>
        private bool CanExecuteShowAdvCommand(object param)
        {
            return MainTabControl.SelectedItem == TabApplicationShortcuts;
        }

        /// <summary>
        /// A null or unknown parameter removes nothing. Because the collection is observable, a
        /// removed row leaves the list view at once.
        /// </summary>
        private void OnRemoveShortcutCommand(object param)
        {
            WindowShortcutsData.Remove(param as MapInfoProKeyShortcut);
        }

        /// <summary>
        /// Attaches the command filter and sorts by MenuId ascending. Recording the id header as
        /// last clicked means the first click on it sorts descending.
        /// </summary>
        private void ListViewCommand_OnLoaded(object sender, RoutedEventArgs e)
        {
            if (ListViewCommand.ItemsSource != null)
            {
                var view = CollectionViewSource.GetDefaultView(ListViewCommand.ItemsSource) as CollectionView;
                if (view != null)
                {
                    view.Filter = ApplicationShortcutUserFilter;
                    SortListView(ListViewCommand.ItemsSource, "MenuId", ListSortDirection.Ascending);
                    // Allow sorting by the last displayed column that the user could click. For example, 
                    // for Application Shortcuts tab, allow sorting by tool tip text, but not disabled tool 
                    // tip text.
                    _lastCommandHeaderClicked = CommandIdGridViewColumnHeader;
                    _lastCommandDirection = ListSortDirection.Ascending;
                }
            }
        }

        /// <summary>
        /// Hides commands whose MenuId is zero or less. With an empty search box every other
        /// command is shown; otherwise a case-insensitive substring match on name, key gesture,
        /// menu text, toggle text or id decides. For example, "12" matches MenuId 112. Items of
        /// other types, and any exception such as a null field that is reached, leave the item
        /// visible.
        /// </summary>
        private bool ApplicationShortcutUserFilter(object item)
        {
            try
            {
                var cmd = item as MapInfoProCommand;
                if (cmd != null)
                {
                    if (cmd.MenuId <= 0)
                    {
                        return false;
                    }
                    if (string.IsNullOrEmpty(SearchTextBox.Text))
                    {
                        return true;
                    }
                    var stringToSearchName = cmd.Name;
                    var stringToSearchKeyGesture = cmd.KeyGesture;
                    var stringToSearchMenuItemText = cmd.MenuItemText;
                    var stringToSearchMenuItemToggle = cmd.MenuItemToggleText;
                    var stringToSearchId = cmd.MenuId.ToString(CultureInfo.InvariantCulture);
                    return stringToSearchName.IndexOf(SearchTextBox.Text, StringComparison.OrdinalIgnoreCase) >= 0 ||
                           stringToSearchKeyGesture.IndexOf(SearchTextBox.Text, StringComparison.OrdinalIgnoreCase) >=
                           0 ||
                           stringToSearchMenuItemText.IndexOf(SearchTextBox.Text, StringComparison.OrdinalIgnoreCase) >=
                           0 ||
                           stringToSearchMenuItemToggle.IndexOf(SearchTextBox.Text,
                               StringComparison.OrdinalIgnoreCase) >= 0 ||
                           stringToSearchId.IndexOf(SearchTextBox.Text, StringComparison.OrdinalIgnoreCase) >= 0;
                }
            }
            catch
            { }

            return true;
        }

        // ReSharper disable once InconsistentNaming
        public event PropertyChangedEventHandler PropertyChanged;

        /// <summary>
        /// CallerMemberName fills in the calling property's name when none is passed.
        /// </summary>
        protected virtual void OnPropertyChanged([CallerMemberName] string propertyName = null)
        {
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(propertyName));
        }

        /// <summary>
        /// Clearing the text fires TextChanged, which refreshes the command view and shows all
        /// commands again.
        /// </summary>
        private void OnCloseSearch(object sender, RoutedEventArgs e)
        {
            SearchTextBox.Text = null;
        }

        private void CancelButton_Click(object sender, RoutedEventArgs e)
        {
            DialogResult = false;
            Close();
        }

        private void HelpButton_Click(object sender, RoutedEventArgs e)
        {
            // Does nothing when initialization failed and no application reference was stored.
            _mapInfoApplication?.OpenHelp(CommandEditor.ID_HELP_CONTEXT);
        }

        private void MainTabControl_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            // Without this, the advanced button would keep the enabled state it had on the
            // previous tab.
            ShowAdvancedCommand.RaiseCanExecuteChanged();
        }

        /// <summary>
        /// Walks up the visual tree from the header to the nearest Canvas and cancels the drag if
        /// it would make that Canvas narrower than its MinWidth. If there is no Canvas above,
        /// GetParent eventually returns null, the GetType call throws, and the catch lets the drag
        /// go ahead.
        /// </summary>
        private void GridViewColumnHeader_DragDelta(object sender, System.Windows.Controls.Primitives.DragDeltaEventArgs e)
        {
            DependencyObject parent = sender as DependencyObject;
            try
            {
                do
                {
                    parent = VisualTreeHelper.GetParent(parent);
                }
                while (parent.GetType() != typeof(System.Windows.Controls.Canvas));

                Canvas p = parent as Canvas;
                if (p.ActualWidth + e.HorizontalChange < p.MinWidth)
                {
                    e.Handled = true;
                }
            }
            catch
            {
                parent = null;
            }
        }

        private void AddShortcutButton_Click(object sender, RoutedEventArgs e)
        {
            // The new row uses the selected window type and CommandId 102 with no character yet;
            // if its CharCode is still '\0' at Update, GetDiffWindowShortcutXml leaves it out.
            var newItem = new MapInfoProKeyShortcut {WindowType = SelectedWindowType, CommandId = 102};
            WindowShortcutsData.Add(newItem);
            ListViewWinShortcut.SelectedItem = newItem;
            ListViewWinShortcut.ScrollIntoView(ListViewWinShortcut.SelectedItem);
        }

        #endregion

        #region Sorting

        /// <summary>
        /// Padding is the filler header beyond the last column and is ignored. The sort property is
        /// the column binding's path, or else the header's Tag string. If neither exists,
        /// SortListView does nothing, but the header and direction are still recorded.
        /// </summary>
        private void ListViewWinShortcutHeader_Click(object sender, RoutedEventArgs e)
        {
            // Get the header that is clicked
            var clickedHeader = e.OriginalSource as GridViewColumnHeader;

            if (clickedHeader != null && clickedHeader.Role != GridViewColumnHeaderRole.Padding)
            {
                // Decide sorting direction.
                ListSortDirection direction;
                if (clickedHeader != _lastWinShortcutHeaderClicked)
                {
                    direction = ListSortDirection.Ascending;
                }
                else
                {
                    direction = _lastWinShortcutDirection == ListSortDirection.Ascending
                        ? ListSortDirection.Descending
                        : ListSortDirection.Ascending;
                }

                // sorting by the mnu file order if the sorting flag is not specified
                var header = (clickedHeader.Column.DisplayMemberBinding as Binding)?.Path.Path ??
                             clickedHeader.Tag as string;
                SortListView(ListViewWinShortcut.ItemsSource, header, direction);

                // Update information to be used in the next sorting action.
                _lastWinShortcutHeaderClicked = clickedHeader;
                _lastWinShortcutDirection = direction;
            }
        }

        /// <summary>
        /// Works like the shortcut header handler, but its state is kept in the command list's own
        /// fields, so the two lists sort independently.
        /// </summary>
        private void ListViewCommandHeader_Click(object sender, RoutedEventArgs e)
        {
            // Get the header that is clicked
            var clickedHeader = e.OriginalSource as GridViewColumnHeader;

            if (clickedHeader != null && clickedHeader.Role != GridViewColumnHeaderRole.Padding)
            {
                // Deside sorting direction.
                ListSortDirection direction;
                if (clickedHeader != _lastCommandHeaderClicked)
                {
                    direction = ListSortDirection.Ascending;
                }
                else
                {
                    direction = _lastCommandDirection == ListSortDirection.Ascending
                        ? ListSortDirection.Descending
                        : ListSortDirection.Ascending;
                }

                // sorting by the mnu file order if the sorting flag is not specified
                var header = (clickedHeader.Column.DisplayMemberBinding as Binding)?.Path.Path ??
                             clickedHeader.Tag as string;
                SortListView(ListViewCommand.ItemsSource, header, direction);

                // Update information to be used in the next sorting action.
                _lastCommandHeaderClicked = clickedHeader;
                _lastCommandDirection = direction;
            }
        }

        /// <summary>
        /// Replaces any existing sort with one on the named property; a null source or a blank name
        /// leaves the view unchanged.
        /// </summary>
        private void SortListView(IEnumerable source, string sortBy, ListSortDirection direction)
        {
            if (source != null && !string.IsNullOrWhiteSpace(sortBy))
            {
                var dataView = CollectionViewSource.GetDefaultView(source);
                dataView.SortDescriptions.Clear();
                var sortDescriptionWin = new SortDescription(sortBy, direction);
                dataView.SortDescriptions.Add(sortDescriptionWin);
                // Refresh the view
                dataView.Refresh();
            }
        }

        #endregion


        #region Window behaviours

        /// <summary>
        /// The window handle exists by this point, so the style is read, changed and written back
        /// before base processing continues.
        /// </summary>
        protected override void OnSourceInitialized(EventArgs e)
        {
            var hWnd = new WindowInteropHelper(this).Handle;
            var value = GetWindowLong(hWnd, GWL_STYLE);
            value &= ~(WS_MINIMIZEBOX | WS_MAXIMIZEBOX);
            value |= (DS_MODALFRAME | WS_POPUP);
            SetWindowLong(hWnd, GWL_STYLE, value);
            base.OnSourceInitialized(e);
        }

        private void KeyGestureEditorDialogWindow_Closing(object sender, CancelEventArgs e)
        {
            // Stored in the static fields that the next constructor reads.
            _savedWidth = Width;
            _savedHeight = Height;
        }

        /// <summary>
        ///     Move focus to combobox for quick revision after press F2 on the selected row
        /// </summary>
        private void ListView_KeyDown(object sender, KeyEventArgs e)
        {
            // The list view is chosen by the selected tab.
            var view = MainTabControl.SelectedItem == TabApplicationShortcuts ? ListViewCommand : ListViewWinShortcut;
            if (view != null)
            {
                if (e?.Key == Key.F2 && view.SelectedItem != null)
                {
                    try
                    {
                        // ContainerFromItem returns null for a row with no generated container,
                        // for example one scrolled out of view; nothing is focused then, but the
                        // key is still marked handled.
                        var item =
                            (ListViewItem) view.ItemContainerGenerator.ContainerFromItem(view.SelectedItem);
                        item?.Focus();

                        if (item != null)
                        {
                            item.MoveFocus(new TraversalRequest(FocusNavigationDirection.Next));
                        }

                        e.Handled = true;
                    }
                    catch
                    {
                    }
                }
            }
        }

        /// <summary>
        /// Shows only shortcut rows for SelectedWindowType; items of other types, or an exception,
        /// leave the item visible.
        /// </summary>
        private bool WindowShortcutUserFilter(object item)
        {
            try
            {
                var cmd = item as MapInfoProKeyShortcut;
                if (cmd != null)
                {
                    return cmd.WindowType == SelectedWindowType;
                }
            }
            catch
            {
            }
            return true;
        }

        private void SearchTextBox_OnTextChanged(object sender, TextChangedEventArgs e)
        {
            // Refreshing runs ApplicationShortcutUserFilter again with the new search text.
            if (ListViewCommand.ItemsSource != null)
            {
                CollectionViewSource.GetDefaultView(ListViewCommand.ItemsSource).Refresh();
            }
        }

        /// <summary>
        /// Attaches the window-type filter and sorts by Key ascending; recording the shortcut
        /// header makes the first click on it sort descending.
        /// </summary>
        private void ListViewWinShortcut_Loaded(object sender, RoutedEventArgs e)
        {
            if (ListViewWinShortcut.ItemsSource != null)
            {
                var view = CollectionViewSource.GetDefaultView(ListViewWinShortcut.ItemsSource) as CollectionView;
                if (view != null)
                {
                    view.Filter = WindowShortcutUserFilter;
                    SortListView(ListViewWinShortcut.ItemsSource, "Key", ListSortDirection.Ascending);
                    // Allow sorting by the last displayed column that the user could click.  For example, 
                    // for Window Shortcuts tab, allow sorting by shortcut, but not run command
                    _lastWinShortcutHeaderClicked = WindowShortcutGridViewColumnHeader;
                    _lastWinShortcutDirection = ListSortDirection.Ascending;
                }
            }
        }

        #endregion
    }
}
