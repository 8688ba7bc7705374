using System;
using System.ComponentModel;
using PropertyChanged;

namespace CynoDor.Project.Contracts.Entities
{
    [System.CodeDom.Compiler.GeneratedCode("EF.Reverse.POCO.Generator", "2.37.4.0")]
    public class TableMetaData : INotifyPropertyChanged
    {
        [SuppressPropertyChangedWarnings]
        public event PropertyChangedEventHandler PropertyChanged;
    
        private System.Guid _id = System.Guid.NewGuid();
        public System.Guid Id
        {
            get { return _id; }
            set { if (_id == value) return; _id = value; OnPropertyChanged(Utils.Args.Id); }
        }
    
        private System.Guid _tableId;
        public System.Guid TableId
        {
            get { return _tableId; }
            set { if (_tableId == value) return; _tableId = value; OnPropertyChanged(Utils.Args.TableId); }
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
    
        private string _value2;
        public string Value2
        {
            get { return _value2; }
            set { if (string.Equals(_value2, value, StringComparison.Ordinal)) return; _value2 = value; OnPropertyChanged(Utils.Args.Value2); }
        }
    
        private string _category;
        public string Category
        {
            get { return _category; }
            set { if (string.Equals(_category, value, StringComparison.Ordinal)) return; _category = value; OnPropertyChanged(Utils.Args.Category); }
        }
    
        private string _description;
        public string Description
        {
            get { return _description; }
            set { if (string.Equals(_description, value, StringComparison.Ordinal)) return; _description = value; OnPropertyChanged(Utils.Args.Description); }
        }
    
        private string _createdBy;
        public string CreatedBy
        {
            get { return _createdBy; }
            private set { if (string.Equals(_createdBy, value, StringComparison.Ordinal)) return; _createdBy = value; OnPropertyChanged(Utils.Args.CreatedBy); }
        }
    
        private DateTime? _createdDate;
        public DateTime? CreatedDate
        {
            get { return _createdDate; }
            private set { if (Nullable.Equals(_createdDate, value)) return; _createdDate = value; OnPropertyChanged(Utils.Args.CreatedDate); }
        }
    
        private string _changedBy;
        public string ChangedBy
        {
            get { return _changedBy; }
            private set { if (string.Equals(_changedBy, value, StringComparison.Ordinal)) return; _changedBy = value; OnPropertyChanged(Utils.Args.ChangedBy); }
        }
    
        private DateTime? _changedDate;
        public DateTime? ChangedDate
        {
            get { return _changedDate; }
            private set { if (Nullable.Equals(_changedDate, value)) return; _changedDate = value; OnPropertyChanged(Utils.Args.ChangedDate); }
        }
    
    
        private Table _table;
        public virtual Table Table
        {
            get { return _table; }
            set { if (Equals(_table, value)) return; _table = value; OnPropertyChanged(Utils.Args.Table); }
        }
    
        public TableMetaData()
        {
        }

        protected void OnPropertyChanged(PropertyChangedEventArgs eventArgs)
        {
            var handler = PropertyChanged;
            if (handler != null) handler(this, eventArgs);
        }
    }
}
