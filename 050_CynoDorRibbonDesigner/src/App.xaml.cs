/*
 * Starts the designer: it shows a tiny helper window, reads the command-line arguments, applies
 * the requested culture and sets up the proxy when stored credentials exist. It then checks the
 * license and shows the main window modally. Errors in either phase go to the message service, and
 * the application shuts down once the main window closes or startup fails.
 */
using System;
using System.Windows;
using System.Windows.Media;
using CynoDor.Licensing;

namespace CynoDor.RibbonDesigner
{
    public class App : Application
    {
        protected override void OnStartup(StartupEventArgs e)
        {
            base.OnStartup(e);
            try
            {
                // A borderless, transparent 1x1 window at the top-left corner, kept out of the
                // taskbar; as the first window created, WPF makes it Application.MainWindow.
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
            }
            catch (Exception ex)
            {
                Globals.GetInfo.Message.Show(ex);
                Shutdown();
            }

            try
            {
                // When Create returns false, nothing is shown and control reaches the Shutdown
                // below.
                if (RibbonDesignerArguments.Create(e.Args, out RibbonDesignerArguments arguments))
                {
                    if (arguments != null)
                    {
                        var cultureInfo = System.Globalization.CultureInfo.GetCultureInfo(arguments.Culture);
                        System.Threading.Thread.CurrentThread.CurrentUICulture = cultureInfo;
                        System.Threading.Thread.CurrentThread.CurrentCulture = cultureInfo;
                        System.Globalization.CultureInfo.DefaultThreadCurrentCulture = cultureInfo;
                        System.Globalization.CultureInfo.DefaultThreadCurrentUICulture = cultureInfo;
                    }
                    if (UserSettings.Default.ProxyUsernameDecrypted.IsNotEmpty() |
                        UserSettings.Default.ProxyPasswordDecrypted.IsNotEmpty())
                    {
                        ProxyDlg.InitProxy();
                    }

                    Licensing.Licensing.CheckLicense(null);

                    Window mainWindow = new MainWindow();
                    mainWindow.ShowInTaskbar = true;
                    // ShowDialog blocks until the main window closes; an unknown culture name
                    // above throws into the catch instead.
                    mainWindow.ShowDialog();
                }
            }
            catch (Exception exception)
            {
                Globals.GetInfo.Message.Show(exception);
            }

            Shutdown();
        }
    }
}
