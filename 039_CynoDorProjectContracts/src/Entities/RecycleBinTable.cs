using System;
using System.CodeDom.Compiler;
using System.Collections.Generic;
using System.ComponentModel;
using PropertyChanged;

namespace CynoDor.Project.Contracts.Entities
{
    using System.ComponentModel.DataAnnotations.Schema;

    [GeneratedCode("EF.Reverse.POCO.Generator","2.37.4.0")]
    public partial class RecycleBinTable : INotifyPropertyChanged
    {
        public event PropertyChangedEventHandler PropertyChanged;

        public Guid Id { get; set; } = Guid.NewGuid();
        public string Name { get; set; } // Name (length: 255)
        public string ColumnInfo { get; set; } // Spaltenmaske
        public string MetaData { get; set; } // MetaData

        private RecyleBinMetaData _recyleBinMetaData;
        private RecyleBinMetaData RecyleBinMetaData => _recyleBinMetaData ?? (_recyleBinMetaData = RecyleBinMetaData.Deserialize(ColumnInfo));

        [NotMapped]
        public List<RecyleBinMetaDataColumn> MetaDataColumns => RecyleBinMetaData.RecyleBinMetaDataColumns;

        [NotMapped]
        public RecyleBinMetaDataTabType MetDataTabType { get => RecyleBinMetaDataTabType.Deserialize(MetaData); set { if (Equals(MetDataTabType, value)) return; MetaData = value.Serialize(); } }

        public override string ToString() { return Name; }

        public void UpdateColumnInfo()
        {
            ColumnInfo = RecyleBinMetaData.Serialize();
        }
    }
}
