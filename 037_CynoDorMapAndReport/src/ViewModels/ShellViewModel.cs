/*
 * Main screen of the export tool. Nearly every setting property reads and writes the shared
 * Globals store rather than a field of its own, so values outlive this instance; each setter
 * raises a change notification. Choosing a template reloads its prompts and re-evaluates the CanX
 * guards that Caliburn.Micro binds to the matching commands. StartExporting copies the current
 * settings into a ReportBuilder, runs it with the GIS window handler disabled, and always restores
 * the handler and cleans up, even when the export fails.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.IO;
using System.Linq;
using System.Windows;
using CynoDor.Data.Access;
using CynoDor.MapAndReport.Services;
using CynoDor.MapAndReport.Services.Contracts;
using CynoDor.MapAndReport.Tools;
using CynoDor.MapAndReport.Tools.SSRSExport;
using CynoDor.MapAndReport.Tools.SSRSExport.Keyword;
using CynoDor.Shared.Error;
using MessageBox = CynoDor.Shared.Tools.MessageBox;

namespace CynoDor.MapAndReport.ViewModels {
    internal sealed class ShellViewModel : BaseWindowViewModel {
        private const int HelpId = 1002;

        public bool KeepImageFiles {
            get { return Globals.ExportImageFiles; }
            set {
                Globals.ExportImageFiles = value;
                NotifyOfPropertyChange(() => KeepImageFiles);
            }
        }

        public bool KeepTemplateFiles {
            get { return Globals.ExportTemplateFiles; }
            set {
                Globals.ExportTemplateFiles = value;
                NotifyOfPropertyChange(() => KeepTemplateFiles);
            }
        }

        /// <summary>
        /// The setter order matters: prompts are loaded from the new template before the guards
        /// that depend on the file are refreshed.
        /// </summary>
        public string TemplateFilePath {
            get { return Globals.TemplatePath; }
            set {
                Globals.TemplatePath = value;
                NotifyOfPropertyChange("TemplateFilePath");
                LoadData();
                NotifyOfPropertyChange(() => CanStartExporting);
                NotifyOfPropertyChange(() => CanOpenOutputDialog);
            }
        }

        public string OutputPath {
            get { return Globals.OutputPath; }
            set {
                Globals.OutputPath = value;
                NotifyOfPropertyChange("OutputPath");
                NotifyOfPropertyChange(() => CanStartExporting);
            }
        }

        public bool CenterReport {
            get { return Globals.CenterReport; }
            set {
                Globals.CenterReport = value;
                NotifyOfPropertyChange("CenterReport");
            }
        }

        /// <summary>
        /// Turning multi mode on also turns centering on, through the CenterReport setter. Turning
        /// it off leaves centering as it is.
        /// </summary>
        public bool MultiReport {
            get { return Globals.MultiReport; }
            set {
                Globals.MultiReport = value;
                NotifyOfPropertyChange("MultiReport");
                if (value)
                {
                    CenterReport = true;
                }
            }
        }

        public bool OpenFolderAfterExport {
            get { return Globals.OpenAfterExport; }
            set {
                Globals.OpenAfterExport = value;
                NotifyOfPropertyChange("OpenFolderAfterExport");
            }
        }

        public int Dpi {
            get { return Globals.Dpi; }
            set {
                Globals.Dpi = value;
                NotifyOfPropertyChange("Dpi");
            }
        }

        public string DataFilePath {
            get { return Globals.DataFile; }
            set {
                Globals.DataFile = value;
                NotifyOfPropertyChange("DataFilePath");
            }
        }

        public bool ShowDataFile { get; set; }

        /// <summary>
        /// Item2 is the pattern string handed to the report builder; Item1 is not read in this
        /// class.
        /// </summary>
        public Tuple<string, string> FilePattern {
            get { return Globals.FilePattern; }
            set {
                Globals.FilePattern = value;
                NotifyOfPropertyChange("FilePattern");
            }
        }

        public List<Tuple<string, string>> FilePatterns { get { return Globals.FilePatterns; } }

        private ObservableCollection<Prompt> _prompts;
        public ObservableCollection<Prompt> Prompts {
            // The collection is created on first read, so Prompts is never null for bindings or
            // for StartExporting.
            get { return _prompts ?? (_prompts = new ObservableCollection<Prompt>()); }
            set {
                _prompts = value;
                NotifyOfPropertyChange("Prompts");
            }
        }

        /// <summary>
        /// Both fallback folders are fixed from the working directory when the instance is
        /// constructed.
        /// </summary>
        private readonly string _standardReportPath = Path.Combine(Directory.GetCurrentDirectory(), "Reports");
        private readonly string _standardOutputPath = Path.Combine(Directory.GetCurrentDirectory(), "Export");

        public ShellViewModel() {
            DisplayName = "Map&Report";
            ShowDataFile = false;
            LoadData();
        }

        public void OpenOutputDialog() {
            try
            {
                var dialogService = ServiceManager.GetService<IFolderBrowserService>();

                // Falls back to the standard Export folder when the stored path is empty or its
                // drive no longer exists.
                dialogService.SelectedPath = OutputPath.IsEmpty() || !Tools.Tools.DriveExists(OutputPath)
                    ? _standardOutputPath
                    : OutputPath;
                dialogService.RootFolder = Environment.SpecialFolder.MyComputer;

                dialogService.ShowDialog(MyView());
                // The dialog's result is not checked; whatever SelectedPath holds afterwards
                // becomes the output path.
                OutputPath = dialogService.SelectedPath;
            }
            catch (Exception e)
            {
                ErrorHandler.Show(e);
            }
        }

        public bool CanOpenOutputDialog { get { return File.Exists(TemplateFilePath); } }

        public void OpenTemplateDialog() {
            try
            {
                var dialogService = ServiceManager.GetService<IOpenFileService>();

                // The dialog opens in the template's folder, or in the standard Reports folder
                // when no usable template path is stored.
                dialogService.InitialDirectory = TemplateFilePath.IsEmpty() || !Tools.Tools.DriveExists(TemplateFilePath)
                                                     ? _standardReportPath
                                                     : Path.GetDirectoryName(TemplateFilePath);
                dialogService.DefaultExt = ".rdlc";
                dialogService.Filter = "Reports (*.rdlc;*.rdl)|*.rdlc;*.rdl";

                if (dialogService.ShowDialog(MyView()) == true)
                {
                    // Assigning through the property also triggers prompt loading and guard
                    // refresh.
                    TemplateFilePath = dialogService.FileName;
                }
            }
            catch (Exception e)
            {
                ErrorHandler.Show(e);
            }
        }

        public void OpenDataFileDialog() {
            try
            {
                var dialogService = ServiceManager.GetService<IOpenFileService>();

                // The data-file dialog uses the same Reports fallback folder as the template
                // dialog.
                dialogService.InitialDirectory = DataFilePath.IsEmpty() || !Tools.Tools.DriveExists(DataFilePath)
                                                     ? _standardReportPath
                                                     : Path.GetDirectoryName(DataFilePath);
                dialogService.DefaultExt = ".mdb";
                dialogService.Filter = "Reports (*.mdb;*.accdb)|*.mdb;*.accdb";

                if (dialogService.ShowDialog(MyView()) == true)
                {
                    DataFilePath = dialogService.FileName;
                }
            }
            catch (Exception e)
            {
                ErrorHandler.Show(e);
            }
        }

        public void StartExporting() {
            ReportBuilder reportBuilder = null;
            var result = false;

            try
            {
                // Path.GetFileName returns null only for a null path, so this check stops the
                // export only when no template is set.
                if (Path.GetFileName(TemplateFilePath) == null)
                {
                    return;
                }

                if (!Directory.Exists(OutputPath))
                {
                    Directory.CreateDirectory(OutputPath);
                }

                reportBuilder = new ReportBuilder
                                    {
                                        Dpi = Dpi,
                                        CenterReport = CenterReport,
                                        MultiReport = MultiReport,
                                        FilePattern = FilePattern.Item2,
                                        KeepImageFiles = KeepImageFiles,
                                        KeepTemplateFiles = KeepTemplateFiles,
                                        OpenResultAfterFinished = OpenFolderAfterExport
                                    };

                // The current handler flag is saved before it is forced on, so the finally block
                // can put it back.
                result = Globals.GetInfo.Gis(false).GisApplication.DisableWindowHandler;
                Globals.GetInfo.Gis(false).GisApplication.DisableWindowHandler = true;

                reportBuilder.Export(TemplateFilePath, OutputPath, Prompts.ToList());
            }
            catch (Exception ex)
            {
                ErrorHandler.Show(ex);
            }
            finally
            {
                // This runs on success and on failure. CleanUp is reached only when the builder
                // was actually created.
                Globals.GetInfo.Gis(false).GisApplication.DisableWindowHandler = result;
                if (reportBuilder != null)
                    reportBuilder.CleanUp();
            }
        }


        /// <summary>
        /// Exporting needs an existing template file and a non-empty output path. The output folder
        /// itself is created on demand in StartExporting.
        /// </summary>
        public bool CanStartExporting {
            get { return File.Exists(TemplateFilePath) && OutputPath.IsNotEmpty(); }
        }

        public void Reload() {
            LoadData();
        }

        public void DebugPrintPrompts() {
            foreach (var prompt in Prompts)
            {
                Console.WriteLine(@"Prompt:");
                Console.WriteLine(@"	Name:	{0}", prompt.Name);
                // Exact type comparisons are used, so a prompt whose type is derived from one of
                // these three prints only its name.
                if (prompt.GetType() == typeof(PromptScale))
                {
                    Console.WriteLine(@"	Type:	Scale");
                    Console.WriteLine(@"	Value:	{0}", prompt.Value);
                }
                else if (prompt.GetType() == typeof(PromptTextBox))
                {
                    Console.WriteLine(@"	Type:	TextBox");
                    Console.WriteLine(@"	Value:	{0}", prompt.Value);
                }
                else if (prompt.GetType() == typeof(PromptComboBox))
                {
                    Console.WriteLine(@"	Type:	ComboBox");
                    Console.WriteLine(@"	Values:");
                    foreach (var singleVal in ((PromptComboBox)prompt).Values)
                    {
                        Console.WriteLine(@"		{0}", singleVal);
                    }
                    Console.WriteLine(@"Selected Value:	{0}", prompt.Value);
                }
            }
        }

        public bool CanDebugPrintPrompts {
            get { return Prompts.IsNotNull() && Prompts.Count > 0; }
        }

        public override void Help() {
            // HelpId is sent together with a fixed context name.
            Globals.GetInfo.ShowHelp(HelpId, "CynoDor_MapAndReport");
        }

        private void LoadData() {
            // Without an existing template the previous prompts are kept unchanged.
            if (TemplateFilePath.IsNotEmpty() && File.Exists(TemplateFilePath))
            {
                LoadPrompts();
            }
        }

        private void LoadPrompts() {
            if (!File.Exists(TemplateFilePath))
            {
                return;
            }
            // Replaces the whole collection rather than its items, so the Prompts setter raises
            // its change notification.
            Prompts = new ObservableCollection<Prompt>(new ReportDefinition(TemplateFilePath).GetPrompts());
        }

        private void LoadDataFile() {
            AccDatabase rd = new AccDatabase(new AccSettings(DataFilePath));
            rd.GetTableList();
        }
    }
}
