#region using
using System;
using System.ComponentModel;
using System.IO;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using CynoDor.Licensing;
using CynoDor.RibbonDesigner.ViewModel.ControlModels;
using CynoDor.SharedUI.Commands;
using CynoDor.SharedUI.ViewModel;
using Microsoft.Win32;
#endregion using

namespace CynoDor.RibbonDesigner
{
    /// <summary>
    /// The designer: ribbon preview on top, tree of the ribbon file left, properties of the
    /// selected item right.
    /// </summary>
    public partial class MiRibbonDesigner : UserControl
    {
        public MiRibbonDesigner()
        {
            InitializeComponent();
            DataContext = ViewModel;
            CntTree.ViewModel.FileManager = ViewModel.File;
            ViewModel.PropertyChanged += ViewModel_PropertyChanged;
        }

        public MIRibbonDesignerVM ViewModel { get; } = new MIRibbonDesignerVM();

        public void Init(Window owner)
        {
            CntRibbon.WindowOwner = owner;
            ViewModel.Init(owner);
        }

        private void ViewModel_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            switch (e.PropertyName)
            {
                case nameof(MIRibbonDesignerVM.UiVI):
                    CntTree.ViewModel.UiVI = ViewModel.UiVI;
                    CntRibbon.Refresh();
                    break;
                case nameof(MIRibbonDesignerVM.SelectedVI):
                    CntProperties.SelectedObject = ViewModel.SelectedVI == null ? null : new MiUiPropertyView(ViewModel.SelectedVI);
                    ViewModel.SelectedVI?.UiGroupVI?.SetSelectedVI(ViewModel.SelectedVI);
                    break;
            }
        }

        private void CntTree_TreeItemChanged(object sender, EventArgs e)
        {
            ViewModel.SelectedVI = CntTree.ViewModel.SelectedVI;
        }
    }

    /// <summary>
    /// What the property grid edits: the rows of a view item as its layout gives them; the item
    /// itself is the owner the editors receive.
    /// </summary>
    public class MiUiPropertyView : CustomTypeDescriptor
    {
        readonly MiUiBaseVI _vi;

        public MiUiPropertyView(MiUiBaseVI vi)
        {
            _vi = vi;
        }

        public override PropertyDescriptorCollection GetProperties() => _vi.GetLayoutProperties();

        public override PropertyDescriptorCollection GetProperties(Attribute[] attributes) => _vi.GetLayoutProperties();

        public override object GetPropertyOwner(PropertyDescriptor pd) => _vi;
    }

    /// <summary>
    /// View model of the designer: the open file, its ribbon bar, the selected item, the licence.
    /// </summary>
    public class MIRibbonDesignerVM : ViewModelBase
    {
        public static string MessageCaption => "Ribbon Designer";

        MiUiVI _uiVI;
        MiUiBaseVI _selectedVI;
        bool _inDesignMode;

        public AddInFile File { get; } = new AddInFile();

        public Window WindowOwner { get; private set; }

        public string FileName => File.FileName;

        public string AddInName => File.AddInName;

        public LicenseInfo CurrentLicense => Licensing.Licensing.CurrentLicense;

        /// <summary>
        /// A file is open for editing.
        /// </summary>
        public bool InDesignMode
        {
            get => _inDesignMode;
            private set
            {
                _inDesignMode = value;
                RaisePropertyChanged(nameof(InDesignMode));
            }
        }

        /// <summary>
        /// Started with a file to edit: the window keeps its size.
        /// </summary>
        public bool InExtendedStartMode => RibbonDesignerArguments.Current?.FileName.IsNotEmpty() == true;

        public MiUiVI UiVI
        {
            get => _uiVI;
            private set
            {
                _uiVI = value;
                RaisePropertyChanged(nameof(UiVI));
                RaisePropertyChanged(nameof(RibbonBarVI));
            }
        }

        public MiRibbonBarVI RibbonBarVI => UiVI?.RibbonBarVI;

        public MiUiBaseVI SelectedVI
        {
            get => _selectedVI;
            set
            {
                if (_selectedVI == value) return;
                _selectedVI = value;
                RaisePropertyChanged(nameof(SelectedVI));
            }
        }

        public ICommand OpenCommand => new RelayCommand(x => Open());

        public ICommand SaveCommand => new RelayCommand(x => Save(), x => InDesignMode);

        public ICommand ShowHelpCommand => new RelayCommand(x => ViewHelper.ShowHelp());

        public void Init(Window owner)
        {
            WindowOwner = owner;
            if (InExtendedStartMode)
                Open(RibbonDesignerArguments.Current.FileName);
        }

        /// <summary>
        /// Opens a ribbon file; without a name the user picks one.
        /// </summary>
        public void Open(string fileName = null)
        {
            if (AskToSaveChanges() == MessageBoxResult.Cancel)
                return;
            if (fileName.IsEmpty())
            {
                var dialog = new OpenFileDialog { Filter = TextResources.UiResource.FilterRibbonFiles + "|*.xml" };
                if (dialog.ShowDialog(WindowOwner) != true)
                    return;
                fileName = dialog.FileName;
            }
            try
            {
                ViewHelper.SetWaitCursor(WindowOwner);
                File.Open(fileName);
                // Relative icon names and DLLs are found from the file's folder.
                Directory.SetCurrentDirectory(Path.GetDirectoryName(File.FileName));
                UiVI = new MiUiVI(File.Ribbon, WindowOwner);
                UiVI.RibbonBarVI.PropertyChanged += (s, e) =>
                {
                    if (e.PropertyName == nameof(MiUiGroupVI.SelectedVI))
                        SelectedVI = UiVI.RibbonBarVI.SelectedVI;
                };
                SelectedVI = null;
                InDesignMode = true;
                RaisePropertyChanged(nameof(FileName));
            }
            catch (Exception ex)
            {
                Globals.GetInfo.Message.Show(ex);
            }
            finally
            {
                ViewHelper.ResetCursor(WindowOwner);
            }
        }

        public void Save()
        {
            try
            {
                File.Save();
                RibbonBarVI.IsChanged = false;
            }
            catch (Exception ex)
            {
                Globals.GetInfo.Message.Show(ex);
            }
        }

        /// <summary>
        /// Asks whether to save a changed file: Yes saves; None when nothing changed.
        /// </summary>
        public MessageBoxResult AskToSaveChanges()
        {
            if (RibbonBarVI?.IsChanged != true)
                return MessageBoxResult.None;
            var result = MessageBox.Show(string.Format(TextResources.UiResource.QuestionSaveChanges, File.FileName.Highlight()),
                MessageCaption, MessageBoxButton.YesNoCancel, MessageBoxImage.Question);
            if (result == MessageBoxResult.Yes)
                Save();
            return result;
        }
    }
}
