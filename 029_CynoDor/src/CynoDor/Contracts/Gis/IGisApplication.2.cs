/*
 * Defines the contract for driving a GIS application: access to windows, maps and tables,
 * selection display, menu setup, and command execution through Execute and ExecuteScalar. Maps are
 * reached through IMapper, which exposes layers and group layers as ILayers/ILayer and
 * IGroupLayers/IGroupLayer; each of these points back to its map. Nested structs build the menu
 * tree handed to InitMenu, and nested enums type the windows, layers and picture exports.
 * HandleQuotes is inherited from IGisCommon.
 */
using CynoDor.Contracts.Gis.Geometry;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Runtime.InteropServices;

namespace CynoDor.Contracts.Gis
{
  [CLSCompliant(true), ComVisible(false)]
  public interface IGisApplication : IGisCommon
  {
    bool DisableWindowHandler { get; set; }
    IGisApplication.IWindows Windows { get; }
    string Name { get; }
    string Version { get; }
    string FullVersion { get; }
    List<string> RunningApplications { get; }
    IGis.GisType GisType { get; }
    IGisApplication.ITables Tables { get; }

    IGisApplication.IWindow Window(int winNum);
    /// <summary>
    /// Map has two overloads, by name and by numeric id; CurrentMap takes neither.
    /// </summary>
    IGisApplication.IMapper Map(string name);
    IGisApplication.IMapper Map(int id);
    string ProjektWindowId { get; }
    IGisApplication.IMapper CurrentMap();
    void BrowseTables(List<string> lstTables);
    bool ShowSelection(string mapId, double minZoom);
    bool ShowSelection(string mapId);
    void ShowMinus();

    void ShowPlus();
    /// <summary>
    /// menuList is a tree: each MenuItem holds its children in SubItems, and rootMenu is passed as
    /// a separate name string.
    /// </summary>
    bool InitMenu(string rootMenu, List<MenuItem> menuList);

    string CurrentMapAlias { get; set; }
    string FrontMapAlias();
    void SetDistanceUnit(string unit);
    void RunMenuCommand(int cmdId);
    /// <summary>
    /// showErrMsg defaults to true. C# copies optional defaults into each call site at compile
    /// time, so changing the default here does not affect callers that are already compiled.
    /// </summary>
    bool Execute(string command, bool showErrMsg = true);
    string ExecuteScalar(string command, bool showErrMsg = true);
    #region Unterklassen

    /// <summary>
    /// ToolStripMenu and the menu items are structs holding List references. Copying one copies the
    /// reference, so both copies share one list, and a default instance has a null list.
    /// </summary>
    public struct ToolStripMenu
    {
      public string Name;
      public List<ToolStripMenuItem> Items;
    }

    public struct ToolStripMenuItem
    {
      public int Id;
      public string Name;
      public string ToolTip;
      public int IconId;
      public string IconDll;
      public MenuItemTyp Typ;
    }

    /// <summary>
    /// MenuItem nests itself through SubItems. A leaf may carry either null or an empty list, so
    /// code that walks the tree has to handle both.
    /// </summary>
    public struct MenuItem
    {
      public int Id;
      public string Name;
      public string HotKey;
      public string ToolTip;
      public int IconId;
      public string IconDll;
      public MenuItemTyp Typ;
      public List<MenuItem> SubItems;
    }

    public enum MenuItemTyp
    {
      /// <summary>
      /// Int-backed with gaps: 8 through 97 have no name, and RootMenu and Undefined sit at 98 and
      /// 99.
      /// </summary>
      Search = 0,
      FileCard = 1,
      Seperator = 2,
      Makro = 3,
      StaticLabel = 4,
      StaticLabelSelection = 5,
      StaticLabelWindow = 6,
      StaticLabelSettings = 7,
      RootMenu = 98,
      Undefined = 99
    }

    #region "Window Klassen"

    /// <summary>
    /// EditorBrowsable(Never) hides these nested interfaces from IntelliSense in other assemblies;
    /// they can still be used in code.
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Never)]
    public interface IWindows
    {
      int Count { get; }

      /// <summary>
      /// x, y and unit are strings while zoom is an int, so callers must turn numeric coordinates
      /// into text before calling.
      /// </summary>
      void SetMapCenter(string x, string y, int zoom, string unit);

      int FrontMapWindowId { get; }
      string FrontMapWindowName { get; }
    }

    [EditorBrowsable(EditorBrowsableState.Never)]
    public interface IWindow
    {
      int Width { get; }
      int Height { get; }
      string Id { get; }
      string Name { get; set; }
      int Num { get; }
      string Table { get; }
      WindowTyp Typ { get; }
      bool ShowCloseButton { get; set; }
      void SaveAs(string fileName, int width, int height, PicType typ);

      void Close();
      void SetAsFrontWindow();
      void SaveCloneWindow(string fileName);

      public enum PicType : byte
      {
        /// <summary>
        /// Byte-backed, with consecutive values 0 to 7; Bmp is the default.
        /// </summary>
        Bmp = 0,
        Wmf = 1,
        Jpeg = 2,
        Png = 3,
        Tiff = 4,
        Psd = 5,
        TiffCmyk = 6,
        Emf = 7
      }

      public enum WindowTyp
      {
        /// <summary>
        /// Int-backed with gaps: 3, 16–26, 28–31, 33–34 and 37–98 have no name. Casting one of
        /// those numbers gives an unnamed WindowTyp, not Unknown.
        /// </summary>
        Map = 0,
        Legend = 1,
        Browser = 2,
        Layout = 4,
        Graph = 5,
        ButtonPad = 6,
        ToolBar = 7,
        ThreeDMap = 8,
        Help = 9,
        MapBasic = 10,
        Message = 11,
        Ruler = 12,
        Info = 13,
        Statistics = 14,
        MapInfo = 15,
        CartLegend = 27,
        Adornment = 32,
        LegendDesigner = 35,
        LayoutDesigner = 36,
        Unknown = 99
      }
    }

    [EditorBrowsable(EditorBrowsableState.Never)]
    public interface IMapper
    {
      #region "Properties"

      string DistanceUnitShortName { get; }
      string Name { get; }
      string Title { get; set; }
      int Id { get; }
      double Scale { get; }
      bool HasHotLinks { get; }
      ILayers Layers { get; }
      IGroupLayers GroupLayers { get; }
      List<string> SelectableLayers { get; }
      double Zoom { get; set; }
      string CosmeticLayerName { get; }
      bool Enhanced { get; set; }
      /// <summary>
      /// Redraw is set-only, so its current state cannot be read back through this interface.
      /// </summary>
      bool Redraw { set; }
      int EditableLayerIndex { get; }
      int CoordSysEpsgCode { get; }

      ILayer Layer(int index);

      ILayer Layer(string pName);

      IGroupLayer GroupLayer(int index);

      IGroupLayer GroupLayer(string name);
      #endregion "Properties"
      void RemoveHiddenLayers();
      /// <summary>
      /// AddLayer places one layer at newIndex, optionally with a mapBasicString. RemoveLayers
      /// takes a name, a numeric id or a list of names.
      /// </summary>
      void AddLayers(List<string> layerNameList);
      void AddLayer(string layerName, int newIndex);
      void AddLayer(string layerName, int newIndex, string mapBasicString);
      void RemoveLayers(string layerName);
      void RemoveLayers(int layerId);
      void RemoveLayers(List<string> layerNameList);
      void ZoomAll();
      void NextView();
      void BackView();
      bool HasVisibleObjects();

      #region Unterklassen
      [EditorBrowsable(EditorBrowsableState.Never)]
      public interface IGroupLayers
      {
        IMapper Mapper { get; }
        int Count { get; }
        List<string> Names();
      }

      [EditorBrowsable(EditorBrowsableState.Never)]
      public interface IGroupLayer
      {
        int Index { get; set; }
        string Name { get; }
        string Alias { get; }
        IMapper Map { get; }
        bool Enabled { get; set; }
        bool Visible { get; set; }
        bool DisplayWithinRange { get; set; }
        double DisplayZoomMin { get; set; }
        double DisplayZoomMax { get; set; }
        int Transparency { get; set; }
        List<ILayer> Layers { get; }
      }

      [EditorBrowsable(EditorBrowsableState.Never)]
      public interface ILayers
      {
        IMapper Mapper { get; }
        int Count { get; }

        List<string> Names();

        List<string> Names(LayerStatus layerStatus);

        public enum LayerStatus
        {
          All = 0,
          Selectable = 1
        }
      }

      [EditorBrowsable(EditorBrowsableState.Never)]
      public interface ILayer
      {
        #region "Properties"

        int Index { get; set; }
        string Name { get; }
        string Alias { get; }
        bool Selectable { get; set; }
        bool ShowLineDirection { get; set; }
        DisplayTyp Display { get; }
        LayerTyp Typ { get; }
        bool BackgroundTransparent { get; }
        string Path { get; }
        HotLinkInfo HotLink { get; }
        IMapper Map { get; }
        bool Editable { get; set; }
        bool Enabled { get; set; }
        bool Visible { get; set; }
        bool ShowCentroids { get; set; }
        bool ShowNodes { get; set; }
        bool DisplayWithinRange { get; set; }
        double DisplayZoomMin { get; set; }
        double DisplayZoomMax { get; set; }
        int Transparency { get; set; }
        /// <summary>
        /// System.Drawing is not imported here, so this Rectangle is not System.Drawing.Rectangle;
        /// it resolves through the Geometry using and the enclosing namespaces.
        /// </summary>
        Rectangle Bounds { get; }
        bool Labeled { get; set; }
        string LabelExpression { get; set; }
        bool ReadOnly { get; }
        int GroupLayerId { get; }
        string Style { get; }
        #endregion "Properties"
        void Remove();
        void ZoomEntire();

        public enum DisplayTyp : int
        {
          /// <summary>
          /// DisplayTyp and LayerTyp are int-backed and numbered from zero without gaps, so Off and
          /// Normal are their defaults.
          /// </summary>
          Off = 0,
          Graphic = 1,
          Global = 2,
          Value = 3
        }

        public enum LayerTyp : int
        {
          Normal = 0,
          Cosmetic = 1,
          Image = 2,
          Thematic = 3,
          Grid = 4,
          WMS = 5,
          TILESERVER = 6
        }

        public interface HotLinkInfo
        {
          string Expression { get; }
        }
      }
      #endregion
    }

    /// <summary>
    /// Unlike the window and map interfaces, ITables has no EditorBrowsable attribute, so it shows
    /// up in IntelliSense.
    /// </summary>
    public interface ITables
    {
      int Count { get; }

      List<string> GetList();
      List<string> GetList(bool includeTemporary);
    }

    #endregion "Window Klassen"

    #endregion Unterklassen
  }
}
