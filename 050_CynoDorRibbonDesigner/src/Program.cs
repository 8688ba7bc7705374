/*
 * Entry point: it shows the splash image, which closes by itself once the application has loaded,
 * and then runs App.
 */
using CynoDor.RibbonDesigner;
using System;
using System.Windows;

namespace CynoDor.RibbonDesigner
{
    public class Program
    {
        [STAThread]
        public static void Main()
        {
            var splashScreen = new SplashScreen("view/images/splash.png");
            splashScreen.Show(true);
            var application = new App();
            application.Run();    
        }
    }
}
