#pragma warning disable 1591

namespace CynoDor.Project.Contracts.Entities
{
    // Debug
    [System.CodeDom.Compiler.GeneratedCodeAttribute("EF.Reverse.POCO.Generator", "2.37.4.0")]
    public class Debug : System.ComponentModel.INotifyPropertyChanged
    {
        private int _id;
        private string _category;
        private string _text;
        private string _instanceId;
        private string _hostName;
        private string _userName;
        private System.Nullable<System.DateTime> _date = System.DateTime.Now;
    
        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
    
        public int Id
        {
            get { return _id; }
            set { if (_id != value) { _id = value; OnPropertyChanged(new System.ComponentModel.PropertyChangedEventArgs(nameof(Id))); } }
        }
   
        public string Category
        {
            get { return _category; }
            set { if (!string.Equals(_category,value,System.StringComparison.Ordinal)) { _category = value; OnPropertyChanged(new System.ComponentModel.PropertyChangedEventArgs(nameof(Category))); } }
        }
   
        public string Text
        {
            get { return _text; }
            set { if (!string.Equals(_text,value,System.StringComparison.Ordinal)) { _text = value; OnPropertyChanged(new System.ComponentModel.PropertyChangedEventArgs(nameof(Text))); } }
        }
   
        public string InstanceId
        {
            get { return _instanceId; }
            set { if (!string.Equals(_instanceId,value,System.StringComparison.Ordinal)) { _instanceId = value; OnPropertyChanged(new System.ComponentModel.PropertyChangedEventArgs(nameof(InstanceId))); } }
        }
   
        public string HostName
        {
            get { return _hostName; }
            set { if (!string.Equals(_hostName,value,System.StringComparison.Ordinal)) { _hostName = value; OnPropertyChanged(new System.ComponentModel.PropertyChangedEventArgs(nameof(HostName))); } }
        }
   
        public string UserName
        {
            get { return _userName; }
            set { if (!string.Equals(_userName,value,System.StringComparison.Ordinal)) { _userName = value; OnPropertyChanged(new System.ComponentModel.PropertyChangedEventArgs(nameof(UserName))); } }
        }
   
        public System.Nullable<System.DateTime> Date
        {
            get { return _date; }
            set { if (Date != value) { _date = value; OnPropertyChanged(new System.ComponentModel.PropertyChangedEventArgs(nameof(Date))); } }
        }

        public Debug()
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
