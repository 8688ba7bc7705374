// Stand-in for the namespaces Infragistics.Win.UltraWinTabControl and Infragistics.Win.UltraWinToolTip (Infragistics
// NetAdvantage for WinForms): a tab control (WinForms tab strip over page panels) and a tool tip manager over WinForms'
// ToolTip; only the members the CynoDor parts use.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace Infragistics.Win.UltraWinTabControl
{
    public enum ViewStyle { Default, Standard, Office2003, VisualStudio2005, Office2007, Office2000, XP }

    /// <summary>The panel that holds one tab's controls.</summary>
    public class UltraTabPageControl : Panel
    {
        public UltraTab Tab { get; internal set; }
    }

    /// <summary>Controls shown on every tab.</summary>
    public class UltraTabSharedControlsPage : UltraTabPageControl { }

    public class UltraTab
    {
        // the record card (025/027)
        public UltraTabControl TabControl => Owner;
        private string _text;
        internal UltraTabControl Owner;
        internal readonly TabPage Header = new TabPage();

        public UltraTab() { TabPage = new UltraTabPageControl { Tab = this, Dock = DockStyle.Fill, Visible = false }; }
        public UltraTab(string key, string text) : this() { Key = key; Text = text; }

        public string Key { get; set; }
        public string Text { get => _text; set { _text = value; Header.Text = value; } }
        public object Tag { get; set; }
        public bool Visible { get; set; } = true;
        public UltraTabPageControl TabPage { get; set; }
        public int Index => Owner?.Tabs.IndexOf(this) ?? -1;
        public bool Selected
        {
            get => Owner != null && Owner.SelectedTab == this;
            set { if (value && Owner != null) Owner.SelectedTab = this; }
        }
    }

    public class ActiveTabChangedEventArgs : EventArgs
    {
        public ActiveTabChangedEventArgs(UltraTab tab, UltraTab previousActiveTab) { Tab = tab; PreviousActiveTab = previousActiveTab; }
        public UltraTab Tab { get; }
        public UltraTab PreviousActiveTab { get; }
    }

    public class UltraTabsCollection : IEnumerable
    {
        private readonly UltraTabControl _owner;
        private readonly List<UltraTab> _tabs = new List<UltraTab>();
        internal UltraTabsCollection(UltraTabControl owner) { _owner = owner; }

        public int Count => _tabs.Count;
        public UltraTab this[int index] => _tabs[index];
        public UltraTab this[string key] => _tabs.Find(t => t.Key == key) ?? throw new KeyNotFoundException(key);
        public bool Exists(string key) => _tabs.Exists(t => t.Key == key);
        public int IndexOf(UltraTab tab) => _tabs.IndexOf(tab);
        public UltraTab Add(string key) => Add(key, key);
        public UltraTab Add(string key, string text) { var t = new UltraTab(key, text); Add(t); return t; }

        public void Add(UltraTab tab)
        {
            _tabs.Add(tab);
            _owner.Attach(tab);
        }

        public void Remove(UltraTab tab) { if (_tabs.Remove(tab)) _owner.Detach(tab); }
        public void Clear() { foreach (var t in _tabs.ToArray()) Remove(t); }

        public TabEnumerator GetEnumerator() => new TabEnumerator(_tabs);
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();

        public class TabEnumerator : IEnumerator
        {
            private readonly List<UltraTab> _list;
            private int _pos = -1;
            internal TabEnumerator(List<UltraTab> list) { _list = list; }
            public UltraTab Current => _list[_pos];
            object IEnumerator.Current => Current;
            public bool MoveNext() => ++_pos < _list.Count;
            public void Reset() => _pos = -1;
        }
    }

    /// <summary>Tabs along the top; the selected tab's page (and the shared page) fill the rest.</summary>
    public class UltraTabControl : Panel, ISupportInitialize
    {
        private readonly TabControl _strip = new TabControl { Dock = DockStyle.Top, Height = 22 };
        private UltraTab _selected;
        private UltraTabSharedControlsPage _shared;

        public event EventHandler<ActiveTabChangedEventArgs> ActiveTabChanged;

        public UltraTabControl()
        {
            Tabs = new UltraTabsCollection(this);
            Controls.Add(_strip);
            _strip.SelectedIndexChanged += (s, e) =>
            {
                var ndx = _strip.SelectedIndex;
                SelectedTab = ndx < 0 ? null : FindByHeader(_strip.TabPages[ndx]);
            };
        }

        public UltraTabsCollection Tabs { get; }
        public ViewStyle ViewStyle { get; set; }
        public DefaultableBoolean ShowTabListButton { get; set; }
        public Color BackColorInternal { get => BackColor; set => BackColor = value; }

        public UltraTabSharedControlsPage SharedControlsPage
        {
            get => _shared;
            set { _shared = value; if (value != null) { value.Dock = DockStyle.Fill; if (!Controls.Contains(value)) Controls.Add(value); value.SendToBack(); } }
        }

        public UltraTab ActiveTab { get => SelectedTab; set => SelectedTab = value; }

        public UltraTab SelectedTab
        {
            get => _selected;
            set
            {
                if (value == _selected) return;
                var previous = _selected;
                if (previous?.TabPage != null) previous.TabPage.Visible = false;
                _selected = value;
                if (value != null)
                {
                    value.TabPage.Visible = true;
                    value.TabPage.BringToFront();
                    if (_strip.SelectedTab != value.Header) _strip.SelectedTab = value.Header;
                }
                // the first tab added is shown without becoming the active tab (no ActiveTabChanged)
                if (previous != null) ActiveTabChanged?.Invoke(this, new ActiveTabChangedEventArgs(value, previous));
            }
        }

        private UltraTab FindByHeader(TabPage header)
        {
            foreach (UltraTab t in Tabs) if (t.Header == header) return t;
            return null;
        }

        internal void Attach(UltraTab tab)
        {
            tab.Owner = this;
            tab.TabPage.Tab = tab;
            tab.TabPage.Dock = DockStyle.Fill;
            if (!Controls.Contains(tab.TabPage)) Controls.Add(tab.TabPage);
            _strip.TabPages.Add(tab.Header);
            if (_selected == null) SelectedTab = tab;
        }

        internal void Detach(UltraTab tab)
        {
            _strip.TabPages.Remove(tab.Header);
            Controls.Remove(tab.TabPage);
            if (_selected == tab) SelectedTab = Tabs.Count > 0 ? Tabs[0] : null;
        }

        public void BeginInit() { }
        public void EndInit() { }
    }
}

namespace Infragistics.Win
{
    public enum ToolTipImage { Default, None, Info, Warning, Error, Custom }
}

namespace Infragistics.Win.UltraWinToolTip
{
    public class UltraToolTipInfo
    {
        public UltraToolTipInfo() { }
        public UltraToolTipInfo(string toolTipText, ToolTipImage toolTipImage, string toolTipTitle, DefaultableBoolean enabled)
        {
            ToolTipText = toolTipText; ToolTipImage = toolTipImage; ToolTipTitle = toolTipTitle; Enabled = enabled;
        }
        public string ToolTipText { get; set; }
        public string ToolTipTitle { get; set; }
        public ToolTipImage ToolTipImage { get; set; }
        public DefaultableBoolean Enabled { get; set; }
    }

    /// <summary>Shows the tool tips set for controls.</summary>
    public class UltraToolTipManager : Component
    {
        private readonly ToolTip _toolTip = new ToolTip();
        private readonly Dictionary<Control, UltraToolTipInfo> _infos = new Dictionary<Control, UltraToolTipInfo>();

        public UltraToolTipManager() { }
        public UltraToolTipManager(IContainer container) { container?.Add(this); }

        public Control ContainingControl { get; set; }

        public UltraToolTipInfo GetUltraToolTip(Control control)
        {
            if (!_infos.TryGetValue(control, out var info)) _infos[control] = info = new UltraToolTipInfo();
            return info;
        }

        public void SetUltraToolTip(Control control, UltraToolTipInfo info)
        {
            _infos[control] = info;
            _toolTip.SetToolTip(control, info == null || info.Enabled == DefaultableBoolean.False ? null : info.ToolTipText);
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing) _toolTip.Dispose();
            base.Dispose(disposing);
        }
    }
}
