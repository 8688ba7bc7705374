using System.CodeDom.Compiler;
using System.Collections.Generic;
using System.ComponentModel;
using System.ComponentModel.DataAnnotations.Schema;
using System;

namespace CynoDor.Project.Contracts.Entities
{
    using CynoDor.Contracts.Gis;

    [GeneratedCode("EF.Reverse.POCO.Generator", "2.37.4.0")]
    public class Column : INotifyPropertyChanged
    {
        #region Sub Class

        private Guid _id = System.Guid.NewGuid(); // Column Id Primary Key

        #endregion
        #region Constructor

        public Column()
        { }

        #endregion

        #region INotifyPropertyChanged

        public event PropertyChangedEventHandler PropertyChanged;
       
        #endregion

        #region Public Properties

        public Guid Id { get { return _id; } set { _id = value; } }

        public Guid TableId { get; set; }
        public string Name { get; set; }
        public string Alias { get; set; }
        public string NetType { get; set; }

        public string DataType { get; set; }
        public Int32? DataTypeLength { get; set; }
        public Int32? DataTypeDecimals { get; set; }
        public Int32 SequenceNumber { get; set; }
        public string Format { get; set; }
        public Boolean? PrimaryKey { get; set; }
        public bool? IncludeInQuery { get; set; }
        public bool? Search { get; set; }
        public bool? SearchResult { get; set; }
        public bool? FileCard { get; set; }
        public bool? EqualSearch { get; set; }
        public bool? Spatial { get; set; }
        public Int32? MemoField { get; set; }
        public Int32? Order { get; set; }
        
        public virtual Table Table { get; set; }
        #endregion

        #region Public NotMapped Property

        [NotMapped]
        public string DisplayName
        {
            get { return (!Alias.IsEmpty() ? Alias : Name); }
        }

        [NotMapped]
        public bool IsPrimaryKey
        {
            get { return this.PrimaryKey == true; }
        }

        [NotMapped]
        public bool IsMemoField
        {
            get { return this.MemoField != null; }
        }

        [NotMapped]
        public bool IsFileCard
        {
            get { return this.FileCard == true; }
        }

        [NotMapped]
        public bool IsSearch
        {
            get { return this.Search == true; }
        }

        [NotMapped]
        public bool IsSearchResult
        {
            get { return this.SearchResult == true; }
        }

        [NotMapped]
        public bool IsUsedSpatial
        {
            get { return this.Spatial == true; }
        }
        
        [NotMapped]
        public Type Type
        {
            get { return (this.Spatial == true ? new GeomType().GetType() : ((NetType.IsNotNull()) ? Type.GetType(NetType) : Type.GetType("System.Object"))); }
        }

        [NotMapped]
        public string LinkDisplayName
        {
            get
            {
                return (IsUsedSpatial ? "<Object>" : DisplayName);
            }
        }

        #endregion

        #region Public Methods

        // Used to be able to give a IEnumerable<Column> to a Grid, and then add new test Columns on the fly.
        // Such test columns need to be Equal to the Column they were meant to represent.
        public bool Equals(Column col)
        {
            if (col == null)
                return false;

            if (this == col)
                return true;

            return col.Name == this.Name;
        }

        public bool Equals(string col)
        {
            return (col == this.Name);
        }

        public override bool Equals(object obj)
        {
            // Delegate majority of logic to Equals(Column).
            if (obj is string) return this.Equals(Convert.ToString(obj));
            Column col = (obj as Column);
            return !(col == null) && this.Equals(col);
        }

        public override int GetHashCode()
        {
            return base.GetHashCode();
        }

        #endregion

        #region Public ToString

        public override string ToString()
        {
            return Name;
        }
        #endregion
    }
}
