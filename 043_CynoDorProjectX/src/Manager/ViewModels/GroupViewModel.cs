/*
 * Wraps a Group for display, using MacroViewModel.GlobalGroup when none is given. Equality and
 * hashing go by group id, and sorting goes by display name; Equals also accepts a plain string,
 * which it matches against the display name.
 */
using System;
using CynoDor.Data;
using CynoDor.Project.ManagementData;
using CynoDor.ProjectX.ViewModels;
namespace CynoDor.ProjectX.Manager.ViewModels
{
    public class GroupViewModel : BaseViewModel, IComparable<GroupViewModel>, IComparable
    {
        public Group Group { get; }
        public string DisplayName { get; }
        public Guid GroupId { get; }
        public GroupViewModel(Group group)
        {
            if (group == null) group = MacroViewModel.GlobalGroup;
            Group = group;
            GroupId = @group.GroupID;
            // The group named "Global" keeps its name, and any other group shows its DisplayName
            // after "Gruppe ", so DisplayName "A" gives "Gruppe A".
            DisplayName = @group.Name == "Global" ? @group.Name : $"Gruppe {@group.DisplayName}";
        }
        public override string ToString()
        { return DisplayName; }
        public bool Equals(GroupViewModel @group)
        {
            if(group == null) return false;
            if (this == group) return true;
            return @group.GroupId == GroupId;
        }
        public bool Equals(string displayName)
        { return displayName == DisplayName; }
        public override bool Equals(object obj)
        {
            // A string is compared with DisplayName, not with the id.
            if (obj is string)
                return Equals(Convert.ToString(obj));
            var objectModel = obj as GroupViewModel;
            if (objectModel.IsNotNull())
                return Equals(objectModel);
            return false;
        }
        public override int GetHashCode()
        { return GroupId.GetHashCode(); }
        /// <summary>
        /// Ordinal comparison sorts by character code, so "Gruppe B" comes before "Gruppe a".
        /// </summary>
        public int CompareTo(GroupViewModel grp)
        { return string.Compare(DisplayName, grp.DisplayName, StringComparison.Ordinal); }
        /// <summary>
        /// Uses obj.ToString(), so a GroupViewModel argument compares by its DisplayName.
        /// </summary>
        public int CompareTo(object obj)
        { return string.Compare(DisplayName, obj.ToString(), StringComparison.Ordinal); }
    }
}
