/*
 * Describes the map application layer: maps reached by name or id through IMapper, together with
 * windows, menu description structs and selection display. Each map has layers and group layers
 * that expose display, zoom-range and transparency settings. Navigation goes from the application
 * to a mapper, then to ILayers or IGroupLayers for counts and names, then to a single ILayer or
 * IGroupLayer by index or name. ILayers, IGroupLayers and ILayer each point back to their mapper.
 * Commands and scalar queries come from the inherited IGisCommon.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Runtime.InteropServices;
using CynoDor.Gis.Geometry;

namespace CynoDor.Gis
{
    [ComVisible(false)]
    public interface IGisApplication : IGisCommon
    {
        /// <summary>
        /// EditorBrowsable(Never) hides these nested interfaces from IntelliSense lists; they can
        /// still be used when named.
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Never)]
        public interface IMapper
        {
            #region informative functions

            [EditorBrowsable(EditorBrowsableState.Never)]
            public interface ILayers
            {
                public enum LayerStatus
                {
                    All,
                    Selectable
                }

                int Count { get; }

                /// <summary>
                /// Layer names come back as lists. The overload takes a LayerStatus, whose only
                /// values are All and Selectable.
                /// </summary>
                List<string> Names();

                List<string> Names(LayerStatus layerStatus);

                IGisApplication.IMapper Mapper { get; }
            }

            [EditorBrowsable(EditorBrowsableState.Never)]
            public interface ILayer
            {
                /// <summary>
                /// Implicit numbers run from 0 (Normal) to 6 (TILESERVER), so any value stored as a
                /// number depends on this order.
                /// </summary>
                public enum LayerTyp
                {
                    Normal,
                    Cosmetic,
                    Image,
                    Thematic,
                    Grid,
                    WMS,
                    TILESERVER
                }

                public enum DisplayTyp
                {
                    Off,
                    Graphic,
                    Global,
                    Value
                }

                public interface HotLinkInfo
                {
                    string Expression { get; }
                }

                /// <summary>
                /// Index is settable, so a layer's position can be changed through it, while Name
                /// and Alias are read-only.
                /// </summary>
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

                IGisApplication.IMapper Map { get; }


                bool Editable { get; set; }

                bool Enabled { get; set; }
                bool Visible { get; set; }
                bool ShowCentroids { get; set; }
                bool ShowNodes { get; set; }
                /// <summary>
                /// DisplayWithinRange sits with the double bounds DisplayZoomMin and
                /// DisplayZoomMax; the same three settings appear again on IGroupLayer.
                /// </summary>
                bool DisplayWithinRange { get; set; }
                double DisplayZoomMin { get; set; }
                double DisplayZoomMax { get; set; }
                int Transparency { get; set; }

                /// <summary>
                /// Rectangle comes from the Geometry namespace imported at the top of the file.
                /// </summary>
                Rectangle Bounds { get; }

                bool Labeled { get; set; }

                /// <summary>
                /// Remove and ZoomEntire act on this layer. ReadOnly below has only a getter, while
                /// Editable can be set.
                /// </summary>
                void Remove();

                void ZoomEntire();

                bool ReadOnly { get; }

                int GroupLayerId { get; }

                string Style { get; }
            }

            [EditorBrowsable(EditorBrowsableState.Never)]
            public interface IGroupLayers
            {
                int Count { get; }

                List<string> Names();

                IGisApplication.IMapper Mapper { get; }
            }

            #endregion

            #region general methods

            [EditorBrowsable(EditorBrowsableState.Never)]
            public interface IGroupLayer
            {
                int Index { get; set; }

                string Name { get; }

                string Alias { get; }

                IGisApplication.IMapper Map { get; }

                bool Enabled { get; set; }

                bool Visible { get; set; }

                bool DisplayWithinRange { get; set; }

                double DisplayZoomMin { get; set; }

                double DisplayZoomMax { get; set; }

                int Transparency { get; set; }

                /// <summary>
                /// A group layer lists its member layers as ILayer objects, so the same layer
                /// settings can be reached from either side.
                /// </summary>
                List<IGisApplication.IMapper.ILayer> Layers { get; }
            }

            string DistanceUnitShortName { get; }

            string Name { get; }

            string Title { get; set; }

            int ID { get; }

            double Scale { get; }

            bool HasHotLinks { get; }

            ILayers Layers { get; }

            IGroupLayers GroupLayers { get; }

            #endregion

            #region get properties

            List<string> SelectableLayers { get; }

            /// <summary>
            /// Map Zoom - in Distance Unit of Map.
            /// </summary>
            double Zoom { get; set; }

            string CosmeticLayerName { get; }

            // Enhanced Map Mode
            bool Enhanced { get; set; }

            // map redraw
            bool Redraw { set; }

            /// <summary>
            /// This is an int position, the same kind of value ILayer.Index holds, so it can be
            /// passed to Layer(int).
            /// </summary>
            int EditableLayerIndex { get; }

            /// <summary>
            /// EPSG Code of map coordinate system.
            /// </summary>
            int CoordSysEPSGCode { get; set; }

            #endregion

            #region methods

            /// <summary>
            /// Layer and GroupLayer each have two overloads, one taking an int index and one taking
            /// a name.
            /// </summary>
            ILayer Layer(int index);

            ILayer Layer(string pName);

            IGroupLayer GroupLayer(int index);

            IGroupLayer GroupLayer(string pName);

            #endregion

            #region layer handling

            void RemoveHiddenLayers();

            void AddLayers(List<string> layerNameList);

            /// <summary>
            /// newIndex gives the placement; the other overload adds mapBasicString.
            /// </summary>
            void AddLayer(string layerName, int newIndex);

            void AddLayer(string layerName, int newIndex, string mapBasicString);

            /// <summary>
            /// RemoveLayers accepts a single name, a single int id or a list of names.
            /// </summary>
            void RemoveLayers(string layerName);

            void RemoveLayers(int layerID);

            void RemoveLayers(List<string> layerNameList);

            #endregion

            void ZoomAll();

            void NextView();

            void BackView();

            bool HasVisibleObjects();
        }

        [EditorBrowsable(EditorBrowsableState.Never)]
        public interface IWindow
        {
            #region ENUMERATION DECLARATION

            /// <summary>
            /// The numbers are explicit: 3 is unused, 8 to 15 follow ToolBar, and Unknown is 99.
            /// </summary>
            public enum WindowTyp
            {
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
                Unknown = 99
            }

            public enum PicType : byte
            {
                BMP = 0,
                WMF = 1,
                JPEG = 2,
                PNG = 3,
                TIFF = 4,
                PSD = 5,
                TIFFCMYK = 6,
                EMF = 7
            }

            #endregion

            #region Properties

            int Width { get; }
            int Height { get; }
            string ID { get; }
            string Name { get; set; }
            int Num { get; }
            string Table { get; }
            WindowTyp Typ { get; }
            bool ShowCloseButton { get; set; }

            #endregion

            #region Methods

            /// <summary>
            /// Takes a file name, a width and height as ints, and one of the PicType formats, which
            /// are byte-backed and numbered 0 to 7.
            /// </summary>
            void SaveAs(string fileName, int pWidth, int pHeight, PicType pTyp);

            void Close();

            void SetAsFrontWindow();

            void SaveCloneWindow(string fileName);

            #endregion

        }

        [EditorBrowsable(EditorBrowsableState.Never)]
        public interface IWindows
        {
            #region Properties

            int Count { get; }
            int FrontMapWindowID { get; }
            string FrontMapWindowName { get; }

            #endregion

            #region Methods

            /// <summary>
            /// The coordinates and unit are passed as strings while zoom is an int, so callers must
            /// format the numbers themselves.
            /// </summary>
            void SetMapCenter(string x, string y, int zoom, string unit);

            #endregion

        }

        /// <summary>
        /// ToolStripMenu and ToolStripMenuItem are plain structs with public fields. Items is a
        /// List reference, so copying the struct copies the reference and both copies share one
        /// list.
        /// </summary>
        public struct ToolStripMenu
        {
            public string Name;
            public List<ToolStripMenuItem> Items;
        }

        public struct ToolStripMenuItem
        {
            public int ID;
            public string Name;
            public string ToolTip;
            public int IconID;
            public string IconDLL;
            public MenuItemTyp Typ;
        }

        /// <summary>
        /// SubItems makes MenuItem a tree in which each item can carry its own list of children;
        /// InitMenu takes a List of these.
        /// </summary>
        public struct MenuItem
        {
            public int ID;
            public string Name;
            public string HotKey;
            public string ToolTip;
            public int IconID;
            public string IconDLL;
            public MenuItemTyp Typ;
            public List<MenuItem> SubItems;
        }

        /// <summary>
        /// Implicit numbers run from 0 (Search) to 7 (StaticLabelSettings), followed by the
        /// explicit values 98 and 99.
        /// </summary>
        public enum MenuItemTyp
        {
            Search,
            FileCard,
            Seperator,
            Makro,

            StaticLabel,
            StaticLabelSelection,
            StaticLabelWindow,
            StaticLabelSettings,

            RootMenu = 98,
            Undefined = 99
        }


        bool DisableWindowHandler { get; set; }

        IWindows Windows { get; }
        IWindow Window(int winNum);

        /// <summary>
        /// Maps are found either by name or by int id.
        /// </summary>
        IMapper Map(string pName);

        IMapper Map(int id);

        string ProjektWindowID { get; }


        IMapper CurrentMap();

        void BrowseTables(List<string> lstTables);

        /// <summary>
        /// The first overload takes four arguments. The next drops tableType and baseTable, and the
        /// last drops minZoom as well. The table type comes from IGisData.ITable.TableType.
        /// </summary>
        bool ShowSelection(string mapID, double minZoom, IGisData.ITable.TableType tableType, string baseTable);

        bool ShowSelection(string mapID, double minZoom);

        bool ShowSelection(string mapID);

        void ShowMinus();

        void ShowPlus();

        /// <summary>
        /// Returns one bool for the whole menu list under rootMenu, not one per item.
        /// </summary>
        bool InitMenu(string rootMenu, List<MenuItem> menuList);

        #region setting the current mapper

        string CurrentMapAlias { get; set; }

        string FrontMapAlias();

        #endregion

        void SetDistanceUnit(string unit);

        void RunMenuCommand(int cmdID);
    }
}
