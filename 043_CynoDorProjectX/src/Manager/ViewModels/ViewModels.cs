/*
 * Small view models for the macro manager: two wrappers that show enum descriptions, and
 * MacroViewModel, which wraps one Macro entity. MacroViewModel writes property edits and group
 * changes straight to the project data store, each in a fresh context, and records this in
 * HasChanged. The ribbon is told later: SaveMacro refreshes it when something changed, and
 * DeleteMacro removes the macro from it. The nested MacroIcon turns the stored icon text into a
 * pack URI, a file beside the assembly, or a per-type default image.
 */
using CynoDor.Project.ManagementData;
using CynoDor.Project.Management.Shared;
using CynoDor.ProjectX.ViewModels;
using System;
using System.Collections.ObjectModel;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows;
using System.Windows.Media;
using System.Windows.Media.Imaging;
using System.ComponentModel;
using System.Data.Entity.Core.Objects;

namespace CynoDor.ProjectX.Manager.ViewModels
{
    public class MacroTypeViewModel : BaseViewModel
    {
        public MacroTypeEnum MacroType { get; }
        public string Description { get; }

        public MacroTypeViewModel(MacroTypeEnum macroType)
        {
            MacroType = macroType;
            Description = macroType.GetEnumDescription();
        }

        /// <summary>
        /// Returning the description makes the value read well wherever the object is turned into
        /// text.
        /// </summary>
        public override string ToString() => Description;
    }

    public class MacroGroupingViewModel : BaseViewModel
    {
        public ManagerControlViewModel.MacroGroupingEnum MacroGroupingType { get; }
        public string Description { get; }

        public MacroGroupingViewModel(ManagerControlViewModel.MacroGroupingEnum grpType)
        {
            MacroGroupingType = grpType;
            Description = grpType.GetEnumDescription();
        }

        public override string ToString() => Description;
    }

    public class MacroViewModel : BaseViewModel
    {
        private Macro _Macro;
        /// <summary>
        /// Stands for a macro with no group link: a new instance on each call, named
        /// GlobalGroupName with an empty GUID, which the Group setter recognises by its name.
        /// </summary>
        public static Group GlobalGroup => new Group() { Name = GlobalGroupName, GroupID = Guid.Empty };
        public Macro Macro
        {
            get => _Macro;
            set
            {
                if (Equals(@_Macro, value)) return;
                // Every property derived from the entity is announced, then the entity is
                // subscribed so its own edits are saved through Macro_PropertyChanged.
                _Macro = value;
                OnPropertyChanged(nameof(Type));
                OnPropertyChanged(nameof(Group));
                OnPropertyChanged(nameof(GroupViewModel));
                OnPropertyChanged(nameof(GroupName));
                OnPropertyChanged(nameof(CanRefreshMacro));
                OnPropertyChanged(nameof(Icon));
                OnPropertyChanged(nameof(Macro));
                _Macro.PropertyChanged += Macro_PropertyChanged;
            }
        }

        /// <summary>
        /// Stores each changed entity property at once, passing its name to UpdateMacro, and sets
        /// HasChanged so the next SaveMacro refreshes the ribbon.
        /// </summary>
        private void Macro_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            using (var context = Globals.AppInfo.ProjektManagementDataStoreBL)
            {
                context.UpdateMacro(Macro, e.PropertyName);
                HasChanged = true;
            }
        }

        public string Type => Macro.MacroType.GetEnumDescription();
        public Group Group
        {
            get
            {
                // Only the first group link counts; with none, the macro is shown as belonging to
                // the global group.
                var result = Macro.GroupMacro.FirstOrDefault()?.Group ?? GlobalGroup;
                Console.WriteLine(
                    $@"{Macro.Name} {result.Name} {result.GroupID}");
                return result;
            }
            set
            {
                if (Equals(Group, value)) return;
                // Works on a freshly loaded copy of the macro in a new context rather than on the
                // bound entity, and loads its links before changing them.
                using (var context = Globals.AppInfo.ProjektManagementDataStoreBL)
                {
                    var macro = context.GetMacro(Macro.MacroID);
                    macro.GroupMacro.LazyLoad();
                    // Choosing the global group means removing every link: each link object is
                    // deleted from the store and the collection is cleared.
                    if (value.Name.IsEqual(GlobalGroupName))
                    {
                        macro.GroupMacro.ToList().ForEach(gm => context.DataStore.DeleteObject(gm));
                        macro.GroupMacro.Clear();

                    }
                    else
                    {
                        // Otherwise the first link is reused, or a new one with a fresh GUID is
                        // made, and it is pointed at the group loaded from the same context by its
                        // ID.
                        var gm = macro.GroupMacro.FirstOrDefault();
                        if (gm == null)
                        {
                            gm = GroupMacro.CreateGroupMacro(Guid.NewGuid());
                            gm.Macro = macro;
                        }
                        gm.Group = context.GetGroup(value.GroupID);
                    }

                    context.SaveChanges();
                    // Replacing Macro with the reloaded entity lets the getter see the new links
                    // and raises the notifications for the derived properties.
                    Macro = macro;
                    HasChanged = true;
                }
                OnPropertyChanged(nameof(GroupViewModel));
                OnPropertyChanged(nameof(GroupName));
                OnPropertyChanged(nameof(Group));
            }
        }

        private ObservableCollection<GroupViewModel> _availableGroups;
        public ObservableCollection<GroupViewModel> AvailableGroups
        {
            get => _availableGroups;
            set
            {
                if (Equals(@_availableGroups, value)) return;
                _availableGroups = value;
                OnPropertyChanged(nameof(AvailableGroups));
            }
        }

        public const string GlobalGroupName = "Global";

        public GroupViewModel GroupViewModel
        {
            // A new wrapper on every read, so each read reflects the current Group. The setter
            // writes through to Group, which stores the choice.
            get => new GroupViewModel(Group);
            set
            {
                if (Equals(this.GroupViewModel, value)) return;
                Group = value.Group;
                OnPropertyChanged(nameof(GroupViewModel));
            }
        }

        public string GroupName => Group?.DisplayName;

        /// <summary>
        /// Built anew on each read from the macro's current Icon text.
        /// </summary>
        public MacroIcon Icon => new MacroIcon(this.Macro);
        public class MacroIcon
        {
            public MacroIcon(Macro macro)
            {
                this.Macro = macro;
                this.Source = this.Macro.Icon;
                // Empty icon text falls back to the type's default pack URI, which then takes the
                // pack branch below.
                if (String.IsNullOrEmpty(this.Source)) this.Source = GetDefaultIcon().AbsoluteUri;
                if (this.Source.StartsWith("pack://application:"))
                {
                    var source = this.Source.Split(';');
                    this.Dll = source[0].Substring(23);
                    this.Name = source[1].Substring(10);
                }
                else if (this.Macro.Icon.IsNumeric())
                {
                    // Source is set here, and Dll and Name point GetUri at the bundled image.
                    this.Source = "/CynoDor.Management;component/Images/IconChooser/"+this.Macro.Icon+".png";
                    this.Dll = "CynoDor.Management";
                    this.Name = "Images/IconChooser/" + this.Macro.Icon + ".png";
                }
                else
                {
                    // Any other text is taken as a file name relative to the assembly folder, with
                    // no Dll.
                    this.Name = this.Macro.Icon;
                }
            }

            public Macro Macro { get; set; }
            public string Source { get; set; }
            public string Name { get; set; }
            public string Dll { get; set; }
            public ImageSource ImageSource => GetImageSource();

            private ImageSource GetImageSource()
            {
                try
                {
                    var uri = GetUri();
                    // Returns null when no URI could be built. A failure while creating the bitmap
                    // is written to the protocol and also gives null.
                    if (uri.IsNotNull()) return new BitmapImage(uri);
                }
                catch (Exception ex)
                {
                    Globals.InfoDev.Protocol.Write(new Exception($"Error getting Image for Macro {this.Macro?.MacroID.ToString().Highlight()}: ", ex));
                }

                return null;
            }

            private Uri GetUri()
            {
                Uri result;
                // Three cases: no name gives the default icon; a name without a Dll is looked up
                // as a file beside the calling assembly, falling back to the default icon when it
                // is missing; otherwise a pack URI is built from Dll and Name.
                if (String.IsNullOrEmpty(this.Name)) result = this.GetDefaultIcon();
                else if (String.IsNullOrEmpty(this.Dll))
                {
                    var filename = Path.Combine(Path.GetDirectoryName(Assembly.GetCallingAssembly().Location), this.Name);
                    result = File.Exists(filename) ? new Uri("file:" + filename) : this.GetDefaultIcon();
                }
                else
                {
                    try
                    {
                        result = new Uri("pack://application:,,,/" + this.Dll + ";component/" + this.Name, UriKind.RelativeOrAbsolute);
                    }
                    catch (Exception ex)
                    {
                        Globals.InfoDev.Protocol.Write(new Exception($"Error getting Image {this.Name.Highlight()} for Macro {this.Macro?.MacroID.ToString().Highlight()}: ", ex));
                        // A URI that cannot be built is logged and yields null, so GetImageSource
                        // returns no image.
                        return null;
                    }
                }

                return result;
            }

            private Uri GetDefaultIcon()
            {
                string path;

                // Filter and Extended share one image, and unlisted types get the same image as
                // Tool.
                switch (this.Macro.MacroType)
                {
                    case MacroTypeEnum.Tool:
                        path = @"Resources\Macro_2_32x32.png";
                        break;
                    case MacroTypeEnum.SQL:
                        path = @"Resources\sqlselect_32x32.png";
                        break;
                    case MacroTypeEnum.Filter:
                    case MacroTypeEnum.Extended:
                        path = @"Resources\Search32x32.png";
                        break;
                    case MacroTypeEnum.Extension:
                        path = @"Resources\Ansicht32x32.png";
                        break;
                    case MacroTypeEnum.Themeblock:
                        path = @"Resources\applystyles_32x32.png";
                        break;
                    case MacroTypeEnum.Theme:
                        path = @"Resources\Theme32x32.png";
                        break;
                    case MacroTypeEnum.Reset:
                        path = @"Resources\recoverwindows_32x32.png";
                        break;
                    case MacroTypeEnum.Assistent:
                        path = @"Resources\assistent_32x32.png";
                        break;
                    default:
                        path = @"Resources\Macro_2_32x32.png";
                        break;
                }

                // Resolved as a resource of the calling assembly, so a Theme macro gets that
                // assembly's Resources\Theme32x32.png.
                return new Uri(@"pack://application:,,,/" + Assembly.GetCallingAssembly().GetName().Name + ";component/" + path, UriKind.RelativeOrAbsolute);
            }
        }


        private bool _isEdit;
        public bool IsEdit
        {
            get => _isEdit;
            set
            {
                if (_isEdit == value) return;
                _isEdit = value;
                // Entering or leaving edit mode also changes CanSaveMacro, so that is announced
                // too.
                OnPropertyChanged(nameof(CanSaveMacro));
                OnPropertyChanged(nameof(IsEdit));
            }
        }

        private bool _isDeleted;
        public bool IsDeleted
        {
            get => _isDeleted;
            set
            {
                if (_isDeleted == value) return;
                _isDeleted = value;
                OnPropertyChanged(nameof(IsDeleted));
            }
        }

        public bool CanEditMacro => true;
        public void EditMacro()
        {
            Console.WriteLine(@"Edit Macro");
            IsEdit = true;
        }

        private bool _hasChanged;
        public bool HasChanged
        {
            get => _hasChanged;
            set
            {
                if (_hasChanged == value) return;
                _hasChanged = value;
                OnPropertyChanged(nameof(HasChanged));
            }
        }

        public bool CanSaveMacro => IsEdit;
        public void SaveMacro()
        {
            Console.WriteLine(@"Save Macro");
            // Leaves edit mode. The ribbon is refreshed only when an edit or group change was
            // stored since the last save, and the flag is then reset.
            IsEdit = false;

            if (HasChanged)
                RefreshRibbon();
            HasChanged = false;
        }

        private void RefreshRibbon()
        {
            try
            {
                Project2.ManagerRibbon.ManagerRibbonBl mr = new Project2.ManagerRibbon.ManagerRibbonBl();

                // IsDeleted decides between removing the macro from the ribbon and refreshing it
                // with its current group. Failures are written to the protocol, not shown.
                if (IsDeleted)
                    mr.RemoveMacro(this.Macro);
                else
                    mr.RefreshMacro(this.Macro, this.Group);
            }
            catch (Exception exc)
            {
                Globals.AppInfo.Protocol.Write(new Exception($"Error Refreshing Ribbon for Macro {this.Macro?.MacroID.ToString().Highlight()}: ", exc));
            }
        }

        /// <summary>
        /// Only theme, theme block and extension macros offer a refresh.
        /// </summary>
        public bool CanRefreshMacro => this.Macro.MacroType == MacroTypeEnum.Theme ||
                                       this.Macro.MacroType == MacroTypeEnum.Themeblock ||
                                       this.Macro.MacroType == MacroTypeEnum.Extension;

        public void RefreshMacro()
        {
            Console.WriteLine(@"Refresh Macro");
            var bl = new MacroBl();
            bl.RefreshMacro(this.Macro);
        }

        public bool CanDeleteMacro => true;
        public void DeleteMacro()
        {
            try
            {
                // Nothing is deleted unless the user answers Yes.
                if (Helper.MessageBoxYesNo($@"Möchten Sie das selektierte Element {Macro.Name.Highlight()} wirklich löschen?",
                 "Warnung", CynoDor.SharedUI.Windows.TaskDialog.TaskDialogIcon.IconHand) != MessageBoxResult.Yes) return;
                using (var context = Globals.AppInfo.ProjektManagementDataStoreBL)
                {
                    context.DeleteMacro(this.Macro.MacroID, true);
                    context.SaveChanges();
                    // IsDeleted must be set before RefreshRibbon so that the ribbon entry is
                    // removed instead of refreshed.
                    IsDeleted = true;
                    RefreshRibbon();
                }
            }
            catch (Exception exc)
            {
                Globals.InfoDev.Message.Show(exc);
            }
        }
    }
}
