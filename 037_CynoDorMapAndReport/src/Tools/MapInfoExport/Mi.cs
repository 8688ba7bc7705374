/*
 * Wraps a MapInfo application taken from `Globals`: commands go out through `Mido`, and queries go
 * through `MiEval`, which returns strings. `WindowInfo`, `MapperInfo`, `TableInfo` and
 * `SessionInfo` queries are built as MapBasic-style call strings with a numeric attribute. The
 * results are converted to int, double or the `WinState` enum. The constructor runs `InitGis`, so
 * `AppGis` and `DataGis` are set before any other call. `InitGis(true)` fetches them again.
 */
using System;
using System.Collections.Generic;
using CynoDor.Contracts.Gis;
using CynoDor.Shared;
using CynoDor.Gis.MapInfo;

namespace CynoDor.MapAndReport.Tools.MapInfoExport
{
	/// <summary>
	/// Wrapper for MapInfo application commands and queries
	/// </summary>
	internal class Mi
	{
		//Window Status
		public enum WinState
		{
			/// <summary>
			/// `WindowState` casts raw integers into this enum, so an integer with no named member
			/// still becomes a `WinState` value without error.
			/// </summary>
			Undock      = -1,
			Normal      =  0,
			Minimized   =  1,
			Maximized   =  2,
			Docked      =  3,
			Tabbed      =  4,
			Autohidden  =  5,
			Hidden      =  6
		}

		//local properties
		private Application AppGis { get; set; }
		internal IGisData DataGis { get; private set; }
		/// <summary>
		/// A new `NumberFormatInfo` starts with invariant settings, so its decimal separator is
		/// "."; parsing with it does not depend on the thread culture.
		/// </summary>
		public readonly System.Globalization.NumberFormatInfo NumberFormat =
			new System.Globalization.NumberFormatInfo() { NumberGroupSeparator = "." };

		public Mi()
		{
			InitGis();
		}

		#region MapInfo
        
		public void InitGis(bool reset = false)
		{
			var gis = Globals.GetInfo.Gis(reset);
			// The `as` cast yields null if the GIS object is not a MapInfo `Application`.
			AppGis = gis.GisApplication as Application;
			DataGis = gis.GisData;
		}

		public void Mido(string cmd, bool showError = true)
		{
			AppGis.MiDo(cmd, showError);
		}

		public string MiEval(string cmd)
		{
			return AppGis.MiEval(cmd);
		}
        
		public void CloseQueryTab()
		{
			AppGis.CloseQueryTab();
		}
        
		private string WindowInfo(int winId, int attribute)
		{
			return MiEval($"WindowInfo({winId}, {attribute})");
		}

		public int FrontWindow()
		{
			// `Convert.ToInt32` throws `FormatException` if the evaluated string is not an
			// integer.
			return Convert.ToInt32(MiEval("FrontWindow()"));
		}

		public int WindowId(int windowNum)
		{
			return Convert.ToInt32(MiEval($"WindowId({windowNum})"));
		}

		public int NumWindows()
		{
			// Counts windows through the application object rather than through a MapBasic query.
			return AppGis.Windows.Count;
		}

		public bool WindowIsMap(int windowId)
		{
			return WindowType(windowId) == 1;
		}

		public bool WindowIsEnhanced(int windowId)
		{
			return WindowInfo(windowId, 45).ToBool();
		}

		public void SetEnhancedRendering(int windowId, bool use)
		{
			Mido($"Set Window {windowId} Enhanced {(use ? "On" : "Off")}");
		}

		public int WindowType(int windowId)
		{
			return Convert.ToInt32(WindowInfo(windowId, 3));
		}

		public WinState WindowState(int windowId)
		{
			return (WinState)Convert.ToInt32(WindowInfo(windowId, 9));
		}

		public double WindowWidth(int winId)
		{
			return Convert.ToDouble(WindowInfo(winId, 4), NumberFormat);
		}

		public double WindowHeight(int winId)
		{
			return Convert.ToDouble(WindowInfo(winId, 5), NumberFormat);
		}
        
		public void CloseWindow(int windowId)
		{
			// Sent with `showError` set to false.
			Mido($"Close Window {windowId}", false);
		}

		public Application.MapperInfo Map(int winId)
		{
			return AppGis.Map(winId) as Application.MapperInfo;
		}

		private string MapperInfo(int winId, int num)
		{
			return MiEval($"MapperInfo({winId}, {num})");
		}

		public double MapScale(int winId)
		{
			return Convert.ToDouble(MapperInfo(winId, 2), NumberFormat);
		}

		public string MapProjection(int winId)
		{
			return MapperInfo(winId, 22);
		}

	    public void SetProjection(string projection)
	    {
	        Mido($"Set {projection}");
	    }

        public string MapDistanceUnits(int winId)
		{
			return MapperInfo(winId, 12);
		}

		public void SetMapDistanceUnits(int winId, string distanceUnits)
		{
			// The unit name is wrapped in double quotes; quotes inside it are not escaped.
			Mido($"Set Map Window {winId} Distance Units \"{distanceUnits}\"");
		}

		public string PaperUnits()
		{
			return MiEval($"SessionInfo({4})");
		}

		public void SetPaperUnits(string distanceUnits)
		{
			Mido($"Set Paper Units \"{distanceUnits}\"");
		}

		public string DistanceUnits()
		{
			return MiEval($"SessionInfo({2})");
		}

		public void SetDistanceUnits(string distanceUnits)
		{
			Mido($"Set Distance Units \"{distanceUnits}\"");
		}

		/// <summary>
		/// Maps each state to a MapBasic keyword. For example, `Maximized` sends "Set Window 5 Max"
		/// for window 5. `Autohidden` and `Hidden` both send "AutoHidden".
		/// </summary>
		public void SetWindowState(int winId, WinState winstate)
		{
			var state = "";
			switch (winstate)
			{
				case WinState.Normal: state = "Restore"; break;
				case WinState.Minimized: state = "Min"; break;
				case WinState.Maximized: state = "Max"; break;
				case WinState.Docked: state = "Docked"; break;
				case WinState.Tabbed: state = "Tabbed"; break;
				case WinState.Autohidden:
				case WinState.Hidden: state = "AutoHidden"; break;
				case WinState.Undock: state = "Floating"; break;
			}
			SetWindowState(winId, state);
		}


		public void SetWindowState(int winId, string state)
		{
			Mido($"Set Window {winId} {state}");
		}

		public CynoDor.Gis.MapInfo.Data.TableInfo Table(string tblName)
		{
			return DataGis.Table(tblName) as CynoDor.Gis.MapInfo.Data.TableInfo;
		}
        
		private string TableInfo(string tableName, int attribute)
		{
			// The table name is inserted as given, without quotes.
			return MiEval(string.Format(@"TableInfo({0}, {1})", tableName, attribute));
		}
        
		private string TableInfo(int tableNum, int attribute)
		{
			// The invariant culture writes the number without group separators, so 1200 stays
			// "1200".
			return TableInfo(tableNum.ToString(System.Globalization.CultureInfo.InvariantCulture), attribute);
		}

		public int NumTables()
		{
			return Convert.ToInt32(MiEval("NumTables()"));
		}

		/// <summary>
		/// Tables are numbered from 1 to `NumTables()`. The loop is lazy and queries `NumTables()`
		/// again at each check, so tables opened or closed during enumeration change how far it
		/// runs.
		/// </summary>
		public IEnumerable<string> TableList()
		{
			for (var i = 1; i <= NumTables(); i++)
			{
				yield return TableInfo(i, 1);
			}
		}

        #endregion
	}
}
