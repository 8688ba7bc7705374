using System;
using System.ComponentModel;
using PropertyChanged;

namespace CynoDor.Project.Contracts.Entities
{
    [System.CodeDom.Compiler.GeneratedCode("EF.Reverse.POCO.Generator", "2.37.4.0")]
    public class UserAddressDataConfig : INotifyPropertyChanged
    {
        [SuppressPropertyChangedWarnings]
        public event PropertyChangedEventHandler PropertyChanged;
    
        private System.Guid _id = System.Guid.NewGuid();
        public System.Guid Id
        {
            get { return _id; }
            set { if (_id == value) return; _id = value; OnPropertyChanged(Utils.Args.Id); }
        }
    
        private int _addressId;
        public int AddressId
        {
            get { return _addressId; }
            set { if (_addressId == value) return; _addressId = value; OnPropertyChanged(Utils.Args.AddressId); }
        }
    
        private string _name;
        public string Name
        {
            get { return _name; }
            set { if (string.Equals(_name, value, StringComparison.Ordinal)) return; _name = value; OnPropertyChanged(Utils.Args.Name); }
        }
    
        private bool _default;
        public bool Default
        {
            get { return _default; }
            set { if (_default == value) return; _default = value; OnPropertyChanged(Utils.Args.Default); }
        }
    
    
    
        public UserAddressDataConfig()
        {
        }

        protected void OnPropertyChanged(PropertyChangedEventArgs eventArgs)
        {
            var handler = PropertyChanged;
            if (handler != null) handler(this, eventArgs);
        }
    }
}
