using System;
using System.Collections.Generic;
using System.Linq;

namespace CynoDor.Gis
{
    /// <summary>
    /// Base class for GIS application implementation.
    /// This abstract class implements some interfaces for all GIS providers.
    /// Implementation classes should derive from this class.
    /// </summary>
    [Serializable]
    [System.Runtime.InteropServices.ComVisibleAttribute(false)]
    public abstract class BaseApplicationGis : Contracts.Gis.IGisApplication
    {
        /// <summary>
        /// Browsing tables in list
        /// </summary>
        /// <param name="lstTables"></param>
        public abstract void BrowseTables(List<string> lstTables);

        /// <summary>
        /// Name of the Projekt sidebar window
        /// </summary>
        public abstract string ProjektWindowId { get; }

        /// <summary>
        /// Enables or disables the window handler
        /// </summary>
        public abstract bool DisableWindowHandler { get; set; }

        /// <summary>
        /// Init menu of GIS windows
        /// </summary>
        /// <param name="rootMenu"></param>
        /// <param name="menuList"></param>
        /// <returns></returns>
        public abstract bool InitMenu(string rootMenu, List<Contracts.Gis.IGisApplication.MenuItem> menuList);

        /// <summary>
        /// IGisApplication.IMapper based on given id
        /// </summary>
        /// <param name="id"></param>
        /// <returns></returns>
        public abstract Contracts.Gis.IGisApplication.IMapper Map(int id);

        /// <summary>
        /// IGisApplication.IMapper based on given IGisApplication.IMapper name
        /// </summary>
        /// <param name="pName"></param>
        /// <returns></returns>
        public abstract Contracts.Gis.IGisApplication.IMapper Map(String pName);

        /// <summary>
        /// IGisApplication.IMapper based on currently selected IGisApplication.IMapper (on front window)
        /// </summary>
        /// <returns></returns>
        public abstract Contracts.Gis.IGisApplication.IMapper CurrentMap();

        /// <summary>
        /// Alias of the IGisApplication.IMapper in the current window in Desktop file
        /// </summary>
        public abstract string CurrentMapAlias { get; set; }

        /// <summary>
        /// Alias of the map in the front window
        /// </summary>
        /// <returns></returns>
        public abstract string FrontMapAlias();

        /// <summary>
        /// Hide RangeInfo plus sign of Map window
        /// </summary>
        public abstract void ShowMinus();

        /// <summary>
        /// Show Range info plus sign in Map window
        /// </summary>
        public abstract void ShowPlus();

        /// <summary>
        /// Sets an object selectable in map
        /// </summary>
        /// <param name="mapId"></param>
        /// <returns></returns>
        public abstract bool ShowSelection(String mapId);

        /// <summary>
        /// Sets an object selectable in map with possibility to set min zoom level in map
        /// </summary>
        /// <param name="mapId"></param>
        /// <param name="minZoom"></param>
        /// <returns></returns>
        public abstract bool ShowSelection(String mapId, Double minZoom);

        /// <summary>
        /// IGis.IWindow based on given window number
        /// </summary>
        /// <param name="winNum"></param>
        /// <returns></returns>
        public abstract Contracts.Gis.IGisApplication.IWindow Window(int winNum);

        /// <summary>
        /// IGis.IWindows list for all opens windows
        /// </summary>
        public abstract Contracts.Gis.IGisApplication.IWindows Windows { get; }

        /// <summary>
        /// Execute some GIS command
        /// </summary>
        /// <param name="command"></param>
        /// <param name="showErrMsg"></param>
        /// <returns></returns>
        public abstract bool Execute(String command, bool showErrMsg = true);

        /// <summary>
        /// Execute and return scalar
        /// </summary>
        /// <param name="command"></param>
        /// <param name="showErrMsg"></param>
        /// <returns></returns>
        public abstract String ExecuteScalar(String command, bool showErrMsg = true);

        /// <summary>
        /// Handling the quotes in command
        /// </summary>
        /// <param name="value"></param>
        /// <returns></returns>
        public abstract String HandleQuotes(String value);

        /// <summary>
        /// Name of the GIS application
        /// </summary>
        public abstract string Name { get; }

        /// <summary>
        /// Version number of the GIS application
        /// </summary>
        public abstract string Version { get; }

        /// <summary>
        /// Full version number of the GIS application
        /// </summary>
        public abstract string FullVersion { get; }

        /// <summary>
        /// Gis type (MapX, MapInfo Pro, ect...)
        /// </summary>
        public abstract Contracts.Gis.IGis.GisType GisType { get; }

        /// <summary>
        /// List of all applications that are running under the GIS
        /// </summary>
        public abstract List<String> RunningApplications { get; }

        /// <summary>
        /// IGisApplications.ITables for all tables currently open in GIS
        /// </summary>
        public abstract Contracts.Gis.IGisApplication.ITables Tables { get; }

        /// <summary>
        /// Set distance unit (currently used in range display etc...)
        /// </summary>
        /// <param name="unit"></param>
        public abstract void SetDistanceUnit(String unit);

        /// <summary>
        /// Run menu command (in MapInfo Pro)
        /// </summary>
        /// <param name="cmdId"></param>
        public abstract void RunMenuCommand(int cmdId);

        /// <summary>
        /// Base class for implementation of IWindow interface.
        /// This abstract class implements some interfaces for all GIS providers.
        /// Implementation classes should derive from this class.
        /// </summary>
        protected abstract class BaseWindowInfo : Contracts.Gis.IGisApplication.IWindow
        {
            ///<summary></summary>
            public abstract int Height { get; }
            ///<summary></summary>
            public abstract string Id { get; }
            ///<summary></summary>
            public abstract string Name { get; set; }
            ///<summary></summary>
            public abstract int Num { get; }
            ///<summary></summary>
            public abstract void SaveAs(string fileName, int pWidth, int pHeight, Contracts.Gis.IGisApplication.IWindow.PicType pTyp);
            ///<summary></summary>
            public abstract void Close();
            ///<summary></summary>
            public abstract string Table { get; }
            ///<summary></summary>
            public abstract Contracts.Gis.IGisApplication.IWindow.WindowTyp Typ { get; }
            ///<summary></summary>
            public abstract int Width { get; }
            ///<summary></summary>
            public abstract bool ShowCloseButton { get; set; }
            ///<summary></summary>
            public abstract void SetAsFrontWindow();
            ///<summary></summary>
            public abstract void SaveCloneWindow(string fileName);
        }

        /// <summary>
        /// Base class for GIS windows implemetation
        /// </summary>
        protected abstract class BaseWindowsInfo : Contracts.Gis.IGisApplication.IWindows
        {
            ///<summary></summary>
            public abstract int FrontMapWindowId { get; }
            ///<summary></summary>
            public abstract string FrontMapWindowName { get; }
            ///<summary></summary>
            public abstract int Count { get; }
            ///<summary></summary>
            public abstract void SetMapCenter(string x, string y, int zoom, string unit);
        }

        /// <summary>
        /// Base class for implementation of IWindow interface.
        /// This abstract class implements some interfaces for all GIS providers.
        /// Implementation classes should derive from this class.
        /// </summary>
        [Serializable]
        protected internal abstract class BaseMapperInfo : Contracts.Gis.IGisApplication.IMapper
        {
            ///<summary></summary>
            public abstract string CosmeticLayerName { get; }
            ///<summary></summary>
            public abstract string DistanceUnitShortName { get; }
            ///<summary></summary>
            public abstract bool HasHotLinks { get; }
            ///<summary></summary>
            public abstract int Id { get; }
            ///<summary></summary>
            public abstract Contracts.Gis.IGisApplication.IMapper.ILayer Layer(int index);
            ///<summary></summary>
            public abstract Contracts.Gis.IGisApplication.IMapper.ILayer Layer(string pName);
            ///<summary></summary>
            public abstract Contracts.Gis.IGisApplication.IMapper.ILayers Layers { get; }
            ///<summary></summary>
            public abstract Contracts.Gis.IGisApplication.IMapper.IGroupLayer GroupLayer(int index);
            ///<summary></summary>
            public abstract Contracts.Gis.IGisApplication.IMapper.IGroupLayer GroupLayer(string pName);
            ///<summary></summary>
            public abstract Contracts.Gis.IGisApplication.IMapper.IGroupLayers GroupLayers { get; }
            ///<summary></summary>
            public List<string> SelectableLayers
            {
                // Computed on every read with nothing cached, so each access queries
                // Layers.Names() and every listed layer again.
                get
                {
                    // Stays null when no name list is available, so callers get null rather than
                    // an empty list in that case.
                    var lstSelectableLayers = default(List<string>);
                    // The name list is read once up front. Its positions are paired with layer
                    // indexes below, so both must describe the layers in the same order.
                    List<string> layerNameList = this.Layers.Names();

                    // A null name list skips the loop entirely, and the property returns null.
                    if (layerNameList != null)
                    {
                        // Created only once a name list exists, so an empty name list yields an
                        // empty list, not null.
                        lstSelectableLayers = new List<string>();
                        // The count is taken from the name list before the loop, so the loop
                        // bounds follow Names() and not Layers.Count.
                        int count = layerNameList.Count;
                        // Layer indexes here run from 0 to count - 1, as Layer(int) counts
                        // from 0. With three names, Layer(0), Layer(1) and Layer(2) are queried.
                        for (int i = 0; i < count; i++)
                        {
                            // Layer(i) must return a layer for every index from 0 to count - 1,
                            // because Selectable is read without a null check.
                            if (this.Layer(i).Selectable)
                            {
                                // Index i maps to name position i, so Layer(0) pairs with
                                // layerNameList[0]. The name added comes from the list, not from
                                // the layer object.
                                lstSelectableLayers.Add(layerNameList[i]);
                            }
                        }
                    }

                    // Returns either null or the names of the selectable layers only, in the order
                    // of the name list.
                    return lstSelectableLayers;
                }
            }
            ///<summary></summary>
            public abstract String Name { get; }
            ///<summary></summary>
            public abstract double Scale { get; }
            ///<summary></summary>
            public abstract String Title { get; set; }
            ///<summary></summary>
            public abstract double Zoom { get; set; }
            ///<summary></summary>
            public abstract bool Enhanced { get; set; }
            ///<summary></summary>
            public abstract bool Redraw { set; }
            ///<summary></summary>
            public abstract void RemoveHiddenLayers();
            ///<summary></summary>
            public abstract void AddLayers(List<string> layerNameList);
            ///<summary></summary>
            public abstract void AddLayer(string layerName, int newIndex);
            ///<summary></summary>
            public abstract void AddLayer(string layerName, int newIndex, string mapBasicString);
            ///<summary></summary>
            public abstract void RemoveLayers(string layerName);
            ///<summary></summary>
            public abstract void RemoveLayers(List<string> layerNameList);
            ///<summary></summary>
            public abstract void RemoveLayers(int layerId);
            ///<summary></summary>
            public abstract void ZoomAll();
            ///<summary></summary>
            public abstract void NextView();
            ///<summary></summary>
            public abstract void BackView();
            ///<summary></summary>
            public abstract int EditableLayerIndex { get; }
            ///<summary></summary>
            public abstract int CoordSysEpsgCode { get; }
            ///<summary></summary>
            public abstract bool HasVisibleObjects();

            /// <summary>
            /// Base class for layer info
            /// </summary>
            protected abstract class BaseLayerInfo : Contracts.Gis.IGisApplication.IMapper.ILayer
            {
                ///<summary></summary>
                public abstract int Index { get; set; }
                ///<summary></summary>
                public abstract string Alias { get; }
                ///<summary></summary>
                public abstract bool BackgroundTransparent { get; }
                ///<summary></summary>
                public abstract Contracts.Gis.IGisApplication.IMapper.ILayer.DisplayTyp Display { get; }
                ///<summary></summary>
                public abstract Contracts.Gis.IGisApplication.IMapper.ILayer.HotLinkInfo HotLink { get; }
                ///<summary></summary>
                public abstract Contracts.Gis.IGisApplication.IMapper Map { get; }
                ///<summary></summary>
                public abstract string Name { get; }
                ///<summary></summary>
                public abstract string Path { get; }
                ///<summary></summary>
                public abstract bool Selectable { get; set; }
                ///<summary></summary>
                public abstract bool ShowLineDirection { get; set; }
                ///<summary></summary>
                public abstract Contracts.Gis.IGisApplication.IMapper.ILayer.LayerTyp Typ { get; }
                ///<summary></summary>
                public abstract void Remove();
                ///<summary></summary>
                public abstract bool Enabled { get; set; }
                ///<summary></summary>
                public abstract bool Visible { get; set; }
                ///<summary></summary>
                public abstract bool Editable { get; set; }
                ///<summary></summary>
                public abstract bool ShowCentroids { get; set; }
                ///<summary></summary>
                public abstract bool ShowNodes { get; set; }
                ///<summary></summary>
                public abstract bool DisplayWithinRange { get; set; }
                ///<summary></summary>
                public abstract double DisplayZoomMax { get; set; }
                ///<summary></summary>
                public abstract double DisplayZoomMin { get; set; }
                ///<summary></summary>
                public abstract int Transparency { get; set; }
                ///<summary></summary>
                public abstract Contracts.Gis.Geometry.Rectangle Bounds { get; }
                ///<summary></summary>
                public abstract bool Labeled { get; set; }
                ///<summary></summary>
                public abstract string LabelExpression { get; set; }
                ///<summary></summary>
                public abstract bool ReadOnly { get; }
                ///<summary></summary>
                public abstract int GroupLayerId { get; }
                ///<summary></summary>
                public abstract void ZoomEntire();
                ///<summary></summary>
                public abstract string Style { get; }
            }

            /// <summary>
            /// Base class for list of layers
            /// </summary>
            protected abstract class BaseLayersInfo : Contracts.Gis.IGisApplication.IMapper.ILayers
            {
                ///<summary></summary>
                public abstract int Count { get; }
                ///<summary></summary>
                public abstract Contracts.Gis.IGisApplication.IMapper Mapper { get; }
                ///<summary></summary>
                public abstract List<string> Names();
                ///<summary></summary>
                public List<string> Names(Contracts.Gis.IGisApplication.IMapper.ILayers.LayerStatus layerStatus)
                {
                    // Only All and Selectable are handled. Every other status value falls through
                    // to null.
                    switch (layerStatus)
                    {
                        case Contracts.Gis.IGisApplication.IMapper.ILayers.LayerStatus.All:
                            // Passes straight to the adapter's own Names() with no filtering.
                            return this.Names();

                        case Contracts.Gis.IGisApplication.IMapper.ILayers.LayerStatus.Selectable:
                            // Filtering uses the private helper below, which takes names from the
                            // layer objects rather than from Names().
                            return this.SelectableLayers();

                        default:
                            // Callers must expect null for any status other than All and
                            // Selectable.
                            return null;
                    }
                }
                ///<summary></summary>
                private List<string> SelectableLayers()
                {
                    // Always returns a list, never null. With Count 0 the result is empty.
                    List<string> lstSelectableLayers = new List<string>();
                    // With Count 0, loopTo is -1 and the loop body never runs.
                    var loopTo = this.Count - 1;
                    // Indexes here run from 0 to Count - 1. With Count 3, Layer(0), Layer(1) and
                    // Layer(2) are queried, whereas the mapper's SelectableLayers property queries
                    // from 1 up to the name count.
                    for (int i = 0; i <= loopTo; i++)
                    {
                        // Mapper.Layer(i) must return a layer for every index in range, because
                        // Selectable is read without a null check.
                        if (this.Mapper.Layer(i).Selectable)
                        {
                            // Layer(i) is looked up a second time here, so each selectable layer
                            // costs two lookups. The name reflects ILayer.Name, not an entry from
                            // Names().
                            lstSelectableLayers.Add(this.Mapper.Layer(i).Name);
                        }
                    }
                    // The result keeps layer index order, and only layers whose Selectable was
                    // true at query time are included.
                    return lstSelectableLayers;
                }
            }
        }

        /// <summary>
        /// Abstract class for list of tables
        /// </summary>
        protected abstract class BaseTablesInfo : Contracts.Gis.IGisApplication.ITables
        {
            ///<summary></summary>
            public abstract int Count { get; }
            ///<summary></summary>
            public abstract List<string> GetList();
            ///<summary></summary>
            public abstract List<string> GetList(bool includeTemporary);
        }
    }
}
