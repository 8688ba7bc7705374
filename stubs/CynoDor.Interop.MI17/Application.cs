// Stand-in for the MapInfo Pro automation server (ProgId MapInfo.Application.x64 / class MapInfo.Application). No COM
// here: Microsoft.VisualBasic's CreateObject finds this class by its ProgId or full name, and each instance attaches
// to the one stand-in MapInfo that Start() set running (as GetObject attaches to a running MapInfo Pro). Do and Eval
// record the MapBasic sent; Eval answers only from values a caller set; tables, fields, rows and MapBasic
// applications are those a caller set.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.InteropServices;
using CynoDor.Interop.MI17;

namespace MapInfo
{
    [ComVisible(true)]
    [ProgId("MapInfo.Application.x64")]
    public class Application : MapInfoApplication
    {
        private static bool _running;

        /// <summary>What was sent to MapInfo, in order ("Do: ..." / "Eval: ...").</summary>
        public static List<string> Log { get; } = new List<string>();

        /// <summary>Answers for Eval, by expression (set by the caller).</summary>
        public static Dictionary<string, string> EvalValues { get; } = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);

        /// <summary>Open tables for MIMapGen.GetTable, by name (set by the caller).</summary>
        public static Dictionary<string, StandInTable> Tables { get; } = new Dictionary<string, StandInTable>(StringComparer.OrdinalIgnoreCase);

        /// <summary>Running MapBasic applications (set by the caller).</summary>
        public static StandInMBApplications Applications { get; } = new StandInMBApplications();

        public static string AppName { get; set; }
        public static string AppVersion { get; set; }
        public static string AppFullName { get; set; }

        /// <summary>Sets the stand-in MapInfo running with nothing recorded or set.</summary>
        public static void Start()
        {
            Log.Clear(); EvalValues.Clear(); Tables.Clear(); Applications.Items.Clear(); AppVisible = false;
            _running = true;
        }

        public static void Stop() => _running = false;

        public Application()
        {
            if (!_running) throw new COMException("Cannot create ActiveX component.");
        }

        public int LastErrorCode { get; private set; }
        public string LastErrorMessage { get; private set; }
        public string Name => AppName;
        public string Version => AppVersion;
        public string FullName => AppFullName;
        public object MBApplications => Applications;
        public object MIMapGen => new StandInMapGen();
        /// <summary>Whether MapInfo's main window shows (one stand-in MapInfo: shared by every instance).</summary>
        public bool Visible { get => AppVisible; set => AppVisible = value; }
        public static bool AppVisible { get; set; }

        public void Do(string command)
        {
            Log.Add("Do: " + command);
        }

        public string Eval(string expression)
        {
            Log.Add("Eval: " + expression);
            if (EvalValues.TryGetValue(expression, out var value)) return value;
            LastErrorCode = 0;
            LastErrorMessage = "No value set for expression: " + expression;
            throw new COMException(LastErrorMessage);
        }
    }

    public class StandInMBApplications : DMBApplications
    {
        public List<StandInMBApplication> Items { get; } = new List<StandInMBApplication>();
        public int Count => Items.Count;
        public DMapBasicApplication Item(object index) =>
            index is string name
                ? Items.FirstOrDefault(a => string.Equals(System.IO.Path.GetFileNameWithoutExtension(a.FullName), name, StringComparison.OrdinalIgnoreCase))
                : Items[Convert.ToInt32(index) - 1];
        public IEnumerator GetEnumerator() => Items.GetEnumerator();
    }

    public class StandInMBApplication : DMapBasicApplication, DMBGlobals
    {
        public string FullName { get; set; }
        /// <summary>The application's MapBasic globals, by name.</summary>
        public Dictionary<string, StandInMBGlobal> Globals { get; } = new Dictionary<string, StandInMBGlobal>(StringComparer.OrdinalIgnoreCase);
        public object MBGlobals => this;
        public DMBGlobal Item(object index) => Globals.TryGetValue(Convert.ToString(index), out var g) ? g : null;
    }

    public class StandInMBGlobal : DMBGlobal
    {
        public string Value { get; set; }
    }

    internal class StandInMapGen : DMIMapGen
    {
        public object GetTable(string name) => Application.Tables.TryGetValue(name, out var t) ? t : throw new COMException("Table " + name + " is not open.");
    }

    public class StandInTable : DMITable, DMIFields, DMIRows
    {
        public List<StandInField> FieldList { get; } = new List<StandInField>();
        /// <summary>Row values by field name.</summary>
        public List<Dictionary<string, string>> RowList { get; } = new List<Dictionary<string, string>>();
        public object Fields => this;
        public object Rows => this;
        int DMIFields.Count => FieldList.Count;
        object DMIFields.Item(object index) => FieldList[Convert.ToInt32(index)];
        int DMIRows.Count => RowList.Count;
        object DMIRows.Item(object index) => new StandInRow(RowList[Convert.ToInt32(index)]);
    }

    public class StandInField : DMIField
    {
        public string Name { get; set; }
        public short Type { get; set; }
        public double Width { get; set; }
    }

    internal class StandInRow : DMIRow
    {
        private readonly Dictionary<string, string> _values;
        public StandInRow(Dictionary<string, string> values) { _values = values; }
        public string Value(object column) => _values[Convert.ToString(column)];
    }
}
