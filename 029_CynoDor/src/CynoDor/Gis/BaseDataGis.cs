using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Linq;

using CynoDor.Contracts.Data;
using Microsoft.VisualBasic;

namespace CynoDor.Gis
{

	/// <summary>
	/// Abstract class of the gis system to provide some control functions.
	/// The implementation of abstract methods of this class are mapinfo and dbms-specific. 
	/// </summary>
	[System.Serializable(), System.Runtime.InteropServices.ComVisible(false)]public abstract class BaseDataGis : CynoDor.Contracts.Gis.IGisData
	{


		// IGisData Member

		public abstract bool Execute(string command, bool showErrMsg = true);

		public abstract string ExecuteScalar(string command, bool showErrMsg = true);

		public abstract string HandleQuotes(string val);

		/// <summary>
		/// Gets id of the gis system(GIS_ID of the table saved in kenndaten database).
		/// </summary>
		/// <value></value>
		/// <returns></returns>
		/// <remarks></remarks>
		public abstract int GisId {
			get;
		}

		/// <summary>
		/// Gets the type of the gis system.
		/// </summary>
		/// <value></value>
		/// <returns></returns>
		/// <remarks></remarks>
		public abstract CynoDor.Contracts.Gis.IGis.GisType GisType {
			get;
		}

		/// <summary>
		/// Creates a selection from specific table with baseTableName.
		/// </summary>
		/// <param name="tableName">Name of the table to be retrieved.</param>
		/// <param name="baseTableName">Name of the table where objects should be selected.</param>
		/// <returns></returns>
		/// <remarks></remarks>
		public abstract bool CreateSelectionFromTable(string tableName, string baseTableName);

		/// <summary>
		/// Creates a selection with public_id of the base table.
		/// </summary>
		/// <param name="tableName">Name of the table to be retrieved.</param>
		/// <param name="keyCol">Column name (key) of the base table.</param>
		/// <param name="indList">List of values (public_id) which should be selected.</param>
		/// <returns></returns>
		/// <remarks></remarks>
		public abstract bool CreateSelectionFromTable(string tableName, string keyCol, ArrayList indList);

		/// <summary>
		/// Creates a temporary table from specific table, by selecting rows according to the info links.
		/// The objects of selection records which (table type is selection) are also selected.
		/// Link informations can be got by calling the function GetLinkInfos with specific baseTable and attrTable.
		/// </summary>
		/// <param name="sourceTab">The source table to be retrieved.</param>
		/// <param name="resultTab">The name fo resulting table.</param>
		/// <param name="linkInfos">Array of link informations.</param>
		/// <returns></returns>
		/// <remarks></remarks>
		public abstract CynoDor.Contracts.Gis.IGisData.ITable CreateTempTable(string sourceTab, string resultTab, CynoDor.Contracts.Data.Tables.ILink.LinkInfo[] linkInfos);

		/// <summary>
		/// Creates temporary table like above with order by.
		/// </summary>
		/// <param name="sourceTab">The source table to be retrieved.</param>
		/// <param name="resultTab">The name fo resulting table.</param>
		/// <param name="linkInfos">Array of link informations.</param>
		/// <param name="orderBy">Order (sortierung) attribute.</param>
		/// <returns></returns>
		/// <remarks></remarks>
		public abstract CynoDor.Contracts.Gis.IGisData.ITable CreateTempTable(string sourceTab, string resultTab, CynoDor.Contracts.Data.Tables.ILink.LinkInfo[] linkInfos, string orderBy);

		/// <summary>
		/// Creates temporary table like above with order by and where cluase.
		/// </summary>
		/// <param name="sourceTab">The source table to be retrieved.</param>
		/// <param name="resultTab">The name fo resulting table.</param>
		/// <param name="linkInfos">Array of link informations.</param>
		/// <param name="where">Where clause</param>
		/// <param name="orderBy">Order (sortierung) attribute.</param>
		/// <returns></returns>
		/// <remarks></remarks>
		public abstract CynoDor.Contracts.Gis.IGisData.ITable CreateTempTable(string sourceTab, string resultTab, CynoDor.Contracts.Data.Tables.ILink.LinkInfo[] linkInfos, string where, string orderBy);

		/// <summary>
		/// Creates a temporary table from specific table according to the specific mappable table
		/// in the same schema. The index variable indicates the serial number of mappble table.
		/// </summary>
		/// <param name="sourceTab">The source table to be retrieved.</param>
		/// <param name="resultTab">The name fo resulting table.</param>
		/// <param name="index">Index of mappable table.</param>
		/// <returns></returns>
		/// <remarks></remarks>
		public abstract CynoDor.Contracts.Gis.IGisData.ITable CreateTempTable(string sourceTab, string resultTab, int index);

		/// <summary>
		/// Create temporary table based on sql where statement (column and values).
		/// </summary>
		/// <param name="sourceTab">The source table to be retrieved.</param>
		/// <param name="resultTab">The name fo resulting table.</param>
		/// <param name="sqlWhere">Where clause (column and value)</param>
		/// <returns></returns>
		/// <remarks></remarks>
		public abstract CynoDor.Contracts.Gis.IGisData.ITable CreateTempTable(string sourceTab, string resultTab, string sqlWhere);

		public abstract CynoDor.Contracts.Gis.IGisData.ITable CreateTempTable(string sourceTab, string resultTab, string valKeyColName, string keyValue, bool isEqual);

		/// <summary>
		/// Create temporary table based on given colList and where clause, if no columns in the list(use *) 
		/// </summary>
		/// <param name="sourceTab">The source table to be retrieved.</param>
		/// <param name="resultTab">The name fo resulting table.</param>
		/// <param name="colList">Column name list</param>
		/// <returns></returns>
		/// <remarks></remarks>
		public abstract CynoDor.Contracts.Gis.IGisData.ITable CreateTempTable(string sourceTab, string resultTab, List<string> colList);

		/// <summary>
		/// Create temporary table based on given colList and where clause, if no columns in the list(use *) 
		/// </summary>
		/// <param name="sourceTab">The source table to be retrieved.</param>
		/// <param name="resultTab">The name fo resulting table.</param>
		/// <param name="colList">Column name list.</param>
		/// <param name="where">Where clause.</param>
		/// <returns></returns>
		/// <remarks></remarks>
		public abstract CynoDor.Contracts.Gis.IGisData.ITable CreateTempTable(string sourceTab, string resultTab, List<string> colList, string where);

		public abstract CynoDor.Contracts.Gis.IGisData.ITable CreateTempTableFromNewRecord(string sourceTab, string resultTab, string valKeyColName, object keyValue, bool isEqual);

		/// <summary>
		/// Create a temp table from new record.
		/// </summary>
		/// <param name="sourceTab">Source table</param>
		/// <param name="resultTab">Result table name</param>
		/// <param name="keyValues">All columnName and values</param>
		/// <returns></returns>
		/// <remarks></remarks>
		public abstract CynoDor.Contracts.Gis.IGisData.ITable CreateTempTableFromNewRecord(string sourceTab, string resultTab, params KeyValuePair<string, object>[] keyValues);

		/// <summary>
		/// Creates temporary table from selection.
		/// </summary>
		/// <param name="resultTab">The name fo resulting table.</param>
		/// <returns></returns>
		/// <remarks></remarks>
		public abstract CynoDor.Contracts.Gis.IGisData.ITable CreateTempTableFromSelection(string resultTab);

		/// <summary>
		/// Create temporary table from selection with given column list.
		/// </summary>
		/// <param name="resultTab">The name fo resulting table.</param>
		/// <param name="colList">Column name list</param>
		/// <returns></returns>
		/// <remarks></remarks>
		public abstract CynoDor.Contracts.Gis.IGisData.ITable CreateTempTableFromSelection(string resultTab, List<string> colList);

		/// <summary>
		/// Create temporary table from selection with given primary key column. This table is only
		/// for graphical selection, which create a temporary table in mapinfo, select objects based on the given
		/// primary key value, save the selection as new temporary table(caller give the name).
		/// This function is wrote for graphical selection,  which will then be wrote in 
		/// kenndaten database as graphical selection.
		/// </summary>
		/// <param name="resultTab">The name fo resulting table.</param>
		/// <param name="primaryKeyCol">Column name of own mappable table.</param>
		/// <param name="tableType">Table type to be selected. Function should exclude objects
		/// which are unvisible in selection window(check in Tables_all)./// </param>
		/// <returns></returns>
		/// <remarks></remarks>
		public abstract CynoDor.Contracts.Gis.IGisData.ITable CreateTempTableFromSelection(string resultTab, string primaryKeyCol, CynoDor.Contracts.Gis.IGis.TableType tableType);

		/// <summary>
		/// Creates a temporary table containing the objects in the selection which are located (object) in the
		/// specified basetable.
		/// </summary>
		/// <param name="sourceTab">The source table to be retrieved.</param>
		/// <param name="resultTab">The name fo resulting table.</param>
		/// <param name="baseTableName">Name of the base table.</param>
		/// <returns></returns>
		/// <remarks></remarks>
		public abstract CynoDor.Contracts.Gis.IGisData.ITable CreateTempTableFromTable(string sourceTab, string resultTab, string baseTableName);

		/// <summary>
		/// Creates a temporary table combining two source tables (natural join) with link column info given by users.
		/// Link information should be store in linkCols array : (sourceTab1_Col,sourceTab2_Col).
		/// </summary>
		/// <param name="sourceTab1">The source table to be retrieved.</param>
		/// <param name="sourceTab2">The source table to be retrieved.</param>
		/// <param name="linkCols">Array of column link information which stored in a structure.</param>
		/// <param name="resultTab">The name fo resulting table.</param>
		/// <returns></returns>
		/// <remarks></remarks>
		public abstract CynoDor.Contracts.Gis.IGisData.ITable CreateTempTableLink(string sourceTab1, string sourceTab2, CynoDor.Contracts.Gis.IGisData.CreateTempTableLinkCols[] linkCols, string resultTab);

		/// <summary>
		/// Export from GeoDB tables in a mdb-file.
		/// It gets a list of table and then create data table from database for each table in the list
		/// </summary>
		/// <param name="lstTables">Table names list.</param>
		/// <remarks></remarks>
		public abstract IEnumerable<DataTable> ExportData(List<string> lstTables);

		/// <param name="selTableName">Selection table name from which to get columns.</param>
		/// <param name="baseTableName">Base Table name from which to get columns.</param>
		/// <param name="fromSelTableName">The table name of function field retrieved from.</param>
		/// <param name="fromBaseTableName">The base table name of function field retrieved from.</param>
		/// <param name="columnName">The name of the column where the function is stored in.</param>
		/// <param name="fkt">Function expression.</param>
		/// <param name="linkInfos">Link info.</param>
		/// <returns></returns>
		/// <remarks>
		/// </remarks>
		public abstract object GetColumnFromTableFunctionTempValue(string selTableName, string baseTableName, string fromSelTableName, string fromBaseTableName, string columnName, string fkt, CynoDor.Contracts.Data.Tables.ILink.LinkInfo[] linkInfos);

		/// <summary>
		/// Gets function result from selction table.
		/// </summary>
		/// <param name="selTableName">Seletion table name, the selection of current session.</param>
		/// <param name="baseTableName">Base table name</param>
		/// <param name="columnName">The name of the column where the function is stored in.</param>
		/// <param name="fkt">Function expression.</param>
		/// <returns></returns>
		/// <remarks></remarks>
		public abstract object GetColumnFunctionTempValue(string selTableName, string baseTableName, string columnName, string fkt);

		/// <summary>
		/// Get dataset from database by tablename.
		/// </summary>
		/// <param name="lstTables">Table names list.</param>
		/// <returns></returns>
		/// <remarks></remarks>
		public abstract DataSet GetDataSet(List<string> lstTables);

		/// <summary>
		/// Gets key columns for the road or network segment.
		/// </summary>
		/// <value></value>
		/// <returns></returns>
		/// <remarks></remarks>
		public abstract string KeyColName {
			get;
		}

		/// <summary>
		/// Gets the selection, which contains seleced object(rows).
		/// </summary>
		/// <value></value>
		/// <returns></returns>
		/// <remarks></remarks>
		public abstract CynoDor.Contracts.Gis.IGisData.ISelection Selection {
			get;
		}

		/// <summary>
		/// Get Table by tablename.
		/// </summary>
		/// <param name="name"></param>
		/// <value></value>
		/// <returns></returns>
		/// <remarks></remarks>
		public abstract CynoDor.Contracts.Gis.IGisData.ITable Table(string name);

		/// <summary>
		/// Gets the <see cref="IGisData.ITable" /> with the specified name and schema.
		/// </summary>
		/// <value></value>
		/// <returns></returns>
		/// <remarks></remarks>
		public abstract CynoDor.Contracts.Gis.IGisData.ITable Table(string name, string schema);

		/// <summary>
		/// Closes all temporary tables.
		/// </summary>
		/// <remarks>
		/// </remarks>
		public abstract void CloseTempTables();

		/// <summary>
		/// These are suffixes matched against column names of any table. They catch the sub-fields
		/// of spatial columns whatever the column is called.
		/// </summary>
		public static readonly string[] HiddenColumnsEnd = new string[] {
			".sdo_gtype",
			".sdo_srid",
			".sdo_point",
			".sdo_point.x",
			".sdo_point.y",
			".sdo_point.z",
			".sdo_elem_info",
			".sdo_ordinates"
		};
		/// <summary>
		/// These are exact column names. They are hidden from attribute views and exports because
		/// they hold geometry, style or row identity.
		/// </summary>
		public static readonly string[] HiddenColumns = new string[] {
			"mi_style",
			"sp_geometry",
			"geom",
			"geom_deckel",
			"rowid",
			"geoloc",
			"mapinfo_id",
			"geoloc.sdo_gtype",
			"geoloc.sdo_srid",
			"geoloc.sdo_point",
			"geoloc.sdo_point.x",
			"geoloc.sdo_point.y",
			"geoloc.sdo_point.z",
			"geoloc.sdo_elem_info",
			"geoloc.sdo_ordinates"
		};
		/// <summary>
		/// Data type names are listed in lower case, so any comparison against them must lowercase
		/// the type name first.
		/// </summary>
		public static readonly string[] HiddenColumnsDataype = new string[] {
			"xml",
			"system.xml.linq.xelement",
			"geometry"
		};

		/// <summary>
		/// These fixed defaults back the RowId and DefaultSelectionTableName properties. Derived
		/// classes can override only DefaultSelectionTableName.
		/// </summary>
		protected BaseDataGis() : base()
		{
			_RowId = "rowid";
			_DefaultSelectionTableName = "Selection";

		}

		public const string TmpMultiJoin = "tmpMultiJoin";
		public const int MaxTableNameLength = 30;

		private string _RowId;
		private string _DefaultSelectionTableName;


		/// <summary>
		/// Instance of the TableManager.
		/// </summary>
		/// <value></value>
		/// <returns></returns>
		/// <remarks></remarks>
		public Tables.TableManager TableManager {
			// The manager is static in Globals, so every BaseDataGis instance and its tables share
			// a single table manager.
			get { return Globals.TableManager; }
		}

		/// <summary>
		/// Name of the row id column comes within the database file.
		/// </summary>
		/// <value></value>
		/// <returns></returns>
		/// <remarks></remarks>
		public string RowId {
			get { return _RowId; }
		}

		/// <summary>
		/// The default selection table name.
		/// </summary>
		/// <value></value>
		/// <returns></returns>
		/// <remarks></remarks>
		public virtual string DefaultSelectionTableName {
			get { return _DefaultSelectionTableName; }
		}

		/// <summary>
		/// Remove hidden columns. If these columns are primary key, remove primary key 
		/// definition.
		/// </summary>
		/// <param name="dt"></param>
		/// <returns></returns>
		/// <remarks></remarks>
		public static DataTable RemoveHiddenColumns(DataTable dt)
		{

			// A column is hidden when its name is one of HiddenColumns, when its name ends with
			// one of HiddenColumnsEnd (compared ignoring case), or when its .NET data type is a
			// geometry type. For example, "geoloc" and "shape.sdo_srid" are both dropped.
			var cols = dt.Columns.Cast<object>().Where(c => (StringExtensions.IsIn(((DataColumn)c).ColumnName, HiddenColumns) || ((DataColumn)c).ColumnName.EndsWithIC(HiddenColumnsEnd)) || StringExtensions.IsIn(((DataColumn)c).DataType.ToString(), CynoDor.Contracts.Data.DataTypeNames.GeometryTypeFullNames));

			// The matches are copied to a list first, because the lazy query reads dt.Columns and
			// removing columns while it enumerates would break the enumeration.
			foreach (var c in cols.ToList()) {
				// DataTable will not remove a column that belongs to the primary key constraint.
				// In that case the whole key is cleared, including any other key columns, and the
				// table is left without a primary key.
				if (dt.PrimaryKey.Contains((DataColumn)c)) {
					// remove primary key
					dt.PrimaryKey = null;
				}
				dt.Columns.Remove((DataColumn)c);
			}

			// The same DataTable instance is changed in place and returned. It is not a copy.
			return dt;
		}

		protected virtual string HandleTableName(string schema, string tableName)
		{
			string result = null;

			// With no schema the bare table name is used. Otherwise the name is qualified, for
			// example schema "gis" and table "road" give "gis.road". Quoting is left to overrides.
			if (!StringExtensions.IsNotEmpty(schema)) {
				result = tableName;
			} else {
				result = string.Format("{0}.{1}", schema, tableName);
			}
			return result;
		}

		/// <summary>
		/// The base version applies no quoting. DBMS-specific subclasses override this, and NameSql
		/// and FullNameSql pick the override up.
		/// </summary>
		protected virtual string HandleColumnName(string colName)
		{
			return colName;
		}

		protected virtual string HandleOrderBy(string orderBy)
		{
			return orderBy;
		}

		protected virtual string GetExpression(CynoDor.Contracts.Gis.IGisData.DbExpression expression, params string[] arguments)
		{
			// Only the first argument is used, and at least one must be passed or indexing throws.
			// The enum name becomes the function name, for example Max with "len_x" gives
			// "Max(len_x)".
			return string.Format("{0}({1})", expression, arguments[0]);
		}

		/// <summary>
		/// The base table is ignored here. Only subclasses that need it for routing the command
		/// take it into account.
		/// </summary>
		public virtual bool Execute(string command, string baseTable, bool showErrMsg = true)
		{
			return Execute(command, showErrMsg);
		}

		/// <summary>
		/// The base table is ignored here, as in Execute above.
		/// </summary>
		public virtual string ExecuteScalar(string command, string baseTable, bool showErrMsg = true)
		{
			return ExecuteScalar(command, showErrMsg);
		}

		public virtual bool CreateSelectionMiFromTable(string tableName, string baseTableName)
		{
			throw new NotImplementedException();
		}

		public virtual bool CreateSelectionMiFromTable(string tableName, string keyCol, ArrayList indList)
		{
			throw new NotImplementedException();
		}

		public virtual CynoDor.Contracts.Gis.IGisData.ITable CreateTempTableFromDataTable(string resultTab, string baseTableName, DataTable resultTabDt)
		{
			throw new NotImplementedException("CreateTempTableFromDataTable");
		}

		public virtual CynoDor.Contracts.Gis.IGisData.ITable CreateTableFromDataTable(string resultTab, DataTable resultTabDt)
		{
			throw new NotImplementedException();
		}

		/// <summary>
		/// This does nothing by default. Subclasses that keep a separate selection copy override
		/// it.
		/// </summary>
		public virtual void CopySelection()
		{
		}

		/// <summary>
		/// This is the common base for selection wrappers. Each GIS/DBMS flavour supplies the
		/// selection state through Set and the abstract properties.
		/// </summary>
		[Serializable()]protected abstract class BaseSelectionInfo : CynoDor.Contracts.Gis.IGisData.ISelection
		{

			protected BaseSelectionInfo() : base()
			{

			}

			public abstract string BaseTableName {
				get;
			}
			public abstract bool FirstRowHasObject {
				get;
			}
			public abstract string Name {
				get;
			}
			public abstract int RowCount {
				get;
			}
			public abstract CynoDor.Contracts.Gis.IGis.TableType BaseTableType {
				get;
			}
			public abstract void Set(CynoDor.Contracts.Gis.IGis.TableType tableType, string baseTblName);
			public abstract void Set(CynoDor.Contracts.Gis.IGis.TableType tableType, string baseTblName, string selectionName);

			public virtual void CopyObjectIntoTable(string tableName, bool selectNewRecord)
			{
				throw new NotImplementedException("CopyObjectIntoTable");
			}
		}

		/// <summary>
		/// This is the common base for table wrappers. It keeps the state shared by all flavours
		/// and turns names into SQL through the owning BaseDataGis.
		/// </summary>
		public abstract class BaseTableInfo : CynoDor.Contracts.Gis.IGisData.ITable
		{
			// IGisData.ITable Member

			public abstract void Close();

			public abstract CynoDor.Contracts.Gis.IGisData.ITable.IColumn Column(int index);
			public abstract CynoDor.Contracts.Gis.IGisData.ITable.IColumn Column(string colName);
			public abstract CynoDor.Contracts.Gis.IGisData.ITable.IColumns Columns {
				get;
			}
			public abstract List<CynoDor.Contracts.Gis.IGisData.ITable.IColumn> PrimaryKeyColumns {
				get;
			}
			public abstract string PrimaryKeyColumn {
				get;
			}
			public abstract string CoordSysString {
				get;
			}
			public abstract void DeleteAllRows();

			public abstract void Drop();

			public abstract void Export2Mdb(string fileName, string tblName);
			public abstract DataTable GetDataTable();
			public abstract DataTable GetDataTable(List<string> colList);
			public abstract DataTable GetDataTable(List<string> colList, string sqlWhere);
			public abstract DataTable GetDataTable(int startRowId, int endRowId);
			public abstract DataTable GetDataTable(int startRowId, int endRowId, List<string> colList);
			public abstract DataTable GetDataTable(int startRowId, int endRowId, List<string> colList, string sqlWhere);

			public abstract object GetRawValue(string colName, int index);

			public abstract bool Mappable {
				get;
			}

			public abstract string Name {
				get;
			}

			public abstract bool Open {
				get;
			}

			public abstract bool TableExists(CynoDor.Contracts.Gis.IGisData.ITable.TableParams @params);

			public abstract CynoDor.Contracts.Gis.IGisData.ITable.IRows Rows {
				get;
			}

			/// <summary>
			/// Saves database with given data table, all columns will be empty since table.fields remove
			/// all fields and add new fields by appending new fields from data table.
			/// </summary>
			/// <param name="dt"></param>
			/// <remarks></remarks>
			public abstract void SaveDataTable(DataTable dt);

			public abstract void SaveAsAccess(string mdbFile, string tabFile);
			public abstract bool Temporary {
				get;
			}
			public abstract string UserTableName {
				get;
			}

			public abstract bool Execute(string command, bool showErrMsg = true);

			public abstract string ExecuteScalar(string command, bool showErrMsg = true);

			public abstract CynoDor.Contracts.Gis.IGis.TableType TableType {
				get;
			}

			public abstract string HandleQuotes(string val);

			public abstract string ReplaceQuotes(string sql);
			public abstract string GetExpression(CynoDor.Contracts.Gis.IGisData.DbExpression expression, params string[] arguments);


			/// <summary>
			/// The schema starts empty, so NameSql yields the bare table name until a subclass
			/// supplies a schema. The change, deleted-rows and read-only flags all start false.
			/// </summary>
			public BaseTableInfo(BaseDataGis dataGis) : base()
			{
				_FileName = null;
				_FilePath = null;
				_HasChanged = false;
				_HasDeletedRows = false;
				_ReadOnly = false;
				_Schema = "";

				_DataGis = dataGis;
			}

			private CynoDor.Contracts.Gis.IGisData _DataGis;
			private string _FileName;
			private string _FilePath;
			private bool _HasChanged;
			private bool _HasDeletedRows;
			private bool _ReadOnly;
			private string _Schema;

			public CynoDor.Contracts.Gis.IGisData DataGis {
				get { return _DataGis; }
			}

			/// <summary>
			/// Gets id of the gis system(GIS_ID of the table saved in kenndaten database).
			/// </summary>
			/// <value></value>
			/// <returns></returns>
			/// <remarks></remarks>
			public int GisId {
				// The value is always taken from the owning data object, so every table of one
				// BaseDataGis reports the same id.
				get { return DataGis.GisId; }
			}

			/// <summary>
			/// Remove sessionId appended at the end of table name. 
			/// </summary>
			/// <param name="s">Table name to be cleaned.</param>
			/// <returns></returns>
			/// <remarks></remarks>
			protected string CheckName(string s, string sessionId)
			{
				string result = null;
				// Empty input gives an empty string, never null.
				if (StringExtensions.IsEmpty(s)) {
					result = "";
				} else {
					// The trailing "_" + sessionId is removed ignoring case, and only when the name
					// ends with the session id. For example "road_A1" with session "A1" gives
					// "road". A name ending with the id but with no underscore before it stays
					// unchanged.
					result = (s.EndsWithIC(sessionId) ? System.Text.RegularExpressions.Regex.Replace(s, "_" + System.Text.RegularExpressions.Regex.Escape(sessionId) + "$", "", System.Text.RegularExpressions.RegexOptions.IgnoreCase) : s);
				}
				return result;
			}

			/// <summary>
			/// Gets columns number list and transfer that into column name list.
			/// </summary>
			/// <param name="columnList">Column number list.</param>
			/// <returns></returns>
			/// <remarks></remarks>
			public string GetCleanedColumnList(string columnList)
			{
				List<int> lstUnique = new List<int>();
				string colList = "";
				int i = 0;

				// The input holds 1-based column numbers separated by commas. Blank entries are
				// skipped.
				foreach (string a in columnList.Split(',')) {
					if (!StringExtensions.IsEmpty(a.Trim())) {
						// The number is converted to a 0-based index, for example "3" gives index
						// 2. A non-numeric entry makes int.Parse throw.
						i = checked(int.Parse(a) - 1);
						// Repeated numbers and numbers with no existing column are skipped. For
						// example "1,3,1" with columns A, B, C gives "A;C".
						if (!lstUnique.Contains(i) && Column(i).Exists) {
							lstUnique.Add(i);
							colList = colList + ";" + Column(i).Name;
						}
					}
				}
				// The result is joined with semicolons, not commas. Every name was added with a
				// leading ';', so the first character is dropped. An empty or all-blank input
				// returns "".
				if (colList.Length > 0) {
					colList = colList.Remove(0, 1);
				}

				return colList;
			}

			public virtual void Commit()
			{
			}

			public virtual void Commit(string path)
			{
			}

			public virtual void Commit(string path, string type)
			{
			}

			public virtual void Commit(bool interactive, CynoDor.Contracts.Gis.IGisData.ITable.CommitAutomatic commitAutomatic, CynoDor.Contracts.Gis.IGisData.ITable.ConvertObjects convertObjects)
			{
			}

			public virtual int CoordSysEpsgCode {
				get { throw new NotImplementedException("CoordSysEpsgCode"); }
			}

			public virtual void ExportCsv(string csvFileName)
			{
				throw new NotImplementedException("TableInfo.ExportCSV(csvFileName)");
			}

			public virtual System.Xml.Linq.XElement ToXml(List<string> columnNames)
			{
				throw new NotImplementedException("TableInfo.ToXml(columnNames)");
			}

			public virtual DataTable ToDataTable(List<string> columnNames)
			{
				throw new NotImplementedException("TableInfo.ToDataTable(columnNames)");
			}

			public virtual string FileName {
				get { return _FileName; }
			}

			public virtual string FilePath {
				get { return _FilePath; }
			}

			public DataTable GetDataTable(string[] colList)
			{
				return this.GetDataTable(colList.ToList());
			}

			public DataTable GetDataTable(int startRowId, int endRowId, string[] colList)
			{
				return this.GetDataTable(startRowId, endRowId, colList.ToList());
			}

			public virtual List<string> GetMaxSortGroupColumns(List<string> sourceCols)
			{
				// Geometry columns cannot be used for sorting or grouping, so they are passed over
				// without adding to the width total.
				CynoDor.Contracts.Gis.IGisData.ITable.IColumn.ColDataType[] colDataTypesForbidden = { CynoDor.Contracts.Gis.IGisData.ITable.IColumn.ColDataType.DbTypeFeatureGeometry };
				List<string> resultCols = new List<string>();
				int columnWidthSum = 0;

				// At most the first five source columns are considered, in their given order.
				// Every name must resolve through Column(name).
				foreach (string colName in sourceCols.Take(5)) {
					var col = this.Column(colName);

					// check column data type
                    if (colDataTypesForbidden.Contains(col.DataTyp))
						continue;

					// check column width
					var colWidth = col.Width;
					// The combined width is capped at 254, and the loop stops at the first column
					// that would go over the cap instead of trying later, narrower ones. For
					// example widths 100, 100 and 60 keep only the first two, because 200 + 60 =
					// 260.
					if ((columnWidthSum + colWidth) > 254)
						break; // exit loop

					// add column
					resultCols.Add(colName);
					columnWidthSum += colWidth;

				}

				return resultCols;
			}

			public virtual bool HasChanged {
				get { return _HasChanged; }
			}

			public virtual bool HasDeletedRows {
				get { return _HasDeletedRows; }
			}

			/// <summary>
			/// Gets table name with double quote and schema, DBMS-speicific.
			/// </summary>
			/// <value></value>
			/// <returns></returns>
			/// <remarks></remarks>
			public virtual string NameSql {
				// DataGis must be a BaseDataGis so the table name can be built with that flavour's
				// HandleTableName and the current Schema.
				get { return (DataGis as BaseDataGis).HandleTableName(Schema, UserTableName); }
			}

			public virtual bool MakeMappable(string baseTableName, string baseTableSchema)
			{
				throw new NotImplementedException("MakeMappable");
			}

			public virtual bool MakeMappable(CynoDor.Contracts.Gis.IGisData.ITable baseTable)
			{
				// The table's user name and schema are passed on, so subclasses only need to
				// implement the string overload.
				return MakeMappable(baseTable.UserTableName, baseTable.Schema);
			}

			public virtual bool RemoveMappable()
			{
				throw new NotImplementedException("RemoveMappable");
			}

			public virtual bool OpenTable(CynoDor.Contracts.Gis.IGisData.ITable.TableParams @params)
			{
				throw new NotImplementedException("OpenTable");
			}

			public bool OpenTable(string tblPath, bool autoAddMap, bool addToTempTabListe)
			{
				// The table is opened without hiding it.
				return this.OpenTable(tblPath, autoAddMap, addToTempTabListe, false);
			}

			public bool OpenTable(string tblPath, bool autoAddMap, bool addToTempTabListe, bool hide)
			{
				// Tables opened through these overloads are never read-only. All other options are
				// handled by the TableParams overload.
				CynoDor.Contracts.Gis.IGisData.ITable.TableParams tableParams = new CynoDor.Contracts.Gis.IGisData.ITable.TableParams { Path = tblPath, AddMap = autoAddMap, AddToTempTabListe = addToTempTabListe, Hide = hide, ReadOnly = false };

				return this.OpenTable(tableParams);
			}

			public virtual bool ReadOnly {
				get { return _ReadOnly; }
			}

			public virtual void Refresh()
			{
			}

			public virtual void Rollback()
			{
			}

			public virtual bool SaveAsDbmsTable(string baseTableName, string destinationTableName, int dbmsId, ref string message)
			{
				throw new NotImplementedException("SaveAsDbmsTable");
			}

			public virtual bool SaveAsDbmsTable(CynoDor.Contracts.Gis.IGisData.ITable.TableParams tableParams, ref string message)
			{
				throw new NotImplementedException("SaveAsDbmsTable");
			}

			public virtual bool SetTable(CynoDor.Contracts.Gis.IGisData.TableSet setting, bool setOn)
			{
				throw new NotImplementedException("SetTable");
			}

			public virtual string Schema {
				get { return _Schema; }
			}

			public virtual CynoDor.Contracts.Gis.IGisData.ITable BaseTable {
				// The base table is looked up by this table's Name in the shared table manager.
				// DataGis must be a BaseDataGis.
				get { return (DataGis as BaseDataGis).TableManager.GetBaseTableInternal(Name); }
			}

			public virtual bool RunUpdateCommand(string cmd, bool commit)
			{
				throw new NotImplementedException();
			}

			public virtual void UpdateTableObjectWithFirstSelTabObject(string selectionTableName)
			{
				throw new NotImplementedException();
			}

			/// <summary>
			/// This is the common base for column wrappers. It keeps the owning table and data
			/// object so names and SQL can follow the flavour's quoting.
			/// </summary>
			protected abstract class BaseColumnInfo : CynoDor.Contracts.Gis.IGisData.ITable.IColumn
			{
				protected readonly BaseDataGis BaseDataGis;
				protected readonly BaseTableInfo BaseTableInfo;


				public BaseColumnInfo(BaseTableInfo table, BaseDataGis dataGis) : base()
				{
					this.BaseDataGis = dataGis;
					this.BaseTableInfo = table;
				}

				public abstract string Caption {
					get;
				}
				public abstract CynoDor.Contracts.Gis.IGisData.ITable.IColumn.ColDataType DataTyp {
					get;
				}
				public abstract int DecPlaces {
					get;
				}
				public abstract double ExecuteScalarAggregateDouble(CynoDor.Contracts.Gis.IGisData.ITable.IColumn.AggregateFunction funktion);
				public abstract int ExecuteScalarAggregateInteger(CynoDor.Contracts.Gis.IGisData.ITable.IColumn.AggregateFunction funktion);
				public abstract long ExecuteScalarAggregateLong(CynoDor.Contracts.Gis.IGisData.ITable.IColumn.AggregateFunction funktion);
				public abstract string ExecuteScalarAggregateString(CynoDor.Contracts.Gis.IGisData.ITable.IColumn.AggregateFunction funktion);
				public abstract bool Exists {
					get;
				}
				public abstract string GetAutoValue();

				public abstract ArrayList GetValueList();
				public abstract string GetMaxValue();
				public abstract string GetMinValue();
				public abstract int Index {
					get;
				}
				public abstract bool IsIndexed {
					get;
				}
				public abstract string Name {
					get;
				}

				public abstract string PrepareFunctionValue(string fkt);
				public abstract string PrepareFunctionValue(string fkt, string fromTableName, CynoDor.Contracts.Data.Tables.ILink.LinkInfo[] linkInfos);
				public abstract string PrepareFunctionValue(string fkt, string fromTableName, CynoDor.Contracts.Data.Tables.ILink.LinkInfo[] linkInfos, bool dynamic);
				public virtual string NameSql {
					// The column name goes through the flavour's HandleColumnName, so any quoting
					// it adds is applied here.
					get { return this.BaseDataGis.HandleColumnName(Name); }
				}

				public virtual string FullNameSql {
					// The result is the qualified column name, for example "gis.road" and "name"
					// give "gis.road.name".
					get { return string.Format("{0}.{1}", Table.NameSql, NameSql); }
				}

				public CynoDor.Contracts.Gis.IGisData.ITable Table {
					get { return this.BaseTableInfo; }
				}
				public abstract void UpdateWithFunction(string fkt);
				public abstract void UpdateWithFunction(string fkt, string fromTableName, CynoDor.Contracts.Data.Tables.ILink.LinkInfo[] linkInfos);
				public abstract void UpdateWithFunction(string fkt, string fromTableName, CynoDor.Contracts.Data.Tables.ILink.LinkInfo[] linkInfos, bool dynamic);
				public abstract void UpdateWithTableColumn(string fromSelTableName, CynoDor.Contracts.Data.Tables.ILink.LinkInfo[] linkInfos);

				public abstract void UpdateWithValue(string value);

				public abstract int Width {
					get;
				}

				public virtual int MaxDataLength {
					// This builds SELECT Max(Len(col)) FROM table using the table's expression
					// syntax. A result that cannot be read as an integer, such as an empty table,
					// gives 0.
					get { return ObjectExtensions.ConvertToInt(Table.ExecuteScalar(string.Format("SELECT {0} FROM {1}", this.Table.GetExpression(CynoDor.Contracts.Gis.IGisData.DbExpression.Max, this.Table.GetExpression(CynoDor.Contracts.Gis.IGisData.DbExpression.Len, NameSql)), this.Table.NameSql)), 0); }
				}

				public virtual string GetDataWithLength(int len)
				{
					// This selects the column values whose length equals len. ExecuteScalar
					// returns a single value as a string.
					return this.Table.ExecuteScalar(string.Format("SELECT {0} FROM {1} WHERE {2} = {3}", NameSql, Table.NameSql, this.Table.GetExpression(CynoDor.Contracts.Gis.IGisData.DbExpression.Len, NameSql), len));
				}

				protected CynoDor.Contracts.Gis.IGisData.ITable.IColumn.ColDataType GetColDataTypeMapping(string dataType)
				{
					// dataType is a .NET full type name, as returned by
					// DataColumn.DataType.ToString(). All integer widths, including Byte, map to
					// DbTypeInt.
					switch (dataType) {
                        case "System.Int16":
						case "System.Int32":
						case "System.Int64":
						case "System.Byte":
							return CynoDor.Contracts.Gis.IGisData.ITable.IColumn.ColDataType.DbTypeInt;
                        case "System.String":
							return CynoDor.Contracts.Gis.IGisData.ITable.IColumn.ColDataType.DbTypeString;
                        case "System.Double":
							return CynoDor.Contracts.Gis.IGisData.ITable.IColumn.ColDataType.DbTypeDouble;
                        case "System.Decimal":
							return CynoDor.Contracts.Gis.IGisData.ITable.IColumn.ColDataType.DbTypedBaseDecimal;
                        case "System.DateTime":
							return CynoDor.Contracts.Gis.IGisData.ITable.IColumn.ColDataType.DbTypeDate;
                        case "System.Boolean":
							return CynoDor.Contracts.Gis.IGisData.ITable.IColumn.ColDataType.DbTypeBoolean;
                        // A Guid is stored and shown as a string column.
                        case "System.Guid":
							return CynoDor.Contracts.Gis.IGisData.ITable.IColumn.ColDataType.DbTypeString;
						default:
							// The geometry name list is compared in lower case, so the type name
							// is lowercased first. Any other unmapped type throws instead of
							// falling back to a default.
							if (CynoDor.Contracts.Data.DataTypeNames.GeometryTypeFullNames.Contains(dataType.ToLower()))
								return CynoDor.Contracts.Gis.IGisData.ITable.IColumn.ColDataType.DbTypeFeatureGeometry;
							throw new NotImplementedException(string.Format("{0} nicht implementiert!", dataType.Highlight()));

					}
				}

			}

			protected abstract class BaseColumnsInfo : CynoDor.Contracts.Gis.IGisData.ITable.IColumns
			{


				protected BaseColumnsInfo() : base()
				{
				}

				public abstract void Add(string colName, CynoDor.Contracts.Gis.IGisData.ITable.IColumn.ColDataType dataType, int width, int decimalplaces, bool showMsg);
				public abstract int Count {
					get;
				}
				public abstract List<string> GetList();

			}

			public abstract class BaseRowsInfo : CynoDor.Contracts.Gis.IGisData.ITable.IRows
			{


				protected BaseRowsInfo() : base()
				{
				}

				public abstract CynoDor.Contracts.Gis.IGisData.ITable Table {
					get;
				}
				public abstract int Count {
					get;
				}
				public abstract void Add(bool selectNewRecord);
			}
		}
	}
}
