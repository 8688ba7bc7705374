namespace CynoDor.Project.Contracts.Entities
{
    // UserInterface
    [System.CodeDom.Compiler.GeneratedCodeAttribute("EF.Reverse.POCO.Generator", "2.37.4.0")]
    public partial class UserInterface: System.ComponentModel.INotifyPropertyChanged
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

        string _name;

        public string Name
        {
            get   { return _name; }
            set
            {
                if (!string.Equals(Name, value))
                {
                    _name = value;
                    OnPropertyChanged();
                }
            }
        }

        string _controlName;

        public string ControlName
        {
            get   { return _controlName; }
            set
            {
                if (!string.Equals(ControlName, value))
                {
                    _controlName = value;
                    OnPropertyChanged();
                }
            }
        }

        string _parentControlName;

        public string ParentControlName
        {
            get   { return _parentControlName; }
            set
            {
                if (!string.Equals(ParentControlName, value))
                {
                    _parentControlName = value;
                    OnPropertyChanged();
                }
            }
        }

        string _application;

        public string Application
        {
            get   { return _application; }
            set
            {
                if (!string.Equals(Application, value))
                {
                    _application = value;
                    OnPropertyChanged();
                }
            }
        }

        string _text;

        public string Text
        {
            get   { return _text; }
            set
            {
                if (!string.Equals(Text, value))
                {
                    _text = value;
                    OnPropertyChanged();
                }
            }
        }


        public UserInterface()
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
