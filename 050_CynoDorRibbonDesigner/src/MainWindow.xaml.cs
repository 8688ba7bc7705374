/*
 * Hosts the designer control in a ribbon window and serves as its own binding source for the
 * title, resize mode, commands and window height. The constructor refuses to start without a
 * MapInfo Pro 64-bit installation. It then subscribes to the designer view model so that the title
 * and resize mode follow its changes, and it restores the saved position. Entering design mode
 * restores the saved size, and closing in design mode writes position and size back to the user
 * settings.
 */
using System.Windows;
using System.Windows.Media;
using CynoDor.Gis.MapInfo64;
using CynoDor.Icons;
using System.ComponentModel;
using Fluent;
using CynoDor.Shared.Error;
using Application = System.Windows.Application;
using MouseButtonEventArgs = System.Windows.Input.MouseButtonEventArgs;

namespace CynoDor.RibbonDesigner
{
    public partial class MainWindow : RibbonWindow, INotifyPropertyChanged
    { 
        /// <summary>
        /// The new modifier hides an inherited member of the same name; bindings reach this event
        /// through INotifyPropertyChanged and RaisePropertyChanged.
        /// </summary>
        public new event PropertyChangedEventHandler PropertyChanged;
        private void RaisePropertyChanged(string propertyName)
        {
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(propertyName));
        }

        public MainWindow()
        {
            InitializeComponent();
            DataContext = this;
            Globals.GetInfo.Mainwindow = this;

            // The exception leaves the constructor and reaches the catch in App.OnStartup, which
            // shows its message; the transparent 1x1 window is shown before that.
            if (MapInfoGis.GetMapInfoDirectory().IsEmpty())
            {
                new Window
                {
                    AllowsTransparency = true,
                    Background = Brushes.Transparent,
                    WindowStyle = WindowStyle.None,
                    Top = 0,
                    Left = 0,
                    Width = 1,
                    Height = 1,
                    ShowInTaskbar = false
                }.Show();

                throw new InfoException("MapInfo Pro (64 Bit) not installed");
            }

            CntDesigner.ViewModel.PropertyChanged += DesignerViewModel_PropertyChanged;
            Closing += MainWindow_Closing;
            CntDesigner.Init(this);
            // Raised once after Init so the first resize mode matches the view model's design-mode
            // state.
            RaisePropertyChanged("ResizeModeValue");

            var area = System.Windows.Forms.Screen.PrimaryScreen.Bounds;
            var displayWidth = area.Width;
            var displayHeight = area.Height;

            // A saved left of 0 counts as no saved position. A position outside the primary screen
            // also centers the window; for example, a saved left of 2500 on a 1920-pixel-wide
            // primary screen fails the displayWidth check.
            if (UserSettings.Default.WindowLeft == 0)
            {
                WindowStartupLocation = WindowStartupLocation.CenterScreen;
            }
            else if (UserSettings.Default.WindowTop > displayHeight |
                     UserSettings.Default.WindowLeft < 0 | UserSettings.Default.WindowTop < 0 |
                     UserSettings.Default.WindowLeft > displayWidth)
            {
                WindowStartupLocation = WindowStartupLocation.CenterScreen;
            }
            else
            {
                WindowStartupLocation = WindowStartupLocation.Manual;
                Left = UserSettings.Default.WindowLeft;
                Top = UserSettings.Default.WindowTop;
            }
        }

        /// <summary>
        /// Outside design mode the window can only be minimized; in design mode it can be resized.
        /// </summary>
        public ResizeMode ResizeModeValue => !CntDesigner.ViewModel.InDesignMode ? ResizeMode.CanMinimize : ResizeMode.CanResize;
        public string WindowTitle
        {
            get
            {
                var kind = CntDesigner.ViewModel.AddInName;
                var licenseinfo = CntDesigner.ViewModel.CurrentLicense.IsTestLicense
                    ? " (" + TextResources.UiResource.LicenseTypeTest + ")"
                    : string.Empty;
                // For example, add-in name "Tools" with a test license gives "Tools - Ribbon
                // Designer (" plus the test label plus ")"; an empty name drops the prefix and the
                // dash.
                return (kind.IsEmpty() ? string.Empty : kind + " - ") + "Ribbon Designer" + licenseinfo;
            }
        }
        public System.Windows.Input.ICommand SaveCommand => CntDesigner.ViewModel.SaveCommand;
        public System.Windows.Input.ICommand ShowHelpCommand => CntDesigner.ViewModel.ShowHelpCommand;
        /// <summary>
        /// Reads and writes the setting directly; this class persists it through Save in
        /// MainWindow_Closing.
        /// </summary>
        public double WindowHeight
        {
            get => UserSettings.Default.WindowHeight;
            set => UserSettings.Default.WindowHeight = value;
        }

        void DesignerViewModel_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            switch (e.PropertyName)
            {
                case "CurrentLicense":
                case "FileName":
                    RaisePropertyChanged("WindowTitle");
                    break;
                // In extended start mode the design-mode change is ignored, so size and resize
                // mode stay as they are. A saved width of 0 means the window was maximized when it
                // was last closed, which matches the zeros written in MainWindow_Closing.
                case "InDesignMode":
                    if (CntDesigner.ViewModel.InExtendedStartMode)
                        break;
                    RaisePropertyChanged("ResizeModeValue");
                    if (UserSettings.Default.WindowWidth == 0)
                    {
                        WindowState = WindowState.Maximized;
                    }
                    else
                    {
                        WindowState = WindowState.Normal;
                        Width = UserSettings.Default.WindowWidth;
                        Height = UserSettings.Default.WindowHeight;
                    }
                    break;
            }
        }

        void MainWindow_Closing(object sender, CancelEventArgs e)
        {
            // Closing is cancelled when the user answers Cancel to the save prompt; outside design
            // mode no window settings are written.
            e.Cancel = CntDesigner.ViewModel.AskToSaveChanges() == MessageBoxResult.Cancel;
            if (!CntDesigner.ViewModel.InDesignMode)
                return;
            // Save window size and position
            UserSettings.Default.WindowLeft = Left;
            UserSettings.Default.WindowTop = Top;
            // A maximized window stores 0 for both height and width, which
            // DesignerViewModel_PropertyChanged reads back as maximize.
            if (WindowState == WindowState.Maximized)
            {
                UserSettings.Default.WindowHeight = 0;
                UserSettings.Default.WindowWidth = 0;
            }
            else
            {
                UserSettings.Default.WindowHeight = Height;
                UserSettings.Default.WindowWidth = Width;
            }
            // Save settings
            UserSettings.Default.Save();
        }
    }
}
