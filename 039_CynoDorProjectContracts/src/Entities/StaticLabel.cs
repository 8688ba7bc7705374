using System;
using System.ComponentModel;
using PropertyChanged;

namespace CynoDor.Project.Contracts.Entities
{
    [System.CodeDom.Compiler.GeneratedCode("EF.Reverse.POCO.Generator", "2.37.4.0")]
    public class StaticLabel : INotifyPropertyChanged
    {
        [SuppressPropertyChangedWarnings]
        public event PropertyChangedEventHandler PropertyChanged;
    
        private System.Guid _id = System.Guid.NewGuid();
        public System.Guid Id
        {
            get { return _id; }
            set { if (_id == value) return; _id = value; OnPropertyChanged(Utils.Args.Id); }
        }
    
        private System.Guid _groupId;
        public System.Guid GroupId
        {
            get { return _groupId; }
            set { if (_groupId == value) return; _groupId = value; OnPropertyChanged(Utils.Args.GroupId); }
        }
    
        private string _mapLayer;
        public string MapLayer
        {
            get { return _mapLayer; }
            set { if (string.Equals(_mapLayer, value, StringComparison.Ordinal)) return; _mapLayer = value; OnPropertyChanged(Utils.Args.MapLayer); }
        }
    
        private int? _sort;
        public int? Sort
        {
            get { return _sort; }
            set { if (Nullable.Equals(_sort, value)) return; _sort = value; OnPropertyChanged(Utils.Args.Sort); }
        }
    
        private string _dataText;
        public string DataText
        {
            get { return _dataText; }
            set { if (string.Equals(_dataText, value, StringComparison.Ordinal)) return; _dataText = value; OnPropertyChanged(Utils.Args.DataText); }
        }
    
        private int? _dataMax;
        public int? DataMax
        {
            get { return _dataMax; }
            set { if (Nullable.Equals(_dataMax, value)) return; _dataMax = value; OnPropertyChanged(Utils.Args.DataMax); }
        }
    
        private string _dataSelect;
        public string DataSelect
        {
            get { return _dataSelect; }
            set { if (string.Equals(_dataSelect, value, StringComparison.Ordinal)) return; _dataSelect = value; OnPropertyChanged(Utils.Args.DataSelect); }
        }
    
        private bool? _dataShow;
        public bool? DataShow
        {
            get { return _dataShow; }
            set { if (Nullable.Equals(_dataShow, value)) return; _dataShow = value; OnPropertyChanged(Utils.Args.DataShow); }
        }
    
        private int? _dataTyp;
        public int? DataTyp
        {
            get { return _dataTyp; }
            set { if (Nullable.Equals(_dataTyp, value)) return; _dataTyp = value; OnPropertyChanged(Utils.Args.DataTyp); }
        }
    
        private bool? _dataNoNull;
        public bool? DataNoNull
        {
            get { return _dataNoNull; }
            set { if (Nullable.Equals(_dataNoNull, value)) return; _dataNoNull = value; OnPropertyChanged(Utils.Args.DataNoNull); }
        }
    
        private string _dataFrom;
        public string DataFrom
        {
            get { return _dataFrom; }
            set { if (string.Equals(_dataFrom, value, StringComparison.Ordinal)) return; _dataFrom = value; OnPropertyChanged(Utils.Args.DataFrom); }
        }
    
        private string _dataLink;
        public string DataLink
        {
            get { return _dataLink; }
            set { if (string.Equals(_dataLink, value, StringComparison.Ordinal)) return; _dataLink = value; OnPropertyChanged(Utils.Args.DataLink); }
        }
    
        private string _dataJoin;
        public string DataJoin
        {
            get { return _dataJoin; }
            set { if (string.Equals(_dataJoin, value, StringComparison.Ordinal)) return; _dataJoin = value; OnPropertyChanged(Utils.Args.DataJoin); }
        }
    
        private bool? _dataJoinLocked;
        public bool? DataJoinLocked
        {
            get { return _dataJoinLocked; }
            set { if (Nullable.Equals(_dataJoinLocked, value)) return; _dataJoinLocked = value; OnPropertyChanged(Utils.Args.DataJoinLocked); }
        }
    
    
        private Group _group;
        public virtual Group Group
        {
            get { return _group; }
            set { if (Equals(_group, value)) return; _group = value; OnPropertyChanged(Utils.Args.Group); }
        }
    
        public StaticLabel()
        {
        }

        protected void OnPropertyChanged(PropertyChangedEventArgs eventArgs)
        {
            var handler = PropertyChanged;
            if (handler != null) handler(this, eventArgs);
        }
    }
}
