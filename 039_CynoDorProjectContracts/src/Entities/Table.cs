namespace CynoDor.Project.Contracts.Entities
{
    using System.Collections.Generic;
    using System.CodeDom.Compiler;
    using System.Linq;

    [GeneratedCode("EF.Reverse.POCO.Generator", "2.37.4.0")]
public class Table : System.ComponentModel.INotifyPropertyChanged
{
    [System.ComponentModel.DataAnnotations.Schema.NotMapped]
    public string DisplayName => StringExtensions.IsEmpty(this.Alias) ? this.Name : this.Alias;

    [System.ComponentModel.DataAnnotations.Schema.NotMapped]
    public bool IsMappable => this.Order > 0;
    [System.ComponentModel.DataAnnotations.Schema.NotMapped]
    public bool IsHidden => this.Hide ?? false;
    [System.ComponentModel.DataAnnotations.Schema.NotMapped]
    public bool IsReadOnly => this.ReadOnly ?? false;
    [System.ComponentModel.DataAnnotations.Schema.NotMapped]
    public bool IsTab => this.FilePathId.HasValue;
    [System.ComponentModel.DataAnnotations.Schema.NotMapped]
    public bool IsDatabase => this.DatabasePathId.HasValue;

    [System.ComponentModel.DataAnnotations.Schema.NotMapped]
    public CynoDor.Contracts.Gis.IGis.TableType Type
    {
        get
        {
            if (this.FilePath != null)
                return CynoDor.Contracts.Gis.IGis.TableType.Tabtable;
            if (this.DatabasePath != null)
            {
                switch (this.DatabasePath.Type)
                {
                    case "SQLServer":
                    case "1":
                    case "":
                        return CynoDor.Contracts.Gis.IGis.TableType.MSSQL;

                    case "Oracle":
                    case "2":
                        return CynoDor.Contracts.Gis.IGis.TableType.Oracle;

                    case "Postgres":
                    case "3":
                        return CynoDor.Contracts.Gis.IGis.TableType.Postgres;

                    default:
                        break;
                }

            }
            return CynoDor.Contracts.Gis.IGis.TableType.Undefined;
        }
    }

    [System.ComponentModel.DataAnnotations.Schema.NotMapped]
    public int OrderGui => this.Order <= 0 ? 10000000 : this.Order;
    [System.ComponentModel.DataAnnotations.Schema.NotMapped]
    public bool IsControlTable => this.GetTableMetaDataValue(CynoDor.Project.Contracts.Enums.TableMetaDataKey.Steuertabelle).ConvertTo<bool>(false);

    [System.ComponentModel.DataAnnotations.Schema.NotMapped]
    public bool IsDocumentManagement => this.GetTableMetaDataValue(CynoDor.Project.Contracts.Enums.TableMetaDataKey.TableType) ==
                                        CynoDor.Project.Contracts.Enums.TableType.Dokumentverwaltung.GetEnumName();
    [System.ComponentModel.DataAnnotations.Schema.NotMapped]
    public bool IsDynamicLabel => this.GetTableMetaDataValue(CynoDor.Project.Contracts.Enums.TableMetaDataKey.DynamicLabel).ConvertTo<bool>(false);
    [System.ComponentModel.DataAnnotations.Schema.NotMapped]
    public bool IsStyleTable => this.Name.EndsWithIC("_Styles");
    [System.ComponentModel.DataAnnotations.Schema.NotMapped]
    public bool IsSymbolTable => this.Name.EndsWithIC("_Symbole");
    /// <summary>Es ist Schlüsselvergabe möglich</summary>
    [System.ComponentModel.DataAnnotations.Schema.NotMapped]
    public bool AutoKey => this.GetTableMetaDataValue(CynoDor.Project.Contracts.Enums.TableMetaDataKey.AutoKey).ConvertTo<bool>(true);
    /// <summary>Das Bearbeiten von Datensätzen ist nicht erlaubt</summary>
    [System.ComponentModel.DataAnnotations.Schema.NotMapped]
    public bool UserEditOff => !this.GetTableMetaDataValue(CynoDor.Project.Contracts.Enums.TableMetaDataKey.UserEdit).ConvertTo<bool>(true);
    [System.ComponentModel.DataAnnotations.Schema.NotMapped]
    public bool FastEditOn => this.GetTableMetaDataValue(CynoDor.Project.Contracts.Enums.TableMetaDataKey.FastEdit).ConvertTo<bool>(false);
    /// <summary>Keine Sicherung zur Ersetzung von falschen Daten</summary>
    [System.ComponentModel.DataAnnotations.Schema.NotMapped]
    public bool UndoOff => !this.GetTableMetaDataValue(CynoDor.Project.Contracts.Enums.TableMetaDataKey.Undo).ConvertTo<bool>(true);
    /// <summary>Eigene Kartendatensätze können nicht angelegt werden</summary>
    [System.ComponentModel.DataAnnotations.Schema.NotMapped]
    public bool UserMapOff => !this.GetTableMetaDataValue(CynoDor.Project.Contracts.Enums.TableMetaDataKey.UserMap).ConvertTo<bool>(true);
    /// <summary>Das Suchen von Datensätzen ist nicht erlaubt</summary>
    [System.ComponentModel.DataAnnotations.Schema.NotMapped]
    public bool UserBrowseOff => !this.GetTableMetaDataValue(CynoDor.Project.Contracts.Enums.TableMetaDataKey.UserBrowse).ConvertTo<bool>(true);
    /// <summary>Benutzer kann geöffnete Tabellen nicht schließen </summary>
    [System.ComponentModel.DataAnnotations.Schema.NotMapped]
    public bool UserCloseOff => !this.GetTableMetaDataValue(CynoDor.Project.Contracts.Enums.TableMetaDataKey.UserClose).ConvertTo<bool>(true);
    /// <summary>Benutzer kann Daten nicht manuell auf Karte löschen</summary>
    [System.ComponentModel.DataAnnotations.Schema.NotMapped]
    public bool UserRemoveMapOff => !this.GetTableMetaDataValue(CynoDor.Project.Contracts.Enums.TableMetaDataKey.UserRemoveMap).ConvertTo<bool>(true);
    /// <summary>Benutzer kann Daten nicht manuell auf Karte anzeigen</summary>
    [System.ComponentModel.DataAnnotations.Schema.NotMapped]
    public bool UserDisplayMapOff => !this.GetTableMetaDataValue(CynoDor.Project.Contracts.Enums.TableMetaDataKey.UserDisplayMap).ConvertTo<bool>(true);
    [System.ComponentModel.DataAnnotations.Schema.NotMapped]
    public bool RefreshOnSave => this.GetTableMetaDataValue(CynoDor.Project.Contracts.Enums.TableMetaDataKey.RefreshOnSave).ConvertTo<bool>(false);
    [System.ComponentModel.DataAnnotations.Schema.NotMapped]
    public bool OpenInMi => this.GetTableMetaDataValue(CynoDor.Project.Contracts.Enums.TableMetaDataKey.Open).ConvertTo<bool>(true);
    [System.ComponentModel.DataAnnotations.Schema.NotMapped]
    public string MetaPath => this.GetTableMetaDataValue(CynoDor.Project.Contracts.Enums.TableMetaDataKey.Path);
    [System.ComponentModel.DataAnnotations.Schema.NotMapped]
    public string Filter => this.GetTableMetaDataValue(CynoDor.Project.Contracts.Enums.TableMetaDataKey.Filter);

    [System.ComponentModel.DataAnnotations.Schema.NotMapped]
    public bool AddMap => this.IsMappable && !this.IsHidden && this.OpenInMi && !this.IsControlTable && !this.IsStyleTable && !this.IsSymbolTable;

    [System.ComponentModel.DataAnnotations.Schema.NotMapped]
    public int MinZoom => this.GetTableMetaDataValue(CynoDor.Project.Contracts.Enums.TableMetaDataKey.MinZoom).ConvertTo<int>(0);

    public string GetFileName()
    {
        if (!this.FilePathId.HasValue)
            return string.Empty;

        string filename = System.IO.Path.Combine(this.FilePath.NetworkPath, this.FileName);
        if (System.IO.File.Exists(filename))
            return filename;

        if (this.FilePath.LocalPath == null)
            return string.Empty;

        filename = System.IO.Path.Combine(this.FilePath.LocalPath, this.FileName);

        if (!System.IO.File.Exists(filename))
            return string.Empty;

        return filename;
    }

    [System.ComponentModel.DataAnnotations.Schema.NotMapped]
    public IEnumerable<Column> SortedColumns => this.SortColumns(this.Columns);
    [System.ComponentModel.DataAnnotations.Schema.NotMapped]
    public IEnumerable<Column> QueryColumns => this.SortColumns(this.Columns.Where(c => c.IncludeInQuery ?? false));
    [System.ComponentModel.DataAnnotations.Schema.NotMapped]
    public IEnumerable<Column> FileCardColumns => this.SortColumns(this.Columns.Where(c => c.IsFileCard));
    [System.ComponentModel.DataAnnotations.Schema.NotMapped]
    public IEnumerable<Column> SearchColumns => this.SortColumns(this.Columns.Where(c => c.IsSearch && !c.IsMemoField));
    [System.ComponentModel.DataAnnotations.Schema.NotMapped]
    public IEnumerable<Column> SearchResultColumns => this.SortColumns(this.Columns.Where(c => c.IsSearchResult));
    [System.ComponentModel.DataAnnotations.Schema.NotMapped]
    public IEnumerable<Column> MemoColumns => this.Columns.Where(c => c.IncludeInQuery == true && c.MemoField.HasValue && c.DataTypeLength == 254).OrderBy(c => c.MemoField);

    private IEnumerable<Column> SortColumns(IEnumerable<Column> columns)
    {
        return columns.OrderBy(t => t.SequenceNumber).ThenBy(t => t.DisplayName);
    }

    [System.ComponentModel.DataAnnotations.Schema.NotMapped]
    public Column PrimaryKey
    {
        get
        {
            return this.Columns.FirstOrDefault(c => c.IsPrimaryKey);
        }
    }

    public string GetTableMetaDataValue(CynoDor.Project.Contracts.Enums.TableMetaDataKey key)
    {
        var metaData = this.TableMetaDatas.FirstOrDefault(m => m.Key.ToLower() == key.ToString().ToLower());
        if (metaData == null)
            return string.Empty;

        return metaData.Value.Trim();
    }

    public override string ToString()
    {
        return this.Name;
    }

    public bool Equals(Table table)
    {
        if (table == null)
            return false;

        if (ReferenceEquals(this, table))
            return true;

        return table.Id == this.Id;
    }

    public bool Equals(string name)
    {
        return name == this.Name;
    }

    public override bool Equals(object obj)
    {
        if (obj is string)
            return this.Equals(System.Convert.ToString(obj));

        var table = obj as Table;
        return table.IsNotNull() && this.Equals(table);
    }

    public override int GetHashCode() { return this.Id.GetHashCode(); }
    public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;

    [GeneratedCode("PropertyChanged.Fody", "4.0.0.0")]
    [System.Diagnostics.DebuggerNonUserCode]
    protected void RaisePropertyChanged(System.ComponentModel.PropertyChangedEventArgs eventArgs)
    {
        var propertyChanged = PropertyChanged;
        if (propertyChanged != null)
        {
propertyChanged(this, eventArgs);
        }
    }    System.Guid table_Id = System.Guid.NewGuid();
            public System.Guid Id
            {
                get
                {
                    return this.table_Id;
                }
                set
                {
    var raisePropertyChanged = System.Collections.Generic.EqualityComparer<System.Guid>.Default.Equals(this.table_Id, value) == false;
            if (raisePropertyChanged)
{
    this.table_Id = value;
}
if (raisePropertyChanged) {
                this.RaisePropertyChanged(Fields.Id);
}                
                }
            }

        System.Guid groupId_;
        public System.Guid GroupId 
        {
            get
            {
                return this.groupId_;
            }
            set 
            { 
                if (this.groupId_ == value) 
                    return; 
                this.groupId_ = value; 
                this.RaisePropertyChanged(Fields.GroupId); 
            }            
        }

        System.Nullable<System.Guid> filePathId_;
        public System.Nullable<System.Guid> FilePathId 
        {
            get
            {
                return this.filePathId_;
            }
            set 
            { 
                if (System.Nullable.Equals(this.FilePathId, value)) 
                    return; 
                this.filePathId_ = value; 
                this.RaisePropertyChanged(Fields.IsTab); 
				this.RaisePropertyChanged(Fields.FilePathId);
            }            
        }

        System.Nullable<System.Guid> databasePathId_;
        public System.Nullable<System.Guid> DatabasePathId 
        {
            get
            {
                return this.databasePathId_;
            }
            set 
            { 
                if (System.Nullable.Equals(this.DatabasePathId, value)) 
                    return; 
                this.databasePathId_ = value; 
                this.RaisePropertyChanged(Fields.IsDatabase); 
				this.RaisePropertyChanged(Fields.DatabasePathId);
            }            
        }

        string schema_;
        public string Schema 
        {
            get
            {
                return this.schema_;
            }
            set 
            { 
                if (System.String.Equals(this.schema_, value, System.StringComparison.Ordinal)) 
                    return; 
                this.schema_ = value; 
                this.RaisePropertyChanged(Fields.Schema); 
            }            
        }

        string name_;
        public string Name 
        {
            get
            {
                return this.name_;
            }
            set 
            { 
                if (System.String.Equals(this.name_, value, System.StringComparison.Ordinal)) 
                    return; 
                this.name_ = value; 
                this.RaisePropertyChanged(Fields.DisplayName); 
                this.RaisePropertyChanged(Fields.IsStyleTable); 
                this.RaisePropertyChanged(Fields.AddMap); 
                this.RaisePropertyChanged(Fields.IsSymbolTable); 
                this.RaisePropertyChanged(Fields.Name); 
            }            
        }

        string alias_;
        public string Alias 
        {
            get
            {
                return this.alias_;
            }
            set 
            { 
                if (System.String.Equals(this.alias_, value, System.StringComparison.Ordinal)) 
                    return; 
                this.alias_ = value; 
                this.RaisePropertyChanged(Fields.DisplayName); 
                this.RaisePropertyChanged(Fields.Alias); 
            }            
        }

        string fileName_;
        public string FileName 
        {
            get
            {
                return this.fileName_;
            }
            set 
            { 
                if (System.String.Equals(this.fileName_, value, System.StringComparison.Ordinal)) 
                    return; 
                this.fileName_ = value; 
                this.RaisePropertyChanged(Fields.FileName); 
            }            
        }

        string style_;
        public string Style 
        {
            get
            {
                return this.style_;
            }
            set 
            { 
                if (System.String.Equals(this.style_, value, System.StringComparison.Ordinal)) 
                    return; 
                this.style_ = value; 
                this.RaisePropertyChanged(Fields.Style); 
            }            
        }

        string thematic_;
        public string Thematic 
        {
            get
            {
                return this.thematic_;
            }
            set 
            { 
                if (System.String.Equals(this.thematic_, value, System.StringComparison.Ordinal)) 
                    return; 
                this.thematic_ = value; 
                this.RaisePropertyChanged(Fields.Thematic); 
            }            
        }

        int order_;
        public int Order 
        {
            get
            {
                return this.order_;
            }
            set 
            { 
                if (this.order_ == value) 
                    return; 
                this.order_ = value; 
                this.RaisePropertyChanged(Fields.IsMappable); 
                this.RaisePropertyChanged(Fields.AddMap); 
                this.RaisePropertyChanged(Fields.OrderGui); 
                this.RaisePropertyChanged(Fields.Order); 
            }            
        }

        System.Nullable<bool> readOnly_;
        public System.Nullable<bool> ReadOnly 
        {
            get
            {
                return this.readOnly_;
            }
            set 
            { 
                if (System.Nullable.Equals(this.ReadOnly, value)) 
                    return; 
                this.readOnly_ = value; 
                this.RaisePropertyChanged(Fields.IsReadOnly); 
                this.RaisePropertyChanged(Fields.ReadOnly); 
            }            
        }

        System.Nullable<bool> hide_;
        public System.Nullable<bool> Hide 
        {
            get
            {
                return this.hide_;
            }
            set 
            { 
                if (System.Nullable.Equals(this.Hide, value)) 
                    return; 
                this.hide_ = value; 
                this.RaisePropertyChanged(Fields.IsHidden); 
                this.RaisePropertyChanged(Fields.AddMap); 
                this.RaisePropertyChanged(Fields.Hide); 
            }            
        }

        string createdBy_;
        public string CreatedBy 
        {
            get
            {
                return this.createdBy_;
            }
            private set 
            { 
                if (System.String.Equals(this.createdBy_, value, System.StringComparison.Ordinal)) 
                    return; 
                this.createdBy_ = value; 
                this.RaisePropertyChanged(Fields.CreatedBy); 
            }            
        }

        System.Nullable<System.DateTime> createdDate_;
        public System.Nullable<System.DateTime> CreatedDate 
        {
            get
            {
                return this.createdDate_;
            }
            private set 
            { 
                if (System.Nullable.Equals(this.CreatedDate, value)) 
                    return; 
                this.createdDate_ = value; 
                this.RaisePropertyChanged(Fields.CreatedDate); 
            }            
        }

        string changedBy_;
        public string ChangedBy 
        {
            get
            {
                return this.changedBy_;
            }
            private set 
            { 
                if (System.String.Equals(this.changedBy_, value, System.StringComparison.Ordinal)) 
                    return; 
                this.changedBy_ = value; 
                this.RaisePropertyChanged(Fields.ChangedBy); 
            }            
        }

        System.Nullable<System.DateTime> changedDate_;
        public System.Nullable<System.DateTime> ChangedDate 
        {
            get
            {
                return this.changedDate_;
            }
            private set 
            { 
                if (System.Nullable.Equals(this.ChangedDate, value)) 
                    return; 
                this.changedDate_ = value; 
                this.RaisePropertyChanged(Fields.ChangedDate); 
            }            
        }

        ICollection<Column> columns_ = new List<Column>();
        public virtual ICollection<Column> Columns 
        {
            get
            {
                return this.columns_;
            }
        }

        ICollection<MultiEditor> multiEditors_SourceTableId_ = new List<MultiEditor>();
        public virtual ICollection<MultiEditor> MultiEditors_SourceTableId 
        {
            get
            {
                return this.multiEditors_SourceTableId_;
            }
        }

        ICollection<MultiEditor> multiEditors_TargetTableId_ = new List<MultiEditor>();
        public virtual ICollection<MultiEditor> MultiEditors_TargetTableId 
        {
            get
            {
                return this.multiEditors_TargetTableId_;
            }
        }

        ICollection<TableMetaData> tableMetaDatas_ = new List<TableMetaData>();
        public virtual ICollection<TableMetaData> TableMetaDatas 
        {
            get
            {
                return this.tableMetaDatas_;
            }
        }

        ICollection<TableRelation> tableRelations_DestinationTableID_ = new List<TableRelation>();
        public virtual ICollection<TableRelation> TableRelations_DestinationTableID 
        {
            get
            {
                return this.tableRelations_DestinationTableID_;
            }
        }

        ICollection<TableRelation> tableRelations_SourceTableID_ = new List<TableRelation>();
        public virtual ICollection<TableRelation> TableRelations_SourceTableID 
        {
            get
            {
                return this.tableRelations_SourceTableID_;
            }
        }

        ICollection<TableStyle> tableStyles_ = new List<TableStyle>();
        public virtual ICollection<TableStyle> TableStyles 
        {
            get
            {
                return this.tableStyles_;
            }
        }

        DatabasePath databasePath_;
        public virtual DatabasePath DatabasePath 
        {
            get
            {
                return this.databasePath_;
            }
            set 
            { 
                if (object.Equals(this.databasePath_, value)) 
                    return; 
                this.databasePath_ = value; 
                this.RaisePropertyChanged(Fields.Type); 
                this.RaisePropertyChanged(Fields.DatabasePath); 
            }            
        }

        FilePath filePath_;
        public virtual FilePath FilePath 
        {
            get
            {
                return this.filePath_;
            }
            set 
            { 
                if (object.Equals(this.filePath_, value)) 
                    return; 
                this.filePath_ = value; 
                this.RaisePropertyChanged(Fields.Type); 
                this.RaisePropertyChanged(Fields.FilePath); 
            }            
        }

        Group group_;
        public virtual Group Group 
        {
            get
            {
                return this.group_;
            }
            set 
            { 
                if (object.Equals(this.group_, value)) 
                    return; 
                this.group_ = value; 
                this.RaisePropertyChanged(Fields.Group); 
            }            
        }


}    
}
