/*
 * Shows and stores GPS positions in MapInfo by building MapBasic command strings and running them
 * through one executor that logs each command and wraps any failure. Positions reach the tracker
 * in two ways: a dispatcher timer polls the locater for time-based tracking, and the locater's
 * PositionChanged event drives distance-based tracking and all recording. Each position becomes a
 * MapBasic object variable. That object is then inserted into the tracking table or a recording
 * table, or it replaces a row inserted earlier. The first-run flags, row ids and remembered
 * positions that decide between insert and update are shared between these paths and changed under
 * one lock. The prerequisite checks must run before a start: a GPS probe, creation or clearing of
 * the table, and adding the map layer.
 */
#region

using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Text.RegularExpressions;
using System.Threading.Tasks;
using System.Windows.Threading;
using CynoDor.Gis.MapInfo64;
using CynoDor.GeoTracker.Types;
using CynoDor.Shared;
using CynoDor.Extensions;
using CynoDor.Shared.Error;
using MapInfo.Types.Data;
using TableInfo = CynoDor.GeoTracker.Types.TableInfo;

#endregion

namespace CynoDor.GeoTracker.Tracker
{
  /// <summary>
  /// Tracking keeps one live marker, circle or trail in the tracking table. Recording appends
  /// points, line segments or one growing polyline to a recording table kept on disk.
  /// </summary>
  internal class GeoTracker
  {
    // ReSharper disable once InconsistentNaming
    private const bool SuppressPermissionbox = true;
    /// <summary>
    /// Time-out for position requests when tracking or recording. It is also the polling interval
    /// of time-based tracking.
    /// </summary>
    private static TimeSpan DefaultTimeSpan => new (0, 0, 0,  5, 0);
    /// <summary>
    /// Shorter time-out, used only by the GPS availability probe so that a missing receiver blocks
    /// the UI for less time.
    /// </summary>
    private static TimeSpan DefaultTimeSpanShort => new (0, 0, 0,  2, 0);
    /// <summary>
    /// Re-entrancy guard for CheckGpsPrerequisites. While a probe is running, a second check
    /// returns false instead of starting another blocking request.
    /// </summary>
    private bool IsGpsChecking { get; set; }
    public bool IsTracking { get; private set; }
    public bool IsRecording { get; private set; }
    // ReSharper disable once MemberCanBePrivate.Global
    // ReSharper disable once UnusedAutoPropertyAccessor.Global
    public bool IsPaused { get; set; }
    /// <summary>
    /// Set by InitTracking and cleared by ResetTracking. While false, CheckTrackingPrerequisites
    /// creates or clears the tracking table again.
    /// </summary>
    private bool _isInitialized;
    /// <summary>
    /// Guards the first-run flags, row ids and the remembered recording position. The timer
    /// callback, locater events and public calls all touch them.
    /// </summary>
    private readonly object _lock = new ();
    private readonly Locater _locater;
    /// <summary>
    /// Shared by the point and circle tracking styles. When true, the next position inserts a new
    /// row; when false, it updates _trackingRow.
    /// </summary>
    private bool _isTrackingFirstRun = true;
    /// <summary>
    /// Separate flag for the trail style, whose first run also inserts a start point before
    /// building the polyline.
    /// </summary>
    private bool _isTrackingPolyFirstRun = true;
    private bool _isRecordingFirstRun = true;
    private bool _isRecordingPolyFirstRun = true;
    private bool _isRecordingLineFirstRun = true;
    /// <summary>
    /// Row that later tracking updates overwrite. It is taken as the table's row count right after
    /// the insert, so it assumes the new row is the last one.
    /// </summary>
    private long _trackingRow;
    private TrackTypeEnum _trackingType;
    private readonly DispatcherTimer _trackingTimer;

    /// <summary>
    /// Cached map window id, where 0 means not resolved. ResetTracking and
    /// CheckTrackingPrerequisites set it to 0 to force a new lookup.
    /// </summary>
    private int _trackingWindowId;

    private int TrackingWindowId
    {
      // Resolution order: the cached id, then the front window if it is a map, then the first map
      // window in the window list, else 0.
      get
      {
        if (_trackingWindowId > 0) return _trackingWindowId;
        if (Globals.Info.MiGis.FrontWindowId > 0 && Globals.Info.MiGis.FrontWindowType == MapInfo.Types.WindowType.Map)
          _trackingWindowId = Globals.Info.MiGis.FrontWindowId;
        if (_trackingWindowId > 0) return _trackingWindowId;
        _trackingWindowId = Globals.Info.MiPro.Windows.FirstOrDefault(w => w.WindowType == MapInfo.Types.WindowType.Map)
          ?.WindowId ?? 0;
        return _trackingWindowId;
      }
    }

    /// <summary>
    /// Column layout and name of the tracking table. Its TableName is used both to create the table
    /// and to address it later.
    /// </summary>
    private readonly TableInfo _trackingTableInf = Data.GetTableInfo("GeoTracking");
    /// <summary>
    /// Last position used by the polyline and line recording. EndRecording passes it on when the
    /// polygon is closed.
    /// </summary>
    private Position _recordingPosition;
    private long _recordingRow;
    private LogTypeEnum _recordingType;
    /// <summary>
    /// Unlike the tracking info, its TableName is overwritten once CheckRecordingPrerequisites
    /// knows which GeoRecording table is in use.
    /// </summary>
    private readonly TableInfo _recordingTableInf = Data.GetTableInfo("GeoRecording");

    /// <summary>
    /// Alias of the recording table in use. StopRecording sets it to null so the next start looks
    /// up or creates a table again.
    /// </summary>
    private string RecordingTable { get; set; }

    /// <summary>
    /// The timer is created disabled with a one-second interval, on the current dispatcher, so
    /// TrackingCallback runs on this thread. StartTracking replaces the interval before starting
    /// it.
    /// </summary>
    public GeoTracker()
    {
      _locater = new ();
      _locater.PositionChanged += Locater_PositionChanged;
      _trackingTimer = new DispatcherTimer(TimeSpan.FromSeconds(1), DispatcherPriority.Normal, TrackingCallback, System.Windows.Threading.Dispatcher.CurrentDispatcher) { IsEnabled = false };
    }

    /// <summary>
    /// Time-based tracking is driven only by the timer, so events move the tracking display only in
    /// distance mode. Recording reacts to every event, whatever the tracking mode. While IsPaused
    /// is set, all events are dropped.
    /// </summary>
    private void Locater_PositionChanged(object sender, PositionEventArgs e)
    {
      if (IsPaused) return;

      if (IsRecording) RecordPosition(e.Position, _recordingType);
      if (IsTracking && _trackingType == TrackTypeEnum.Distance) TrackPosition(e.Position);
    }

    /// <summary>
    /// Restarts listening so that a changed TrackingTolerance takes effect. If the locater is not
    /// listening yet, nothing is started here.
    /// </summary>
    public void ApplySettings()
    {
      try
      {
        if (!_locater.IsListening) return;
        _locater.StopListeningAsync();
        _locater.StartListeningAsync(Globals.Info.TrackingTolerance);
      }
      catch (Exception e)
      {
        Globals.Info.Message.Show(e);
      }
    }

    #region Tracking

    /// <summary>
    /// Returns false without changes when tracking is already on or a prerequisite fails. On any
    /// exception the message is shown, tracking state is reset and false is returned. IsTracking is
    /// set only after setup succeeds.
    /// </summary>
    public bool StartTracking(TrackTypeEnum trackingType)
    {
      if (IsTracking || !CheckTrackingPrerequisites()) return false;
      try
      {
        _trackingType = trackingType;
        if (_trackingType == TrackTypeEnum.Time)
        {
          _trackingTimer.Interval = DefaultTimeSpan;
          _trackingTimer.Start();
        }
        else
        {
          // Distance mode draws the current fix at once, blocking up to DefaultTimeSpan. Otherwise
          // nothing would show until the first movement beyond the tolerance.
          var position = _locater.GetPositionAsync(DefaultTimeSpan, true);
          TrackPosition(position.Result);
          if (!_locater.IsListening)
            _locater.StartListeningAsync(Globals.Info.TrackingTolerance);
        }

        IsTracking = true;
      }
      catch (Exception e)
      {
        Globals.Info.Message.Show(e);
        ResetTracking();
        return false;
      }

      return true;
    }

    /// <summary>
    /// Only the timer is stopped. The locater keeps listening, which recording may still need, and
    /// ResetTracking clears the tracking table.
    /// </summary>
    public bool StopTracking()
    {
      if (!IsTracking) return false;

      try
      {
        if (_trackingType == TrackTypeEnum.Time)
          _trackingTimer.Stop();

        IsTracking = false;
        ResetTracking();
        return true;
      }
      catch (Exception e)
      {
        Globals.Info.Message.Show(e);
        return false;
      }
    }

    /// <summary>
    /// Timer tick handler. Failures are logged and written to the protocol but not shown, so one
    /// missed fix does not stop the timer or open a dialog on every tick.
    /// </summary>
    private void TrackingCallback(object state, EventArgs eventArgs)
    {
      try
      {
        var position = _locater.GetPositionAsync(DefaultTimeSpan, true);
        TrackPosition(position.Result);
      }
      catch (Exception e)
      {
        Globals.Info.Protocol.Write(e);
        Log("Tracking by Time failed");
      }
    }

    /// <summary>
    /// Besides the GPS probe, this needs an open map window. If the cached window is missing or
    /// closed, the id is cleared so the getter resolves it again from the front or first map
    /// window; with none open, an error box is shown.
    /// </summary>
    private bool CheckTrackingPrerequisites()
    {
      if (!CheckGpsPrerequisites()) return false;

      if (TrackingWindowId < 1 || !Globals.Info.MiGis.Window(TrackingWindowId).Open)
      {
        _trackingWindowId = 0;
        if (Globals.Info.MiGis.Window(TrackingWindowId).Open)
          InitTracking();
        else
        {
          Globals.Info.MessageBox.Show(Globals.Info.GetResourceString(Data.UiResourceKey.MsgNoMapwindow),
            Globals.Info.GetResourceString(Data.UiResourceKey.Error));
          return false;
        }
      }

      if (!_isInitialized) InitTracking();
      return true;
    }

    /// <summary>
    /// The drawing style comes from the global TrackingType setting, not from _trackingType, which
    /// only selects time or distance mode. Map redraw is switched off around the edits so the
    /// update and recentering appear at once.
    /// </summary>
    private void TrackPosition(Position position)
    {
      try
      {
        var windowId = TrackingWindowId;
        if (windowId > 0)
          Globals.Info.MiGis.Window(windowId).SetRedraw(false);
        switch (Globals.Info.TrackingType)
        {
          case LogTypeEnum.Symbol:
            CreateTrackingPoint(position, Globals.Info.TrackingSymbolStyle);
            break;
          case LogTypeEnum.Circle:
            CreateTrackingCircle(position, Globals.Info.TrackingPenBrushStyle);
            break;
          default:
            CreateTrackingPolyLine(position, Globals.Info.TrackingLineStyle);
            break;
        }
        // With AutoRecenter, the map is moved only when the position has left the visible extent.
        if (Globals.Info.AutoRecenter && windowId > 0)
          CenterTrackingPosition(position, true);

        if (windowId > 0)
          Globals.Info.MiGis.Window(windowId).SetRedraw(true);

        Log($"{nameof(TrackPosition)} {position.Timestamp} x:{position.Longitude} y:{position.Latitude}");
      }
      catch (Exception e)
      {
        Globals.Info.Protocol.Write(e);
        Log($"{nameof(TrackPosition)} failed " + Environment.NewLine + " " + e.Message);
      }
    }

    /// <summary>
    /// The first call declares the object variable, sets the coordinate system, inserts a row and
    /// remembers its row id. Later calls rebuild the point and overwrite that row, so only one
    /// marker moves across the map.
    /// </summary>
    private void CreateTrackingPoint(Position position, string symbolStyle)
    {
      lock (_lock)
      {
        if (_isTrackingFirstRun)
        {
          DimObjVar("geoTrackingPoint");
          SetCoordSys();
          CreatePoint(position, "geoTrackingPoint", symbolStyle);
          InsertRow(position, _trackingTableInf, "geoTrackingPoint");
          _trackingRow = Globals.Info.MiGis.Table(_trackingTableInf.TableName).RowCount();
          _isTrackingFirstRun = false;
        }
        else
        {
          CreatePoint(position, "geoTrackingPoint", symbolStyle);
          UpdateRow(position, _trackingTableInf, "geoTrackingPoint", _trackingRow);
        }
      }
    }

    /// <summary>
    /// Same insert-once-then-update cycle as the point style, but the object is a circle sized by
    /// the fix's horizontal accuracy.
    /// </summary>
    private void CreateTrackingCircle(Position position, string circleStyle)
    {
      lock (_lock)
      {
        if (_isTrackingFirstRun)
        {
          DimObjVar("geoTrackingPoint");
          SetCoordSys();
          CreateCircle(position, "geoTrackingPoint", circleStyle);
          InsertRow(position, _trackingTableInf, "geoTrackingPoint");
          _trackingRow = Globals.Info.MiGis.Table(_trackingTableInf.TableName).RowCount();
          _isTrackingFirstRun = false;
        }
        else
        {
          CreateCircle(position, "geoTrackingPoint", circleStyle);
          UpdateRow(position, _trackingTableInf, "geoTrackingPoint", _trackingRow);
        }
      }
    }

    /// <summary>
    /// The first call inserts the start position as a point row, then builds a one-node polyline in
    /// a second variable. Later calls add a node to that polyline and write it over the same row.
    /// The marker row therefore turns into the trail line from the second position on.
    /// </summary>
    private void CreateTrackingPolyLine(Position position, string lineStyle)
    {
      lock (_lock)
      {
        if (_isTrackingPolyFirstRun)
        {
          DimObjVar("geoTrackingPoint");
          DimObjVar("geoTrackingPoly");
          SetCoordSys();
          CreatePoint(position, "geoTrackingPoint", Globals.Info.TrackingSymbolStyle);
          InsertRow(position, _trackingTableInf, "geoTrackingPoint");
          CreatePolyline(position, "geoTrackingPoly", lineStyle);
          _trackingRow = Globals.Info.MiGis.Table(_trackingTableInf.TableName).RowCount();
          _isTrackingPolyFirstRun = false;
        }
        else
        {
          UpdatePolyline(position, "geoTrackingPoly");
          UpdateRow(position, _trackingTableInf, "geoTrackingPoly", _trackingRow);
        }
      }
    }

    /// <summary>
    /// Runs the full tracking prerequisites, including a GPS probe, before moving the map. If they
    /// fail, the map stays where it is.
    /// </summary>
    public void CenterTrackingPosition(Position position, bool onlyIfOutOfSight = false)
    {
      if (!CheckTrackingPrerequisites()) return;

      if (onlyIfOutOfSight && IsInBounds(TrackingWindowId, position.Longitude, position.Latitude))
        return;
      SetCenter(TrackingWindowId, position.Longitude, position.Latitude);
    }

    /// <summary>
    /// Resetting both first-run flags together with the table data matters. Otherwise the next
    /// position would try to update a row id that no longer exists.
    /// </summary>
    public void ClearTracking()
    {
      lock (_lock)
      {
        Globals.Info.MiGis.Table(_trackingTableInf.TableName).ClearData();
        _isTrackingFirstRun = true;
        _isTrackingPolyFirstRun = true;
      }
    }

    /// <summary>
    /// An open tracking table is emptied; otherwise it is created as a temporary table. The layer
    /// is added to the tracking map only if that map does not already show it.
    /// </summary>
    private void InitTracking()
    {
      var tableInfo = Globals.Info.MiGis.Table(_trackingTableInf.TableName);
      if (tableInfo.Open)
        tableInfo.ClearData();
      else
        CreateTable(_trackingTableInf);

      var layerExists = Globals.Info.MiGis.Map(TrackingWindowId).Tables.Exists(t => t.Name == _trackingTableInf.TableName);
      if (!layerExists)
        AddToMap(_trackingTableInf.TableName, TrackingWindowId);

      _isInitialized = true;
    }

    /// <summary>
    /// Clearing the window id and _isInitialized makes the next StartTracking choose the map window
    /// again and re-create or clear the table.
    /// </summary>
    private void ResetTracking()
    {
      ClearTracking();
      _trackingWindowId = 0;
      _isInitialized = false;
    }

    #endregion

    #region Recording

    /// <summary>
    /// The first fix is recorded at once, blocking up to DefaultTimeSpan. After that, positions
    /// arrive through PositionChanged. Exceptions are shown and false is returned, leaving
    /// IsRecording false.
    /// </summary>
    public bool StartRecording(LogTypeEnum recordingtype)
    {
      try
      {
        if (IsRecording || !CheckRecordingPrerequisites()) return false;

        _recordingType = recordingtype;
        var position = _locater.GetPositionAsync(DefaultTimeSpan, true);
        RecordPosition(position.Result, _recordingType);
        if (!_locater.IsListening)
          _locater.StartListeningAsync(Globals.Info.TrackingTolerance);
        IsRecording = true;
        return true;
      }
      catch (Exception e)
      {
        Globals.Info.Message.Show(e);
      }

      return false;
    }

    /// <summary>
    /// IsRecording is cleared before EndRecording so incoming events stop adding nodes while the
    /// polygon is closed. ResetRecording must run before RecordingTable is set to null, because it
    /// sends table commands for that alias.
    /// </summary>
    public bool StopRecording()
    {
      try
      {
        if (!IsRecording) return false;
        IsRecording = false;
        EndRecording(_recordingPosition);
        ResetRecording();
        RecordingTable = null;
        return true;
      }
      catch (Exception e)
      {
        Globals.Info.Message.Show(e);
      }

      return false;
    }

    /// <summary>
    /// Gives the user back the ability to close and browse the recording table, and makes the next
    /// recording start new geometry instead of extending the old one.
    /// </summary>
    private void ResetRecording()
    {
      lock (_lock)
      {
        SetTableUserClose(RecordingTable, true);
        SetTableUserBrowse(RecordingTable, true);
        _isRecordingFirstRun = true;
        _isRecordingPolyFirstRun = true;
        _isRecordingLineFirstRun = true;
      }
    }

    /// <summary>
    /// Picks the recording table in this order: the remembered alias if it is still open, then any
    /// open table whose alias starts with GeoRecording, else a new native table in RecordingFolder.
    /// The new table is named GeoRecording_ plus the local date and time. Closing and browsing are
    /// then switched off, and open browsers are closed while recording runs.
    /// </summary>
    private bool CheckRecordingPrerequisites(bool addToMap = true)
    {
      if (!CheckGpsPrerequisites()) return false;

      if (RecordingTable != null && Globals.Info.MiPro.Catalog.Tables.FirstOrDefault(t => t.Alias == RecordingTable) == null)
        RecordingTable = null;
      if (RecordingTable == null)
      {
        RecordingTable = Globals
          .Info.MiPro.Catalog.Tables.FirstOrDefault(t => t.Alias.StartsWithIC("GeoRecording"))?.Alias;
        _recordingTableInf.TableName = RecordingTable;
      }
      if (RecordingTable == null)
      {
        // The new table is created from the recording column layout with the generated name. If
        // RecordingFolder does not exist, an error box is shown and no table is created.
        var newTableInf = _recordingTableInf;
        newTableInf.TableName = "GeoRecording_" + DateTime.Now.ToString("yyyyMMdd_hhmmss");
        if (!Directory.Exists(Globals.Info.RecordingFolder))
        {
          Globals.Info.MessageBox.Show(string.Format(Globals.Info.GetResourceString(Data.UiResourceKey.MsgRecordingFolderMissing),
            Globals.Info.RecordingFolder.Quote("\"", "\""), Environment.NewLine), Globals.Info.GetResourceString(Data.UiResourceKey.Error));
          return false;
        }

        CreateTable(newTableInf, null, Path.Combine(Globals.Info.RecordingFolder, newTableInf.TableName + ".tab"), false);
        RecordingTable = newTableInf.TableName;
      }

      // Adds the recording layer only when the tracking map window is open and does not already
      // show it.
      if (addToMap && Globals.Info.MiGis.Window(TrackingWindowId).Open &&
          !Globals.Info.MiGis.Map(TrackingWindowId).Tables.Exists(t => t.Name == _recordingTableInf.TableName))
        AddToMap(_recordingTableInf.TableName, TrackingWindowId, false);

      SetTableUserClose(RecordingTable, false);
      SetTableUserBrowse(RecordingTable, false);
      CloseRecordingTableBrowseWindows(RecordingTable);
      return true;
    }

    /// <summary>
    /// Records one point on its own, outside any running recording. Closing and browsing are
    /// switched back on afterwards, because the prerequisite check switched them off.
    /// </summary>
    public void RecordCurrentPosition()
    {
      if (!CheckRecordingPrerequisites()) return;
      var position = _locater.GetPositionAsync(DefaultTimeSpan, true);
      RecordPosition(position.Result, LogTypeEnum.Symbol);
      SetTableUserClose(RecordingTable, true);
      SetTableUserBrowse(RecordingTable, true);
    }

    /// <summary>
    /// Polygon is recorded as a polyline while it grows and is only closed into a region by
    /// EndRecording. Any other type writes nothing but still returns true. Failures are logged and
    /// give false.
    /// </summary>
    private bool RecordPosition(Position position, LogTypeEnum geomType)
    {
      try
      {
        switch (geomType)
        {
          case LogTypeEnum.Symbol:
            CreateRecordingPoint(position, Globals.Info.RecordingSymbolStyle);
            break;
          case LogTypeEnum.Line:
            CreateRecordingLine(position, Globals.Info.RecordingLineStyle);
            break;
          case LogTypeEnum.PolyLine:
          case LogTypeEnum.Polygon:
            CreateRecordingPolyLine(position, Globals.Info.RecordingLineStyle);
            break;
        }

        return true;
      }
      catch (Exception e)
      {
        Globals.Info.Protocol.Write(e);
        Log($"{nameof(RecordPosition)} failed " + Environment.NewLine + " " + e.Message);
        return false;
      }
    }

    /// <summary>
    /// Only the variable declaration happens once. Every call inserts a new row, so each fix
    /// becomes its own point.
    /// </summary>
    private void CreateRecordingPoint(Position position, string symbolStyle)
    {
      lock (_lock)
      {
        if (_isRecordingFirstRun)
        {
          DimObjVar("geoRecordingPoint");
          SetCoordSys();
          _isRecordingFirstRun = false;
        }

        CreatePoint(position, "geoRecordingPoint", symbolStyle);
        InsertRow(position, _recordingTableInf, "geoRecordingPoint");
        Log($"RecordPoint Into {RecordingTable} {position.Timestamp} x:{position.Longitude} y:{position.Latitude}");
      }
    }

    /// <summary>
    /// The growing polyline is kept in one row: inserted as a start point, then overwritten with
    /// the polyline on each later call. The current position is stored for EndRecording.
    /// </summary>
    private void CreateRecordingPolyLine(Position position, string lineStyle)
    {
      lock (_lock)
      {
        _recordingPosition = position;
        if (_isRecordingPolyFirstRun)
        {
          DimObjVar("geoRecordingPoint");
          DimObjVar("geoRecordingPoly");
          SetCoordSys();
          CreatePoint(position, "geoRecordingPoint", Globals.Info.RecordingSymbolStyle);
          InsertRow(position, _recordingTableInf, "geoRecordingPoint");
          CreatePolyline(position, "geoRecordingPoly", lineStyle);
          _recordingRow = Globals.Info.MiGis.Table(_recordingTableInf.TableName).RowCount();
          Log($"RecordPolyLine initial point Into {RecordingTable} {position.Timestamp} x:{position.Longitude} y:{position.Latitude}");
          _isRecordingPolyFirstRun = false;
        }
        else
        {
          UpdatePolyline(position, "geoRecordingPoly");
          UpdateRow(position, _recordingTableInf, "geoRecordingPoly", _recordingRow);
          Log($"RecordPolyLine additional point Into {RecordingTable} {position.Timestamp} x:{position.Longitude} y:{position.Latitude}");
        }
      }
    }

    /// <summary>
    /// Each call inserts a separate segment from the previous position to the current one. On the
    /// first call both ends are the same. For fixes A, B, C the rows are A–A, A–B and B–C.
    /// </summary>
    private void CreateRecordingLine(Position position, string lineStyle)
    {
      lock (_lock)
      {
        if (_isRecordingLineFirstRun)
        {
          DimObjVar("geoRecordingLine");
          SetCoordSys();
          _recordingPosition = position;
          _isRecordingLineFirstRun = false;
        }


        CreateLine(_recordingPosition, position, "geoRecordingLine", lineStyle);
        InsertRow(position, _recordingTableInf, "geoRecordingLine");
        Log($"RecordLine Into {RecordingTable} {DateTime.Now} x:{position.Longitude} y:{position.Latitude}");
        _recordingPosition = position;
      }
    }

    /// <summary>
    /// For every type other than Polygon nothing happens. For Polygon the polyline variable is
    /// converted to a region, styled, and written over the recording row.
    /// </summary>
    private void EndRecording(Position position)
    {
      lock (_lock)
      {
        if (_recordingType != LogTypeEnum.Polygon) return;
        ConvertPolylineToPolygon("geoRecordingPoly", Globals.Info.RecordingPenBrushStyle);
        UpdateRow(position, _recordingTableInf, "geoRecordingPoly", _recordingRow);
        Log($"Save Polygon To Table {RecordingTable}");
      }
    }

    #endregion

    #region Gps Support

    /// <summary>
    /// Returns null when the GPS probe fails. Otherwise it waits up to DefaultTimeSpan for a fix.
    /// </summary>
    public async Task<Position> GetCurrentPosition()
    {
      if (!CheckGpsPrerequisites()) return null;
      var position = await _locater.GetPositionAsync(DefaultTimeSpan, true);
      return position;
    }

    /// <summary>
    /// Blocks up to DefaultTimeSpanShort for a fix. It fails with a message box when the fix is
    /// unknown or the locater reports geolocation as unavailable or disabled. The finally block
    /// clears the guard even when the request throws.
    /// </summary>
    private bool CheckGpsPrerequisites()
    {
      if (IsGpsChecking) return false;
      try
      {
        IsGpsChecking = true;
        var position = _locater.GetPositionAsync(DefaultTimeSpanShort, true).Result;
        if (position.IsUnknown || !_locater.IsGeolocationAvailable ||
            !_locater.IsGeolocationEnabled)
        {
          Globals.Info.MessageBox.Show(Globals.Info.GetResourceString(Data.UiResourceKey.MsgPositionNotEnabled),
            Globals.Info.GetResourceString(Data.UiResourceKey.Error));
          return false;
        }
      }
      finally
      {
        IsGpsChecking = false;
      }

      return true;
    }

    #endregion

    #region MapInfo Support

    /// <summary>
    /// Closes browser windows on the recording table itself and those on a table whose
    /// MappableTableName is the recording table, so no open browser shows the table while it is
    /// being written.
    /// </summary>
    private void CloseRecordingTableBrowseWindows(string recordingTableName)
    {
      foreach (var info in Globals.Info.MiPro.Windows)
      {
        if (info.WindowType != MapInfo.Types.WindowType.BrowseEx && info.WindowType != MapInfo.Types.WindowType.Browse) continue;

        var window = new WindowInfo(info.WindowId, Globals.Info.MiGis);
        if (window.Table == recordingTableName)
        {
          window.Close();
          continue;
        }

        var tbl = Globals.Info.MiPro.Catalog.Tables[window.Table];
        if (tbl?.MappableTableName == recordingTableName)
          window.Close();
      }
    }

    /// <summary>
    /// Full shutdown: stops both modes and listening, closes the tracking table after clearing it,
    /// and undims every object variable this class declares.
    /// </summary>
    public void StopAndClearAll()
    {
      StopRecording();
      StopTracking();
      _locater?.StopListeningAsync();
      _trackingTimer?.Stop();

      Globals.Info.MiGis.Table(_trackingTableInf.TableName).ClearData();
      Globals.Info.MiGis.Table(_trackingTableInf.TableName).Close(true);

      UnDimVar("geoTrackingPoint");
      UnDimVar("geoTrackingPoly");
      UnDimVar("geoRecordingPoint");
      UnDimVar("geoRecordingPoly");
      UnDimVar("geoRecordingLine");
    }

    /// <summary>
    /// Central executor for MapBasic. The command is written to the debug log first. The flag is
    /// passed to Exec unchanged, and any exception is converted by GetLastException, written to the
    /// protocol and rethrown.
    /// </summary>
    private void MiDo(string cmd, bool throwException = true)
    {
      Globals.Info.Debug.Write(cmd);
      try
      {
        Globals.Info.MiGis.Exec(cmd, throwException);
      }
      catch (Exception e)
      {
        var e2 = GetLastException(cmd, e);
        Globals.Info.Protocol.Write(e2);
        throw e2;
      }
    }

    /// <summary>
    /// Known MapBasic error codes become WarningException objects carrying ErrorNumber, most with a
    /// fixed explanatory text followed by the original message. Code 2339 is converted only when
    /// its message names a specific database rule. All other errors become a plain Exception with
    /// the command, code and message, and the code is 0 for non-MapBasic exceptions.
    /// </summary>
    public Exception GetLastException(string cmd, Exception ex)
    {
      var msg = ex.Message;
      var code = 0;

      if (ex is MapInfo.Types.MapBasicException meException)
      {
        code = meException.ErrorCode;
        switch (code)
        {
          case 1311:
            return new WarningException(msg) { ErrorNumber = code };
          case 1362:
            return new WarningException("Eine Tabelle mit gleichen Namen ist bereits geöffnet." + Environment.NewLine + "(" + msg + ")"){ ErrorNumber = code};

          case 1571:
            return new WarningException("Ungültige Sortierspalte. Bitte überprüfen Sie die Konfigurationsdatei des Fachmoduls." + Environment.NewLine + "(" + msg + ")") { ErrorNumber = code };

          case 1651:
            return new WarningException("Ungültiger Geometrietyp." + Environment.NewLine + "(" + msg + ")") { ErrorNumber = code };

          case 1839:
            return new WarningException("Die Tabelle ist bereits unter einem anderen Namen geöffnet." + Environment.NewLine + "(" + msg + ")") { ErrorNumber = code };

          case 1959:
            return new WarningException(msg) { ErrorNumber = code };

          case 1960:
            return new WarningException("Ungültiger Datentyp bei einer Tabellenspalte. Bitte überprüfen Sie ihre Einstellungen im Management." + Environment.NewLine + "(" + msg + ")") { ErrorNumber = code };

          case 1966:
            return new WarningException("Die Tabellenstruktur wurde von einem anderen Anwender verändert. Bitte laden Sie die Gruppe neu." + Environment.NewLine + "(" + msg + ")") { ErrorNumber = code };

          case 2782:
            return new WarningException("Fehler beim Öffnen des Tileservices" + Environment.NewLine + "(" + msg + ")") { ErrorNumber = code };

          case 2339:
            if (ex.Message.ContainsIC("DB_KanteOhneKnoten"))
              return new WarningException(
                "Eine Kante (Haltung / Leitung / Rinne / Gerinne) muss zwischen zwei Knoten (Schacht / Anschlusspunkt / Bauwerk) digitalisiert werden." + Environment.NewLine +
                "Löschen Sie die falsch digitalisierte Kante oder verwerfen Sie bitte die Änderungen über das Ribbon Relation > Wiederherstellen!");
            break;
        }

        // Matched by message text instead of error code, so this case is recognised only when
        // MapInfo reports it in that wording.
        if (ex.Message.ContainsIC("nicht initialisierte object-Variable")) // in fr-fr is the message completely different for this message
          return new Exception(
            $"{cmd} - Für diese Funktion fehlt das benötigte graphische Objekt. (ErrorCode: {code}, ErrorMessage: {msg})",
            ex);
      }

      return new Exception($"{cmd} (ErrorCode: {code}, ErrorMessage: {msg})", ex);
    }

    /// <summary>
    /// The coordinate system is set first so the longitude and latitude are read in the default
    /// system.
    /// </summary>
    private void SetCenter(int windowId, double longitude, double latitude)
    {
      SetCoordSys();
      Globals.Info.MiGis.Window(windowId).SetCenter(longitude, latitude);
    }

    /// <summary>
    /// Compares against the map window's MinX/MaxX/MinY/MaxY after setting the default coordinate
    /// system, so the bounds are in the same units as the position.
    /// </summary>
    private bool IsInBounds(int windowId, double longitude, double latitude)
    {
      SetCoordSys();
      var var = Globals.Info.MiGis.Map(windowId);
      return longitude >= var.MinX && longitude <= var.MaxX && latitude >= var.MinY && latitude <= var.MaxY;
    }

    /// <summary>
    /// DefaultCoordSys is a key/value pair. Its Value is the clause appended to Set, and its Key is
    /// written to the EPSG column by GetColumnValues.
    /// </summary>
    private void SetCoordSys(string coordSys = null)
    {
      MiDo("Set " + (coordSys ?? Data.DefaultCoordSys.Value), false);
    }

    private void SetDistanceUnits(string unit = "m")
    {
      MiDo("Set Distance Units " + unit.Quote("\"", "\""), false);
    }

    /// <summary>
    /// _objVariables records which names are already declared, so each Dim is sent only once until
    /// UnDimVar removes the name.
    /// </summary>
    private void DimObjVar(string varName)
    {
      if (_objVariables.Contains(varName)) return;
      MiDo("Dim " + varName + " As Object", false);
      _objVariables.AddUnique(varName, false);
    }

    private void UnDimVar(string varName)
    {
      if (!_objVariables.Contains(varName)) return;
      MiDo("UnDim " + varName, false);
      _objVariables.Remove(varName);
    }

    private readonly List<string> _objVariables = new ();

    /// <summary>
    /// Without a file name, the TempFileName$ expression is passed unquoted so MapInfo creates a
    /// temporary file. A given path is quoted. Mappable tables also get a map definition in the
    /// given or default coordinate system.
    /// </summary>
    private void CreateTable(TableInfo tableInfo, string coordSys = null, string fileName = null, bool fastEdit = true,
      bool unDo = true, bool userClose = true)
    {
      fileName = fileName.IsEmpty() ? "TempFileName$(\"\")" : fileName.Quote("\"", "\"");
      MiDo("Create Table " + tableInfo.TableName.Quote("\"", "\"") + " (" + tableInfo.Columns.Select(c => c.ToString()).ToArray().Join() + ") file " +
           fileName + " TYPE NATIVE Charset \"WindowsLatin1\"");
      if (tableInfo.IsMappable)
        MiDo("Create Map For " + tableInfo.TableName + " " + (coordSys ?? Data.DefaultCoordSys.Value));
      MiDo("Set Table " + tableInfo.TableName + " FastEdit " + (fastEdit ? "On" : "Off") + " Undo " + (unDo ? "On" : "Off") + " UserClose " +
           (userClose ? "On" : "Off"));
    }

    private void SetTableUserClose(string tableName, bool userClose)
    {
      MiDo("Set Table " + tableName + " UserClose " + (userClose ? "On" : "Off"), false);
    }

    private void SetTableUserBrowse(string tableName, bool userBrowse)
    {
      MiDo("Set Table " + tableName + " UserBrowse " + (userBrowse ? "On" : "Off"), false);
    }

    private void AddToMap(string tableName, int windowId, bool animate = true)
    {
      MiDo($"Add Map Window {windowId} Layer {tableName} {(animate ? "Animate" : "")}");
    }

    private void CreatePoint(Position position, string varName, string pointStyle)
    {
      MiDo("Create Point Into Variable " + varName + " (" + position.Longitude.ToString(CultureInfo.InvariantCulture) + "," +
           position.Latitude.ToString(CultureInfo.InvariantCulture) + ") " + pointStyle);
    }

    /// <summary>
    /// Distance units are set to metres first, because the radius is the fix's HorizontalAccuracy.
    /// Info 3 takes the brush and Info 2 the pen, both built from the style string.
    /// </summary>
    private void CreateCircle(Position position, string varName, string circleStyle)
    {
      SetDistanceUnits();
      MiDo($"{varName} = CreateCircle({position.Longitude.ToString(CultureInfo.InvariantCulture)},{position.Latitude.ToString(CultureInfo.InvariantCulture)}, {position.HorizontalAccuracy.ToString(CultureInfo.InvariantCulture)})");
      MiDo("Alter Object " + varName + " Info 3, " + GetMakeStyleFromStyleString(circleStyle, StyleType.Brush));
      MiDo("Alter Object " + varName + " Info 2, " + GetMakeStyleFromStyleString(circleStyle, StyleType.Pen));
    }

    private void CreatePolyline(Position position, string varName, string lineStyle)
    {
      MiDo("Create Pline Into Variable " + varName + " 1 (" + position.Longitude.ToString(CultureInfo.InvariantCulture) + "," +
           position.Latitude.ToString(CultureInfo.InvariantCulture) + ") " + lineStyle);
    }

    /// <summary>
    /// Adds the position as a node to the first section of the existing polyline variable. The
    /// variable must already hold a polyline from CreatePolyline.
    /// </summary>
    private void UpdatePolyline(Position position, string varName)
    {
      MiDo("Alter Object " + varName + " Node Add Position 1,1 (" + position.Longitude.ToString(CultureInfo.InvariantCulture) + "," +
           position.Latitude.ToString(CultureInfo.InvariantCulture) + ")");
    }

    private void ConvertPolylineToPolygon(string varName, string polygonStyle)
    {
      MiDo(varName + " = ConvertToRegion(" + varName + ")");
      MiDo("Alter Object " + varName + " Info 3, " + GetMakeStyleFromStyleString(polygonStyle, StyleType.Brush));
      MiDo("Alter Object " + varName + " Info 2, " + GetMakeStyleFromStyleString(polygonStyle, StyleType.Pen));
    }

    private void CreateLine(Position position, Position position2, string varName, string lineStyle)
    {
      MiDo("Create Line Into Variable " + varName + " (" + position.Longitude.ToString(CultureInfo.InvariantCulture) + "," +
           position.Latitude.ToString(CultureInfo.InvariantCulture) + ") (" + position2.Longitude.ToString(CultureInfo.InvariantCulture) + "," +
           position2.Latitude.ToString(CultureInfo.InvariantCulture) + ") " + lineStyle);
    }

    /// <summary>
    /// Column names and values come from GetColumnValues in the same order, so the two lists line
    /// up position by position.
    /// </summary>
    private void InsertRow(Position position, TableInfo tableInfo, string varName)
    {
      var columnValues = GetColumnValues(position, tableInfo, varName);
      var mapBasicCmd = "insert into " + tableInfo.TableName + " (" + columnValues.Select(t => t.Key).ToArray().Join() + ") Values (" +
                        columnValues.Select(t => t.Value).ToArray().Join() + ")";
      MiDo(mapBasicCmd);
    }

    /// <summary>
    /// Writes the same values as InsertRow, including the object variable, into one existing row
    /// selected by ROWID.
    /// </summary>
    private void UpdateRow(Position position, TableInfo tableInfo, string varName, long rowId)
    {
      var columnValues = GetColumnValues(position, tableInfo, varName);
      var setString = columnValues.Select(t => t.Key + "=" + t.Value).ToArray().Join();
      MiDo($"Update {tableInfo.TableName} Set {setString} Where ROWID = {rowId}");
    }

    /// <summary>
    /// Each column is matched by ColName to a Position property of the same name; columns without
    /// one are skipped. The value is written under ColAlias. Properties that are neither
    /// DateTimeOffset nor double give an empty string.
    /// </summary>
    private List<KeyValuePair<string, string>> GetColumnValues(Position position, TableInfo tableInfo, string varName)
    {
      var values = new List<KeyValuePair<string, string>>();
      foreach (var columnInfo in tableInfo.Columns)
      {
        var property = position.GetProperty(columnInfo.ColName);
        if (property == null) continue;
        var sVal = "";
        // ReSharper disable once InvertIf
        if (property.PropertyType == typeof(DateTimeOffset))
        {
          var dt = position.GetPropertyValue<DateTimeOffset>(columnInfo.ColName).DateTime;
          // Character columns get the installed UI culture's short date and long time. DateTime
          // columns get year to second as 14 digits followed by three literal zeros. Other column
          // types are skipped for date values.
          switch (columnInfo.ColType)
          {
            case ColumnType.Character:
              sVal = dt.ToString(CultureInfo.InstalledUICulture.DateTimeFormat.ShortDatePattern + " " +
                                 CultureInfo.InstalledUICulture.DateTimeFormat.LongTimePattern);
              break;
            case ColumnType.DateTime:
              sVal = dt.ToString("yyyyMMddHHmmss000");
              break;
            default:
              continue;
          }
        }

        // ReSharper disable once InvertIf
        if (property.PropertyType == typeof(double))
        {
          var dVal = position.GetPropertyValue<double>(columnInfo.ColName);
          // NaN is written as an empty value instead of the text "NaN". Columns of any other type
          // than Character are left out for NaN.
          if (double.IsNaN(dVal) && columnInfo.ColType != ColumnType.Character) continue;
          sVal = double.IsNaN(dVal) ? "" : dVal.ToString(CultureInfo.InvariantCulture);
        }

        // Only Character and DateTime values are put in double quotes; numbers are written bare
        // with an invariant decimal point.
        if (new[] { ColumnType.Character, ColumnType.DateTime }.Contains(columnInfo.ColType))
          sVal = sVal.Quote("\"", "\"");

        values.Add(new KeyValuePair<string, string>(columnInfo.ColAlias, sVal));
      }

      // Mappable tables also receive the object variable as the obj column and the
      // coordinate-system key as a quoted EPSG value.
      if (tableInfo.IsMappable)
      {
        values.Add(new KeyValuePair<string, string>("obj", varName));
        values.Add(new KeyValuePair<string, string>("EPSG", Data.DefaultCoordSys.Key.Quote("\"", "\"")));
      }

      return values;
    }

    /// <summary>
    /// Spaces are removed, then the text inside the first Pen(...) or Brush(...) is taken,
    /// depending on the type. For example, "Pen (1, 2, 3)" gives MakePen(1,2,3), and "Brush(2,5)"
    /// gives MakeBrush(2,5,-1) because a third value is appended to two-value styles. If nothing
    /// matches, defaultValue is used.
    /// </summary>
    private string GetMakeStyleFromStyleString(string style, StyleType type, string defaultValue = "")
    {
      var replace = style.Replace(" ", "");
      var regex = new Regex($"{type}\\((?<style>.*?)\\)");
      var match = regex.Match(replace);
      var values = match.Groups["style"]?.Value ?? "";
      if (values.IsEmpty())
        values = defaultValue;
      if (values.Split(',').Length == 2)
        values += ",-1"; // alpha trans

      return $"Make{type}({values})";
    }

    #endregion

    #region Helpers

    /// <summary>
    /// Every message goes to the debug writer. It is printed to the MapInfo message window only
    /// when PrintDebug is set.
    /// </summary>
    private void Log(string message)
    {
      Globals.Info.Debug.Write(message);

      if (Globals.Info.PrintDebug)
        Globals.Info.MiGis.Print(message, null, false);
    }

    #endregion
  }
}
