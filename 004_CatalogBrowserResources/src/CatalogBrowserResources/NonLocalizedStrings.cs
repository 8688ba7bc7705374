using System;
using System.Text;
namespace CatalogBrowserResources
{
    /// <summary>
    /// <para>This class provides a set of literals for each unlocalized string used in Catalog Browser.
    /// </para>
    /// </summary>
    public static class NonLocalizedStrings
    {
        /// <summary>
        /// String literal used to check if user wants to open an xml file.
        /// </summary>
        public const string XML = "Xml";
        /// <summary>
        /// String literal used to check if we previously set a default theme in a datasource.
        /// </summary>
        public const string EXCLAMATION = "!";
        public const string MIDEV = "MIDev";
        /// <summary>
        /// Table type names are matched as literal text, so their spelling and case must stay as
        /// written and must never be translated.
        /// </summary>
        public const string NATIVE_TABLE_TYPE = "Native";
        public const string DBASE_TABLE_TYPE = "dBase";
        public const string ASCII_TABLE_TYPE = "Ascii";
        public const string SHAPEFILE_TABLE_TYPE = "Shapefile";
        public const string ACCESS_TABLE_TYPE = "Access";
        public const string SERVER_TABLE_TYPE = "Server";
        public const string VIEW_TABLE_TYPE = "View";
        public const string SEAMLESS_TABLE_TYPE = "Seamless";
        public const string RASTER_TABLE_TYPE = "Raster";
        public const string WMS_TABLE_TYPE = "Wms";
        public const string WFS_TABLE_TYPE = "Wfs";
        public const string FME_TABLE_TYPE = "Fme";
        public const string GRID_TABLE_TYPE = "Grid";
        public const string DRILLDOWN_TABLE_TYPE = "Drilldown";
        public const string ADONET_TABLE_TYPE = "AdoNet";
        public const string EXTENSION_TABLE_TYPE = "Extensive";
        public const string MEMTABLE_TABLE_TYPE = "MemTable";
        public const string RESULTSET_TABLE_TYPE = "ResultSet";
        public const string TILESERVER_TABLE_TYPE = "TileServer";
        public const string WINDOW1TESTURL = "http://localhost:8080/geonetwork/srv/en/csw";
        /// <summary>
        /// Metadata keys start with this path, so a record ID is stored under \OGC\CSW\RECID and
        /// the server URL under \OGC\CSW\URL.
        /// </summary>
        public const string MBX_TAB_METADATA_KEY = "\\OGC\\CSW\\";
        public const string MBX_TAB_METADATA_KEY_RECORD_ID = "RECID";
        public const string MBX_TAB_METADATA_KEY_SCHEMA_URI = "SCHEMAURI";
        public const string MBX_TAB_METADATA_KEY_SERVER_URL = "URL";
        /// <summary>
        /// File name for the saved list of catalog servers.
        /// </summary>
        public const string MBX_CSW_SERVERS_FILE = "MICSWServers.xml";
        /// <summary>
        /// Raster extensions are separated by semicolons with a leading dot, and case is mixed, so
        /// comparisons should ignore case.
        /// </summary>
        public const string RIFL_EXTENSIONS = ".ECW;.bil;.sid;.Gen;.adf;.img;.ntf;.url;.tif;.grd;.grc;.bmp;.gif;.tqa;.jpg;.pcx;.ers;.jp2;.j2k;.png;.psd;.wmf;.emf;.map;.dt0;.dt1;.dt2;.mig;.flt;.txt;.asc;.dem";
        /// <summary>
        /// A subset of the raster extensions above, also separated by semicolons.
        /// </summary>
        public const string RIFL_SELFREGISTEREDEXTENSIONS = ".gen;.ntf;.tif;.dt0;.dt1;.dt2;.mig";
        /// <summary>
        /// String literal used to describe the p pipe string using in Catalog Browser.
        /// </summary>
        public const string PIPE = " | ";
    }
}
