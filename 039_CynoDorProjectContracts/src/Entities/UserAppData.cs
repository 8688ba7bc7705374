using System;
using System.ComponentModel;
using PropertyChanged;

namespace CynoDor.Project.Contracts.Entities
{
    [System.CodeDom.Compiler.GeneratedCode("EF.Reverse.POCO.Generator", "2.37.4.0")]
    public class UserAppData : INotifyPropertyChanged
    {
        [SuppressPropertyChangedWarnings]
        public event PropertyChangedEventHandler PropertyChanged;
    
        private System.Guid _id = System.Guid.NewGuid();
        public System.Guid Id
        {
            get { return _id; }
            set { if (_id == value) return; _id = value; OnPropertyChanged(Utils.Args.Id); }
        }
    
        private System.Guid _userId;
        public System.Guid UserId
        {
            get { return _userId; }
            set { if (_userId == value) return; _userId = value; OnPropertyChanged(Utils.Args.UserId); }
        }
    
        private string _application;
        public string Application
        {
            get { return _application; }
            set { if (string.Equals(_application, value, StringComparison.Ordinal)) return; _application = value; OnPropertyChanged(Utils.Args.Application); }
        }
    
        private string _key;
        public string Key
        {
            get { return _key; }
            set { if (string.Equals(_key, value, StringComparison.Ordinal)) return; _key = value; OnPropertyChanged(Utils.Args.Key); }
        }
    
        private string _value;
        public string Value
        {
            get { return _value; }
            set { if (string.Equals(_value, value, StringComparison.Ordinal)) return; _value = value; OnPropertyChanged(Utils.Args.Value); }
        }
    
    
        private User _user;
        public virtual User User
        {
            get { return _user; }
            set { if (Equals(_user, value)) return; _user = value; OnPropertyChanged(Utils.Args.User); }
        }
    
        public UserAppData()
        {
        }

        protected void OnPropertyChanged(PropertyChangedEventArgs eventArgs)
        {
            var handler = PropertyChanged;
            if (handler != null) handler(this, eventArgs);
        }
    }
}
