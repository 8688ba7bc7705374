/*
 * Starts the WPF application through Caliburn.Micro, registering file, folder and message-box
 * services after initialization. On startup, parsed command-line arguments go into the persisted
 * Globals settings and prompt values are matched to the shell's prompts by name. A quiet run with
 * every prompt filled exports and exits, otherwise the shell window opens; with no usable
 * arguments the default root view is shown.
 */
using System.Linq;
using System.Windows;
using Caliburn.Micro;
using CynoDor.MapAndReport.Services;
using CynoDor.MapAndReport.Services.Contracts;
using CynoDor.MapAndReport.Tools;
using CynoDor.MapAndReport.ViewModels;
using Application = System.Windows.Application;

namespace CynoDor.MapAndReport
{
  public class AppBootstrapper : BootstrapperBase
  {
    public AppBootstrapper()
    {
      Initialize();

      ServiceManager.RegisterService<IOpenFileService>(new OpenFileService());
      ServiceManager.RegisterService<ISaveFileService>(new SaveFileService());
      ServiceManager.RegisterService<IFolderBrowserService>(new FolderBrowserService());
      ServiceManager.RegisterService<IMessageBoxService>(new MessageBoxService());
    }

    protected override void Configure()
    {
      base.Configure();
      LogManager.GetLog = type => new DebugLogger(type);
    }

    protected override void OnStartup(object sender, StartupEventArgs e)
    {
      // Create returns null both for an empty argument list and after a failed or help-only parse,
      // so both cases fall through to the plain root view.
      var args = MapAndReportArguments.Create(e.Args);
      if (args != null)
      {
        Globals.TemplatePath = args.TemplatePath;
        Globals.OutputPath = args.OutputFolder;
        // Each Globals setter saves user settings at once, so command-line values persist into
        // later runs.
        if (args.FilePattern.IsNotEmpty())
          Globals.FilePattern = Tools.Tools.GetPatternFromString(args.FilePattern);

        if (args.Dpi != null)
          Globals.Dpi = args.Dpi.Value;
        if (args.MultiReport != null)
          Globals.MultiReport = args.MultiReport.Value;
        if (args.CenterReport != null)
          Globals.CenterReport = args.CenterReport.Value;

        if (args.Debug != null)
          Globals.IsDebug = args.Debug.Value;

        var shell = IoC.Get<ShellViewModel>();
        // Example: with prompts A, B and C and values for A and B, count ends at 2, not 3, so the
        // quiet export is skipped and the window opens; with no prompts at all the check passes.
        var isPromptSetOkay = shell.Prompts.Any() == false;
        if (args.Values != null && args.Values.Any() && shell.Prompts.Any())
        {
          var count = 0;
          foreach (var value in args.Values)
          {
            var prompt = shell.Prompts.FirstOrDefault(p => p.Name == value.Key);
            if (prompt != null)
            {
              prompt.Value = value.Value;
              count++;
            }
          }
          isPromptSetOkay = shell.Prompts.Count == count;
        }

        if (args.Quiet == true && isPromptSetOkay && shell.CanStartExporting)
        {
          shell.StartExporting();
          Application.Current.Shutdown();
        }
        else
          IoC.Get<IWindowManager>().ShowWindow(shell);
      }
      else
        DisplayRootViewFor<ShellViewModel>();
    }
  }
}
