#pragma warning disable 1591

using System.Linq;

namespace CynoDor.Project.Contracts.Entities
{
    // Group
    [System.CodeDom.Compiler.GeneratedCodeAttribute("EF.Reverse.POCO.Generator", "2.37.4.0")]
    public class Group : System.ComponentModel.INotifyPropertyChanged
    {
        private System.Guid _id = System.Guid.NewGuid();
        private System.Nullable<System.Guid> _filePathId;
        private System.Nullable<System.Guid> _groupFolderId;
        private string _name;
        private string _alias;
        private string _applicationFileName;
        private string _configFileName;
        private int _order;
        private System.Nullable<System.DateTime> _lastOpened;
        private string _createdBy;
        private System.Nullable<System.DateTime> _createdDate;
        private string _changedBy;
        private System.Nullable<System.DateTime> _changedDate;
        private FilePath _filePath;
        private GroupFolder _groupFolder;
        private CynoDor.Project.Contracts.Enums.AccessRightType _accessRight;
        private bool _isReadOnly;
    
        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
    
        public virtual System.Guid Id
        {
            get { return _id; }
            set { if (_id != value) { _id = value; OnPropertyChanged(new System.ComponentModel.PropertyChangedEventArgs(nameof(Id))); } }
        }
   
        public virtual System.Nullable<System.Guid> FilePathId
        {
            get { return _filePathId; }
        }
   
        public virtual System.Nullable<System.Guid> GroupFolderId
        {
            get { return _groupFolderId; }
        }
   
        public virtual string Name
        {
            get { return _name; }
            set { if (!string.Equals(_name,value,System.StringComparison.Ordinal)) { _name = value; OnPropertyChanged(new System.ComponentModel.PropertyChangedEventArgs(nameof(DisplayName)));
    OnPropertyChanged(new System.ComponentModel.PropertyChangedEventArgs(nameof(IsGlobal)));
    OnPropertyChanged(new System.ComponentModel.PropertyChangedEventArgs(nameof(Name))); } }
        }
   
        public virtual string Alias
        {
            get { return _alias; }
            set { if (!string.Equals(_alias,value,System.StringComparison.Ordinal)) { _alias = value; OnPropertyChanged(new System.ComponentModel.PropertyChangedEventArgs(nameof(DisplayName)));
    OnPropertyChanged(new System.ComponentModel.PropertyChangedEventArgs(nameof(Alias))); } }
        }
   
        public virtual string ApplicationFileName
        {
            get { return _applicationFileName; }
            set { if (!string.Equals(_applicationFileName,value,System.StringComparison.Ordinal)) { _applicationFileName = value; OnPropertyChanged(new System.ComponentModel.PropertyChangedEventArgs(nameof(ApplicationFileName))); } }
        }
   
        public virtual string ConfigFileName
        {
            get { return _configFileName; }
            set { if (!string.Equals(_configFileName,value,System.StringComparison.Ordinal)) { _configFileName = value; OnPropertyChanged(new System.ComponentModel.PropertyChangedEventArgs(nameof(ConfigFileName))); } }
        }
   
        public virtual int Order
        {
            get { return _order; }
            set { if (_order != value) { _order = value; OnPropertyChanged(new System.ComponentModel.PropertyChangedEventArgs(nameof(Order))); } }
        }
   
        public virtual System.Nullable<System.DateTime> LastOpened
        {
            get { return _lastOpened; }
        }
   
        public virtual string CreatedBy
        {
            get { return _createdBy; }
            private set { if (!string.Equals(_createdBy,value,System.StringComparison.Ordinal)) { _createdBy = value; OnPropertyChanged(new System.ComponentModel.PropertyChangedEventArgs(nameof(CreatedBy))); } }
        }
   
        public virtual System.Nullable<System.DateTime> CreatedDate
        {
            get { return _createdDate; }
        }
   
        public virtual string ChangedBy
        {
            get { return _changedBy; }
            private set { if (!string.Equals(_changedBy,value,System.StringComparison.Ordinal)) { _changedBy = value; OnPropertyChanged(new System.ComponentModel.PropertyChangedEventArgs(nameof(ChangedBy))); } }
        }
   
        public virtual System.Nullable<System.DateTime> ChangedDate
        {
            get { return _changedDate; }
        }
   
        // Reverse navigation
    
        /// <summary>
        /// Child GroupCollections where [GroupCollection].[GroupId] point to this entity
        /// </summary>
        public virtual System.Collections.Generic.ICollection<GroupCollection> GroupCollections { get; }

        /// <summary>
        /// Child GroupMetaDatas where [GroupMetaData].[GroupId] point to this entity
        /// </summary>
        public virtual System.Collections.Generic.ICollection<GroupMetaData> GroupMetaDatas { get; }

        /// <summary>
        /// Child GroupUsers where [GroupUser].[GroupId] point to this entity
        /// </summary>
        public virtual System.Collections.Generic.ICollection<GroupUser> GroupUsers { get; }

        /// <summary>
        /// Child GroupUserGroups where [GroupUserGroup].[GroupId] point to this entity
        /// </summary>
        public virtual System.Collections.Generic.ICollection<GroupUserGroup> GroupUserGroups { get; }

        /// <summary>
        /// Child Macros where [Macro].[GroupID] point to this entity
        /// </summary>
        public virtual System.Collections.Generic.ICollection<Macro> Macros { get; }

        /// <summary>
        /// Child StaticLabels where [StaticLabel].[GroupId] point to this entity
        /// </summary>
        public virtual System.Collections.Generic.ICollection<StaticLabel> StaticLabels { get; }

        /// <summary>
        /// Child Tables where [Table].[GroupId] point to this entity
        /// </summary>
        public virtual System.Collections.Generic.ICollection<Table> Tables { get; }

        // Foreign keys
    
        /// <summary>
        /// Parent FilePath pointed by [Group].([FilePathId])
        /// </summary>
        public virtual FilePath FilePath
        {
            get { return _filePath; }
            set { if (!object.Equals(_filePath, value)) { _filePath = value; OnPropertyChanged(new System.ComponentModel.PropertyChangedEventArgs(nameof(FilePath))); } }
        }

        /// <summary>
        /// Parent GroupFolder pointed by [Group].([GroupFolderId])
        /// </summary>
        public virtual GroupFolder GroupFolder
        {
            get { return _groupFolder; }
            set { if (!object.Equals(_groupFolder, value)) { _groupFolder = value; OnPropertyChanged(new System.ComponentModel.PropertyChangedEventArgs(nameof(GroupFolderName)));
    OnPropertyChanged(new System.ComponentModel.PropertyChangedEventArgs(nameof(GroupFolder))); } }
        }

        public override string ToString()
        {
            return Name;
        }
        [System.ComponentModel.DataAnnotations.Schema.NotMapped]
        public virtual bool IsReadOnly
        {
            get { return _isReadOnly; }
            set { if (_isReadOnly != value) { _isReadOnly = value; OnPropertyChanged(new System.ComponentModel.PropertyChangedEventArgs(nameof(IsReadOnly))); } }
        }

        [System.ComponentModel.DataAnnotations.Schema.NotMapped]
        public virtual CynoDor.Project.Contracts.Enums.AccessRightType AccessRight
        {
            get { return _accessRight; }
            set { if (_accessRight != value) { _accessRight = value; OnPropertyChanged(new System.ComponentModel.PropertyChangedEventArgs(nameof(AccessRight))); } }
        }

        [System.ComponentModel.DataAnnotations.Schema.NotMapped]
        public virtual string DisplayName
        {
            get { return !Alias.IsEmpty() ? Alias : Name; }
        }

        [System.ComponentModel.DataAnnotations.Schema.NotMapped]
        public bool IsGlobal
        {
            get { return Name.IsEqual("--Global--", true); }
        }

        [System.ComponentModel.DataAnnotations.Schema.NotMapped]
        public bool IsDatabase
        {
            get { return Tables.Any(t => t.DatabasePathId != null); }
        }

        [System.ComponentModel.DataAnnotations.Schema.NotMapped]
        public string GroupFolderName
        {
            get { return GroupFolderId.IsNotNull() ? GroupFolder.Name : ""; }
        }

        [System.ComponentModel.DataAnnotations.Schema.NotMapped]
        public string AutoCommit
        {
            get { return GetGroupMetaDataValue(CynoDor.Project.Contracts.Enums.GroupMetaDataKey.AutoCommit); }
        }

        [System.ComponentModel.DataAnnotations.Schema.NotMapped]
        public bool AccessLogging
        {
            get { return GetGroupMetaDataValue(CynoDor.Project.Contracts.Enums.GroupMetaDataKey.AccessLogging).ConvertTo<bool>(false); }
        }

        [System.ComponentModel.DataAnnotations.Schema.NotMapped]
        public System.Collections.Generic.IEnumerable<Table> SortedTables
        {
            get { return Tables.OrderBy(t => t.OrderGui).ThenBy(t => t.DisplayName).ToList(); }
        }

        [System.ComponentModel.DataAnnotations.Schema.NotMapped]
        public GroupUserSettings GroupUserSettings
        {
            get { return GroupUserSettings.Deserialize(GetGroupMetaDataValue(CynoDor.Project.Contracts.Enums.GroupMetaDataKey.OverridesGroupSetting)); }
        }


        [System.ComponentModel.DataAnnotations.Schema.NotMapped]
        public GroupMapSettings GroupMapSettings
        {
            get { return GroupMapSettings.Deserialize(GetGroupMetaDataValue(CynoDor.Project.Contracts.Enums.GroupMetaDataKey.MapSetting)); }
        }

        public string GetGroupMetaDataValue(CynoDor.Project.Contracts.Enums.GroupMetaDataKey key)
        {
            return GroupMetaDatas.FirstOrDefault(m => m.Key.IsEqual(key.GetEnumName(), true))?.Value;
        }


        public Group()
        {
            GroupCollections = new System.Collections.Generic.List<GroupCollection>();
            GroupMetaDatas = new System.Collections.Generic.List<GroupMetaData>();
            GroupUsers = new System.Collections.Generic.List<GroupUser>();
            GroupUserGroups = new System.Collections.Generic.List<GroupUserGroup>();
            Macros = new System.Collections.Generic.List<Macro>();
            StaticLabels = new System.Collections.Generic.List<StaticLabel>();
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
