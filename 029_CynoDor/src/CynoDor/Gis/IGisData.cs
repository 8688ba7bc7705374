using System;
using System.Data;
using System.Collections.Generic;
using CynoDor.Data.Tables;
using System.Xml.Linq;


namespace CynoDor.Gis
{
    /// <summary>
    /// Contract for the map-linked table store: opening and naming tables, deriving temporary
    /// result tables, keeping the map selection in step and running searches; it is kept out of
    /// COM.
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(false)]
    public interface IGisData : IGisCommon
    {
        /// <summary>
        /// gibt den Spaltennamen zurück, wenn die Tabelle einen Master/Detailbeziehung hat (wird hauptsächlich für MapInfoBasierende Tabellen verwendet)
        /// </summary>
        string RowID { get; }

        /// <summary>
        /// liefert eine Liste der versteckten Spalten
        /// </summary>
        string[] HiddenColumns { get; }
        /// <summary>
        /// liefert die Datentypen der versteckten Spalten
        /// </summary>
        string[] HiddenColumnsDataype { get; }

        string DefaultSelectionTableName { get; }
        string KeyColName { get; }

        /// <summary>
        /// liefert das Selectionobjekt zurück, welches für Selektionen zum Kartenfenster verwendet wird
        /// Das MapobjektSelection wird synchronisiert werden
        /// </summary>
        ISelection Selection { get; }

        /// <summary>
        /// liefert die Tablescollection zurück
        /// </summary>
        ITable Tables { get; }

        /// <summary>
        /// liefert die gewünschte Tabelle zurück
        /// </summary>
        /// <param name="pName">Der Name der Tabelle</param>
        /// <returns>Liefert eine ITable-Collection</returns>
        ITable Table(string pName);     // returns the desired table ITable collection


        /// <summary>
        /// Fügt einen neuen DataTable zu den Gis-Tabellen hinzu;
        /// diese sind GisDaten
        /// </summary>
        /// <param name="dt">Der Hinzuzufügende DataTable</param>
        void AddTable(DataTable dt); 
        /// <summary>
        /// Fügt einen neuen DataTable zu den Gis-Tabellen hinzu;
        /// diese sind GisDaten
        /// </summary>
        /// <param name="dt">Der Hinzuzufügende DataTable</param>
        /// <param name="hide">Einstellung für Ausblenden von Fenstern</param>
        void AddTable(DataTable dt, bool hide);
        /// <summary>
        /// Fügt einen neuen DataTable zu den Gis-Tabellen hinzu;
        /// diese sind GisDaten
        /// </summary>
        /// <param name="dt">Der Hinzuzufügende DataTable</param>
        /// <param name="hide">Einstellung für Ausblenden von Fenstern</param>
        /// <param name="addToTempTabListe">Wenn wahr wird die Tabelle in die liste der Temporären aufgenommen</param>
        void AddTable(DataTable dt, bool hide, bool addToTempTabListe);

        /// <summary>
        /// Erstellt eine neue temporäre Tabelle aufgrund einer gewünschten Where-Clause aus der Basistabelle
        /// und nimmt diese in den Gisdaten auf.
        /// </summary>
        /// <param name="sourceTab">Die Basistabelle</param>
        /// <param name="resultTab">Die Tabelle mit Resultaten</param>
        /// <param name="sqlWhere">Die Where-Clause</param>
        /// <returns>True wenn die Tabelle erstellt werden konnte.</returns>
        bool CreateTempTable(string sourceTab, string resultTab, string sqlWhere);

        /// <summary>
        /// Takes the result table as name plus table type, so the new temporary table can be
        /// created on a platform other than the one a plain name would imply.
        /// </summary>
        bool CreateTempTable(string sourceTab, ITable.iTableBaseInfo resultTab, string sqlWhere);

        /// <summary>
        /// Overload keyed by an index rather than a where clause; how the index picks rows is left
        /// to the implementation.
        /// </summary>
        bool CreateTempTable(string sourceTab, string resultTab, int index);
        /// <summary>
        /// Erstellt eine neue temporäre Tabelle aufgrund einer gewünschten Where-Clause aus der Basistabelle
        /// und nimmt diese in den Gisdaten auf. 
        /// </summary>
        /// <param name="sourceTab">Die Basistabelle</param>
        /// <param name="resultTab">Die Tabelle mit Resultaten</param>
        /// <param name="pKeyColName">Spalte für Select Where</param>
        /// <param name="keyValue">Schlüsselwert für Behandlung von nachfolgenden Operationen</param>
        /// <param name="isEqual">Select Where</param>
        /// <returns>True wenn die Tabelle erstellt werden konnte.</returns>
        bool CreateTempTable(string sourceTab, string resultTab, string pKeyColName, string keyValue, bool isEqual);

        /// <summary>
        /// Erstellt eine neue temporäre Tabelle aufgrund einer gewünschten Where-Clause aus der Basistabelle
        /// und nimmt diese in den Gisdaten auf.
        /// </summary>
        bool CreateTempTable(string sourceTab, string resultTab, int keyColNum, string keyValue, bool isEqual);



        /// <summary>
        /// Erstellt eine neue temporäre Tabelle der in den Gisdaten aufgenommen wird.
        /// </summary>
        /// <param name="sourceTab1">Basis Tabelle1</param>
        /// <param name="sourceTab2">Basis Tabelle2</param>
        /// <param name="linkCol1">Verknüpfungsspalte von Tab1</param>
        /// <param name="linkCol2">Verknüpfungsspalte von Tab2</param>
        /// <param name="queryCol">Spalte zum Abfragen</param>
        /// <param name="queryVal">wert zum abfragen</param>
        /// <param name="resultTab">Neue Tabelle</param>
        bool CreateTempTable(string sourceTab1, string sourceTab2, string linkCol1, string linkCol2, string queryCol, string queryVal, string resultTab);

        /// <summary>
        /// Copies only the listed columns of the source table into the result table.
        /// </summary>
        bool CreateTempTable(string sourceTab, string resultTab, List<string> colList);

        /// <summary>
        /// Combines a column list with a where clause; the where text is passed on as written, so
        /// it must fit the dialect of the source table.
        /// </summary>
        bool CreateTempTable(string sourceTab, string resultTab, List<string> colList, string where);

        /// <summary>
        /// Builds the result from the source table joined along the given links; each LinkInfo
        /// names both tables and their key columns.
        /// </summary>
        bool CreateTempTable(string sourceTab, string resultTab, CynoDor.Data.Tables.ILink.LinkInfo[] linkInfos);
        /// <summary>
        /// Same as the link overload, with an order-by clause applied to the result.
        /// </summary>
        bool CreateTempTable(string sourceTab, string resultTab, CynoDor.Data.Tables.ILink.LinkInfo[] linkInfos, string orderBy);
        /// <summary>
        /// Link overload with both a filter and an ordering; the where clause comes before orderBy
        /// in the parameter list, and swapping the two strings still compiles.
        /// </summary>
        bool CreateTempTable(string sourceTab, string resultTab, CynoDor.Data.Tables.ILink.LinkInfo[] linkInfos, string where, string orderBy);
        /// <summary>
        /// verknüft 2 Tabellen mit gewünschten Spalten
        /// </summary>
        bool CreateTempTableLink(string sourceTab1, string sourceTab2, CreateTempTableLinkCols[] linkCols, string resultTab);

        /// <summary>
        /// Erstellt eine neue temporäre Tabelle aufgrund der Selektion der aktuellen Basis-Tabelle, und nimmt diese in den Gisdaten auf. 
        /// </summary>
        /// <param name="resultTab">Name der neue Tabelle</param>
        bool CreateTempTableFromSelection(string resultTab);

        /// <summary>
        /// Copies only the listed columns of the current selection into the new table.
        /// </summary>
        bool CreateTempTableFromSelection(string resultTab, List<string> colList);

        /// <summary>
        /// Erstellt eine neue Temporäre Tabelle aus der Selection und nimmt diese in den Gisdaten auf.
        /// </summary>
        /// <param name="resultTab">Neue Tabelle</param>
        /// <param name="primaryKeyCol">Schlüsselspalte für Selektion</param>
        /// <param name="tableType">Tabellenart</param>
        bool CreateTempTableFromSelection(string resultTab, string primaryKeyCol, ITable.TableType tableType);

        /// <summary>
        /// Creates a temporary table from an existing table while naming the base table that
        /// supplies the map objects.
        /// </summary>
        bool CreateTempTableFromTable(string sourceTab, string resultTab, string baseTableName);

        /// <summary>
        /// Spatial filter: keeps rows whose objects fall within the radius around the point given
        /// by easting (rechtswert) and northing (hochwert), in the coordinate units of the table.
        /// </summary>
        bool CreateTempTableByCircle(string sourceTab, string resultTab, double rechtswert, double hochwert, double radius);

        /// <summary>
        /// Builds a result table from a newly added record, located by comparing the key column
        /// with keyValue for equality or inequality.
        /// </summary>
        bool CreateTempTableFromNewRecord(string sourceTab, string resultTab, string valKeyColName, Object keyValue, bool isEqual);

        /// <summary>
        /// Every pair names a column and the value it must match; with no pairs the filter has
        /// nothing to match on.
        /// </summary>
        bool CreateTempTableFromNewRecord(string sourceTab, string resultTab, params KeyValuePair<string, object>[] keyValues);

        /// <summary>
        /// Turns the rows of a table into the selection against the given base table.
        /// </summary>
        bool CreateSelectionFromTable(string tblName, string baseTable);

        /// <summary>
        /// Same as the previous overload, with the platform of the base table stated explicitly.
        /// </summary>
        bool CreateSelectionFromTable(string tblName, string baseTable, ITable.TableType baseTableType);

        /// <summary>
        /// Selects the rows whose key column values appear in indList; the ArrayList is untyped, so
        /// the element type must fit the key column.
        /// </summary>
        bool CreateSelectionFromTable(string tblName, string keyCol, System.Collections.ArrayList indList);

        /// <summary>
        /// Selection variant aimed at the MapInfo side; it takes the same parameters as
        /// CreateSelectionFromTable.
        /// </summary>
        bool CreateSelectionMiFromTable(string tblName, string baseTable);

        /// <summary>
        /// MapInfo selection variant with the platform of the base table stated explicitly.
        /// </summary>
        bool CreateSelectionMiFromTable(string tblName, string baseTable, ITable.TableType baseTableType);

        /// <summary>
        /// MapInfo selection variant driven by a list of key values.
        /// </summary>
        bool CreateSelectionMiFromTable(string tblName, string keyCol, System.Collections.ArrayList indList);

        /// <summary>
        /// führt eine Tabellensuche aus
        /// </summary>
        /// <param name="searchTableName">Die Tabelle in der gesucht werden soll</param>
        /// <param name="searchInfoList">Informationen in welchem Tabellenset wie gesucht werden soll</param>
        /// <param name="resultTableName">Tabelle in dei die Suchergebnisse aufgenommen werden soll</param>
        /// <param name="colList">Spalten die in die Tabelle aufgenommen werden sollen -- optional wenn nicht alle</param>
        /// <param name="linkInfos">Art der Verknüpfung der Tabellen</param>
        /// <param name="searchString">der Suchstring</param>
        /// <param name="searchLevel">Die Suchebene</param>
        void Search(string searchTableName, List<SearchInfo> searchInfoList, string resultTableName, List<string> colList, CynoDor.Data.Tables.ILink.LinkInfo[] linkInfos, string searchString, ISearch.SearchLevel searchLevel);

        // function that returns a .NET DataSet object with 
        // the content of the Maps Tables
        DataSet GetDataSet(List<string> lstTables);

        /// <summary>
        /// Applies the aggregate or function text fkt to one column and returns the value untyped,
        /// so callers must convert it themselves.
        /// </summary>
        object GetColumnFunctionTempValue(string selTableName, string baseTableName, string columnName, string fkt);

        /// <summary>
        /// Like GetColumnFunctionTempValue, but the value is taken from a second table reached
        /// through the given links.
        /// </summary>
        object GetColumnFromTableFunctionTempValue(string selTableName, string baseTableName, string fromSelTableName, string fromBaseTableName, string columnName, string fkt, ILink.LinkInfo[] linkInfos);

        /// <summary>
        /// Appends the listed columns of sourceTab to resultTab; note the target comes first in the
        /// parameter list.
        /// </summary>
        void InsertIntoTable(string resultTab, string sourceTab, List<string> colList);

        /// <summary>
        /// Runs SQL that returns a single value, delivered as a string.
        /// </summary>
        string ExecuteScalarString(string sql);

        /// <summary>
        /// showErrMsg chooses whether a failure is reported to the user.
        /// </summary>
        string ExecuteScalarString(string sql, bool showErrMsg);

        /// <summary>
        /// Yields one DataTable for each requested table name.
        /// </summary>
        IEnumerable<DataTable> ExportData(List<string> lstTables);

        /// <summary>
        /// Closes the tables registered as temporary.
        /// </summary>
        void CloseTempTables();

        void CopySelection();



        /// <summary>
        /// Suchinformation für eine Spalte einer Tabelle
        /// </summary>
        [Serializable]
        public class SearchInfo
        {
            /// <summary>
            /// Search settings for a single column. The column type and the list of criteria are
            /// worked out on demand and cached; changing the table or column resets both caches.
            /// </summary>
            private int _id;
            private string _aliasName;
            private string _columnName;
            private ColumnTypeEnum _columnTyp;
            private string _tableName;
            private string _mapTableName;
            private List<SearchCriteriaEnum> _criteriaList;
            private SearchCriteriaEnum _searchCriteria;
            private string _searchValue;
            private IGisData _dataGis;

            /// <summary>
            /// Unknown marks the column type as not yet looked up; see ColumnTyp.
            /// </summary>
            public SearchInfo()
            {
                _columnTyp = ColumnTypeEnum.Unknown;
            }

            public int ID
            {
                get { return _id; }
                set { _id = value; }
            }

            public string AliasName
            {
                get { return _aliasName; }
                set { _aliasName = value; }
            }

            public string ColumnName
            {
                get { return _columnName; }
                set
                {
                    // Null and empty count as the same name, so switching between them keeps the
                    // caches; any real change drops them.
                    if ((_columnName ?? string.Empty) != (value ?? string.Empty))
                    {
                        _columnName = value;
                        _criteriaList = null;
                        _columnTyp = ColumnTypeEnum.Unknown;
                    }
                }
            }

            public ColumnTypeEnum ColumnTyp
            {
                get
                {
                    // Looked up on first read and cached. DataGis, TableName and ColumnName must
                    // be set before the first read, otherwise the chained lookup fails.
                    if (_columnTyp == ColumnTypeEnum.Unknown)
                    {
                        // Maps the database data type onto the four search kinds; every type not
                        // listed here, geometry and binary included, is searched as text.
                        switch (DataGis.Table(TableName).Column(ColumnName).DataTyp)
                        {
                            case ITable.IColumn.ColDataType.DbTypeInt:
                            case ITable.IColumn.ColDataType.DbTypeSmallInt:
                            case ITable.IColumn.ColDataType.DbTypeDouble:
                            case ITable.IColumn.ColDataType.DbTypedBaseDecimal:
                                _columnTyp = ColumnTypeEnum.Zahl;
                                break;
                            case ITable.IColumn.ColDataType.DbTypeBoolean:
                                _columnTyp = ColumnTypeEnum.WahrFalsch;
                                break;
                            case ITable.IColumn.ColDataType.DbTypeDate:
                                _columnTyp = ColumnTypeEnum.Datum;
                                break;
                            default:
                                _columnTyp = ColumnTypeEnum.Text;
                                break;
                        }
                    }
                    return _columnTyp;
                }
            }

            public string TableName
            {
                get { return _tableName; }
                set
                {
                    if ((_tableName ?? string.Empty) != (value ?? string.Empty))
                    {
                        _tableName = value;
                        _criteriaList = null;
                        _columnTyp = ColumnTypeEnum.Unknown;
                    }
                }
            }

            public string MapTableName
            {
                get { return _mapTableName; }
                set { _mapTableName = value; }
            }

            /// <summary>
            /// Only numbers and dates allow range criteria such as VonBis.
            /// </summary>
            public bool RangeSearchable
            {
                get
                {
                    ColumnTypeEnum typ = ColumnTyp;
                    return typ == ColumnTypeEnum.Zahl || typ == ColumnTypeEnum.Datum;
                }
            }

            public List<SearchCriteriaEnum> CriteriaList
            {
                get
                {
                    // Built on first access and cached until TableName or ColumnName changes.
                    if (_criteriaList == null)
                    {
                        _criteriaList = new List<SearchCriteriaEnum>();
                        SetCriteriaList();
                    }
                    return _criteriaList;
                }
            }

            public SearchCriteriaEnum SearchCriteria
            {
                get { return _searchCriteria; }
                set { _searchCriteria = value; }
            }

            public string SearchValue
            {
                get { return _searchValue; }
                set { _searchValue = value; }
            }

            public bool UsePreselection
            {
                get
                {
                    ColumnTypeEnum typ = ColumnTyp;
                    // Boolean and date columns give no preselection list; every other kind does.
                    return !(typ == ColumnTypeEnum.WahrFalsch || typ == ColumnTypeEnum.Datum);
                }
            }

            public IGisData DataGis
            {
                get { return _dataGis; }
                set { _dataGis = value; }
            }

            /// <summary>
            /// The list always starts with Gleich and Ungleich. Numbers and dates add less-than,
            /// greater-than and range; strings add text patterns and empty. Boolean and other types
            /// keep only the two defaults. Date goes through the numeric branch here, while
            /// ColumnTyp treats it as Datum.
            /// </summary>
            private void SetCriteriaList()
            {
                // Goes through the CriteriaList property, so _criteriaList must already exist; the
                // getter creates it before this call.
                CriteriaList.Add(SearchCriteriaEnum.Gleich);
                CriteriaList.Add(SearchCriteriaEnum.Ungleich);
                switch (DataGis.Table(TableName).Column(ColumnName).DataTyp)
                {
                    case ITable.IColumn.ColDataType.DbTypeInt:
                    case ITable.IColumn.ColDataType.DbTypeSmallInt:
                    case ITable.IColumn.ColDataType.DbTypeDouble:
                    case ITable.IColumn.ColDataType.DbTypedBaseDecimal:
                    case ITable.IColumn.ColDataType.DbTypeDate:
                        CriteriaList.Add(SearchCriteriaEnum.Kleiner);
                        CriteriaList.Add(SearchCriteriaEnum.Groesser);
                        CriteriaList.Add(SearchCriteriaEnum.VonBis);
                        break;
                    case ITable.IColumn.ColDataType.DbTypeString:
                        CriteriaList.Add(SearchCriteriaEnum.Beginnt);
                        CriteriaList.Add(SearchCriteriaEnum.Endet);
                        CriteriaList.Add(SearchCriteriaEnum.Enthaelt);
                        CriteriaList.Add(SearchCriteriaEnum.Leer);
                        break;
                }
            }

            /// <summary>
            /// Art der Spalte für die Suche
            /// </summary>
            public enum ColumnTypeEnum
            {
                Unknown = 0,
                Zahl = 1,
                Text = 2,
                WahrFalsch = 3,
                Datum = 4
            }

            /// <summary>
            /// Kriterien für die Suche
            /// </summary>
            public enum SearchCriteriaEnum
            {
                /// <summary>
                /// The values are grouped by tens: 0–1 equality, 11–14 text, 21–25 comparison and
                /// range, 31–34 age. They match SelectCriteria one for one, so a value can be cast
                /// between the two enums.
                /// </summary>
                Gleich = 0,
                Ungleich = 1,
                Beginnt = 11,
                Enthaelt = 12,
                Endet = 13,
                Leer = 14,
                Groesser = 21,
                GroesserGleich = 22,
                Kleiner = 23,
                KleinerGleich = 24,
                VonBis = 25,
                Aelter = 31,
                AelterGleich = 32,
                Juenger = 33,
                JuengerGleich = 34
            }
        }

        /// <summary>
        /// PArameter für 2. Spalte Anzeige für UserMapping  
        /// </summary>
        [Serializable]
        public struct SearchParam
        {
            /// <summary>
            /// Public fields of a serializable struct; renaming a field breaks stored serialized
            /// data.
            /// </summary>
            public string tblName;
            public string columnName;
            public string searchValue;
            public SelectCriteria selCriteria;
        }

        /// <summary>
        /// Kriterien für die Suche 
        /// </summary>
        public enum SelectCriteria : byte
        {
            /// <summary>
            /// Byte-sized counterpart of SearchCriteriaEnum with identical numeric values; keep the
            /// two in step.
            /// </summary>
            Gleich = 0,
            Ungleich = 1,
            beginnt = 11,
            enthaelt = 12,
            endet = 13,
            leer = 14,
            groesser = 21,
            groesserGleich = 22,
            kleiner = 23,
            kleinerGleich = 24,
            vonBis = 25,
            aelter = 31,
            aeltergleich = 32,
            juenger = 33,
            juengergleich = 34,
        }


        /// <summary>
        /// Tabellen-Set-Arten
        /// </summary>
        public enum TableSet : byte { FASTEDIT, USEREDIT = 7 }



        /// <summary>
        /// für die MapInfo und RDBMS-Tabellen in Selektionen
        /// </summary>
        public interface ISelection
        {
            /// <summary>
            /// Selection kept in step with the map window, on either MapInfo or a database
            /// platform.
            /// </summary>
            string BaseTableName { get; }
            string Name { get; }
            int RowCount { get; }
            bool FirstRowHasObject { get; }
            ITable.TableType BaseTableType { get; }

            /// <summary>
            /// Copies the selected object into tableName; selectNewRecord also selects the new row.
            /// </summary>
            void CopyObjectIntoTable(string tableName, bool selectNewRecord);

            /// <summary>
            /// Rebinds the selection to a platform; the overloads optionally take a base table and
            /// a selection name.
            /// </summary>
            void Set(ITable.TableType tableType);

            void Set(ITable.TableType tableType, string baseTblName);
            void Set(ITable.TableType tableType, string baseTblName, string selectionName);
        }

        /// <summary>
        /// für die MapInfo und RDBMS-Tabellen
        /// </summary>
        public interface ITable
        {
            /// <summary>
            /// A single table on MapInfo or a database platform. Many members expect the table to
            /// be open already.
            /// </summary>
            bool TableExists(TableParams @params);
            string Name { get; }
            bool Open { get; }
            bool HasDeletedRows { get; }
            /// <summary>
            /// True, wenn die Tabelle beim Öffnen als ReadOnly deklariert wird
            /// </summary>
            bool ReadOnly { get; }

            /// <summary>
            /// True, wenn die Tabelle Spatial ist
            /// </summary>
            bool Mappable { get; }

            /// <summary>
            /// Name der Spatialen Spalte
            /// </summary>
            string MappableColumn { get; }

            /// <summary>
            /// Bei Temptabellen wird die BasisTable fürs Spatial-Object verwendet
            /// </summary>
            string MappableTable { get; }
            IColumns Columns { get; }

            List<IColumn> PrimaryKey { get; }

            string PrimaryKeyColumn { get; }

            IRows Rows { get; }
            ITable.TableType GetTableType();
            string GetSchemaName();

            /// <summary>
            /// Gibt das I Columnobjekt mit dem entsprechenden Namen zurück
            /// </summary>
            /// <param name="pName">Name der gesuchten Spalte</param>
            /// <returns>das IColumnobjekt</returns>
            IColumn Column(string pName);   //returns the desired column ICollumn collection 

            /// <summary>
            /// Gibt das I Columnobjekt nach der Position zurück
            /// </summary>
            /// <param name="index">Position</param>
            /// <returns>das IColumnobjekt</returns>
            IColumn Column(int index);   //returns the desired column ICollumn collection by  column position


            string FilePath { get; }
            string FileName { get;}
            /// <summary>
            /// True wenn die Tabelle temporär ist
            /// </summary>
            bool Temporary { get; }

            /// <summary>
            /// Anzahl der Zeilen
            /// </summary>
            int Count { get; }

            bool HasChanged { get; }

            /// <summary>
            /// returns the UserTableName
            /// Deutsche Benutzfreundläche Tabellenname 
            /// </summary>
            string UserTableName { get; }

            /// <summary>
            /// returns the MapInfo coordinate system definition string
            /// </summary>
            string CoordSysString { get; }

            #region "+ New DataAccess +"

            // for some kind of backwardscompatibility
            // Should not be used in the future!
            DataTable GetDataTable();

            /// <summary>
            /// Holt den Inhalt einer Tabelle als DataTable
            /// Nutzung:
            /// Berechnungen, Update, Export
            /// 
            /// Die Tabelle muss vorher geöffnet sein!
            /// </summary>
            /// <param name="colList">Liste der zu ladenden Spalten</param>
            /// <returns>DataTable</returns>
            DataTable GetDataTable(string[] colList);

            DataTable GetDataTable(List<string> colList);

            DataTable GetDataTable(List<string> colList, string sqlWhere);

            /// <summary>
            /// Row-id range overloads let large tables be read in chunks; whether the end bound is
            /// inclusive is up to the implementation.
            /// </summary>
            DataTable GetDataTable(int startRowId, int endRowId);

            DataTable GetDataTable(int startRowId, int endRowId, string[] colList);

            DataTable GetDataTable(int startRowId, int endRowId, List<string> colList);

            DataTable GetDataTable(int startRowId, int endRowId, List<string> colList, string sqlWhere);


            /// <summary>
            /// Writes a DataTable, as returned by GetDataTable, back to the table.
            /// </summary>
            void SaveDataTable(DataTable dt);
            #endregion


            /// <summary>
            /// Runs a command against the table and returns its success; showErrMsg chooses whether
            /// errors are shown to the user.
            /// </summary>
            bool Execute(string command);
            bool Execute(string command, bool showErrMsg);

            string ExecuteScalar(string command);
            string ExecuteScalar(string command, bool showErrMsg);

            /// <summary>
            /// StartMethode für Datawarehouse
            /// </summary>
            /// <param name="baseTableName">Name der MapBasisTabelle</param>
            /// <returns>True wenns geklappt hat</returns>
            bool MakeMappable(string baseTableName);
            bool RemoveMappable();


            /// <summary>
            /// Öffnet eine Tabelle
            /// </summary>
            /// <param name="params">Die Parameter tragen die Informationen, wo die Tabelle liegt und wie sie geöffnet wird.</param>
            /// <returns>True wenn die Tabelle geöffnet werden konnte.</returns>

            bool OpenTable(TableParams @params);

            bool OpenTable(string tblPath, bool autoAddMap, bool addToTempTabListe);

            bool OpenTable(string tblPath, bool autoAddMap, bool addToTempTabListe, bool hide);

            /// <summary>
            /// Returns a subset of sourceCols suitable for sorting and grouping.
            /// </summary>
            List<string> GetMaxSortGroupColumns(List<string> sourceCols);

            void DeleteAllRows();

            /// <summary>
            /// Schließt die Tabelle und entfernt diese aus der Taballen-Collection
            /// </summary>
            void Close();

            /// <summary>
            /// löscht die Tabelle
            /// </summary>
            void Drop();

            /// <summary>
            /// speichert die Datentabelle be Temporären
            /// </summary>
            void Commit();

            /// <summary>
            /// Overloads commit to a file path and, optionally, a file type.
            /// </summary>
            void Commit(string path);

            void Commit(string path, string type);

            /// <summary>
            /// Commit options: interactive prompting, how collisions are resolved, and whether
            /// object data is converted.
            /// </summary>
            void Commit(bool interactive, CommitAutomatic commitAutomatic, ConvertObjects convertObjects);

            void Rollback();
            void Refresh();

            void Export2MDB(string mdbFileName, string tblName);
            void ExportCSV(string csvFileName);

            XElement ToXml(List<string> columnNames);

            System.Data.DataTable ToDataTable(List<string> columnNames);

            void SaveAsAccess(string mdbFileName, string tabFile);

            /// <summary>
            /// Speichert die Tabelle mit ihren wesentlichen Spalten in einer RDBMS ab.
            /// Dabei wird der Name der Primärschlüsselspalte im RDBMS-Referenzsystem verwendet.
            /// Falls die Tabelle bereits existiert bzw. die Schlüsselspalte im RDBMS-Referenzsystem nicht definiert ist, wird nichts ausgeführt.
            /// Bzw., falls kein RDBMS-Zugriff möglich ist ergeben sich Fehlermedlungen.
            /// Die temporären Spalten Geo_Area und Geo_RectPos werden nicht abgelegt.
            /// </summary>
            /// <param name="destinationTableName">Tabellenname in der RDBMS</param>
            /// <returns>True wenn es geklappt hat.</returns>

            bool SaveAsDbmsTable(string baseTableName, string destinationTableName, ref string message);

            /// <summary>
            /// Speichert die Tabelle mit ihren wesentlichen Spalten in einer RDBMS ab.
            /// Dabei wird der Name der Primärschlüsselspalte im RDBMS-Referenzsystem verwendet.
            /// Falls die Tabelle bereits existiert bzw. die Schlüsselspalte im RDBMS-Referenzsystem nicht definiert ist, wird nichts ausgeführt.
            /// Bzw., falls kein RDBMS-Zugriff möglich ist ergeben sich Fehlermedlungen.
            /// Die temporären Spalten Geo_Area und Geo_RectPos werden nicht abgelegt.
            /// </summary>

            /// <param name="tableParams">TableParams</param>
            /// <returns>True wenn es geklappt hat.</returns>
            bool SaveAsDbmsTable(TableParams tableParams, ref string message);


            /// <summary>
            /// Reads the untyped value of one cell by column name and row index.
            /// </summary>
            object GetRawValue(string colName, int index);

            /// <summary>
            /// Aktualisiert die Tabellen im Rahmen Aggregierung!!!
            /// </summary>
            bool RunUpdateCommand(string cmd, bool commit);

            /// <summary>
            /// Einstellungen Tabellenset
            /// Die Methode setzt Tabelleneinstellungen abhängig vom Parameter on/off
            /// </summary>
            /// <param name="setting">die Tabellenset</param>
            /// <param name="setOn">ein/aus</param>
            bool SetTable(TableSet setting, bool setOn);

            /// <summary>
            /// Liefert eine Liste mit den Tabellen in der GisDaten
            /// </summary>
            /// <returns>Liste of String</returns>
            List<string> GetList();

            /// <summary>
            /// Liefert eine Liste mit den Tabellen in der GisDaten abhängig der Parameter für temporär Tabellen
            /// </summary>
            /// <returns>Liste of String</returns>
            List<string> GetList(bool includeTemporary);

            /// <summary>
            /// Copies the object of the first row of the selection table onto this table's object.
            /// </summary>
            void UpdateTableObjectWithFirstSelTabObject(string selectionTableName);

            /// <summary>
            /// Takes and returns a column list as a single string.
            /// </summary>
            string GetCleanedColumnList(string columnList);

            /// <summary>
            /// Pairs a table name with its platform. Both fields are readonly, so the default
            /// instance always holds the empty name and Unknown.
            /// </summary>
            public class iTableBaseInfo
            {
                public readonly string Name;
                public readonly TableType TableType;
                public iTableBaseInfo()
                {
                    Name = "";
                    TableType = TableType.Unknown;
                }
                public iTableBaseInfo(string tblName, TableType tblType)
                {
                    Name = tblName;
                    TableType = tblType;
                }
            }



            /// <summary>
            /// die verwendete Tabellenart
            /// </summary>
            public enum TableType { MapInfo, SQLServer, Oracle, PostgreSQL, Unknown = 100 }
            /// <summary>
            /// Parameter für Tabellenzugriff wie Geöffnet wird nach aufrufen von OpenTable)
            /// </summary>
            public enum DbmsOpenType { Link, Direct, DirectwithCache, NoOpen }
            /// <summary>
            /// Optionen für Auslösen von Speichern vor dem Schlie0en der Talble
            /// </summary>
            public enum CommitAutomatic { NoCollisopn, ApplyUpdates, DiscardUpdates }

            /// <summary>
            /// Möglichkeiten beim Commit,wenn die Daten von Objekten ins RowSet von ODP.Net geschrieben wurden
            /// </summary>
            public enum ConvertObjects { On, Off, Interactive }





            /// <summary>
            /// ITable.Columns Interface
            /// Eine Spalte muss immer in einer ITable vorhanden sein, diese darf nie null werden.
            /// </summary>
            public interface IColumn
            {
                /// <summary>
                /// gibt zurück, ob die Spalte in der Datentabelle vorhanden ist
                /// </summary>
                bool Exists { get; }

                /// <summary>
                /// das Tabellenobjekt, in dem die Spalte enthalten ist
                /// </summary>
                ITable Table { get; }      // has a reference to the Table which it belongs to  !! important to access methods i.e.GetValueList!!

                string Name { get; }       // Column Name    

                string Caption { get; }

                int Index { get; }         // Column Position in the table

                ColDataType DataTyp { get; }

                /// <summary>
                /// gibt die Länge eines Char/String/Memo-Attributs zurück.
                /// </summary>
                int Width { get; }         // String length of Char, string, memo Columns

                int DecPlaces { get; }     // Decimal Places of Double Columns

                


                /// <summary>
                /// True, wenn eine Spalte im Index aktiviert ist
                /// </summary> 
                bool IsIndexed { get; }

                string ExecuteScalarAggregateString(AggregateFunction funktion);

                long ExecuteScalarAggregateLong(AggregateFunction funktion);

                int ExecuteScalarAggregateInteger(AggregateFunction funktion);

                double ExecuteScalarAggregateDouble(AggregateFunction funktion);

                string PrepareFunctionValue(string fkt);
                string PrepareFunctionValue(string fkt, string fromTableName, ILink.LinkInfo[] linkInfos);

                string PrepareFunctionValue(string fkt, string fromTableName, ILink.LinkInfo[] linkInfos, bool dynamic);

                void UpdateWithFunction(string fkt);

                void UpdateWithFunction(string fkt, string fromTableName, ILink.LinkInfo[] linkInfos);

                void UpdateWithFunction(string fkt, string fromTableName, ILink.LinkInfo[] linkInfos, bool dynamic);

                void UpdateWithValue(string value);

                void UpdateWithTableColumn(string fromSelTableName, ILink.LinkInfo[] linkInfos);              // method to populate a column; use PrepareFunctionValue first to get the result table

                string GetAutoValue();      // Tests column (using distinct & group by on the first 500 records) to determine if autosequencing should be used.

                System.Collections.ArrayList GetValueList();     // method to  return all available records of a column in the table

                /// <summary>
                /// Ermittelt den MAX-Wert der Spalte
                /// </summary>
                /// <returns>MAX-Wert</returns>
                string GetMaxValue();

                /// <summary>
                /// Ermittelt den MIN-Wert der Spalte
                /// </summary>
                /// <returns>MIN-Wert</returns>
                string GetMinValue();


                /// <summary>
                /// enum Aggregatfunktionen 
                /// </summary>
                public enum AggregateFunction
                {
                    /// <summary>
                    /// liefert den Max-Wert der Spalte
                    /// </summary>
                    MAX,
                    /// <summary>
                    /// liefert den Min-Wert der Spalte
                    /// </summary>
                    MIN
                }

                /// <summary>
                /// ENUM der Varianzen der Datentypen
                /// </summary>
                public enum ColDataType
                {
                    /// <summary>
                    /// Ganzzahl mit 4 Byte
                    /// </summary>
                    [System.ComponentModel.Description("int")]
                    DbTypeInt,  // int4
                    /// <summary>
                    /// Ganzzahl mit 2 Byte
                    /// </summary>
                    [System.ComponentModel.Description("smallint")]
                    DbTypeSmallInt,
                    /// <summary>
                    /// double Wert
                    /// </summary>
                    [System.ComponentModel.Description("float")]
                    DbTypeDouble, // number
                    /// <summary>
                    /// Dezimalzahl
                    /// </summary>
                    [System.ComponentModel.Description("decimal")]
                    DbTypedBaseDecimal,
                    /// <summary>
                    /// ACHTUNG: in MapInfo 1/0 Mapinfo0 hat aber boolean
                    /// </summary>
                    [System.ComponentModel.Description("logical")]
                    DbTypeBoolean,
                    /// <summary>
                    /// Zeichenkette 
                    /// ACHTUNG: epsg : varchar(12) memo notes 
                    /// </summary>
                    [System.ComponentModel.Description("char")]
                    DbTypeString, //Zeichen, Memo, varchar, nchar, ntext, nvarchar
                                  /// <summary>
                                  /// Datum
                                  /// </summary>
                    [System.ComponentModel.Description("date")]
                    DbTypeDate, // langes Datum - 4-stelliges Jahr
                    /// <summary>
                    /// Geometriedatentyp
                    /// </summary>
                    [System.ComponentModel.Description("graphic")]

                    DbTypeFeatureGeometry, // geometry y rectangle*
                    /// <summary>
                    /// binärdaten
                    /// </summary>
                    DbTypeBinary,  // image text
                    /// <summary>
                    /// Schlüsseldatentyp 
                    /// ACHTUNG image zu string
                    /// </summary>
                    DbTypeKey, // rowid sqlbinary varbinary binary
                    /// <summary>
                    /// Referenzsystemdatentyp
                    /// </summary>
                    DbTypeCoordSys,        //image in sql2008
                    /// <summary>
                    /// Stildatentyp
                    /// </summary>
                    DbTypeStyle,
                    /// <summary>
                    /// Rasterdatentyp
                    /// </summary>
                    DbTypeRaster,
                    /// <summary>
                    /// Griddatentyp
                    /// </summary>
                    DbTypeGrid,
                    /// <summary>
                    /// WMSdatentyp
                    /// </summary>
                    DbTypeWms,

                    /// <summary>
                    /// Zeitdatentyp
                    /// </summary>
                    [System.ComponentModel.Description("time")]
                    DbTypeTime,
                    /// <summary>
                    /// Datums-Zeitdatentyp
                    /// </summary>
                    [System.ComponentModel.Description("datetime")]
                    DbTypeDateTime
                }
            } // ende Column


        #region "Columns Collecion Haltere"
            /// <summary>
            /// Columns Collection Interface
            /// </summary>
            public interface IColumns
            {
                int Count { get; }  
                void Add(string colName, IColumn.ColDataType dataType, int width, int decimalplaces, bool showMsg);

                /// <summary>
                /// gibt eine Liste der Tabellenspalten zurück
                /// </summary>
                /// <returns>Liste der vorhandenen Tabellenspalten</returns>
                List<string> GetList();

            }
        #endregion
        #region "Rows Collection Interface"
            /// <summary>
        /// Rows Collection Interface
        /// </summary>
            public interface IRows
            {
                int Count { get; }
                ITable Table { get; }
   

                /// <summary>
                /// Fügt eine Datenzeile in die Datentabelle hinzu.
                /// </summary>
                /// <param name="selectNewRecord">
                /// Wenn Option true, dann wird Zeile in der Selektionstabelle dazu hinzugefügt.
                /// Wenn Option false, dann wird keine Zeile in der Selektionstabelle dazu hinzugefügt.
                /// </param>
                /// <remarks>
                /// Ein Änderungsflag wird gesetzt, 
                /// das im TableObjekt abgefragt werden kann.
                /// </remarks>
                void Add(bool selectNewRecord);

            }
        #endregion
            public struct TableParams
            {
                /// <summary>
                /// Wenn aus dem Pfad der Tabelle geöffnet werden soll
                /// </summary>
                public string Path;
                /// <summary>
                /// Wenn die MapTabelle hinzugefügt werden soll
                /// </summary>
                public bool AddMap;
                /// <summary>
                /// Navigationsleiste einblenden?
                /// </summary>
                public bool Hide;
                /// <summary>
                /// Wenn die Tabelle zu den TempTables hinzugefügt werden soll
                /// </summary>
                public bool AddToTempTabListe;
                /// <summary>
                /// Wenn die Tabelle ReadOnly geöffnet werden soll
                /// </summary>
                public bool ReadOnly;

                /// <summary>
                /// Wenn aus der Datenbank geöffnet werden soll
                /// </summary>
                public CynoDor.Data.IDbSettings DbmsConnSettings;
                /// <summary>
                /// Wenn aus der Datenbankquery geöffnet werden soll
                /// </summary>
                public string DbmsQuery;
                /// <summary>
                /// Wenn aus der Datenbanktabelle geöffnet werden soll
                /// </summary>
                public string DbmsTable;
                /// <summary>
                /// Basistabelle wenn nicht Tabelle geöffnet wird
                /// </summary>
                public string DbmsBaseTable;
                /// <summary>
                /// Wenn aus der Datenbankschema geöffnet werden soll
                /// </summary>
                public string DbmsSchema;
                /// <summary>
                /// Plattform, aus der die Daten geöffnet werden sollen
                /// </summary>
                public TableType TableType;
                /// <summary>
                /// Name, unter der die Tabelle geöffnet werden soll
                /// </summary>
                public string Name;

                /// <summary>
                /// How a database table is opened: linked, direct or direct with cache, or not
                /// opened at all.
                /// </summary>
                public DbmsOpenType DbmsOpenType;

                /// <summary>
                /// Asks that an already open table of the same name be closed before opening.
                /// </summary>
                public bool CloseIfOpen;

                /// <summary>
                /// Opens the table with user editing switched off.
                /// </summary>
                public bool UserEditOff;
            }
        }   // ende ITable

        /// <summary>
        /// One pair of join columns, LinkCol1 in the first table matched with LinkCol2 in the
        /// second.
        /// </summary>
        public struct CreateTempTableLinkCols
        {

            public string LinkCol1;
            public string LinkCol2;
        }


        /// <summary>
        /// Display settings of one map layer, identified by name.
        /// </summary>
        public struct CynoDorLayer
        {
            public string Name;

            public int StyleOverridingBackGround;

            public bool Selectable;

            public bool ShowLineDirection;
        }
    }
}
