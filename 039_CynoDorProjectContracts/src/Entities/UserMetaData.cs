namespace CynoDor.Project.Contracts.Entities
{
    // UserMetaData
    [System.CodeDom.Compiler.GeneratedCodeAttribute("EF.Reverse.POCO.Generator", "2.37.4.0")]
    public partial class UserMetaData: System.ComponentModel.INotifyPropertyChanged
    {
        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
    
        global::System.Guid _id = global::System.Guid.NewGuid();

        public global::System.Guid Id
        {
            get { return _id; }
            set
            {
                if (Id != value)
                {
                    _id = value;
                    OnPropertyChanged();
                }
            }
        }

        global::System.Guid _userId;

        public global::System.Guid UserId
        {
            get   { return _userId; }
            set
            {
                if (UserId != value)
                {
                    _userId = value;
                    OnPropertyChanged();
                }
            }
        }

        string _category;

        public string Category
        {
            get   { return _category; }
            set
            {
                if (!string.Equals(Category, value))
                {
                    _category = value;
                    OnPropertyChanged();
                }
            }
        }

        string _key;

        public string Key
        {
            get   { return _key; }
            set
            {
                if (!string.Equals(Key, value))
                {
                    _key = value;
                    OnPropertyChanged();
                }
            }
        }

        string _value;

        public string Value
        {
            get   { return _value; }
            set
            {
                if (!string.Equals(Value, value))
                {
                    _value = value;
                    OnPropertyChanged();
                }
            }
        }

        string _description;

        public string Description
        {
            get   { return _description; }
            set
            {
                if (!string.Equals(Description, value))
                {
                    _description = value;
                    OnPropertyChanged();
                }
            }
        }

        User _user;

        public virtual User User
        {
            get   { return _user; }
            set
            {
                if (!object.Equals(User, value))
                {
                    _user = value;
                    OnPropertyChanged();
                }
            }
        }

        
        public UserMetaData()
        {
            OnCreated();
        }
        // Partial Methods

        partial void OnCreated();

        private void OnPropertyChanged([System.Runtime.CompilerServices.CallerMemberName] string propertyName = null)
        {
            OnPropertyChanged(new System.ComponentModel.PropertyChangedEventArgs(propertyName));
        }

        protected void OnPropertyChanged(System.ComponentModel.PropertyChangedEventArgs eventArgs)
        {
            var handler = PropertyChanged;
            if (handler != null)
            {
                handler(this, eventArgs);
            }
        }
    }
}
