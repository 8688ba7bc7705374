using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using CynoDor.Project.Management.Shared;
using CynoDor.Project.ManagementData;
using CynoDor.Project2;
using CynoDor.RibbonSDK.ViewModel;
using MapInfo.Types;

namespace CynoDor.AddIn.ViewModels
{
    /// <summary>
    /// Pane "Datengruppen": the user's groups under their folders, the loaded ones checked.
    /// "Anwenden" (ApplyChanges) closes the groups unchecked since and loads the ones checked.
    /// </summary>
    public class GroupSwitcherViewModel : ViewModelMain
    {
        public CynoDorAddIn AddIn { get; }

        /// <summary>Folders (top level) with their groups.</summary>
        public ObservableCollection<GroupSwitcherItem> Items { get; } = new ObservableCollection<GroupSwitcherItem>();

        public GroupSwitcherViewModel(IMapInfoPro mapInfoApplication, CynoDorAddIn addIn) : base(mapInfoApplication)
        {
            AddIn = addIn;
        }

        /// <summary>Reads the user's groups again and checks the loaded ones.</summary>
        public void RefreshControls()
        {
            Items.Clear();
            var user = Globals.AppInfo.User;
            if (user == null) return;
            using (var store = Globals.Info.ProjektManagementDataStore)
            {
                var groups = new GroupAndFolderBL(store).GetGroups(user).ToList();
                foreach (var folder in groups.GroupBy(g => g.GroupFolder?.Name ?? string.Empty).OrderBy(f => f.Key))
                {
                    var folderItem = new GroupSwitcherItem { Name = folder.Key };
                    foreach (var group in folder.OrderBy(g => g.DisplayName))
                        folderItem.Children.Add(new GroupSwitcherItem { Name = group.DisplayName, Group = group });
                    Items.Add(folderItem);
                }
            }
            RefreshGroups(Globals.AppInfo.Groups);
        }

        /// <summary>Checks exactly the given (loaded) groups.</summary>
        public void RefreshGroups(List<Group> groups)
        {
            var ids = new HashSet<System.Guid>((groups ?? new List<Group>()).Select(g => g.GroupID));
            foreach (var item in Items.SelectMany(f => f.Children))
                item.IsChecked = ids.Contains(item.Group.GroupID);
        }

        /// <summary>"Anwenden": unloads the unchecked loaded groups, loads the newly checked ones.</summary>
        public void ApplyChanges()
        {
            var loaded = Globals.AppInfo.Groups ?? new List<Group>();
            var items = Items.SelectMany(f => f.Children).ToList();
            var checkedIds = new HashSet<System.Guid>(items.Where(i => i.IsChecked).Select(i => i.Group.GroupID));
            var loadedIds = new HashSet<System.Guid>(loaded.Select(g => g.GroupID));

            var toUnload = loaded.Where(g => !checkedIds.Contains(g.GroupID)).ToList();
            var toLoad = items.Where(i => i.IsChecked && !loadedIds.Contains(i.Group.GroupID)).Select(i => i.Group).ToList();

            var managementBl = new ManagementBL(loaded);
            if (toUnload.Count > 0) managementBl.UnloadGroups(toUnload);
            var failed = toLoad.Count > 0 ? managementBl.LoadGroup(ref toLoad, true).ToList() : new List<Group>();

            Globals.AppInfo.Groups = loaded.Except(toUnload).Concat(toLoad.Except(failed)).ToList();
            RefreshGroups(Globals.AppInfo.Groups);
        }
    }

    /// <summary>A folder or a group in the switcher's tree.</summary>
    public class GroupSwitcherItem : System.ComponentModel.INotifyPropertyChanged
    {
        private bool _isChecked;
        public string Name { get; set; }
        public Group Group { get; set; }
        public ObservableCollection<GroupSwitcherItem> Children { get; } = new ObservableCollection<GroupSwitcherItem>();

        public bool IsChecked
        {
            get => _isChecked;
            set
            {
                _isChecked = value;
                PropertyChanged?.Invoke(this, new System.ComponentModel.PropertyChangedEventArgs(nameof(IsChecked)));
            }
        }

        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
        public override string ToString() => Name;
    }
}
