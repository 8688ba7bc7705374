// Stand-in for the namespaces Infragistics.Win.Printing and Infragistics.Win.UltraWinToolbars (Infragistics NetAdvantage
// for WinForms): print document with footer, print preview dialog on WinForms' PrintPreviewControl with its tools in a
// ToolStrip, the toolbars manager the dialog's tools are reached through; only the members the CynoDor parts use.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Printing;
using System.Windows.Forms;
using Infragistics.Win.UltraWinToolbars;

namespace Infragistics.Win.Printing
{
    /// <summary>Header or footer of a printed page; "[Page #]" and "[Date Printed]" are filled in.</summary>
    public class HeaderFooter
    {
        public Border3DSide BorderSides { get; set; }
        public UIElementBorderStyle BorderStyle { get; set; }
        public Margins Margins { get; set; } = new Margins(0, 0, 0, 0);
        public string TextLeft { get; set; }
        public string TextCenter { get; set; }
        public string TextRight { get; set; }
        public int Height { get; set; } = 20;

        internal void Draw(Graphics g, Rectangle area, int page, Font font)
        {
            string Fill(string s) => s?.Replace("[Page #]", page.ToString()).Replace("[Date Printed]", DateTime.Now.ToShortDateString());
            var rect = new Rectangle(area.Left + Margins.Left, area.Top, area.Width - Margins.Left - Margins.Right, area.Height);
            if (BorderStyle != UIElementBorderStyle.None && (BorderSides & Border3DSide.Top) != 0) g.DrawLine(Pens.Black, rect.Left, rect.Top, rect.Right, rect.Top);
            using (var sf = new StringFormat { LineAlignment = StringAlignment.Center })
            {
                if (TextLeft != null) { sf.Alignment = StringAlignment.Near; g.DrawString(Fill(TextLeft), font, Brushes.Black, rect, sf); }
                if (TextCenter != null) { sf.Alignment = StringAlignment.Center; g.DrawString(Fill(TextCenter), font, Brushes.Black, rect, sf); }
                if (TextRight != null) { sf.Alignment = StringAlignment.Far; g.DrawString(Fill(TextRight), font, Brushes.Black, rect, sf); }
            }
        }
    }

    public class UltraPrintDocument : PrintDocument
    {
        private int _page;

        public UltraPrintDocument() { }
        public UltraPrintDocument(IContainer container) { container?.Add(this); }

        public HeaderFooter Header { get; } = new HeaderFooter { Height = 0 };
        public HeaderFooter Footer { get; } = new HeaderFooter();
        public int CurrentPageNumber => _page;

        protected override void OnBeginPrint(PrintEventArgs e) { _page = 0; base.OnBeginPrint(e); }

        protected override void OnPrintPage(PrintPageEventArgs e)
        {
            _page++;
            base.OnPrintPage(e);
            var b = e.MarginBounds;
            using (var font = new Font(FontFamily.GenericSansSerif, 8f))
            {
                if (Header.Height > 0) Header.Draw(e.Graphics, new Rectangle(b.Left, b.Top - Header.Height, b.Width, Header.Height), _page, font);
                if (Footer.Height > 0) Footer.Draw(e.Graphics, new Rectangle(b.Left, b.Bottom, b.Width, Footer.Height), _page, font);
            }
        }
    }

    public class PageSetupDialogDisplayingEventArgs : CancelEventArgs
    {
        public PageSetupDialogDisplayingEventArgs(PageSetupDialog dialog) { Dialog = dialog; }
        public PageSetupDialog Dialog { get; }
    }

    /// <summary>Print preview window: the document's pages with print, page setup, zoom and paging tools.</summary>
    public class UltraPrintPreviewDialog : Form
    {
        private readonly PrintPreviewControl _preview = new PrintPreviewControl { Dock = DockStyle.Fill };
        private readonly UltraToolbarsDockArea _dockArea;
        private readonly StatusStrip _status = new StatusStrip();

        public event EventHandler<PageSetupDialogDisplayingEventArgs> PageSetupDialogDisplaying;

        public UltraPrintPreviewDialog()
        {
            var manager = new UltraToolbarsManager();
            _dockArea = new UltraToolbarsDockArea(manager) { Dock = DockStyle.Top };
            var tools = new (string key, string caption, Action action)[]
            {
                ("File", "&File", null), ("Print", "Print", PrintDocument), ("Page Setup", "Page Setup", PageSetup),
                ("Exit", "Exit", Close), ("ClosePreview", "&Close", Close), ("View", "&View", null), ("Thumbnails", "Thumbnails", null),
                ("Zoom In", "Zoom In", () => Zoom(1.25)), ("Zoom Out", "Zoom Out", () => Zoom(0.8)),
                ("Zoom In Tool", "Zoom In", () => Zoom(1.25)), ("Zoom Out Tool", "Zoom Out", () => Zoom(0.8)),
                ("Whole Page", "Whole Page", () => _preview.AutoZoom = true), ("Page Width", "Page Width", PageWidth),
                ("Margin Width", "Margin Width", PageWidth), ("Zoom Increments", "Zoom Increments", null),
                ("First Page", "First Page", () => _preview.StartPage = 0), ("Previous Page", "Previous Page", () => Page(-1)),
                ("Current Page", "Current Page", null), ("Next Page", "Next Page", () => Page(1)),
                ("Last Page", "Last Page", () => _preview.StartPage = int.MaxValue), ("Go To", "Go To", null),
                ("Continuous", "Continuous", () => _preview.Rows = 2), ("Page Layout", "Page Layout", () => _preview.Rows = 1),
                ("Tools", "&Tools", null), ("Hand Tool", "Hand Tool", null), ("Snapshot Tool", "Snapshot Tool", null),
                ("Dynamic Zoom Tool", "Dynamic Zoom Tool", null), ("Reduce Page Thumbnails", "Reduce Page Thumbnails", null),
                ("Enlarge Page Thumbnails", "Enlarge Page Thumbnails", null), ("Previous View", "Previous View", null), ("Next View", "Next View", null),
            };
            foreach (var t in tools) manager.Tools.Add(new ButtonTool(t.key, t.caption, t.action));
            foreach (var t in manager.Tools) _dockArea.Items.Add(t.Item);
            Size = new Size(800, 600);
            StartPosition = FormStartPosition.CenterParent;
            Controls.Add(_preview);
            Controls.Add(_status);
            Controls.Add(_dockArea);
        }

        public PrintDocument Document { get => _preview.Document; set => _preview.Document = value; }
        public bool StatusBarVisible { get => _status.Visible; set => _status.Visible = value; }
        public bool ThumbnailAreaVisible { get; set; }
        public bool UseAntiAlias { get => _preview.UseAntiAlias; set => _preview.UseAntiAlias = value; }
        public PrintPreviewControl PreviewControl => _preview;

        private void Zoom(double factor) { _preview.AutoZoom = false; _preview.Zoom *= factor; }
        private void Page(int step) => _preview.StartPage = Math.Max(0, _preview.StartPage + step);

        private void PageWidth()
        {
            if (Document == null) return;
            _preview.Zoom = (double)(_preview.ClientSize.Width - 20) / Math.Max(1, Document.DefaultPageSettings.Bounds.Width);
        }

        private void PrintDocument()
        {
            if (Document == null) return;
            using (var dlg = new PrintDialog { Document = Document, UseEXDialog = true })
                if (dlg.ShowDialog(this) == DialogResult.OK) Document.Print();
        }

        private void PageSetup()
        {
            if (Document == null) return;
            using (var dlg = new PageSetupDialog { Document = Document })
            {
                var e = new PageSetupDialogDisplayingEventArgs(dlg);
                PageSetupDialogDisplaying?.Invoke(this, e);
                if (!e.Cancel && dlg.ShowDialog(this) == DialogResult.OK) _preview.InvalidatePreview();
            }
        }
    }
}

namespace Infragistics.Win.UltraWinToolbars
{
    /// <summary>Properties a tool shares wherever it is shown; they are put on its ToolStrip item.</summary>
    public class SharedProps
    {
        private readonly ToolStripItem _item;
        internal SharedProps(ToolStripItem item) { _item = item; }
        public string Caption { get => _item.Text; set => _item.Text = value; }
        public string ToolTipText { get => _item.ToolTipText; set => _item.ToolTipText = value; }
        public string StatusText { get; set; }
        public bool Visible { get => _item.Available; set => _item.Available = value; }
        public bool Enabled { get => _item.Enabled; set => _item.Enabled = value; }
    }

    public abstract class ToolBase
    {
        protected ToolBase(string key, ToolStripItem item) { Key = key; Item = item; SharedProps = new SharedProps(item); }
        public string Key { get; }
        public SharedProps SharedProps { get; }
        internal ToolStripItem Item { get; }
    }

    public class ButtonTool : ToolBase
    {
        public ButtonTool(string key) : this(key, key, null) { }
        internal ButtonTool(string key, string caption, Action action) : base(key, new ToolStripButton(caption))
        {
            if (action == null) Item.Enabled = false;
            else Item.Click += (s, e) => action();
        }
    }

    public class ToolsCollection : IEnumerable<ToolBase>
    {
        private readonly List<ToolBase> _tools = new List<ToolBase>();
        public void Add(ToolBase tool) => _tools.Add(tool);
        public int Count => _tools.Count;
        public bool Exists(string key) => _tools.Exists(t => t.Key == key);
        public ToolBase this[string key] => _tools.Find(t => t.Key == key) ?? throw new KeyNotFoundException(key);
        public ToolBase this[int index] => _tools[index];
        public IEnumerator<ToolBase> GetEnumerator() => _tools.GetEnumerator();
        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator() => GetEnumerator();
    }

    public class UltraToolbarsManager : Component
    {
        public UltraToolbarsManager() { }
        public UltraToolbarsManager(IContainer container) { container?.Add(this); }
        public ToolsCollection Tools { get; } = new ToolsCollection();
        public bool ShowQuickCustomizeButton { get; set; } = true;
    }

    /// <summary>The strip along a form edge that shows a manager's tools.</summary>
    public class UltraToolbarsDockArea : ToolStrip
    {
        public UltraToolbarsDockArea(UltraToolbarsManager manager) { ToolbarsManager = manager; }
        public UltraToolbarsManager ToolbarsManager { get; }
    }
}
