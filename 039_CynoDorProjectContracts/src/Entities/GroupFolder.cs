namespace CynoDor.Project.Contracts.Entities
{
    using System.Collections.Generic;
    using System.CodeDom.Compiler;

    [GeneratedCode("EF.Reverse.POCO.Generator", "2.37.4.0")]
public class GroupFolder : System.ComponentModel.INotifyPropertyChanged
{
    public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;

    [GeneratedCode("PropertyChanged.Fody", "4.0.0.0")]
    [System.Diagnostics.DebuggerNonUserCode]
    protected void RaisePropertyChanged(System.ComponentModel.PropertyChangedEventArgs eventArgs)
    {
        var propertyChanged = PropertyChanged;
        if (propertyChanged != null)
        {
propertyChanged(this, eventArgs);
        }
    }    System.Guid groupFolder_Id = System.Guid.NewGuid();
            public System.Guid Id
            {
                get
                {
                    return this.groupFolder_Id;
                }
                set
                {
    var raisePropertyChanged = System.Collections.Generic.EqualityComparer<System.Guid>.Default.Equals(this.groupFolder_Id, value) == false;
            if (raisePropertyChanged)
{
    this.groupFolder_Id = value;
}
if (raisePropertyChanged) {
                this.RaisePropertyChanged(Fields.Id);
}                
                }
            }

        System.Nullable<System.Guid> parentId_;
        public System.Nullable<System.Guid> ParentId 
        {
            get
            {
                return this.parentId_;
            }
            set 
            { 
                if (System.Nullable.Equals(this.ParentId, value)) 
                    return; 
                this.parentId_ = value; 
                this.RaisePropertyChanged(Fields.ParentId); 
            }            
        }

        string name_;
        public string Name 
        {
            get
            {
                return this.name_;
            }
            set 
            { 
                if (System.String.Equals(this.name_, value, System.StringComparison.Ordinal)) 
                    return; 
                this.name_ = value; 
                this.RaisePropertyChanged(Fields.Name); 
            }            
        }

        int order_ = -1;
        public int Order 
        {
            get
            {
                return this.order_;
            }
            set 
            { 
                if (this.order_ == value) 
                    return; 
                this.order_ = value; 
                this.RaisePropertyChanged(Fields.Order); 
            }            
        }

        ICollection<Group> groups_ = new List<Group>();
        public virtual ICollection<Group> Groups 
        {
            get
            {
                return this.groups_;
            }
        }

        ICollection<GroupFolder> groupFolders_ = new List<GroupFolder>();
        public virtual ICollection<GroupFolder> GroupFolders 
        {
            get
            {
                return this.groupFolders_;
            }
        }

        ICollection<GroupFolderMetaData> groupFolderMetaDatas_ = new List<GroupFolderMetaData>();
        public virtual ICollection<GroupFolderMetaData> GroupFolderMetaDatas 
        {
            get
            {
                return this.groupFolderMetaDatas_;
            }
        }

        GroupFolder parent_;
        public virtual GroupFolder Parent 
        {
            get
            {
                return this.parent_;
            }
            set 
            { 
                if (object.Equals(this.parent_, value)) 
                    return; 
                this.parent_ = value; 
                this.RaisePropertyChanged(Fields.Parent); 
            }            
        }


}    
}
