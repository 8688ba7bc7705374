using System;
using System.Windows;
using Caliburn.Micro;
using CynoDor.Tools;
using CynoDor.ViewModels;

namespace CynoDor
{
   /// <summary>
   /// Runs the startup checks, then shows the login window (ShellViewModel) unless the last program starts by itself.
   /// </summary>
   public class AppBootstrapper : BootstrapperBase
   {
      public AppBootstrapper() { Initialize(); }

      protected override void OnStartup(object sender, StartupEventArgs e)
      {
         Globals.IsStarting = true;
         try
         {
            var startBl = new StartBL();
            if (!startBl.CheckArguments(e) || !startBl.CheckStarterIsNotRunning() || !startBl.CheckConnectionSettings())
            {
               Globals.Shutdown(false);
               return;
            }
            startBl.CheckAppPath();
            startBl.CheckFirstLogin();
            // false: a running CynoDor was brought to the front.
            if (!startBl.CheckCynoDor())
            {
               Globals.Shutdown(false);
               return;
            }
            var shell = new ShellViewModel();
            if (shell.LoginControl.CheckAutoStart())
            {
               Globals.Shutdown(true);
               return;
            }
            IoC.Get<IWindowManager>().ShowWindow(shell);
         }
         catch (Exception ex)
         {
            Globals.AppInfo.Message.Show(ex);
            Globals.Shutdown(false);
         }
      }
   }
}
