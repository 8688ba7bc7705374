using System.Collections.Generic;
using CynoDor.Contracts.Gis.Geometry;


namespace CynoDor.Contracts.Gis
{
	/// <summary>
	/// Grundfunktionen der Gis-Applikation
	/// </summary>
	[System.CLSCompliant(true)]
	[System.Runtime.InteropServices.ComVisible(false)]
	public interface IGisApplication : IGisCommon
	{
		/// <summary>
		/// Get/Set DisableWindowHandler
		/// </summary>
		bool DisableWindowHandler { get; set; }

		/// <summary>
		/// Windows
		/// </summary>
		IWindows Windows { get; }

		/// <summary>
		/// Name
		/// </summary>
		string Name { get; }

		/// <summary>
		/// Version
		/// </summary>
		string Version { get; }

		/// <summary>
		/// FullVersion
		/// </summary>
		string FullVersion { get; }

		/// <summary>
		/// RunningApplications
		/// </summary>
		List<string> RunningApplications { get; }

		/// <summary>
		/// Get/Set GisType
		/// </summary>
		IGis.GisType GisType { get; }

		/// <summary>
		/// Tables
		/// </summary>
		ITables Tables { get; }

		/// <summary>
		/// Liefert die Window Instanz mit dem angegebenen wNum
		/// </summary>
		/// <param Name="winNum">Window Id</param>
		/// <returns>liefert die WindowInstanz zurück</returns>
		IWindow Window(int winNum);

		/// <summary>
		/// Liefert die Mapper Instanz mit dem angegebenen name
		/// </summary>
		/// <param Name="name">Name des Mappers (z.B. "Map1")</param>
		/// <returns>liefert die MapperInstanz zurück</returns>
		IMapper Map(string name);

		/// <summary>
		/// Liefert die Mapper Instanz mit der angegebenen id
		/// </summary>
		/// <param Name="id">Id des Mappers</param>
		/// <returns>liefert die MapperInstanz zurück</returns>
		IMapper Map(int id);

		/// <summary>
		/// Liefert die Id (name) der Projektmanagerfetsertafel
		/// </summary>
		/// <returns>liefert die Projektmanagerfetsertafel zurück</returns>
		string ProjektWindowId { get; }

		/// <summary>
		/// CurrentMap
		/// </summary>
		IMapper CurrentMap();

		/// <summary>
		/// Zeigt den BrowseTables Dialog von Mapinfo mit der vorgegebenen Tabellenliste an
		/// </summary>
		/// <param Name="lstTables">
		/// Liste von Tabellen die dargestellt werden sollen;
		/// falls nur eine Tabelle übergeben wird, wird alles andere im BrowseTables Menü ausgeblendet
		/// </param>
		void BrowseTables(List<string> lstTables);

		/// <summary>
		/// Zeigt das Info Fenster für die angegebene Tabelle
		/// </summary>
		bool ShowSelection(string mapId, double minZoom);

		/// <summary>
		/// Zeigt das Info Fenster für die angegebene Tabelle, MinZoom aus MapTool.xml
		/// </summary>
		bool ShowSelection(string mapId);

		/// <summary>
		/// Zoom Minus1
		/// </summary>
		void ShowMinus();

		/// <summary>
		/// Zoom Plus1
		/// </summary>
		void ShowPlus();

		/// <summary>
		/// Initialisierung des Menü
		/// </summary>
		/// <param Name="rootMenu">Name des RootMenüs</param>
		/// <param Name="menuList">Liste der Menüeinträge</param>
		/// <returns>true / false</returns>
		bool InitMenu(string rootMenu, List<MenuItem> menuList);

		/// <summary>
		/// Alias der aktuellen Karte
		/// </summary>
		/// <value>The current map alias.</value>
		string CurrentMapAlias { get; set; }

		/// <summary>
		/// Gibt den Karteinamen im Vordergrund zurück
		/// </summary>
		/// <returns>Alias der MapInfoKarte im Vordergrund</returns>
		string FrontMapAlias();

		/// <summary>
		/// Setzt die Einheit für Messungen (DistanceUnit / DistanceUnitSet / UnitToWord$(1))
		/// </summary>
		/// <param Name="unit">Einheit (m / cm / mm / in / ft / yd / km / mi / au / nmi / li / rd / ch /
		/// fath / survey_ft / lnk)</param>
		void SetDistanceUnit(string unit);

		/// <summary>
		/// Starten eines Managercommand (z.B. Bearbeitungsfunktion Linienmenü)
		/// </summary>
		/// <param Name="cmdId">Id des Commands, siehe Leitfaden Anhang</param>
		void RunMenuCommand(int cmdId);

		/// <summary>
		/// Starten eines Managercommand Starten eines MapInfoSQL
		/// </summary>
		/// <param Name="command">
		/// MapInfoSQL, siehe Leitfaden Anhang bzw. Datei MapInfoSQL.chm
		/// </param>
		/// <returns>True, bei Erfolg - False, bei einem Fehler</returns>
		bool Execute(string command, bool showErrMsg = true);

		/// <summary>
		/// Starten eines Managercommand Starten eines MapInfoSQL
		/// z.B. max$( select windowid from windows() where type = 1 or type = 2 ).
		/// </summary>
		/// <param Name="command">
		/// MapInfoSQL, siehe Leitfaden Anhang bzw. Datei MapInfoSQL.chm
		/// </param>
		/// <returns>ExecuteScalar als ToString, zu verarbeitende Spalte ist immer 1</returns>
		string ExecuteScalar(string command, bool showErrMsg = true);

		/// <summary>
		/// Windows
		/// </summary>
		[System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
		interface IWindows
		{
			/// <summary>
			/// Count
			/// </summary>
			int Count { get; }

			/// <summary>
			/// Setzt die Karte im Vordergrund auf den angegebenen Mittelpunkt
			/// </summary>
			/// <param Name="x">X-Koordinate als Text</param>
			/// <param Name="y">Y-Koordinate als Text</param>
			/// <param Name="zoom">Zoom (0 = EntireRange, 1-n = ZoomStufen)</param>
			/// <param Name="unit">Koordinateneinheit (XY / DEG_DEC / DEG_MIN / DEG_SEC / LONG_DEG_DEC /
			/// LONG_DEG_MIN / LONG_DEG_SEC)</param>
			void SetMapCenter(string x, string y, int zoom, string unit);

			/// <summary>
			/// FrontMapWindowId
			/// </summary>
			int FrontMapWindowId { get; }

			/// <summary>
			/// FrontMapWindowName
			/// </summary>
			string FrontMapWindowName { get; }
		}

		/// <summary>
		/// Schnittstelle zu Tables
		/// </summary>
		interface ITables
		{
			/// <summary>
			/// Count
			/// </summary>
			int Count { get; }

			/// <summary>
			/// Liefert eine Liste der geöffneten Tabellen zurück
			/// </summary>
			/// <returns>Liste der geöffneten Tabellen</returns>
			List<string> GetList();

			/// <summary>
			/// Liefert eine Liste der geöffneten Tabellen zurück
			/// </summary>
			/// <param Name="includeTemporary">
			/// true: Inclusive der temporären, intern angelegten Tabellen sonst false
			/// </param>
			/// <returns>Liste der geöffneten Tabellen</returns>
			List<string> GetList(bool includeTemporary);
		}

		/// <summary>
		/// Schnittstelle zu Mapper
		/// </summary>
		[System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
		interface IMapper
		{
			/// <summary>
			/// DistanceUnitShortName
			/// </summary>
			string DistanceUnitShortName { get; }

			/// <summary>
			/// Name
			/// </summary>
			string Name { get; }

			/// <summary>
			/// Get/Set Title
			/// </summary>
			string Title { get; set; }

			/// <summary>
			/// Id
			/// </summary>
			int Id { get; }

			/// <summary>
			/// Scale
			/// </summary>
			double Scale { get; }

			/// <summary>
			/// Existieren Hotlinks
			/// </summary>
			bool HasHotLinks { get; }

			/// <summary>
			/// Liefert Liste der Layer einer thematischen Karte plus die Standard Mapinfo Cosmetic Layer
			/// </summary>
			ILayers Layers { get; }

			/// <summary>
			/// Liefert Liste der GroupLayer einer thematischen Karte
			/// </summary>
			IGroupLayers GroupLayers { get; }

			/// <summary>
			/// Liefert eine Liste der selektierbaren Layer
			/// </summary>
			List<string> SelectableLayers { get; }

			/// <summary>
			/// Get/Set Zoom
			/// </summary>
			double Zoom { get; set; }

			/// <summary>
			/// Name innerhalb der Karteitabellen für den CosmeticLayer
			/// </summary>
			string CosmeticLayerName { get; }

			/// <summary>
			/// Get/Set Enhanced
			/// Einstellung Speicherverbrauch (false=Normal, true=Max)
			/// </summary>
			bool Enhanced { get; set; }

			/// <summary>
			/// Setzt Redraw auf true bzw. false (von allen Karten geteilt)
			/// </summary>
			bool Redraw { set; }

			/// <summary>
			/// Liefert den Index der ersten selektierbaren und editierbaren Karte
			/// </summary>
			int EditableLayerIndex { get; }

			/// <summary>
			/// Liefert den EpsgCode des CoordinateSystem der Karte zurück
			/// </summary>
			int CoordSysEpsgCode { get; }

			/// <summary>
			/// Liefert einen Layer
			/// </summary>
			/// <param Name="index">Index des zu liefernden Layer</param>
			/// <returns>Layer</returns>
			ILayer Layer(int index);

			/// <summary>
			/// Liefert einen Layer
			/// </summary>
			/// <param Name="pName">Parametername des zu liefernden Layer</param>
			/// <returns>Layer</returns>
			ILayer Layer(string pName);

			/// <summary>
			/// Liefert einen GroupLayer
			/// </summary>
			/// <param Name="index">Index des zu liefernden GroupLayer</param>
			/// <returns>GroupLayer</returns>
			IGroupLayer GroupLayer(int index);

			/// <summary>
			/// Liefert einen GroupLayer
			/// </summary>
			/// <param Name="name">Parametername des zu liefernden GroupLayer</param>
			/// <returns>GroupLayer</returns>
			IGroupLayer GroupLayer(string name);

			/// <summary>
			/// Verbirgt alle ReadOnly|Cosmetic Layer
			/// </summary>
			void RemoveHiddenLayers();

			/// <summary>
			/// Fügt der Karteitafel mehrere Layer hinzu
			/// </summary>
			/// <param Name="layerNameList">
			/// Liste mit den hinzuzufügenden Layernamen
			/// Layer werden immer als erster Layer eingefügt, die Reihenfolge der gelieferten Namen
			/// ist nicht ausschlaggebend </param>
			void AddLayers(List<string> layerNameList);

			/// <summary>
			/// Fügt der aktuellen Karteitafel einen Layer hinzu
			/// </summary>
			/// <param Name="layerName">Name der hinzuzufügenden Tabelle</param>
			/// <param Name="newIndex">
			/// Platz an den der Layer eingefügt wird (normal 1); es muss sich um ein <paramref name="layerName"/>
			/// handeln der im Tabellenbereich des Kartei-Layoutsteuerung hinterlegt ist sonst stürzt Kartei ab</param>
			void AddLayer(string layerName, int newIndex);

			/// <summary>
			/// Fügt der aktuellen Karteitafel einen Layer hinzu
			/// </summary>
			/// <param Name="layerName">Name der hinzuzufügenden Tabelle</param>
			/// <param Name="newIndex">
			/// Platz an den der Layer eingefügt wird (normal 0); es muss sich um ein <paramref name="layerName"/>f
			/// handeln der <b>nicht</b> im Tabellenbereich des Kartei-Layoutsteuerung hinterlegt sein muss, bzw.
			/// kein Cosmetic Layer ist
			/// </param>
			/// <param Name="mapBasicString">Optional ein MapBasicString der anstelle des LAYER Befehles ausgeführt
			/// wird. Im MakroString ist als TableName %D enthalten, er wird durch den layerName ersetzt.
			/// z.B Map From kh_vektor_strasse Where RowID = 5
			/// </param>
			void AddLayer(string layerName, int newIndex, string mapBasicString);

			/// <summary>
			/// Entfernt der Karteitafel den angegebenen Layer
			/// </summary>
			/// <param Name="layerName">Namen des zu entfernenden Layers</param>
			void RemoveLayers(string layerName);

			/// <summary>
			/// Entfernt der Karteitafel den angegebenen Layer
			/// </summary>
			/// <param Name="layerId">Index des zu entfernenden Layers</param>
			void RemoveLayers(int layerId);

			/// <summary>
			/// Entfernt der Karteitafel mehrere Layer
			/// </summary>
			/// <param Name="layerNameList">Liste mit den Layernamen</param>
			void RemoveLayers(List<string> layerNameList);

			/// <summary>
			/// Zoomt der Karteitafel die gesamte Karte an
			/// </summary>
			void ZoomAll();

			/// <summary>
			/// NextView
			/// </summary>
			void NextView();

			/// <summary>
			/// BackView
			/// </summary>
			void BackView();

			/// <summary>
			/// Testet ob die aktuelle Karte noch Objekte innerhalb der aktuellen Ansicht besitzt
			/// </summary>
			/// <returns>Falls Objekte innerhalb der aktuellen Ansicht vorhanden sind, gibt der Wert true zurück,
			/// sonst false</returns>
			bool HasVisibleObjects();

			/// <summary>
			/// IGroupLayer
			/// </summary>
			[System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
			interface IGroupLayer
			{
				/// <summary>
				/// Index
				/// </summary>
				int Index { get; set; }

				/// <summary>
				/// Name
				/// </summary>
				string Name { get; }

				/// <summary>
				/// Alias
				/// </summary>
				string Alias { get; }

				/// <summary>
				/// Map
				/// </summary>
				IMapper Map { get; }

				/// <summary>
				/// Enabled
				/// </summary>
				bool Enabled { get; set; }

				/// <summary>
				/// Visible
				/// </summary>
				bool Visible { get; set; }

				/// <summary>
				/// DisplayWithinRange
				/// </summary>
				bool DisplayWithinRange { get; set; }

				/// <summary>
				/// DisplayZoomMin
				/// </summary>
				double DisplayZoomMin { get; set; }

				/// <summary>
				/// DisplayZoomMax
				/// </summary>
				double DisplayZoomMax { get; set; }

				/// <summary>
				/// Get/Set Transparency
				/// </summary>
				int Transparency { get; set; }

				/// <summary>
				/// Get/Set Layers
				/// </summary>
				List<ILayer> Layers { get; }
			}

			/// <summary>
			/// IGroupLayers
			/// </summary>
			[System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
			interface IGroupLayers
			{
				/// <summary>
				/// Count
				/// </summary>
				int Count { get; }

				/// <summary>
				/// Mapper
				/// </summary>
				IMapper Mapper { get; }

				/// <summary>
				/// Liefert die Parameternamen aller thematischen Layer dieses Mapper.
				/// </summary>
				/// <returns>Parameternamen aller thematischen Layer</returns>
				List<string> Names();
			}

			/// <summary>
			/// ILayer
			/// </summary>
			[System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
			interface ILayer
			{
				/// <summary>
				/// Get/Set Index
				/// </summary>
				int Index { get; set; }

				/// <summary>
				/// Name
				/// </summary>
				string Name { get; }

				/// <summary>
				/// Alias
				/// </summary>
				string Alias { get; }

				/// <summary>
				/// Get/Set Selectable
				/// </summary>
				bool Selectable { get; set; }

				/// <summary>
				/// Get/Set ShowLineDirection
				/// </summary>
				bool ShowLineDirection { get; set; }

				/// <summary>
				/// Display
				/// </summary>
				DisplayTyp Display { get; }

				/// <summary>
				/// Typ>
				/// </summary>
				LayerTyp Typ { get; }

				/// <summary>
				/// BackgroundTransparent
				/// </summary>
				bool BackgroundTransparent { get; }

				/// <summary>
				/// Path
				/// </summary>
				string Path { get; }

				/// <summary>
				/// HotLink
				/// </summary>
				HotLinkInfo HotLink { get; }

				/// <summary>
				/// IMapper
				/// </summary>
				IMapper Map { get; }

				/// <summary>
				/// Get/Set Editable
				/// </summary>
				bool Editable { get; set; }

				/// <summary>
				/// Get/Set Enabled
				/// </summary>
				bool Enabled { get; set; }

				/// <summary>
				/// Get/Set Visible
				/// </summary>
				bool Visible { get; set; }

				/// <summary>
				/// Get/Set CentroidsSichtbar
				/// </summary>
				bool ShowCentroids { get; set; }

				/// <summary>
				/// NodesSichbarEinstellen
				/// </summary>
				bool ShowNodes { get; set; }

				/// <summary>
				/// DisplayWithinRangeEinstellen
				/// </summary>
				bool DisplayWithinRange { get; set; }

				/// <summary>
				/// DisplayZoombereichMin
				/// </summary>
				double DisplayZoomMin { get; set; }

				/// <summary>
				/// DisplayZoombereichMax
				/// </summary>
				double DisplayZoomMax { get; set; }

				/// <summary>
				/// Get/Set Transparenz
				/// </summary>
				int Transparency { get; set; }

				/// <summary>
				/// Umgebendes Rectangle
				/// </summary>
				Rectangle Bounds { get; }

				/// <summary>
				/// Get/Set Labeled
				/// </summary>
				bool Labeled { get; set; }

				/// <summary>
				/// Get/Set LabelText
				/// </summary>
				string LabelExpression { get; set; }

				/// <summary>
				/// ReadOnly
				/// </summary>
				bool ReadOnly { get; }

				/// <summary>
				/// Id der Zeichengruppe
				/// </summary>
				int GroupLayerId { get; }

				/// <summary>
				/// MapBasic Style
				/// </summary>
				string Style { get; }

				/// <summary>
				/// Entfernt der Karteitafel den angegebenen Layer
				/// </summary>
				void Remove();

				/// <summary>
				/// ZoomEntire
				/// </summary>
				void ZoomEntire();

				/// <summary>
				/// DisplayTyp
				/// </summary>
				enum DisplayTyp
				{
					/// <summary>
					/// Display Off
					/// </summary>
					Off = 0,

					/// <summary>
					/// Display Graphic
					/// </summary>
					Graphic = 1,

					/// <summary>
					/// Display Global
					/// </summary>
					Global = 2,

					/// <summary>
					/// Display Value
					/// </summary>
					Value = 3
				}

				/// <summary>
				/// LayerTyp
				/// </summary>
				enum LayerTyp
				{
					/// <summary>
					/// Normale Tabelle
					/// </summary>
					Normal = 0,

					/// <summary>
					/// Cosmetic Tabelle
					/// </summary>
					Cosmetic = 1,

					/// <summary>
					/// ImageLayer
					/// </summary>
					Image = 2,

					/// <summary>
					/// Thematic Tabelle
					/// </summary>
					Thematic = 3,

					/// <summary>
					/// Grid
					/// </summary>
					Grid = 4,

					/// <summary>
					/// WMS
					/// </summary>
					WMS = 5,

					/// <summary>
					/// TILESERVER
					/// </summary>
					TILESERVER = 6
				}

				/// <summary>
				/// HotLinkInfo
				/// </summary>
				interface HotLinkInfo
				{
					/// <summary>
					/// Expression 
					/// </summary>
					string Expression { get; }
				}
			}

			/// <summary>
			/// LayerInfo
			/// </summary>
			[System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
			interface ILayers
			{
				/// <summary>
				/// Count
				/// </summary>
				int Count { get; }

				/// <summary>
				/// Mapper
				/// </summary>
				IMapper Mapper { get; }

				/// <summary>
				/// Liefert die Parameternamen aller Layer dieses Mapper.
				/// </summary>
				/// <returns>Parameternamen aller Layer</returns>
				List<string> Names();

				/// <summary>
				/// Liefert die Parameternamen aller Layer dieses Mapper. Karteilayer, welche nicht sichtbar bzw.
				/// READONLY sind, werden dabei ausgelassen
				/// </summary>
				/// <param Name="layerStatus">
				/// Rückgabe von allen verfügbaren Kartei-Layernamen oder von den
				/// Kartei-Layernamen, welche für Selektierung freigegeben sind
				/// </param>
				/// <returns>Parameternamen aller Layer</returns>
				List<string> Names(LayerStatus layerStatus);

				/// <summary>
				/// LayerStatus
				/// </summary>
				enum LayerStatus : int
				{
					/// <summary>
					/// Rückgabe aller verfügbaren Kartei-Layer
					/// </summary>
					All = 0,

					/// <summary>
					/// Rückgabe der selektierbaren Kartei-Layer
					/// </summary>
					Selectable = 1
				}
			}
		}

		/// <summary>
		/// Schnittstelle zu MapTitelleiste
		/// </summary>
		[System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
		interface IWindow
		{
			/// <summary>
			/// Width
			/// </summary>
			int Width { get; }

			/// <summary>
			/// Height
			/// </summary>
			int Height { get; }

			/// <summary>
			/// Id
			/// </summary>
			string Id { get; }

			/// <summary>
			/// Get/Set Name
			/// </summary>
			string Name { get; set; }

			/// <summary>
			/// Num
			/// </summary>
			int Num { get; }

			/// <summary>
			/// Table
			/// </summary>
			string Table { get; }

			/// <summary>
			/// WindowTyp
			/// </summary>
			WindowTyp Typ { get; }

			/// <summary>
			/// Get/Set ShowCloseButton
			/// </summary>
			bool ShowCloseButton { get; set; }

			/// <summary>
			/// Speichern eines Karteifensters aus MapInfo in ein Bilddatei
			/// </summary>
			/// <param Name="fileName">
			/// Name der Bilddatei - Achtung! Pfad muss enthalten sein,
			/// falls Datei bereits vorhanden ist wird diese überschrieben!
			/// </param>
			/// <param Name="width">Breite des Bildes</param>
			/// <param Name="height">Höhe des Bildes</param>
			/// <param Name="typ">Typ</param>
			void SaveAs(string fileName, int width, int height, PicType typ);

			/// <summary>
			/// Schliesst eine aktive Kartei (lt. Windows-ID)
			/// </summary>
			void Close();

			/// <summary>
			/// SetzenUndAktuelleMapAls
			/// Die Form mit dem Namen der Karte wird in MapInfo als letztes Window im Positionssystem aktiviert
			/// </summary>
			void SetAsFrontWindow();

			/// <summary>
			/// Speichert das aktive Karteifenster aus MapInfo als Datei
			/// </summary>
			/// <param Name="fileName">Der Name unter dem die Daten gespeichert werden sollen</param>
			void SaveCloneWindow(string fileName);

			/// <summary>
			/// WindowTyp
			/// </summary>
			enum WindowTyp : int
			{
				/// <summary>
				/// Karte
				/// </summary>
				Map = 0,

				/// <summary>
				///  Legende
				/// </summary>
				Legend = 1,

				/// <summary>
				/// Tabelle
				/// </summary>
				Browser = 2,

				/// <summary>
				/// Layout
				/// </summary>
				Layout = 4,

				/// <summary>
				/// Grafik
				/// </summary>
				Graph = 5,

				/// <summary>
				/// ButtonPad
				/// </summary>
				ButtonPad = 6,

				/// <summary>
				/// ToolBar
				/// </summary>
				ToolBar = 7,

				/// <summary>
				/// 3-Dimension Karte
				/// </summary>
				ThreeDMap = 8,

				/// <summary>
				///  Hilfe
				/// </summary>
				Help = 9,

				/// <summary>
				/// MapBasic
				/// </summary>
				MapBasic = 10,

				/// <summary>
				/// Message
				/// </summary>
				Message = 11,

				/// <summary>
				/// Ruler
				/// </summary>
				Ruler = 12,

				/// <summary>
				/// Info
				/// </summary>
				Info = 13,

				/// <summary>
				/// Statistics
				/// </summary>
				Statistics = 14,

				/// <summary>
				/// MapInfo
				/// </summary>
				MapInfo = 15,

				/// <summary>
				/// CartoLegend
				/// </summary>
				CartLegend = 27,

				/// <summary>
				/// Dekoelemente auf Karten (WinId für Plusklammergrafiken)
				/// </summary>
				Adornment = 32,

				/// <summary>
				/// Designer Legend
				/// </summary>
				LegendDesigner = 35,

				/// <summary>
				/// Designer Layout
				/// </summary>
				LayoutDesigner = 36,

				/// <summary>
				/// Unbekannt
				/// </summary>
				Unknown = 99
			}

			/// <summary>
			/// PictureType
			/// </summary>
			enum PicType : byte
			{
				/// <summary>
				/// Windows Bitmap
				/// </summary>
				Bmp = 0,

				/// <summary>
				/// Winmeta File
				/// </summary>
				Wmf = 1,

				/// <summary>
				/// Joint Photographic Experts
				/// </summary>
				Jpeg = 2,

				/// <summary>
				/// Portable Network Graphic
				/// </summary>
				Png = 3,

				/// <summary>
				/// Tagged Image File 
				/// </summary>
				Tiff = 4,

				/// <summary>
				/// graphisches Adobe-Format (Standard-Version)
				/// </summary>
				Psd = 5,

				/// <summary>
				/// responding to four main colors in the printing industry
				/// </summary>
				TiffCmyk = 6,

				/// <summary>
				/// Enhanced Metafile
				/// </summary>
				Emf = 7
			}
		}

		/// <summary>
		/// Menüeintrag
		/// </summary>
		struct MenuItem
		{
			/// <summary>
			/// MenuItem
			/// </summary>
			public int Id;

			/// <summary>
			/// Name des angezeigten Menüeintrags
			/// </summary>
			public string Name;

			/// <summary>
			/// ShortCut für den Menüeintrag (Beispiel: Ctrl+I)
			/// </summary>
			public string HotKey;

			/// <summary>
			/// ToolTip für den Menüeintrag
			/// </summary>
			public string ToolTip;

			/// <summary>
			/// Id des anzuzeigenden Icon-s (angezeigt wird das erste (16), anzeigbar sind 32x32 Pixel
			/// Bitmaps)
			/// </summary>
			public int IconId;

			/// <summary>
			/// Dll in welchem die Icons zu finden sind
			/// </summary>
			public string IconDll;

			/// <summary>
			/// Typ
			/// </summary>
			public MenuItemTyp Typ;

			/// <summary>
			/// Untereinträge des Menüeintrags
			/// </summary>
			public List<MenuItem> SubItems;
		}

		/// <summary>
		/// Toolbarmenu
		/// </summary>
		struct ToolStripMenu
		{
			/// <summary>
			/// Name des Toolbar Strip
			/// </summary>
			public string Name;

			/// <summary>
			/// MenuItems
			/// </summary>
			public List<ToolStripMenuItem> Items;
		}

		/// <summary>
		/// ToolbarmenuItem
		/// </summary>
		struct ToolStripMenuItem
		{
			/// <summary>
			/// MenuItem
			/// </summary>
			public int Id;

			/// <summary>
			/// Name des angezeigten Menüeintrags
			/// </summary>
			public string Name;

			/// <summary>
			/// ToolTip für den Menüeintrag
			/// </summary>
			public string ToolTip;

			/// <summary>
			/// Id des anzuzeigenden Icon-s (angezeigt wird das erste (16), anzeigbar sind 32x32 Pixel
			/// Bitmaps)
			/// </summary>
			public int IconId;

			/// <summary>
			/// Dll in welchem die Icons zu finden sind
			/// </summary>
			public string IconDll;

			/// <summary>
			/// Typ
			/// </summary>
			public MenuItemTyp Typ;
		}

		/// <summary>
		/// Typ des Menüeintrags
		/// </summary>
		enum MenuItemTyp : int
		{
			/// <summary>
			/// Suchen
			/// </summary>
			Search = 0,

			/// <summary>
			/// Karteikarte
			/// </summary>
			FileCard = 1,

			/// <summary>
			/// Seperator
			/// </summary>
			Seperator = 2,

			/// <summary>
			/// Makroaufruf
			/// </summary>
			Makro = 3,

			/// <summary>
			/// StaticLabel
			/// </summary>
			StaticLabel = 4,

			/// <summary>
			/// StaticLabelSelection
			/// </summary>
			StaticLabelSelection = 5,

			/// <summary>
			/// StaticLabelWindow
			/// </summary>
			StaticLabelWindow = 6,

			/// <summary>
			/// StaticLabelSettings
			/// </summary>
			StaticLabelSettings = 7,

			/// <summary>
			/// Obere 
			/// </summary>
			RootMenu = 98,

			/// <summary>
			/// Unbekannt
			/// </summary>
			Undefined = 99
		}
	}
}
