#pragma warning disable 1591

namespace CynoDor.Project.Contracts.Entities
{
    // CynoDorMetaData
    [System.CodeDom.Compiler.GeneratedCodeAttribute("EF.Reverse.POCO.Generator", "2.37.4.0")]
    public class CynoDorMetaData : System.ComponentModel.INotifyPropertyChanged
    {
        private System.Guid _id = System.Guid.NewGuid();
        private string _key;
        private string _value;
    
        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
    
        public System.Guid Id
        {
            get { return _id; }
            set { if (_id != value) { _id = value; OnPropertyChanged(new System.ComponentModel.PropertyChangedEventArgs(nameof(Id))); } }
        }
   
        public string Key
        {
            get { return _key; }
            set { if (!string.Equals(_key,value,System.StringComparison.Ordinal)) { _key = value; OnPropertyChanged(new System.ComponentModel.PropertyChangedEventArgs(nameof(Key))); } }
        }
   
        public string Value
        {
            get { return _value; }
            set { if (!string.Equals(_value,value,System.StringComparison.Ordinal)) { _value = value; OnPropertyChanged(new System.ComponentModel.PropertyChangedEventArgs(nameof(Value))); } }
        }

        public CynoDorMetaData()
        {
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
