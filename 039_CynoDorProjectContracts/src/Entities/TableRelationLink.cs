using System;
using System.ComponentModel;
using System.Linq;
using PropertyChanged;

namespace CynoDor.Project.Contracts.Entities
{
    [System.CodeDom.Compiler.GeneratedCode("EF.Reverse.POCO.Generator", "2.37.4.0")]
    public class TableRelationLink : INotifyPropertyChanged
    {
        [SuppressPropertyChangedWarnings]
        public event PropertyChangedEventHandler PropertyChanged;
    
        private System.Guid _id = System.Guid.NewGuid();
        public System.Guid Id
        {
            get { return _id; }
            set { if (_id == value) return; _id = value; OnPropertyChanged(Utils.Args.Id); }
        }
    
        private System.Guid _parentTableRelationId;
        public System.Guid ParentTableRelationId
        {
            get { return _parentTableRelationId; }
            set { if (_parentTableRelationId == value) return; _parentTableRelationId = value; OnPropertyChanged(Utils.Args.ParentTableRelationId); }
        }
    
        private System.Guid _childTableRelationId;
        public System.Guid ChildTableRelationId
        {
            get { return _childTableRelationId; }
            set { if (_childTableRelationId == value) return; _childTableRelationId = value; OnPropertyChanged(Utils.Args.ChildTableRelationId); }
        }
    
        private int? _order;
        public int? Order
        {
            get { return _order; }
            set { if (Nullable.Equals(_order, value)) return; _order = value; OnPropertyChanged(Utils.Args.Order); }
        }
    
    
        private TableRelation _childTableRelation;
        public virtual TableRelation ChildTableRelation
        {
            get { return _childTableRelation; }
            set { if (Equals(_childTableRelation, value)) return; _childTableRelation = value; OnPropertyChanged(Utils.Args.ChildTableRelation); }
        }
    
        private TableRelation _parentTableRelation;
        public virtual TableRelation ParentTableRelation
        {
            get { return _parentTableRelation; }
            set { if (Equals(_parentTableRelation, value)) return; _parentTableRelation = value; OnPropertyChanged(Utils.Args.ParentTableRelation); }
        }
    
        public TableRelationLink()
        {
        }

        protected void OnPropertyChanged(PropertyChangedEventArgs eventArgs)
        {
            var handler = PropertyChanged;
            if (handler != null) handler(this, eventArgs);
        }
    }
}
