/*
 * Exports map images for a report from the MapInfo map window that is in front when the exporter
 * is built, and supplies the report's data tables. The constructor records that window's settings
 * and the list of open tables, copies any current selection into a working table, and creates a
 * table for image parameters. PrepareMapImages pairs the report's external images with map
 * properties and gives each one a cloned, trimmed map window and a file type. ExportNext is then
 * called once per report row; each call writes a parameter row per image, runs an MBX application,
 * and moves on to the next row. GetDataTable runs report queries against the same selection
 * tables, and ResetMapInfo closes what was created and restores the first window.
 */
using CynoDor.MapAndReport.Tools.SSRSExport;
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Linq;

using CynoDor.MapAndReport.Tools.Gis.Fehler;
using CynoDor.MapAndReport.Tools.SSRSExport.Keyword;
using CynoDor.Shared.Error;

using static CynoDor.Contracts.Gis.IGisData;
using Microsoft.ReportingServices.RdlObjectModel;
using CynoDor.Contracts.Gis.Geometry;
using static CynoDor.Gis.MapInfo.Application;
using static CynoDor.Contracts.Gis.IGisApplication;
using static CynoDor.Gis.MapInfo.Data;

namespace CynoDor.MapAndReport.Tools.MapInfoExport
{
    internal class MapInfoExporter
    {
        /// <summary>
        /// The enum name itself becomes the file extension in ExportNext, giving for example
        /// "Map1.PNG", and it is also the text written to the fileType column.
        /// </summary>
        internal enum ImageFileType
        {
            JPEG,
            PNG
        }

        /// <summary>
        /// The TableName in MapInfo for the table holding the Exports
        /// </summary>
        private const string DataTableName = "ExportImage";

        /// <summary>
        /// the name of any selection table created to work with
        /// </summary>
        public const string SelectionTableName = "ExportImageSelection";

        /// <summary>
        /// The name of any temporarly created MapInfo-Table
        /// </summary>
        private const string ValueTableName = "ExportImageSelectionTemp";
        /// <summary>
        /// The name of the table holding the current image properties
        /// </summary>
        private const string ImagePropertiesTableName = "ExportImageProperties";

        /// <summary>
        /// The path to export the image to
        /// </summary>
        private string _outputPath;

        /// <summary>
        /// The Name of the Export. The Images will be in a folder with this name
        /// </summary>
        public string OutputName { get; set; }

        /// <summary>
        /// Behaviour control after export. Do we need the image files afterwards?
        /// </summary>
        public bool KeepImageFiles { get; set; }

        /// <summary>
        /// The Maps DPI
        /// </summary>
        public int Dpi { get; set; }

        /// <summary>
        /// When true, ExportNext centres each image on the selection's centroid and may fit the
        /// scale to it; when false, it keeps the cloned window's own centre.
        /// </summary>
        public bool CenterReport { get; set; }
        /// <summary>
        /// Chooses whether each export, centroid and GetDataTable query works on the current row
        /// alone (true) or on all copied selection rows (false).
        /// </summary>
        public bool MultiReport { get; set; }

        /// <summary>
        /// Created by the private constructor; every MapInfo call in this class goes through this
        /// instance.
        /// </summary>
        public Mi Mi { get; }
        /// <summary>
        /// The three lists below are created on first read through their public properties, so
        /// callers never see null.
        /// </summary>
        private List<MapImage> _mapImages;
        private List<DataTable> _dataTables;
        private List<string> _currentImagePaths;
        /// <summary>
        /// The front window at construction: PrepareMapImages clones it, ResetMapInfo never closes
        /// it, and its recorded state is written back to it at the end.
        /// </summary>
        private readonly int _mainWindowId;
        /// <summary>
        /// A snapshot taken before this class opens any table, so ResetMapInfo closes only tables
        /// opened afterwards.
        /// </summary>
        private readonly List<string> _tableListBefore;
        /// <summary>
        /// One-based report row. It names the output subfolder, SelectCurrentItem passes it minus
        /// one, and ExportNext raises it by one at the end of each call.
        /// </summary>
        private int _currentRow = 1;

        /// <summary>
        /// The stored path is used only while KeepImageFiles is true; otherwise the getter puts the
        /// system temp folder into the field and returns that.
        /// </summary>
        public string OutputPath
        {
            get
            {
                // A read made while KeepImageFiles is false overwrites the stored path, so setting
                // KeepImageFiles to true after that read still yields the temp folder.
                if (string.IsNullOrEmpty(_outputPath) || !KeepImageFiles)
                {
                    _outputPath = Path.GetTempPath();
                }
                return _outputPath;
            }
            set { _outputPath = value; }
        }

        /// <summary>
        /// The OutputFolder. The Folder to Export the Images to
        /// </summary>
        private string OutputFolder
        {
            get
            {
                // For example OutputPath "C:\Temp", OutputName "Report" and row 3 give
                // C:\Temp\Report\3. The invariant culture keeps the row number as plain digits,
                // and the folder is created on the first read.
                var outputFolder = Path.Combine(OutputPath, OutputName, _currentRow.ToString(System.Globalization.CultureInfo.InvariantCulture));

                if (!Directory.Exists(outputFolder))
                {
                    Directory.CreateDirectory(outputFolder);
                }

                return outputFolder;
            }
        }
        /// <summary>
        /// Fixed at construction. The later choice between per-row selection tables and plain
        /// window exports depends on it.
        /// </summary>
        public bool UseSelection { get;}
        /// <summary>
        /// Captured before the constructor turns off enhanced rendering and changes the distance
        /// units, so the values written back at reset are the user's own.
        /// </summary>
        public MapInfoWindowState InitialState { get; }
        public MapImage InitialImage { get; }

        /// <summary>
        /// Filled by PrepareMapImages and then walked in the same order by ExportNext.
        /// </summary>
        public List<MapImage> MapImages => _mapImages ?? (_mapImages = new List<MapImage>());

        public List<DataTable> DataTables => _dataTables ?? (_dataTables = new List<DataTable>());

        public List<string> CurrentImagePaths => _currentImagePaths ?? (_currentImagePaths = new List<string>());



        /// <summary>
        /// Defaults: folder "Report", 300 dpi, centred multi-row reports, temporary image files.
        /// </summary>
        private MapInfoExporter()
        {
            OutputName = "Report";
            Dpi = 300;
            CenterReport = true;
            MultiReport = true;
            KeepImageFiles = false;
            Mi = new Mi();
        }

        /// <summary>
        /// Throws InvalidFrontWindowException unless the front window is a map, before any MapInfo
        /// state is changed.
        /// </summary>
        public MapInfoExporter(string outputPath)
            : this()
        {
            if (!Mi.WindowIsMap(Mi.FrontWindow()))
            {
                throw new ErrorHandler.InvalidFrontWindowException();
            }

            // Counted before any working table exists, so it reflects only the user's own
            // selection.
            UseSelection = GetSelectionCount() > 0;
            // Taken before CopyMapInfoSelection and CreatePropertyTable open their tables, so
            // ResetMapInfo treats those tables as created here and closes them.
            _tableListBefore = Mi.TableList().ToList();
            OutputPath = outputPath;
            var windowId = Mi.FrontWindow();
            var mapInfo = Mi.Map(windowId);
            // Must run before the three settings changes below, or InitialState would record the
            // changed values.
            InitialState = GetWindowState(windowId);

            InitialImage = new MapImage(this, windowId: windowId);
            InitialImage.UpdateBounds(mapInfo.Bounds);
            InitialImage.UpdateCenter(mapInfo.Center);
            _mainWindowId = Mi.FrontWindow();
            // The clones made in PrepareMapImages copy this window, so the rendering, units and
            // projection set here apply to them as well.
            Mi.SetEnhancedRendering(_mainWindowId, false);
            Mi.SetMapDistanceUnits(_mainWindowId, "m");
            Mi.SetProjection(InitialState.MapProjection);
            
            if (UseSelection)
            {
                // Copies the user's selection into DataTableName. Every later per-row or all-rows
                // selection table is built from this copy.
                CopyMapInfoSelection(DataTableName);
            }
            CreatePropertyTable();
        }

        private void CreatePropertyTable()
        {
            // Closes any table of this name first, so a table left by an earlier exporter is not
            // reused by the Create Table below.
            Mi.Table(ImagePropertiesTableName).Close();
            // ExportNext inserts one row per image into these columns, which are, in order,
            // window, size, unit, scale, file type, dpi, centre, output file and debug flag. The
            // file name comes from TempFileName$.
            Mi.Mido(
                $"Create Table {ImagePropertiesTableName} ( winID Integer, width float, height float, unit char(8), scale float, fileType Char(8), dpi Integer, centerX float, centerY float, outputPath Char(255), debug logical) File TempFileName$(\"\")"
                , true);
        }

        /// <summary>
        /// Returns the number of rows in the current selection
        /// </summary>
        public int GetSelectionCount()
        {
            return Mi.DataGis.Selection.RowCount;
        }

        /// <summary>
        /// Opens a new MapInfoTable and fill with values from current Selection
        /// </summary>
        private void CopyMapInfoSelection(string tableName)
        {
            Mi.DataGis.CreateTempTableFromSelection(tableName);
        }

        /// <summary>
        /// Select the current row from the Export Selection Table
        /// </summary>
        private void SelectCurrentItem()
        {
            // The one-based row turns into a zero-based offset, so row 1 passes 0.
            Mi.DataGis.CreateTempTable(DataTableName, SelectionTableName, _currentRow - 1);
        }

        /// <summary>
        /// Select all rows from the Export Selection Table
        /// </summary>
        private void SelectAllItems()
        {
            Mi.DataGis.CreateTempTableFromTable(DataTableName, SelectionTableName, DataTableName);
        }

        /// <summary>
        /// Selects the First Item of the SELECTIONTABLENAME Table
        /// </summary>
        private void FetchFirstItem()
        {
            // Positions the cursor on the first row of the selection table before CurrentValue
            // evaluates a column and before ExportNext works on a row.
            Mi.Mido($"Fetch First From {SelectionTableName}", true);
        }

        /// <summary>
        /// get Scale to fit a Object with specified Width/Height in a given View
        /// </summary>
        /// <param name="viewportWidth"></param>
        /// <param name="viewportHeight"></param>
        /// <param name="objectWidth"></param>
        /// <param name="objectHeight"></param>
        /// <param name="bordergap"></param>
        /// <returns>Scale</returns>
        private double GetScaleFittingToBounds(double viewportWidth, double viewportHeight, double objectWidth,
            double objectHeight, double bordergap)
        {
            // The gap is taken off both sides. Example: a 100×50 viewport with gap 10 becomes
            // 80×30, and the width must exceed twice the gap or the divisor is zero or negative.
            viewportWidth -= bordergap * 2;
            viewportHeight -= bordergap * 2;
            var scaleWidth = objectWidth / viewportWidth;
            var scaleHeight = objectHeight / viewportHeight;
            // The larger ratio is kept so the object fits in both directions. An object of
            // 400000×150000 in 80×30 gives 5000 and 5000; if the width were 480000, it would give
            // 6000.
            return scaleWidth > scaleHeight ? scaleWidth : scaleHeight;
        }

        /// <summary>
        /// Get the Scale to fit current Selection to specified Width/Height in a given View including a border
        /// </summary>
        /// <param name="viewportWidth"></param>
        /// <param name="viewportHeight"></param>
        /// <param name="bordergap"></param>
        /// <returns>Scale</returns>
        public double GetScaleFittingToSelection(double viewportWidth, double viewportHeight, double bordergap)
        {
            var size = Mi.Table(SelectionTableName).GetSize();
            // Multiplying by 1000 turns the size in metres (the map distance unit set in the
            // constructor) into the millimetres of the viewport. A 500 m object in 100 mm with gap
            // 10 gives 500000/80 = 6250.
            return GetScaleFittingToBounds(viewportWidth, viewportHeight, size.X * 1000, size.Y * 1000, bordergap);
        }

        /// <summary>
        /// Get the Centroid of a Window
        /// </summary>
        /// <param name="winId">ID of the Window</param>
        /// <returns>Point</returns>
        private Point CentroidWindow(int winId)
        {
            return Mi.Map(winId).Center;
        }

        /// <summary>
        /// Get the Centroid of the currently selected Item
        /// </summary>
        /// <returns></returns>
        private Point CentroidCurrent()
        {
            // The selection table now holds only the current row, and the calls that follow in
            // ExportNext work on that content.
            SelectCurrentItem();
            return CentroidSelectionTable();
        }

        /// <summary>
        /// Get the Centroid from all selected Items
        /// </summary>
        /// <returns></returns>
        private Point CentroidAll()
        {
            SelectAllItems();
            return CentroidSelectionTable();
        }

        /// <summary>
        /// Get the Centroid from current Selection Table in current Projection
        /// </summary>
        /// <returns></returns>
        private Point CentroidSelectionTable()
        {
            // Resets the projection to the initial one so the centroid has the same coordinates as
            // the map centres recorded elsewhere.
            Mi.SetProjection(InitialState.MapProjection);
            return Mi.Table(SelectionTableName).GetCentroid();
        }

        /// <summary>
        /// Get the current Value from Selection. First Item in Selection will be selected and its value in the column will be returned
        /// </summary>
        /// <param name="column"></param>
        /// <returns></returns>
        public string CurrentValue(string column = null)
        {
            string columnName;
            // A null or empty column becomes "1". A numeric name such as "3" becomes "col3", and
            // any other name is used as given.
            columnName = column.IsEmpty() ? "1" : column;
            columnName = columnName.IsNumeric() ? $"col{columnName}" : columnName;
            FetchFirstItem();
            return Mi.MiEval($"{SelectionTableName}.{columnName}");
        }

        /// <summary>
        /// Clone a window and return its windowid
        /// </summary>
        /// <param name="windowId"></param>
        /// <returns></returns>
        private int CloneWindow(int windowId)
        {
            // The window command string from WindowInfo is run, and the clone's id is then read at
            // the last window index, NumWindows(). This relies on the new window being last in the
            // list.
            Mi.Mido($"Run Command WindowInfo({windowId}, {15})", true);
            return Mi.WindowId(Mi.NumWindows());
        }

        private void SetLayer(int winId, string layer, string cmd)
        {
            // The style or command text is appended to the Set Map Window statement verbatim.
            Mi.Mido($"Set Map Window {winId} Layer {layer} {cmd}", true);
        }


        /// <summary>
        /// Call once after construction and before the first ExportNext. It can throw
        /// WarningException after some windows have already been cloned.
        /// </summary>
        public void PrepareMapImages(ReportDefinition reportDefinition, List<Prompt> prompts)
        {
            if (UseSelection)
            {
                // The dynamic layers built below query the selection table, so it must first hold
                // the current row.
                SelectCurrentItem();
            }
                
            List<Image> usedImages = new List<Image>();

            // For each properties entry, only the first external image with the matching name is
            // taken, and both branches below leave the inner loop after it.
            foreach (var properties in reportDefinition.GetMapProperties(prompts))
            {
                foreach (var image in reportDefinition.ExternalImagesWithoutValue.Where(image => image.Name == properties.ImageName))
                {
                    MapImages.Add(new MapImage(this, image, properties));

                    // The MapImage is added before this check, so two properties naming the same
                    // image give two MapImages for it.
                    if (usedImages.Contains(image))
                    {
                        break;
                    }
                    usedImages.Add(image);
                    break;
                }
            }

            // Images that no properties entry names still get a MapImage built from the image
            // alone.
            foreach (var image in reportDefinition.ExternalImagesWithoutValue.Except(usedImages))
            {
                MapImages.Add(new MapImage(this, image));
            }

            foreach (var mapImage in MapImages)
            {
                // A non-empty layer list means the clone is trimmed to those layers. Otherwise the
                // clone keeps every layer of the main window.
                if (mapImage.MapProperties.LayerList.Any())
                {
                    mapImage.WindowId = CloneWindow(_mainWindowId);
                    Mi.SetWindowState(mapImage.WindowId, CynoDor.MapAndReport.Tools.MapInfoExport.Mi.WinState.Undock);
                    var mapInfo = Mi.Map(mapImage.WindowId);
                    // Redraw stays off while layers are added, removed and styled, and is turned
                    // back on at the end of this branch.
                    mapInfo.Redraw = false;

                    // Set differences use Layer's own equality. For example, a window with A, B
                    // and C and a list with B, D and a select statement give remove A and C,
                    // unknown D and the select, and keep B.
                    var mapInfoLayer = mapInfo.Layers.Names().Select(lay=> new Layer(lay)).ToList();
                    Debug.Write($"Layer in Window {mapImage.WindowId} {mapInfo.Layers.Names().Join(",")}");

                    var layerToRemove = mapInfoLayer.Except(mapImage.MapProperties.LayerList).ToList();
                    Debug.Write($"Layer to remove {layerToRemove.Join(",")}");
                    var unknownLayer = mapImage.MapProperties.LayerList.Except(mapInfoLayer).ToList();
                    Debug.Write($"Layer unknown {unknownLayer.Join(",")}");
                    var keepLayer = mapImage.MapProperties.LayerList.Except(unknownLayer).ToList();
                    Debug.Write($"Layer known {keepLayer.Join(",")}");
                    // Numbering restarts at 1 for every image, so dynamic layers of different
                    // windows use the same newLayerN table names.
                    var dynamicsLayerCounter = 1;

                    var notRecognizedSources = new List<string>();
                    // Only unknown entries that match the select-where pattern become dynamic
                    // layers. Every other unknown name is collected so one warning lists them all.
                    foreach (var layer in unknownLayer)
                    {
                        if (Keywords.SelectWhereStatementRegex.IsMatch(layer.Value) == false)
                        {
                            notRecognizedSources.Add(layer.Value);
                            continue;
                        }

                        layer.Id = dynamicsLayerCounter;
                        AddOrRefreshDynamicLayer(mapInfo, layer);
                        mapImage.DynamicLayers.Add(layer);
                        dynamicsLayerCounter++;
                    }

                    if (notRecognizedSources.Count > 0)
                    {
                        // Thrown only after all unknown entries are checked, and before any layer
                        // is removed from this window.
                        throw new WarningException($"Fehlende Layer: {notRecognizedSources.Join(",")}!");
                    }

                    // The removal list was built before the dynamic layers were added, so the new
                    // newLayerN layers are kept.
                    var namesToRemove = layerToRemove.Select(l => l.Value).ToList();
                    mapInfo.RemoveLayers(namesToRemove);
                    
                    //set style for given layers
                    foreach (var layer in keepLayer.Where(l => l.Style.IsNotEmpty()))
                    {
                        SetLayer(mapImage.WindowId, layer.Value, layer.Style);
                    }
                    mapInfo.Redraw = true;
                }
                else
                {
                    mapImage.WindowId = CloneWindow(_mainWindowId);
                    Mi.SetWindowState(mapImage.WindowId, CynoDor.MapAndReport.Tools.MapInfoExport.Mi.WinState.Undock);
                }
                // PNG is the default. Any image, tile server or WMS layer left in the window
                // switches the file to JPEG, and this check covers untrimmed clones too.
                mapImage.FileType = ImageFileType.PNG;

                var mapInfoImage = Mi.Map(mapImage.WindowId);
                foreach (var layerName in mapInfoImage.Layers.Names())
                {
                    var layerTyp = mapInfoImage.Layer(layerName).Typ;
                    if (new List<IMapper.ILayer.LayerTyp> { IMapper.ILayer.LayerTyp.Image, IMapper.ILayer.LayerTyp.TILESERVER, IMapper.ILayer.LayerTyp.WMS }.Contains(layerTyp))
                    {
                        mapImage.FileType = ImageFileType.JPEG;
                        break;
                    }
                }
            }
        }

        /// <summary>
        /// ExportNext calls this for each row so that dynamic layers show the rows of the new
        /// selection.
        /// </summary>
        private void RefreshDynamicLayer(int winId, Layer layer)
        {
            AddOrRefreshDynamicLayer(Mi.Map(winId), layer);
        }

        /// <summary>
        /// Builds a layer from the layer's select statement. It runs against a file copy of the
        /// selection table, and its result goes into newLayer{Id} at position 0 with the layer's
        /// style.
        /// </summary>
        private void AddOrRefreshDynamicLayer(IMapper mapper, Layer layer)
        {
            // Layer Id 2, for example, uses tables newLayer2 and newLayer2_TABLE.
            var tableName = $"newLayer{layer.Id}";
            var tempTableName = $"{tableName}_TABLE";
            // The selection table is saved under the temp name before being rebuilt below, and
            // Keywords.FixSelectionQuery is given that name for the statement.
            SaveSelectionToBaseTable(tempTableName);
            var areaLayer = $"{layer.Value} INTO {tableName} NOSELECT";
            areaLayer = Keywords.FixSelectionQuery(areaLayer,tempTableName);
            // Rebuilds the selection table to the current row before the select statement runs.
            SelectCurrentItem();
            Mi.Mido(areaLayer, true);

            // AddLayer is called on every refresh as well as on the first add.
            mapper.AddLayer(tableName, 0, layer.Style);
        }

        /// <summary>
        /// Returns if a layer for the selection exists in the winid
        /// </summary>
        /// <param name="winId"></param>
        /// <returns></returns>
        private bool SelectionLayerExists(int winId)
        {
            // Checks only for SelectionTableName, whatever tableName is given; both callers pass
            // that name.
            return Mi.Map(winId).Layers.Names().Contains(SelectionTableName);
        }

        /// <summary>
        /// Add a Table to a window as a layer
        /// </summary>
        /// <param name="winId"></param>
        /// <param name="tableName"></param>
        /// <param name="style"></param>
        private void AddSelectionLayer(int winId, string tableName, string style)
        {
            if (SelectionLayerExists(winId))
            {
                return;
            }
            string areaGraphic;

            // The match ignores case. "hide" adds the layer without display, "none" uses Display
            // Graphic, null or empty uses the built-in pen and brush clause, and any other text is
            // used as given.
            switch (style?.ToLower())
            {
                case "hide":
                    areaGraphic = "Display Off";
                    break;
                case "none":
                    areaGraphic = "Display Graphic";
                    break;
                case "":
                case null:
                    areaGraphic = "Display Global Global Pen (3,2,255) Global Brush (1,16777215,16777215)";
                    break;
                default:
                    areaGraphic = style;
                    break;
            }

            Mi.Map(winId).AddLayer(tableName, 0, areaGraphic);
        }

        /// <summary>
        /// remove a select from a window
        /// </summary>
        /// <param name="winId"></param>
        /// <param name="tableName"></param>
        private void RemoveSelectionLayer(int winId, string tableName)
        {
            if (SelectionLayerExists(winId))
            {
                Mi.Map(winId).RemoveLayers(tableName);
            }
        }

        /// <summary>
        /// Export images for current selection
        /// </summary>
        public void ExportNext()
        {
            // After the call, the list holds only the files written for this row.
            CurrentImagePaths.Clear();

            foreach (var mapImage in MapImages)

            {
                var winId = mapImage.WindowId;
                var width = mapImage.Image.Width.ToMillimeters();
                var height = mapImage.Image.Height.ToMillimeters();
                // The scale from the properties, replaced below when the scale type is Selection
                // and centring is on.
                var mapScale = mapImage.MapProperties.ScaleValue;
                var fileType = mapImage.FileType;
                
                // Moves the selection cursor to its first row before this image's centroid and
                // file name are worked out.
                if (UseSelection)
                {
                    FetchFirstItem();
                }

                // For example, image "Map1" saved as PNG in row 2 gives …\Report\2\Map1.PNG.
                // Reading OutputFolder creates the folder even when no image is written.
                var outputFile = Path.Combine(OutputFolder, $"{mapImage.Image.Name}.{fileType}");
                Point centroid;
                // When centring is on, MultiReport centres on the current row, and otherwise on
                // all rows. The selection table that the Selection scale case below measures
                // depends on this choice.
                if (CenterReport)
                {
                    if (MultiReport)
                    {
                        centroid = CentroidCurrent();
                    }
                    else
                    {
                        centroid = CentroidAll();
                    }
                    // The fitted scale is written back into the properties, so later readers of
                    // ScaleValue see the value for the latest row.
                    if (mapImage.MapProperties.ScaleType == ScaleType.Selection)
                    {
                        mapImage.MapProperties.ScaleValue = GetScaleFittingToSelection(width, height, mapImage.MapProperties.Padding);
                        mapScale = mapImage.MapProperties.ScaleValue;
                    }
                }
                else
                {
                    centroid = CentroidWindow(winId);
                }
                // A centroid of exactly (0,0) skips this image for this row: no parameter row, no
                // export, and no path added.
                if (centroid.X != 0 || centroid.Y != 0)
                {
                    // Numbers are formatted with Mi.NumberFormat and text goes through
                    // HandleQuotes so the statement parses. The dpi uses invariant digits, and the
                    // debug flag is written as 1 or 0.
                    Mi.Mido($"Insert Into {ImagePropertiesTableName} Values ({winId}, {width.ToString(Mi.NumberFormat)}, {height.ToString(Mi.NumberFormat)}, {Mi.DataGis.HandleQuotes("mm")}, {mapScale.ToString(Mi.NumberFormat)}, {Mi.DataGis.HandleQuotes(fileType.ToString())}, {Dpi.ToString(System.Globalization.CultureInfo.InvariantCulture)}, {centroid.X.ToString(Mi.NumberFormat)}, {centroid.Y.ToString(Mi.NumberFormat)}, {Mi.DataGis.HandleQuotes(outputFile)}, {(Globals.IsDebug ? "1" : "0")}) Commit Table {ImagePropertiesTableName}", true);

                    // Just before the export, MultiReport resets the selection to the current row
                    // and rebuilds this image's dynamic layers; otherwise the selection is reset
                    // to all rows.
                    if (UseSelection)
                    {
                        if (MultiReport)
                        {
                            SelectCurrentItem();
                            foreach (var layer in mapImage.DynamicLayers)
                            {
                                RefreshDynamicLayer(mapImage.WindowId, layer);
                            }
                        }
                        else
                        {
                            SelectAllItems();
                        }
                    }
                    // The selection is added as a layer only if the window does not already have
                    // one, using the image's Style.
                    if (UseSelection)
                    {
                        AddSelectionLayer(winId, SelectionTableName, mapImage.MapProperties.Style);
                    }

                    // The Run Application statement carries no arguments. The row inserted above
                    // is the only per-image data this method prepares for the MBX.
                    Mi.Mido($"Run Application \"{Globals.GetInfo.AppPath}\\exportImageCentered.MBX\"", true);

                    // The selection layer is removed after the export so it does not remain in the
                    // window for the next row.
                    if (UseSelection)
                    {
                        RemoveSelectionLayer(winId, SelectionTableName);
                    }

                    // The window's bounds and centre are read after the export and stored on the
                    // MapImage.
                    var mapInfo = Mi.Map(winId);
                    mapImage.UpdateBounds(mapInfo.Bounds);
                    mapImage.UpdateCenter(mapInfo.Center);

                    // The path is recorded without this code checking that the file was written.
                    CurrentImagePaths.Add(outputFile);
                }
            }
            // Raised once per call, after all images, so every image of one row goes into the same
            // folder.
            _currentRow++;
        }

        /// <summary>
        /// The copy lets queries refer to a fixed table name even after the selection table is
        /// rebuilt.
        /// </summary>
        private ITable SaveSelectionToBaseTable(string tableName)
        {
            // Path.GetTempFileName creates a new empty file for each call.
            var filename = Path.GetTempFileName();
            Mi.Table(SelectionTableName).Commit(filename);
            var selectionTable = Mi.Table(tableName);
            selectionTable.Close();
            // Any open table with this name was closed just above, and the name now refers to the
            // committed copy.
            selectionTable.OpenTable(filename, false, false);
            return selectionTable;
        }

        /// <summary>
        /// With keep set, a table cached under the same TableName is returned before any query
        /// runs. That match relies on the returned DataTable carrying tableName.
        /// </summary>
        public DataTable GetDataTable(string query, int limit, bool keep, string tableName)
        {
            // Only the first cached table with that name is returned.
            if (keep)
            {
                foreach (var table in DataTables.Where(table => table.TableName == tableName))
                {
                    return table;
                }
            }
                
            // In single-report mode the query must see all rows. In MultiReport the selection
            // keeps whatever row was last selected.
            if (MultiReport == false && UseSelection)
            {
                SelectAllItems();
            }
            
            // The query is rewritten for ValueTableName, which is created from the selection only
            // when UseSelection is true.
            query = Keywords.FixSelectionQuery(query, ValueTableName);
            
            ITable selectionTable = null;
            if (UseSelection)
            { 
                selectionTable = SaveSelectionToBaseTable(ValueTableName);
            }

            // Any failure in running the query or closing the query tab becomes
            // NoDataInTableFoundException, and the original exception is dropped.
            try
            {
                Mi.Mido($"{query} INTO {tableName} NOSELECT", true);
                Mi.CloseQueryTab();
            }
            catch
            {
                throw new ErrorHandler.NoDataInTableFoundException(
                    "Es wurden keine Daten in der Tabelle gefunden! Wurde ein falsches Objekt selektiert?");
            }
            var valuesTable = Mi.Table(tableName);

            // A limit of -1 takes all rows; 5, for example, takes rows 1 to 5.
            var returnTable = limit == -1
                ? valuesTable.GetDataTable()
                : valuesTable.GetDataTable(1, limit);
            // The row-id column is dropped so the report sees only the query's columns.
            returnTable.Columns.Remove(Mi.DataGis.RowId);

            // The cached DataTable is kept after the MapInfo table below is closed.
            if (keep)
            {
                DataTables.Add(returnTable);
            }
            // If the query throws, these closes are skipped, and ResetMapInfo's sweep of tables
            // opened since construction closes them instead.
            selectionTable?.Close();
            valuesTable.Close();
            return returnTable;
        }

        /// <summary>
        /// Records the window's settings, briefly switching global units to read values in
        /// particular units. Each unit is put back before returning.
        /// </summary>
        private MapInfoWindowState GetWindowState(int winId)
        {
            //vars to restore afterwards
            var initialEnhancedRendering = Mi.WindowIsEnhanced(winId);
            var initialDistanceUnits = Mi.DistanceUnits();
            var initialPaperUnits = Mi.PaperUnits();
            var initialProjection = Mi.MapProjection(winId);
            var initialMapDistanceUnits = Mi.MapDistanceUnits(winId);
            // Width, height, centre and scale are read with distance units set to the map's own
            // units, while paper units are still the initial ones; SetWindowState uses those paper
            // units for width and height.
            Mi.SetProjection(initialProjection);
            Mi.SetDistanceUnits(Mi.MapDistanceUnits(winId));
            var initialWindowWidth = Mi.WindowWidth(winId);
            var initialWindowHeight = Mi.WindowHeight(winId);
            var mapInfo = Mi.Map(winId);
            var initialMapCenter = mapInfo.Center;
            var initialMapScale = mapInfo.Scale;
            // The scale factor is read with distance and paper units both in millimetres.
            Mi.SetDistanceUnits("mm");
            Mi.SetPaperUnits("mm");
            var initialMapScaleFactor = Mi.MapScale(winId);
            Mi.SetDistanceUnits(initialMapDistanceUnits);
            Mi.SetPaperUnits(initialPaperUnits);
            var initialMapWindowState = Mi.WindowState(winId);
            // The global distance units are restored last, after the window state is read.
            Mi.SetDistanceUnits(initialDistanceUnits);
            return new MapInfoWindowState(winId, initialEnhancedRendering, initialDistanceUnits, initialPaperUnits,
                initialMapDistanceUnits, initialWindowWidth, initialWindowHeight, initialMapScale, initialMapScaleFactor,
                initialMapCenter.X, initialMapCenter.Y, initialProjection, initialMapWindowState);
        }

        /// <summary>
        /// Returns without changes on a null state. Otherwise it writes size, window state, scale,
        /// rendering and centre back to the window.
        /// </summary>
        private void SetWindowState(int winId, MapInfoWindowState windowState, bool smartRedraw)
        {
            if (windowState == null)
            {
                return;
            }
            Mi.SetMapDistanceUnits(winId, windowState.DistanceUnits);
            Mi.Mido(
                $"Set Window {winId} Export Border Off Width {windowState.WindowWidth.ToString(Mi.NumberFormat)} Units \"{windowState.PaperUnits}\" Height {windowState.WindowHeight.ToString(Mi.NumberFormat)} Units \"{windowState.PaperUnits}\"", true);
            Mi.SetWindowState(winId, windowState.WindowState);
            // One paper unit is set to stand for MapScale map distance units; for example, 5000
            // with "cm" and "m" gives Scale 1 Units "cm" For 5000 Units "m".
            Mi.Mido($"Set Map Window {winId} Scale {1} Units \"{windowState.PaperUnits}\" For {windowState.MapScale.ToString(Mi.NumberFormat)} Units \"{windowState.MapDistanceUnits}\"", true);
            Mi.SetEnhancedRendering(winId, windowState.EnhancedRendering);
            // Smart Redraw is appended only when asked for; ResetMapInfo passes false.
            Mi.Mido($"Set Map Window {winId} Center({windowState.MapCenterX.ToString(Mi.NumberFormat)}, {windowState.MapCenterY.ToString(Mi.NumberFormat)}){(smartRedraw ? " Smart Redraw" : "")}", true);
            Mi.SetDistanceUnits(windowState.DistanceUnits);
        }


        /// <summary>
        /// Call after the last export. It restores the selection, closes clones and working tables,
        /// and writes InitialState back to the main window.
        /// </summary>
        public void ResetMapInfo()
        {
            if (UseSelection)
            {
                // Runs before the table sweep below, because DataTableName is among the tables
                // that sweep closes.
                Mi.DataGis.CreateSelectionFromTable(DataTableName, "");
            }
            // Clones are closed, and the main window is skipped by comparing ids.
            foreach (var mapImage in MapImages.Where(mapImage => mapImage.WindowId != _mainWindowId))
            {
                Mi.CloseWindow(mapImage.WindowId);
            }
            // Closes every table opened since construction except the one named "Selection".
            // ToList takes the list before any table is closed.
            foreach (var tableName in Mi.TableList().Except(_tableListBefore).ToList().Where(tableName => tableName != "Selection"))
            {
                Mi.Table(tableName).Close();
            }
            // Writes back the settings the constructor changed and the window's recorded size,
            // scale and centre.
            SetWindowState(_mainWindowId, InitialState, false);
        }
    }

    /// <summary>
    /// A snapshot filled by GetWindowState and written back by SetWindowState.
    /// </summary>
    internal class MapInfoWindowState
    {
        /// <summary>
        /// WindowId is the only property that can be changed after construction.
        /// </summary>
        public int WindowId { get; set; }
        public bool EnhancedRendering { get;  }
        public string DistanceUnits { get; }
        public string PaperUnits { get; }
        public string MapDistanceUnits { get; }
        public double MapCenterX { get; }
        public double MapCenterY { get; }
        public double MapScale { get; }
        public double MapScaleFactor { get; }
        public double WindowHeight { get; }
        public double WindowWidth { get; }
        public string MapProjection { get; }
        public Mi.WinState WindowState { get; }

        public MapInfoWindowState(int windowId, bool enhancedRendering, string distanceUnits, string paperUnits, string mapDistanceUnits,
            double initialWindowWidth, double initialWindowHeight, double initialMapScale, double initialMapScaleFactor,
            double initialMapCenterX, double initialMapCenterY, string mapProjection, Mi.WinState windowState)
        {
            WindowId = windowId;
            EnhancedRendering = enhancedRendering;
            DistanceUnits = distanceUnits;
            PaperUnits = paperUnits;
            MapDistanceUnits = mapDistanceUnits;
            WindowWidth = initialWindowWidth;
            WindowHeight = initialWindowHeight;
            MapScale = initialMapScale;
            MapScaleFactor = initialMapScaleFactor;
            MapCenterX = initialMapCenterX;
            MapCenterY = initialMapCenterY;
            MapProjection = mapProjection;
            WindowState = windowState;
        }
    }
}
