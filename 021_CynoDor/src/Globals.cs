using System.Windows;
using System.Windows.Input;
using CynoDor.Project.Management.Shared;

namespace CynoDor
{
   /// <summary>
   /// The starter's globals: the shared application context of CynoDor.Project.Management.Shared.Globals, and what
   /// only the starter keeps (MapInfo preload, startup state, wait cursor, end of the program).
   /// </summary>
   internal static class Globals
   {
      public static ApplicationInfo AppInfo => CynoDor.Project.Management.Shared.Globals.AppInfo;

      /// <summary>Start MapInfo as soon as an executable is chosen ("-preload").</summary>
      public static bool PreloadMi { get; set; }

      /// <summary>True while the starter runs its startup checks.</summary>
      public static bool IsStarting { get; set; }

      public static void SetWaitCursor() { Mouse.OverrideCursor = Cursors.Wait; }

      public static void SetDefaultCursor() { Mouse.OverrideCursor = null; }

      /// <summary>Ends the starter; exit code 0 once a program was started from it, else 1.</summary>
      public static void Shutdown(bool appStarted)
      {
         IsStarting = false;
         Application.Current.Shutdown(appStarted ? 0 : 1);
      }
   }
}
