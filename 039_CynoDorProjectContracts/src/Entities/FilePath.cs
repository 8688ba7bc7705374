#pragma warning disable 1591

namespace CynoDor.Project.Contracts.Entities
{
    // FilePath
    [System.CodeDom.Compiler.GeneratedCodeAttribute("EF.Reverse.POCO.Generator", "2.37.4.0")]
    public class FilePath : System.ComponentModel.INotifyPropertyChanged
    {
        private System.Guid _id = System.Guid.NewGuid();
        private string _name;
        private string _networkPath;
        private string _localPath;
        private string _description;
        private string _createdBy;
        private System.Nullable<System.DateTime> _createdDate;
        private string _changedBy;
        private System.Nullable<System.DateTime> _changedDate;
    
        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
    
        public System.Guid Id
        {
            get { return _id; }
            set { if (_id != value) { _id = value; OnPropertyChanged(new System.ComponentModel.PropertyChangedEventArgs(nameof(Id))); } }
        }
   
        public string Name
        {
            get { return _name; }
            set { if (!string.Equals(_name,value,System.StringComparison.Ordinal)) { _name = value; OnPropertyChanged(new System.ComponentModel.PropertyChangedEventArgs(nameof(Name))); } }
        }
   
        public string NetworkPath
        {
            get { return _networkPath; }
            set { if (!string.Equals(_networkPath,value,System.StringComparison.Ordinal)) { _networkPath = value; OnPropertyChanged(new System.ComponentModel.PropertyChangedEventArgs(nameof(NetworkPath))); } }
        }
   
        public string LocalPath
        {
            get { return _localPath; }
            set { if (!string.Equals(_localPath,value,System.StringComparison.Ordinal)) { _localPath = value; OnPropertyChanged(new System.ComponentModel.PropertyChangedEventArgs(nameof(LocalPath))); } }
        }
   
        public string Description
        {
            get { return _description; }
            set { if (!string.Equals(_description,value,System.StringComparison.Ordinal)) { _description = value; OnPropertyChanged(new System.ComponentModel.PropertyChangedEventArgs(nameof(Description))); } }
        }
   
        public string CreatedBy
        {
            get { return _createdBy; }
            private set { if (!string.Equals(_createdBy,value,System.StringComparison.Ordinal)) { _createdBy = value; OnPropertyChanged(new System.ComponentModel.PropertyChangedEventArgs(nameof(CreatedBy))); } }
        }
   
        public System.Nullable<System.DateTime> CreatedDate
        {
            get { return _createdDate; }
            private set { if (CreatedDate != value) { _createdDate = value; OnPropertyChanged(new System.ComponentModel.PropertyChangedEventArgs(nameof(CreatedDate))); } }
        }
   
        public string ChangedBy
        {
            get { return _changedBy; }
            private set { if (!string.Equals(_changedBy,value,System.StringComparison.Ordinal)) { _changedBy = value; OnPropertyChanged(new System.ComponentModel.PropertyChangedEventArgs(nameof(ChangedBy))); } }
        }
   
        public System.Nullable<System.DateTime> ChangedDate
        {
            get { return _changedDate; }
            private set { if (ChangedDate != value) { _changedDate = value; OnPropertyChanged(new System.ComponentModel.PropertyChangedEventArgs(nameof(ChangedDate))); } }
        }
   
        // Reverse navigation
    
        /// <summary>
        /// Child Groups where [Group].[FilePathId] point to this entity
        /// </summary>
        public virtual System.Collections.Generic.ICollection<Group> Groups { get; }

        /// <summary>
        /// Child Macros where [Macro].[FilePathId] point to this entity
        /// </summary>
        public virtual System.Collections.Generic.ICollection<Macro> Macros { get; }

        /// <summary>
        /// Child Tables where [Table].[DatabasePathId] point to this entity
        /// </summary>
        public virtual System.Collections.Generic.ICollection<Table> Tables { get; }

        public string GetFullName(string fileName)
        {
            var fullPath = NetworkPath != null ? System.IO.Path.Combine(NetworkPath, fileName) : null;
            if (!System.IO.File.Exists(fullPath) && LocalPath != null)
            {
                fullPath = System.IO.Path.Combine(LocalPath, fileName);
            }
            return !System.IO.File.Exists(fullPath) ? fileName : fullPath;
        }
        public FilePath()
        {
            Groups = new System.Collections.Generic.List<Group>();
            Macros = new System.Collections.Generic.List<Macro>();
            Tables = new System.Collections.Generic.List<Table>();
        }
    
        [System.Diagnostics.DebuggerNonUserCode, System.CodeDom.Compiler.GeneratedCodeAttribute("PropertyChanged.Fody", "4.0.0.0")]
        protected void OnPropertyChanged(System.ComponentModel.PropertyChangedEventArgs eventArgs)
        {
            var propertyChanged = PropertyChanged;
            if (propertyChanged != null)
                propertyChanged(this, eventArgs);
        }
    }
}
#pragma warning restore 1591
