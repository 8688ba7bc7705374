// Plain stand-in for the Crystal Reports runtime (CrystalDecisions.*): the types and members the CynoDor parts use.
// There is no report engine here: ReportDocument.Load loads nothing and says so, the viewer says so on screen.
using System;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.Windows.Forms;
using CrystalDecisions.CrystalReports.Engine;
using CrystalDecisions.Shared;

namespace CrystalDecisions.Shared
{
    public enum ConnectionInfoType { Unknown, CRQE, SQL, MetaData }
    public enum OpenReportMethod { OpenReportByDefault, OpenReportByTempCopy }
    public enum ReportObjectKind { FieldObject, TextObject, LineObject, BoxObject, SubreportObject, PictureObject }

    public class ConnectionInfo
    {
        public string ServerName { get; set; }
        public string DatabaseName { get; set; }
        public string UserID { get; set; }
        public string Password { get; set; }
        public ConnectionInfoType Type { get; set; }
    }

    public class TableLogOnInfo
    {
        public ConnectionInfo ConnectionInfo { get; set; } = new ConnectionInfo();
        public string TableName { get; set; }
    }

    public class TableLogOnInfos : List<TableLogOnInfo> { }
}

namespace CrystalDecisions.CrystalReports.Engine
{
    public class LoadSaveReportException : Exception
    {
        public LoadSaveReportException(string message) : base(message) { }
    }

    public class Table
    {
        public string Name { get; set; }
        public string Location { get; set; }
        public TableLogOnInfo LogOnInfo { get; } = new TableLogOnInfo();
        public void ApplyLogOnInfo(TableLogOnInfo info) => LogOnInfo.ConnectionInfo = info.ConnectionInfo;
        /// <summary>No engine: a table can't reach its data here.</summary>
        public bool TestConnectivity() => false;
    }

    public class Tables : List<Table> { }
    public class Database { public Tables Tables { get; } = new Tables(); }

    public class ReportObject
    {
        public string Name { get; set; }
        public ReportObjectKind Kind { get; protected set; }
    }

    public class SubreportObject : ReportObject
    {
        public SubreportObject() { Kind = ReportObjectKind.SubreportObject; }
        public string SubreportName { get; set; }
    }

    public class ReportObjects : List<ReportObject> { }
    public class ReportDefinition { public ReportObjects ReportObjects { get; } = new ReportObjects(); }

    /// <summary>A Crystal report file. Without the Crystal runtime Load loads nothing and throws saying so.</summary>
    public class ReportDocument : IDisposable
    {
        public string FileName { get; set; }
        public string FilePath => FileName;
        public bool IsLoaded => false;
        public Database Database { get; } = new Database();
        public ReportDefinition ReportDefinition { get; } = new ReportDefinition();

        public void Load(string filename) => Load(filename, OpenReportMethod.OpenReportByDefault);

        public void Load(string filename, OpenReportMethod method)
        {
            FileName = filename;
            throw new LoadSaveReportException("Crystal Reports ist hier nicht vorhanden: der Bericht \"" + filename + "\" wird nicht geladen.");
        }

        public void SetDataSource(DataSet dataSet) { }
        public void SetParameterValue(string name, object value) { }
        public ReportDocument OpenSubreport(string subreportName) => new ReportDocument { FileName = subreportName };
        public void Close() { }
        public void Dispose() { }
    }
}

namespace CrystalDecisions.Windows.Forms
{
    /// <summary>Report viewer: without the Crystal runtime it shows that no report can be shown.</summary>
    public class CrystalReportViewer : UserControl
    {
        private readonly Label _label = new Label { Dock = DockStyle.Fill, TextAlign = ContentAlignment.MiddleCenter };
        private object _reportSource;

        public CrystalReportViewer()
        {
            Controls.Add(_label);
            ShowSource();
        }

        public object ReportSource { get => _reportSource; set { _reportSource = value; ShowSource(); } }
        public TableLogOnInfos LogOnInfo { get; } = new TableLogOnInfos();
        public int ActiveViewIndex { get; set; }
        public bool DisplayGroupTree { get; set; }
        public bool ShowGroupTreeButton { get; set; }
        public string SelectionFormula { get; set; }
        public string ViewTimeSelectionFormula { get; set; }
        public void Zoom(int zoomLevel) { }

        private void ShowSource()
        {
            var name = (_reportSource as ReportDocument)?.FileName ?? _reportSource as string;
            _label.Text = "Crystal Reports ist hier nicht vorhanden" + (string.IsNullOrEmpty(name) ? "." : ": " + name);
        }
    }
}
