using System.Collections.Generic;
using CynoDor.GeoTracker.Tracker;
using MapInfo.Types.Data;

namespace CynoDor.GeoTracker.Types
{
    /// <summary>
    /// The add-in's fixed data: resource keys, the coordinate system of the positions and the tables it writes.
    /// </summary>
    public static class Data
    {
        /// <summary>
        /// Keys of the texts in the add-in's resources (read with Globals.GetResourceString).
        /// </summary>
        public enum UiResourceKey
        {
            Error,
            MsgNoMapwindow,
            MsgPositionNotEnabled,
            MsgRecordingFolderMissing,
            MsgSettingsNotAvailable,
            PositionInfoTitle,
            TrackingSettingsTitle,
            Circle,
            Symbol,
            Line,
            PolyLine,
            Polygon,
        }

        /// <summary>
        /// Key: the EPSG code written to each row; Value: the MapBasic CoordSys clause of the positions (WGS 84, longitude/latitude).
        /// </summary>
        public static KeyValuePair<string, string> DefaultCoordSys { get; } =
            new KeyValuePair<string, string>("EPSG:4326", "CoordSys Earth Projection 1, 104");

        /// <summary>
        /// Layout of the tracking ("GeoTracking") and recording ("GeoRecording...") tables: one column per position value
        /// and the EPSG code; both are mappable. A new instance each call, so the caller may rename it.
        /// </summary>
        public static TableInfo GetTableInfo(string tableName)
        {
            return new TableInfo(tableName, true,
                new ColumnInfo(nameof(Position.Longitude), ColumnType.Float),
                new ColumnInfo(nameof(Position.Latitude), ColumnType.Float),
                new ColumnInfo(nameof(Position.Altitude), ColumnType.Float),
                new ColumnInfo(nameof(Position.HorizontalAccuracy), ColumnType.Float),
                new ColumnInfo(nameof(Position.VerticalAccuracy), ColumnType.Float),
                new ColumnInfo(nameof(Position.Course), ColumnType.Float),
                new ColumnInfo(nameof(Position.Speed), ColumnType.Float),
                new ColumnInfo(nameof(Position.Timestamp), ColumnType.DateTime),
                new ColumnInfo("EPSG", ColumnType.Character, 20));
        }
    }

    /// <summary>
    /// How a position is drawn: as a symbol, a circle of its accuracy, a line from the previous one, one growing
    /// polyline, or a polygon closed at the end of a recording.
    /// </summary>
    public enum LogTypeEnum
    {
        Symbol,
        Circle,
        Line,
        PolyLine,
        Polygon,
    }

    /// <summary>
    /// Tracking follows the position every few seconds (Time) or each time it moved (Distance).
    /// </summary>
    public enum TrackTypeEnum
    {
        Time,
        Distance,
    }

    /// <summary>
    /// The parts of a MapBasic style string (Pen(...), Brush(...)).
    /// </summary>
    public enum StyleType
    {
        Pen,
        Brush,
    }

    public class TableInfo
    {
        public TableInfo(string tableName, bool isMappable, params ColumnInfo[] columns)
        {
            TableName = tableName;
            IsMappable = isMappable;
            Columns = new List<ColumnInfo>(columns);
        }

        public string TableName { get; set; }
        public bool IsMappable { get; }
        public List<ColumnInfo> Columns { get; }
    }

    public class ColumnInfo
    {
        public ColumnInfo(string colName, ColumnType colType, int width = 0, string colAlias = null)
        {
            ColName = colName;
            ColType = colType;
            Width = width;
            ColAlias = colAlias ?? colName;
        }

        /// <summary>The Position property the column holds.</summary>
        public string ColName { get; }
        /// <summary>The column's name in the MapInfo table.</summary>
        public string ColAlias { get; }
        public ColumnType ColType { get; }
        public int Width { get; }

        /// <summary>The column as in MapBasic's Create Table, e.g. "EPSG Char(20)".</summary>
        public override string ToString()
        {
            return ColAlias + " " + (ColType == ColumnType.Character ? $"Char({Width})" : ColType.ToString());
        }
    }
}
