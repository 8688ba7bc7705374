using System;
using System.Collections.Generic;
using System.ComponentModel;
using PropertyChanged;

namespace CynoDor.Project.Contracts.Entities
{
    [System.CodeDom.Compiler.GeneratedCode("EF.Reverse.POCO.Generator", "2.37.4.0")]
    public class UserGroup : INotifyPropertyChanged
    {
        [SuppressPropertyChangedWarnings]
        public event PropertyChangedEventHandler PropertyChanged;
    
        private System.Guid _id = System.Guid.NewGuid();
        public System.Guid Id
        {
            get { return _id; }
            set { if (_id == value) return; _id = value; OnPropertyChanged(Utils.Args.Id); }
        }
    
        private string _name;
        public string Name
        {
            get { return _name; }
            set { if (string.Equals(_name, value, StringComparison.Ordinal)) return; _name = value; OnPropertyChanged(Utils.Args.Name); }
        }
    
        private string _description;
        public string Description
        {
            get { return _description; }
            set { if (string.Equals(_description, value, StringComparison.Ordinal)) return; _description = value; OnPropertyChanged(Utils.Args.Description); }
        }
    
    
    
        private ICollection<GroupCollection> _groupCollections = new List<GroupCollection>();
        public virtual ICollection<GroupCollection> GroupCollections
        {
            get { return _groupCollections; }
        }
    
        private ICollection<GroupUserGroup> _groupUserGroups = new List<GroupUserGroup>();
        public virtual ICollection<GroupUserGroup> GroupUserGroups
        {
            get { return _groupUserGroups; }
        }
    
        private ICollection<MacroUserGroup> _macroUserGroups = new List<MacroUserGroup>();
        public virtual ICollection<MacroUserGroup> MacroUserGroups
        {
            get { return _macroUserGroups; }
        }
    
        private ICollection<MultiEditorUserGroup> _multiEditorUserGroups = new List<MultiEditorUserGroup>();
        public virtual ICollection<MultiEditorUserGroup> MultiEditorUserGroups
        {
            get { return _multiEditorUserGroups; }
        }
    
        private ICollection<User> _users = new List<User>();
        public virtual ICollection<User> Users
        {
            get { return _users; }
        }
    
        public UserGroup()
        {
        }

        protected void OnPropertyChanged(PropertyChangedEventArgs eventArgs)
        {
            var handler = PropertyChanged;
            if (handler != null) handler(this, eventArgs);
        }
    }
}
