using System;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.Windows.Forms;

namespace Infragistics.Win {
  /// <summary>
  /// Draws edit fields using the theme class "EDIT". The constructor is internal, so instances can
  /// only be created inside this assembly.
  /// </summary>
  public class ThemedEdit : ThemeItemBase {
    /// <summary>
    /// Values start at 1 and are passed unchanged as theme state ids, so renumbering changes what
    /// gets drawn.
    /// </summary>
    public enum EditState {
      Normal = 1,
      Hot,
      Selected,
      Disabled,
      Focused,
      ReadOnly,
      Assist,
    }

    /// <summary>
    /// Passed unchanged as the theme part id.
    /// </summary>
    private enum EditPart {
      EditArea = 1
    }

    internal ThemedEdit() : base("EDIT") { }

    public bool DrawEditArea(EditState editState, ref UIElementDrawParams drawParams, Rectangle rect, Rectangle clipRect) {
      int partId = (int)EditPart.EditArea;
      int stateId = (int)editState;
      // The back colour is filled first and the themed background is drawn over it. Swapping the
      // two calls would paint the fill over the theme.
      drawParams.DrawBackColor(rect);
      return this.DrawThemeBackground(ref drawParams, partId, stateId, rect, clipRect, true);
    }

    public Color EditFillColor {
      get { return System.Drawing.SystemColors.Window; }
    }

    public Color EditFillColorReadOnly {
      get { return System.Drawing.SystemColors.Control; }
    }

    public Color EditTextColor {
      get { return System.Drawing.SystemColors.WindowText; }
    }

    /// <summary>
    /// Read-only text uses the same colour as normal text. Only the fill colour differs between the
    /// two.
    /// </summary>
    public Color EditTextColorReadOnly {
      get { return this.EditTextColor; }
    }
  }

  /// <summary>
  /// Draws toolbar buttons using the theme class "TOOLBAR". Instances can only be created inside
  /// this assembly.
  /// </summary>
  public class ThemedToolbar : ThemeItemBase {
    /// <summary>
    /// These numbers go straight to the theme as part ids and must stay as written.
    /// </summary>
    private enum ToolbarPart {
      Button = 1,
      DropDownButton = 2,
      SplitButton = 3,
      SplitButtonDropDown = 4
    }

    /// <summary>
    /// These numbers go straight to the theme as state ids and must stay as written.
    /// </summary>
    private enum ToolbarButtonState {
      Normal = 1,
      Hot = 2,
      Pressed = 3,
      Disabled = 4,
      Checked = 5,
      HotChecked = 6
    }

    internal ThemedToolbar() : base("TOOLBAR") { }

    public bool DrawToolbarButton(bool splitButton, bool dropDownButton, UIElementButtonState buttonState, ref UIElementDrawParams drawParams, Rectangle rect, Rectangle clipRect) {
      int num;
      // The two flags choose one of four theme parts. Both true selects the drop-down half of a
      // split button.
      if ((splitButton) && (dropDownButton)) {
        num = (int)ToolbarPart.SplitButtonDropDown;
      } else if ((splitButton) && (!dropDownButton)) {
        num = (int)ToolbarPart.SplitButton;
      } else if ((!splitButton) && (dropDownButton)) {
        num = (int)ToolbarPart.DropDownButton;
      } else {
        num = (int)ToolbarPart.Button;
      }
      // The button state is a bit set, so several of these can be true at once. The chain below
      // picks one theme state from them by precedence.
      bool selected = (((int)buttonState & (int)UIElementButtonState.StateButtonDown) != 0);
      bool enabled = (((int)buttonState & (int)UIElementButtonState.Inactive) == 0);
      bool hover = (((int)buttonState & (int)UIElementButtonState.MouseOver) != 0);
      bool pressed = (((int)buttonState & (int)UIElementButtonState.MouseDown) != 0);

      int num2;
      // Disabled wins over hover and press. A disabled button that is down is drawn Checked,
      // otherwise Disabled, so a disabled button never looks hot or pressed.
      if ((!enabled) && (selected)) {
        num2 = (int)ToolbarButtonState.Checked;
      } else if (!enabled) {
        num2 = (int)ToolbarButtonState.Disabled;
      } else if ((pressed && hover)) {
        num2 = (int)ToolbarButtonState.Pressed;
      } else if ((selected && hover)) {
        num2 = (int)ToolbarButtonState.HotChecked;
      } else if ((selected && (!hover))) {
        num2 = (int)ToolbarButtonState.Checked;
      } else if (hover) {
        num2 = (int)ToolbarButtonState.Hot;
      } else {
        num2 = (int)ToolbarButtonState.Normal;
      }

      return this.DrawThemeBackground(ref drawParams, num, num2, rect, clipRect);
    }
  }

  public class ThemedListView : ThemeItemBase {
    /// <summary>
    /// Theme class "LISTVIEW". Instances can only be created inside this assembly.
    /// </summary>
    internal ThemedListView() : base("LISTVIEW") { }

    public Color GroupHeaderLineColor {
      get {
        // The theme name is matched case-sensitively. Any other name, including null, takes the
        // default colour.
        string themeName = XPThemes.CurrentMsThemeName;
        switch (themeName) {
          case "NormalColor":
            return Color.FromArgb(61, 149, 255);

          case "HomeStead":
            return Color.FromArgb(198, 210, 162);

          case "Metallic":
            return Color.FromArgb(200, 200, 200);

          default:
            return Color.FromArgb(166, 202, 240);
        }
      }
    }
  }
}

namespace CynoDor.Contracts.Data {
  [CLSCompliant(true)]
  [System.Runtime.InteropServices.ComVisible(false)]
  public interface IDbSettings {
    string Server { get; }
    string Database { get; }
    string UserName { get; }
    string Password { get; }
    bool IntegratedSecurity { get; }
    /// <summary>
    /// Getter only: the list cannot be replaced, but its contents can be changed.
    /// </summary>
    List<DbParameter> AdditionalParameters { get; }
    int AutoId { get; }

    /// <summary>
    /// Both name and value are text here, unlike DataParameter, whose value is an object.
    /// </summary>
    public class DbParameter {
      /// <summary>
      /// Parametername
      /// </summary>
      private string _Name;
      public string Name {
        get { return _Name; }
        set { _Name = value; }
      }

      /// <summary>
      /// Parameterwert
      /// </summary>
      private string _Value;
      public string Value {
        get { return _Value; }
        set { _Value = value; }
      }

      /// <summary>
      /// Stores the arguments as given, with no check for null or empty.
      /// </summary>
      public DbParameter(string name, string value) {
        this._Name = name;
        this._Value = value;
      }
    }

  }
}

namespace CynoDor.Contracts.Data {
  [System.Runtime.InteropServices.ComVisible(false)]
  public interface IDatabase {
    /// <summary>
    /// Timeout in Sekunden
    /// </summary>
    int? Timeout { get; set; }

    /// <summary>
    /// Gibt einen Wert zurück der anzeigt, ob eine aktive Transaktion besteht.
    /// </summary>
    bool HasTransaction { get; }

    /// <summary>
    /// Prüft ob die Datenbank existiert
    /// </summary>
    bool DataBaseExists(string databaseName);

    /// <summary>
    /// Gibt ein DataTable mit den Angegebenen Inhalten zurück 
    /// </summary>
    /// <param name="tableName">Name des Tables</param>
    /// <returns>DataTable der gefundenen Einträge </returns>
    DataTable GetDataTable(string tableName);

    /// <summary>
    /// Gibt ein DataTable mit den Angegebenen Inhalten zurück 
    /// </summary>
    /// <param name="tableName">Name des Tables</param>
    /// <param name="query">SQL-Statement</param>
    /// <param name="addKey">Key hinzufügen</param>
    /// <returns>DataTable der gefundenen Einträge </returns>
    DataTable GetDataTable(string tableName, string query, bool addKey = true);

    /// <summary>
    /// Gibt ein DataTable mit den Angegebenen Inhalten zurück 
    /// </summary>
    /// <param name="cmdText">Name des Tables, SQL-Statement oder Stored Procedure</param>
    /// <param name="cmdTyp">Typ des commands</param>
    /// <param name="params">Paramaterliste</param>
    /// <param name="addKey">Key hinzufügen</param>
    /// <returns>DataTable der gefundenen Einträge </returns>
    DataTable GetDataTable(string tableName, string cmdText, CommandType cmdTyp, List<DataParameter> @params, bool addKey = true);

    /// <summary>
    /// Prüft ob der Table existiert
    /// </summary>
    /// <param name="tableName">Name des Tables</param>
    bool TableExists(string tableName, string schema = "");

    /// <summary>
    /// Gibt den Typ des Tables zurück
    /// </summary>
    /// <param name="tableName">Name des Tables</param>
    string GetTableTypeDescription(string tableName, string schema = "");

    /// <summary>
    /// Gibt Info-Daten des Tables zurück
    /// </summary>
    IEnumerable<ITable> GetTables(string schema = "");

    /// <summary>
    /// Gibt Spalten des Tables zurück
    /// </summary>
    /// <param name="tableName">Name des Tables</param>
    IEnumerable<IColumn> GetColumns(string tableName, string schema = "");

    /// <summary>
    /// Gibt eine Liste von Columns zurück
    /// </summary>
    /// <param name="tableName">Tabelle</param>
    List<string> GetColumnList(string tableName, string schema = "");

    /// <summary>
    /// Prüft ob der Tabelle der angegebene Column-Name existiert
    /// </summary>
    /// <param name="tableName">Name des Tables</param>
    /// <param name="columnName">Name des Column</param>
    bool ColumnExists(string tableName, string columnName, string schema = "");

    /// <summary>
    /// Gibt den Typ eines Column zurück
    /// </summary>
    /// <param name="tableName">Name des Tables</param>
    /// <param name="columnName">Name des Column</param>
    string GetColumnDataType(string tableName, string columnName, string schema = "");

    /// <summary>
    /// Sammelt Informationen eines Tables
    /// </summary>
    /// <param name="tableName">Name des Tables</param>
    /// <param name="schema">Name des Schemas</param>
    ITableInfo GetTableInfo(string tableName, string schema = "");

    /// <summary>
    /// Gibt die Größe einer Tabelle zurück
    /// </summary>
    /// <param name="tableName">Name des Tables</param>
    string GetTableSize(string tableName, string schema = "");

    /// <summary>
    /// Setzt Hochkommata
    /// </summary>
    /// <param name="value">Wert dem Hochkommata zugewiesen werden sollen</param>
    string Hq(string value);

    /// <summary>
    /// Bearbeitet Date-Typen und setzt Hochkommata
    /// </summary>
    /// <param name="value">Wert dem Hochkommata zugewiesen werden sollen, es wird versucht, den Wert in ein Date zu konvertieren</param>
    string HandleDate(string value);
    string HandleColumnName(string value);
    string HandleTableName(string tableName);
    string HandleTableName(string schema, string tableName);
    string CreateSqlValue(string tableName, string colName, string val);

    /// <summary>
    /// Gibt den Schema-Namen anders zurück
    /// </summary>
    string GetSchemaName(string tableName);

    /// <summary>
    /// Erzeugt ein Schema DataTable zurück
    /// </summary>
    DataTable GetSchemaTable(string tableName, string schema = "");


    /// <summary>
    /// Ruft die SELECT-Anweisung ab und gibt eine Liste aller Felder<para />Hinweis: Der Aufruf füllt die gesamte Liste und gibt die gesamte Liste als Rückgabewert zurück.
    /// </summary>
    List<string> GetList(String query);

    /// <summary>
    /// Ruft die SELECT-Anweisung ab und gibt eine Liste aller Felder<para />Hinweis: Der Aufruf füllt die gesamte Liste und gibt die gesamte Liste als Rückgabewert zurück.
    /// </summary>
    List<string> GetList(String cmdText, CommandType cmdTyp, List<DataParameter> @params);


    /// <summary>
    /// Ruft die SELECT-Anweisung ab und gibt eine Liste aller Felder
    /// </summary>
    /// <param name="query">SQL-Statement</param>
    /// <returns>Eine Liste von Feldern</returns>
    IEnumerable<object> GetEnumerable(string query);

    /// <summary>
    /// Outputs a single value, such as a count or sum, as an object data type.
    /// </summary>
    object ExecuteScalar(string query);

    /// <summary>
    /// Outputs a single value, such as a count or sum, as an object data type.
    /// </summary>
    object ExecuteScalar(string cmdText, CommandType cmdTyp, List<DataParameter> @params);

    /// <summary>
    /// Executes the Transact-SQL statement and outputs the number of affected records. Most often, this method is used for the execution of data manipulators (INSERT, DELETE, UPDATE) or calls to stored procedures (SELECT)
    /// </summary>
    int ExecuteNonQuery(string query);
    int ExecuteNonQuery(string cmdText, CommandType cmdTyp, List<DataParameter> @params);
    /// <summary>
    /// Same as the overload above, plus a nullable per-call timeout.
    /// </summary>
    int ExecuteNonQuery(string cmdText, CommandType cmdTyp, int? timeoutVal, List<DataParameter> @params);



    /// <summary>
    /// Verarbeitet die in einer DataSet-Instanz enthaltenen geänderten Werte als INSERT-, UPDATE- oder DELETE-Anweisungen nach dem Ausführungsmodell 
    /// </summary>
    /// <param name="ds">Zu aktualisierendes DataSet</param>
    bool UpdateDataSet(DataSet ds);

    void CreateTable(ITableInfo tableInfo);
    void CreateTable(DataTable table);
    /// <summary>
    /// colList is passed by ref, so the implementation may replace the caller's list, not only
    /// change its contents.
    /// </summary>
    void CreateTable(DataTable table, ref List<string> colList);
    void AddColumn(string tableName, IColumnInfo columnInfo, string schema = "");
    void DropColumn(string tableName, string columnName, string schema = "");
    void AlterColumn(string tableName, IColumnInfo columnInfo, string schema = "");


    /// <summary>
    /// Begin is followed by either Commit or Rollback. HasTransaction reports whether a transaction
    /// is currently open.
    /// </summary>
    void BeginTransaction();
    void CommitTransaction();
    void RollbackTransaction();


    List<string> GetPrimaryKeyColumnNames(string tableName, string schema = "");
    List<string> GetPrimaryKeyColumnNames(IIndexInfo indexInfo);
    bool IndexExists(IIndexInfo indexInfo);
    void CreateIndex(IIndexInfo indexInfo);
    void DropIndex(IIndexInfo indexInfo);


    void CreateDataBase(string databaseName);

    void CreateRelationShip(IRelationShipInfo relInfo);
    void DropRelationShip(IRelationShipInfo relInfo);
    void DropRelationShip(List<IRelationShipInfo> relInfos);
    bool RelationShipExists(IRelationShipInfo relInfo);

    void CreateTrigger(ITriggerInfo trigInfo);
    void DropTrigger(ITriggerInfo trigInfo);

    void CreateView(IViewInfo viewInfo);
    void DropView(IViewInfo viewInfo);

    void DropTable(string tableName, string schema = "");



    string DefaultSchema();
    /// <summary>
    /// arguments is a params array, so callers may pass none at all.
    /// </summary>
    string GetExpression(CynoDor.Contracts.Gis.IGisData.DbExpression expression, params string[] arguments);

    void CreateStoredProcedure(IStoredProcedureInfo procInfo);
    void DropStoredProcedure(IStoredProcedureInfo procInfo);



    void CreateFunction(IFunctionInfo info);
    void DropFunction(IFunctionInfo info);



    /// <summary>
    /// Aktualisiert die Datenzeilen in der Datenquelle.
    /// </summary>
    /// <returns>True bei Erfolg</returns>
    bool UpdateDataTable(DataTable dt);

    /// <summary>
    /// The value is an untyped object. The parameterless constructor leaves both name and value
    /// null.
    /// </summary>
    public class DataParameter {
      /// <summary>
      /// Parametername
      /// </summary>
      private string _Name;
      public string Name {
        get { return this._Name; }
        set { this._Name = value; }
      }

      /// <summary>
      /// Parameterwert
      /// </summary>
      private object _Value;
      public object Value {
        get { return this._Value; }
        set { this._Value = value; }
      }

      public DataParameter() { }
      public DataParameter(string paramName, object paramValue) {
        Name = paramName;
        Value = paramValue;
      }
    }
  }
}

namespace CynoDor.Contracts.Data.Tables {
  [CLSCompliant(true)]
  [System.Runtime.InteropServices.ComVisible(false)]
  public interface ILink {

    public class LinkInfo {

      public int Id;
      public string VonTab;
      public string VonTabKey;
      public string NachTab;
      public string NachTabKey;
      public LinkVerbindung Verbindung;
      /// <summary>
      /// This is a text field. It is not typed as the LinkTyp flags enum declared below, even
      /// though the names match.
      /// </summary>
      public string LinkTyp;
      public bool KeineLoeschWeitergabe;

      public LinkInfo()
      {
      }

      public bool IsSpatial
      {
        get
        {
          // Every connection other than Join, Base and Multijoin counts as spatial. A new
          // LinkVerbindung member is therefore treated as spatial unless it is added to this list.
          return Verbindung != LinkVerbindung.Join && Verbindung != LinkVerbindung.Base && Verbindung != LinkVerbindung.Multijoin;
        }
      }

      /// <summary>
      /// Copies every field. All of them are strings, ints, bools or enums, so the copy shares
      /// nothing mutable with the source. A new field must also be added here, or clones will lose
      /// it.
      /// </summary>
      public LinkInfo Clone()
      {
        LinkInfo linkInfo = new LinkInfo();
        linkInfo.Id = Id;
        linkInfo.VonTab = VonTab;
        linkInfo.VonTabKey = VonTabKey;
        linkInfo.NachTab = NachTab;
        linkInfo.NachTabKey = NachTabKey;
        linkInfo.Verbindung = Verbindung;
        linkInfo.LinkTyp = LinkTyp;
        linkInfo.KeineLoeschWeitergabe = KeineLoeschWeitergabe;
        return linkInfo;
      }
    }

    /// <summary>
    /// Values combine bitwise. None = 0 means no flag is set.
    /// </summary>
    [Flags]
    public enum LinkTyp
    {
      None = 0,
      NoPrimaryKeyUpdate = 1
    }

    /// <summary>
    /// No explicit values are given, so Join is 0 and each later member is one higher, in
    /// declaration order. Inserting or reordering members shifts those numbers. Description holds
    /// the display text.
    /// </summary>
    public enum LinkVerbindung
    {
      [System.ComponentModel.Description("=")]
      Join,
      [System.ComponentModel.Description("Mehrfachverküpfung")]
      Multijoin,
      [System.ComponentModel.Description("berührt/überlappt")]
      Intersects,
      [System.ComponentModel.Description("enthält")]
      Contains,
      [System.ComponentModel.Description("ist innerhalb")]
      Within,
      [System.ComponentModel.Description("CENTROIDWITHIN")]
      CentroidWithin,
      [System.ComponentModel.Description("CONTAINSCENTROID")]
      ContainsCentroid,
      [System.ComponentModel.Description("Basisverknüpfung")]
      Base,
      [System.ComponentModel.Description("überlappt")]
      Overlaps
    }

  }
}

[System.Runtime.InteropServices.ComVisible(false)]
public enum eEndSize {
  Small,
  Medium,
  Large
}

[System.Runtime.InteropServices.ComVisible(false)]
public enum eEndStyle {
  None,
  Triangle,
  Stealth,
  Diamond,
  Oval,
  Arrow
}

[System.Runtime.InteropServices.ComVisible(false)]
public enum eFillStyle {
  NoFill,
  SolidFill,
  GradientFill,
  PatternFill,
  BlipFill,
  GroupFill
}

[System.Runtime.InteropServices.ComVisible(false)]
public enum eTextAlignment {
  Left,
  Center,
  Right,
  Distributed,
  Justified,
  JustifiedLow,
  ThaiDistributed
}

namespace CynoDor.Contracts {
  [System.Runtime.InteropServices.ComVisible(false)]
  public interface IAppInfo {
    string AppName { get; }
    string AppVersion { get; }
    string LogPath { get; }
    string ComputerName { get; }
    string UserName { get; }
    string SessionId { get; }
  }
}

namespace CynoDor.Contracts.Collections {
  [System.Runtime.InteropServices.ComVisible(false)]
  public interface IKeyObservableCollectionItem<TKey> {
      TKey Key { get; }
  }
}

namespace CynoDor.Contracts.Data {
  [CLSCompliant(true)]
  [System.Runtime.InteropServices.ComVisible(false)]
  public enum DbTableType {
    /// <summary>
    /// Unknown is 0, so it is the default value of the enum.
    /// </summary>
    [System.ComponentModel.Description("Unbekannt")]
    Unknown = 0,

    [System.ComponentModel.Description("Tabelle")]
    Table = 1,

    [System.ComponentModel.Description("Sicht")]
    View = 2
  }
}

namespace CynoDor.Contracts.Data {
  [CLSCompliant(true)]
  [System.Runtime.InteropServices.ComVisible(false)]
  public interface IColumn {

    string Name { get; set; }
    string DisplayName { get; set; }
    string DataType { get; set; }
    Type Type { get; set; }
    int DataTypeLength { get; set; }
    int DataTypeDecimalplaces { get; set; }
    int DefaultOrder { get; set; }
    bool IsPrimaryKey { get; set; }
    string Format { get; set; }
    bool Searchable { get; set; }

    string ToString();
    bool Equals(IColumn col);
    bool Equals(string col);
    bool Equals(object obj);
  }
}

namespace CynoDor.Contracts.Data {
  [CLSCompliant(true)]
  [System.Runtime.InteropServices.ComVisible(false)]
  public interface IColumnInfo {
    string ColumnName { get; set; }
    string DataTypeFullName { get; set; }
    int ColumnSize { get; set; }
    string DefaultValue { get; set; }
    bool AllowNull { get; set; }
    bool AutoValue { get; set; }
    int ColumnDecimalPlaces { get; set; }
    int Position { get; set; }
    bool Equals(IColumnInfo other);
    bool Equals(IColumnInfo other, bool ignoreNullable);
    /// <summary>
    /// Compares the two infos passed in, not this instance, in the manner of a comparer.
    /// </summary>
    bool Equals(IColumnInfo x, IColumnInfo y, bool ignoreNullable);
  }
}

namespace CynoDor.Contracts.Data {

  [CLSCompliant(true)]
  [System.Runtime.InteropServices.ComVisible(false)]
  public interface IFunctionInfo {
    string Name { get; set; }
    string Schema { get; set; }
    string Params { get; set; }
    string ReturnDataTypeFullName { get; set; }
    int ReturnDataTypeColumnSize { get; set; }
    int ReturnDataTypeDecimalPlaces { get; set; }
    string SQL { get; set; }
    string Language { get; set; }
  }
}

namespace CynoDor.Contracts.Data {
  [CLSCompliant(true)]
  [System.Runtime.InteropServices.ComVisible(false)]
  public interface IIndexInfo {
    string TableName { get; set; }
    string TableSchema { get; set; }
    string IndexName { get; set; }
    bool Unique { get; set; }
    bool PrimaryKey { get; set; }
    bool Clustered { get; set; }
    bool Spatial { get; set; }
    Bounds Bounds { get; set; }
    /// <summary>
    /// Getter only: the list itself cannot be replaced, but items can still be added to or removed
    /// from it.
    /// </summary>
    List<IColumnInfo> ColumnInfos { get; }
  }
}
