using System;
using System.ComponentModel;
using System.Linq;
using PropertyChanged;

namespace CynoDor.Project.Contracts.Entities
{
    [System.CodeDom.Compiler.GeneratedCode("EF.Reverse.POCO.Generator", "2.37.4.0")]
    public class TableStyle : INotifyPropertyChanged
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
    
        private System.Guid _userId;
        public System.Guid UserId
        {
            get { return _userId; }
            set { if (_userId == value) return; _userId = value; OnPropertyChanged(Utils.Args.UserId); }
        }
    
        private string _style;
        public string Style
        {
            get { return _style; }
            set { if (string.Equals(_style, value, StringComparison.Ordinal)) return; _style = value; OnPropertyChanged(Utils.Args.Style); }
        }
    
        private int _order;
        public int Order
        {
            get { return _order; }
            set { if (_order == value) return; _order = value; OnPropertyChanged(Utils.Args.Order); }
        }
    
    
        private Table _table;
        public virtual Table Table
        {
            get { return _table; }
            set { if (Equals(_table, value)) return; _table = value; OnPropertyChanged(Utils.Args.Table); }
        }
    
        private User _user;
        public virtual User User
        {
            get { return _user; }
            set { if (Equals(_user, value)) return; _user = value; OnPropertyChanged(Utils.Args.User); }
        }
    
        public TableStyle()
        {
        }

        protected void OnPropertyChanged(PropertyChangedEventArgs eventArgs)
        {
            var handler = PropertyChanged;
            if (handler != null) handler(this, eventArgs);
        }
    }
}
