/*
 * Backs a macro management view. The constructor fixes the context, macro type, display mode and
 * group, sizes the view, builds the selectable groups and macro types, and starts a background
 * load of macros. The worker picks its data source by context type (all macros, per group or per
 * user). It drops item-level macro types and, in light mode, every type but the requested one. Its
 * completion handler wraps the results in view models and assigns Macros, which builds a sorted,
 * optionally grouped collection view. Current-item changes on that view are marshalled through the
 * attached window's dispatcher into CurrentMakro, which drives the editor's read-only and
 * visibility flags.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Diagnostics;
using System.Linq;
using System.Windows;
using System.Windows.Data;
using System.Windows.Input;
using System.Windows.Threading;
using CynoDor.Project.ManagementData;
using CynoDor.Project2.ManagerRibbon;
using CynoDor.ProjectX.ViewModels;
using CynoDor.SharedUI.ViewModel;
using CynoDor.SharedUI.Commands;
using CynoDor.Extensions;
using CynoDor.Project.Management.Shared;


namespace CynoDor.ProjectX.Manager.ViewModels
{
    public class ManagerControlViewModel : BaseWindowViewModel, IDisposable
    {
        /// <summary>
        /// Full shows all six creatable macro types, grouping and the details pane. Light restricts
        /// both the type list and the loaded macros to the macro type passed to the constructor.
        /// </summary>
        public enum ControlModeEnum { [Description ("Voll")] Full, [Description ("Klein")] Light}
        /// <summary>
        /// Selects where MacroWorker_DoWork loads macros from. Group, GroupFolder and User require
        /// Groups to be non-null, and None and GroupFolder reach no loading branch, so they produce
        /// no macros.
        /// </summary>
        public enum ContextTypeEnum { None, Admin, [Description("Gruppe")] Group, GroupFolder, [Description("Benutzer")] User }
   
        public delegate void RequestSizeEventHandler(Size size);
        public event RequestSizeEventHandler RequestSize;
        /// <summary>
        /// Chooses the property MacrosView groups by in SetMakrosGrouping: Type groups by "Type",
        /// Group by "GroupName".
        /// </summary>
        public enum MacroGroupingEnum {[Description("Makrotyp")] Type, [Description("Gruppe")]Group }

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private ICommand _AddMacroCommand;
        /// <summary>
        /// Bound command whose parameter is the chosen MacroTypeViewModel; it runs AddMacro and is
        /// created at the end of the constructor.
        /// </summary>
        public ICommand AddMacroCommand
        {
            get
            {
                return _AddMacroCommand;
            }
            set
            {
                if (object.Equals(_AddMacroCommand, value))
                    return;
                _AddMacroCommand = value;
                OnPropertyChanged(PropertySupport.ExtractPropertyName(() => AddMacroCommand));
            }
        }
        /// <summary>
        /// Light-mode width; full mode uses DefaultWidthFull, and both modes share DefaultHeight.
        /// These also seed the backing fields of ComputedWidth and ComputedHeight.
        /// </summary>
        private static double DefaultWidth = 600;
        private static double DefaultWidthFull = 900;
        private static double DefaultHeight = 650;
        /// <summary>
        /// Exceptions during setup are shown through the application message service instead of
        /// being thrown, so the caller still gets an instance, possibly without macro types, macros
        /// or AddMacroCommand.
        /// </summary>
        public ManagerControlViewModel(Group group, ContextTypeEnum contextType, MacroTypeEnum macroType, ControlModeEnum controlMode)
        {
            try
            {
                this.ContextType = contextType;
                this.MacroType = macroType;
                this.ControlMode = controlMode;
                this.Group = group;
                // Example: Full gives 900 by 650, Light gives 600 by 650.
                this.ComputedWidth = ControlMode == ControlModeEnum.Full ? DefaultWidthFull : DefaultWidth;
                this.ComputedHeight = DefaultHeight;
                RequestSize?.Invoke(new System.Windows.Size(this.ComputedWidth, this.ComputedHeight));
                this.Groups = Globals.AppInfo.Groups;
                // The global group is inserted first and the entries built from Groups follow it;
                // each loaded macro later receives its own copy of this list.
                this.AvailableGroups = new ObservableCollection<GroupViewModel>() { new GroupViewModel(MacroViewModel.GlobalGroup) };
                this.AvailableGroups.AddRangeUnique(this.Groups.Select(g => new GroupViewModel(g)));
                // MacroTypes is get-only, so this switch is the only place it is set; a mode
                // outside the two cases leaves it null.
                switch (controlMode)
                {
                    case ControlModeEnum.Full:
                        this.MacroTypes = new ObservableCollection<MacroTypeViewModel>()
                        {
                            new MacroTypeViewModel(MacroTypeEnum.Syntax),
                            new MacroTypeViewModel(MacroTypeEnum.Static),
                            new MacroTypeViewModel(MacroTypeEnum.SetReference),
                            new MacroTypeViewModel(MacroTypeEnum.SetStyle),
                            new MacroTypeViewModel(MacroTypeEnum.ColumnComputer),
                            new MacroTypeViewModel(MacroTypeEnum.TableStructure)
                        };
                        break;
                    case ControlModeEnum.Light:
                        // Light mode offers only the single macro type the dialog was opened for,
                        // which matches the filter in GetFilteredMacros.
                        this.MacroTypes = new ObservableCollection<MacroTypeViewModel>() { new MacroTypeViewModel(macroType) };
                        break;
                    default:
                        break;
                }
                // Returns at once; Macros and MacrosView stay null until the worker's completion
                // handler runs.
                InitializeMacros();
                this.AddMacroCommand = new RelayCommand<MacroTypeViewModel>(this.AddMacro, this.CanAddMacro);
            }
            catch (Exception e1)
            {
                Globals.AppInfo.Message.Show(e1);
            }
        }
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private double _ComputedWidth = DefaultWidth;
        public double ComputedWidth
        {
            get
            {
                return _ComputedWidth;
            }
            set
            {
                if (_ComputedWidth == value)
                    return;
                _ComputedWidth = value;
                OnPropertyChanged(PropertySupport.ExtractPropertyName(() => ComputedWidth));
            }
        }
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private double _ComputedHeight = DefaultHeight;
        public double ComputedHeight
        {
            get
            {
                return _ComputedHeight;
            }
            set
            {
                if (_ComputedHeight == value)
                    return;
                _ComputedHeight = value;
                OnPropertyChanged(PropertySupport.ExtractPropertyName(() => ComputedHeight));
            }
        }
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private List<Group> _Groups;
        public List<Group> Groups
        {
            get
            {
                return _Groups;
            }
            set
            {
                if (object.Equals(_Groups, value))
                    return;
                _Groups = value;
                OnPropertyChanged(PropertySupport.ExtractPropertyName(() => Groups));
            }
        }
        /// <summary>
        /// Default collection view of AvailableGroups, replaced whenever the collection itself is
        /// replaced.
        /// </summary>
        public CollectionView AvailableGroupsView;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private ObservableCollection<GroupViewModel> _AvailableGroups;
        public ObservableCollection<GroupViewModel> AvailableGroups
        {
            get
            {
                return _AvailableGroups;
            }
            set
            {
                if (object.Equals(_AvailableGroups, value))
                    return;
                _AvailableGroups = value;
                OnPropertyChanged(PropertySupport.ExtractPropertyName(() => AvailableGroups));
                AvailableGroupsView = (CollectionView)CollectionViewSource.GetDefaultView(value);
            }
        }
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private MacroViewModel _CurrentMakro;
        /// <summary>
        /// Set from the current item of MacrosView through MacrosView_CurrentChanged.
        /// </summary>
        public MacroViewModel CurrentMakro
        {
            get
            {
                return _CurrentMakro;
            }
            set
            {
                if (object.Equals(_CurrentMakro, value))
                    return;
                _CurrentMakro = value;
                OnPropertyChanged(PropertySupport.ExtractPropertyName(() => CurrentMakro));
                // Traced: a Syntax macro gives an editable box with the grid hidden; a
                // ColumnComputer macro gives a read-only box with the grid shown; null or any
                // other type gives a read-only box with the grid hidden.
                MacroSyntaxSyntaxHighlightBoxIsReadOnly = value != null && value.Macro.MacroType == MacroTypeEnum.Syntax ? false : true;
                MacroDataGridVisibility = value == null ? false : value.Macro.MacroType == MacroTypeEnum.ColumnComputer ? true : false;
                // Derived from the grid flag, so the syntax box and the data grid are never
                // visible together.
                MacroSyntaxSyntaxHighlightBoxVisibility = !MacroDataGridVisibility;
                 
               Console.WriteLine("currentmacro " + value?.Macro.Name);
            }
        }
        [DebuggerBrowsable(DebuggerBrowsableState.Never)] private CollectionView _MacrosView;
        public CollectionView MacrosView
        {
            get
            {
                return _MacrosView;
            }
            set
            {
                if (object.Equals(_MacrosView, value))
                    return;
                _MacrosView = value;
                OnPropertyChanged(PropertySupport.ExtractPropertyName(() => MacrosView));
            }
        }
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private ObservableCollection<MacroViewModel> _Macros;
        /// <summary>
        /// Replacing the collection rebuilds MacrosView around it and selects the first macro;
        /// assigning the same instance again does nothing.
        /// </summary>
        public ObservableCollection<MacroViewModel> Macros
        {
            get
            {
                return _Macros;
            }
            set
            {
                if (object.Equals(_Macros, value))
                    return;
                _Macros = value;
                OnPropertyChanged(PropertySupport.ExtractPropertyName(() => Macros));
                // GetDefaultView yields a fresh view for each new collection, so the grouping,
                // sort and handler below are attached once per view instead of piling up.
                MacrosView = (CollectionView)CollectionViewSource.GetDefaultView(value);
                if (this.ControlMode == ControlModeEnum.Full)
                {
                    // Only full mode groups by type on load, which matches Type being the default
                    // value of MacroGroupingType; light mode lists its single type ungrouped.
                    MacrosView.GroupDescriptions.Add(new PropertyGroupDescription("Type"));
                }
                // Sorting by the macro's own Sort value orders the items inside each group.
                MacrosView.SortDescriptions.Add(new SortDescription("Macro.Sort", ListSortDirection.Ascending));
                // Subscribed before moving to the first item, so that initial selection also
                // reaches CurrentMakro.
                MacrosView.CurrentChanged += MacrosView_CurrentChanged;
                try
                {
                    // On an empty view this leaves no current item; any exception is only written
                    // to the console and the new list stays in place.
                    MacrosView.MoveCurrentToFirst();
                }
                catch (Exception e1)
                {
                    Console.WriteLine(e1);
                }
            }
        }
        
        /// <summary>
        /// Builds a new collection with new view models on every read.
        /// </summary>
        public ObservableCollection<MacroGroupingViewModel> MacroGroupingTypes
        {
            get
            {
                return new ObservableCollection<MacroGroupingViewModel>() { new MacroGroupingViewModel(MacroGroupingEnum.Type), new MacroGroupingViewModel(MacroGroupingEnum.Group) };
            }
        }

        public ObservableCollection<MacroTypeViewModel> MacroTypes { get; }

        
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private MacroGroupingEnum _MacroGroupingType;
        public MacroGroupingEnum MacroGroupingType
        {
            get
            {
                return _MacroGroupingType;
            }
            set
            {
                if (_MacroGroupingType == value)
                    return;
                _MacroGroupingType = value;
                OnPropertyChanged(PropertySupport.ExtractPropertyName(() => MacroGroupingType));
                // Regroups the existing MacrosView immediately.
                SetMakrosGrouping(value);
            }
        }
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private ContextTypeEnum _ContextType;
        public ContextTypeEnum ContextType
        {
            get
            {
                return _ContextType;
            }
            set
            {
                if (_ContextType == value)
                    return;
                _ContextType = value;
                OnPropertyChanged(PropertySupport.ExtractPropertyName(() => ContextType));
            }
        }
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private MacroTypeEnum _MacroType;
        public MacroTypeEnum MacroType
        {
            get
            {
                return _MacroType;
            }
            set
            {
                if (_MacroType == value)
                    return;
                _MacroType = value;
                OnPropertyChanged(PropertySupport.ExtractPropertyName(() => MacroType));
            }
        }
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private ControlModeEnum _ControlMode;
        public ControlModeEnum ControlMode
        {
            get
            {
                return _ControlMode;
            }
            set
            {
                if (_ControlMode == value)
                    return;
                _ControlMode = value;
                // CanGroup, DetailsVisible and DetailsWith are derived from ControlMode, so their
                // change notifications are raised here as well.
                OnPropertyChanged(PropertySupport.ExtractPropertyName(() => CanGroup));
                OnPropertyChanged(PropertySupport.ExtractPropertyName(() => DetailsVisible));
                OnPropertyChanged(PropertySupport.ExtractPropertyName(() => DetailsWith));
                OnPropertyChanged(PropertySupport.ExtractPropertyName(() => ControlMode));
            }
        }
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private Group _Group;
        public Group Group
        {
            get
            {
                return _Group;
            }
            set
            {
                if (object.Equals(_Group, value))
                    return;
                _Group = value;
                // CanGroup also depends on Group.
                OnPropertyChanged(PropertySupport.ExtractPropertyName(() => CanGroup));
                OnPropertyChanged(PropertySupport.ExtractPropertyName(() => Group));
            }
        }
        public bool CanGroup
        {
            get
            {
                // Example: full mode can always group; light mode can group only when no group was
                // given.
                return ControlMode == ControlModeEnum.Full || this.Group == null ? true : false;
            }
        }
        public bool DetailsVisible
        {
            get { return this.ControlMode == ControlModeEnum.Full; }
        }
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private bool _MacroSyntaxSyntaxHighlightBoxIsReadOnly;
        public bool MacroSyntaxSyntaxHighlightBoxIsReadOnly
        {
            get
            {
                return _MacroSyntaxSyntaxHighlightBoxIsReadOnly;
            }
            set
            {
                if (_MacroSyntaxSyntaxHighlightBoxIsReadOnly == value)
                    return;
                _MacroSyntaxSyntaxHighlightBoxIsReadOnly = value;
                OnPropertyChanged(PropertySupport.ExtractPropertyName(() => MacroSyntaxSyntaxHighlightBoxIsReadOnly));
            }
        }
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private bool _MacroSyntaxSyntaxHighlightBoxVisibility;
        public bool MacroSyntaxSyntaxHighlightBoxVisibility
        {
            get
            {
                return _MacroSyntaxSyntaxHighlightBoxVisibility;
            }
            set
            {
                if (_MacroSyntaxSyntaxHighlightBoxVisibility == value)
                    return;
                _MacroSyntaxSyntaxHighlightBoxVisibility = value;
                OnPropertyChanged(PropertySupport.ExtractPropertyName(() => MacroSyntaxSyntaxHighlightBoxVisibility));
            }
        }
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private bool _MacroDataGridVisibility;
        public bool MacroDataGridVisibility
        {
            get { return _MacroDataGridVisibility; }
            set
            {
                if (_MacroDataGridVisibility == value) return;
                _MacroDataGridVisibility = value;
                OnPropertyChanged(PropertySupport.ExtractPropertyName(() => MacroDataGridVisibility));
            }
        }
        public GridLength DetailsWith
        {
            // Full mode gives the details column a star width so it takes the remaining space;
            // light mode sizes it to its content.
            get { return DetailsVisible ? new GridLength(1, GridUnitType.Star) : GridLength.Auto; }
        }

        /// <summary>
        /// Each call creates a new worker with its own handlers, so a call from AddMacro starts an
        /// independent reload whose completion replaces Macros. When started on the UI thread,
        /// BackgroundWorker raises RunWorkerCompleted back on that thread, where the bound
        /// collections are built.
        /// </summary>
        private void InitializeMacros()
        {
            BackgroundWorker MacroWorker = new BackgroundWorker();
            MacroWorker.DoWork += MacroWorker_DoWork;
            MacroWorker.RunWorkerCompleted += MacroWorker_RunWorkerCompleted;
            MacroWorker.RunWorkerAsync();
        }
        /// <summary>
        /// Example: given Syntax, SyntaxItem, Static and StaticItem macros in light mode with
        /// MacroType Static, only the Static macro remains; in full mode Syntax and Static both
        /// remain. The result is deferred, and every caller materialises it with ToList.
        /// </summary>
        private IEnumerable<Macro> GetFilteredMacros(IEnumerable<Macro> macros)
        {
            IEnumerable<Macro> result = macros.Where(m => (m.MacroType != MacroTypeEnum.SyntaxItem) && !(m.MacroType == MacroTypeEnum.StaticItem));
            if (ControlMode == ControlModeEnum.Light)
                result = result.Where(m => m.MacroType == MacroType);
            return result;
        }
        /// <summary>
        /// Runs on a thread-pool thread and hands its data back only through e.Result, which the
        /// completion handler casts to List&lt;Macro&gt;.
        /// </summary>
        private void MacroWorker_DoWork(object sender, DoWorkEventArgs e)
        {

            try
            {
                // This first pass only guards the contexts that need Groups. Without groups the
                // run is flagged as cancelled, so the completion handler skips it.
                switch (ContextType)
                {
                    case ContextTypeEnum.Group:
                    case ContextTypeEnum.GroupFolder:
                    case ContextTypeEnum.User:
                        if (this.Groups.IsNull())
                        {
                            e.Cancel = true;
                            return;
                        }
                        break;
                    default:
                        break;
                }
                // Each loading branch calls LazyLoad on every macro while still on the worker
                // thread, then sets e.Result last. GroupFolder and None fall to the default case
                // and leave Result null, so Macros keeps its previous value.
                switch (ContextType)
                {
                    case ContextTypeEnum.Admin:
                        using (var projectBL = Globals.AppInfo.ProjektManagementDataStoreBL)
                        {
                            var macros = GetFilteredMacros(projectBL.GetMacros()).ToList();
                            foreach (var macro in macros)
                                macro.LazyLoad();
                            e.Result = macros;
                        }
                        break;
                    case ContextTypeEnum.Group:
                        using (var projectBL = Globals.AppInfo.ProjektManagementDataStoreBL)
                        {
                            var macros = new List<Macro>();
                            // Macros are gathered group by group in the order of Groups and
                            // concatenated as they come, with no removal of duplicates.
                            foreach (var g in this.Groups)
                            {
                                macros.AddRange(GetFilteredMacros(
                                  projectBL.GetMacros(g).ToList()));
                            }
                            foreach (var macro in macros)
                                macro.LazyLoad();
                            e.Result = macros;
                        }
                        break;
                    case ContextTypeEnum.User:
                        using (var projectBL = Globals.AppInfo.ProjektManagementDataStoreBL)
                        {
                            // Without a current user the branch returns without a result, so the
                            // list is not replaced.
                            if (Globals.AppInfo.User.IsNull()) return;
                            var macros = GetFilteredMacros(
                               projectBL.GetUserMacros(Globals.AppInfo.User.UserID, Groups)).ToList();
                            // Table-relation macros are sorted by Sort and appended after the
                            // user's own macros; MacrosView later sorts the whole list by
                            // Macro.Sort again.
                            macros.AddRange(GetFilteredMacros(projectBL.GetUserMacrosWithTableRelations(Globals.AppInfo.User.UserID, Groups)).OrderBy(m => m.Sort));
                            foreach (var macro in macros)
                                macro.LazyLoad();
                            e.Result = macros;
                        }
                        break;
                    case ContextTypeEnum.None:
                    default:
                        break;
                }
            }
            catch (Exception e1)
            {
                // Errors are reported here and not passed on, so the completion handler sees no
                // Error; where Result was not yet set, it returns without changes.
                Globals.AppInfo.Message.Show(e1);
            }
        }
        private void MacroWorker_RunWorkerCompleted(object sender,
                         RunWorkerCompletedEventArgs e)
        {
            try
            {
                // Cancelled is checked before Result because reading Result of a cancelled run
                // throws.
                if (e.Cancelled) return;
                if (e.Result.IsNull()) return;
                // Each view model gets its own collection holding the shared GroupViewModel
                // instances, so adding or removing entries for one macro leaves the other macros
                // and AvailableGroups untouched.
                List<MacroViewModel> macros = ((List<Macro>)e.Result).Select
                        (m => new MacroViewModel()
                        {
                            AvailableGroups = new ObservableCollection<GroupViewModel>(this.AvailableGroups.ToList()),
                            Macro = m
                        }).ToList();
                // Assigning through the setter builds MacrosView and selects the first macro.
                this.Macros = new ObservableCollection<MacroViewModel>(macros);
            }
            catch (Exception e1)
            {
                Globals.AppInfo.Message.Show(e1);
            }
        }
        /// <summary>
        /// Sets CurrentMakro later on the window's dispatcher and reads CurrentItem only when that
        /// call runs. Until ManagerViewModel attaches Window, selection changes are not passed on.
        /// </summary>
        private void MacrosView_CurrentChanged(object sender, EventArgs e)
        {
            try
            {
                if (Window?.Dispatcher != null)
                    Window.Dispatcher.BeginInvoke(new Action(() =>
                    {
                        CollectionView view = (CollectionView)sender;
                        this.CurrentMakro = (MacroViewModel)view.CurrentItem;
                    }));
            }
            catch (Exception e1)
            {
                Globals.AppInfo.Message.Show(e1);
            }
        }
        private void SetMakrosGrouping(MacroGroupingEnum grouping)
        {
            // Clearing first leaves exactly one grouping level active. This expects MacrosView to
            // exist, which happens once Macros has been assigned; "GroupName" and "Type" are
            // resolved on the MacroViewModel items.
            MacrosView.GroupDescriptions.Clear();
            switch (grouping)
            {
                case MacroGroupingEnum.Group:
                    MacrosView.GroupDescriptions.Add(new PropertyGroupDescription("GroupName"));
                    break;
                case MacroGroupingEnum.Type:
                    MacrosView.GroupDescriptions.Add(new PropertyGroupDescription("Type"));
                    break;
                default:
                    break;
            }
        }
        private Boolean CanAddMacro(MacroTypeViewModel obj)
        {
            // The command is always executable; AddMacro checks its argument itself.
            return true;
        }
        /// <summary>
        /// Creates the macro synchronously through the business layer for the current Group, then
        /// does the list and ribbon work on the window dispatcher.
        /// </summary>
        public void AddMacro(MacroTypeViewModel value)
        {
            try
            {
                if (value.IsNull()) return;
                MacroBl macroBl = new MacroBl();
                var newMacro = macroBl.CreateMacro(value.MacroType, this.Group, "");
                if (newMacro.IsNull()) return;
                // Unlike loaded macros, this view model is given no AvailableGroups list.
                MacroViewModel newMacroViewModel = new MacroViewModel() { Macro = newMacro };
                // Without an attached window the macro is still created, but neither the ribbon
                // nor the list is updated.
                if (Window?.Dispatcher != null)
                    Window.Dispatcher.BeginInvoke(new Action(() =>
                    {
                        // The reload runs in the background; when it finishes, the Macros setter
                        // replaces this list, including the item added below, with the freshly
                        // loaded one and selects its first macro.
                        this.InitializeMacros();
                        AddMacroToRibbon(newMacro);
                        // Macros is still null if no load has completed yet; creating it through
                        // the setter also builds MacrosView, which MoveCurrentTo below needs.
                        if (Macros == null)
                            Macros = new ObservableCollection<MacroViewModel>();
                        Macros.Add(newMacroViewModel);
                        MacrosView.MoveCurrentTo(newMacroViewModel);
                    }));
            }
            catch (Exception e1)
            {
                Globals.AppInfo.Message.Show(e1);
            }
        }
        private void AddMacroToRibbon(Macro newMacro)
        {
            try
            {
                ManagerRibbonBl bl = new ManagerRibbonBl();
                // Failures are only shown here, so the caller goes on to add the macro to the list
                // even if the ribbon step fails.
                bl.AddMacro(newMacro, this.Group);
            }
            catch (Exception e1)
            {
                Globals.AppInfo.Message.Show(e1);
            }
        }

        public void Dispose()
        {
            try
            {

            }
            catch (Exception e1)
            {
                Globals.AppInfo.Message.Show(e1);
            }
        }

    }
}
