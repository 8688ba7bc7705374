// Stand-in for the namespace Infragistics.Win.Misc (Infragistics NetAdvantage for WinForms): button, drop-down button and
// popup container, built on WinForms' Button and ToolStripDropDown; only the members the CynoDor parts use.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace Infragistics.Win.Misc
{
    public class UltraButton : System.Windows.Forms.Button
    {
        // the record card (025/027)
        public Color BackColorInternal { get => BackColor; set => BackColor = value; }
        public bool ShowOutline { get; set; } = true;
        private Appearance _appearance = new Appearance();
        private Size _imageSize = Size.Empty;

        public UltraButton() { _appearance.Changed += AppearanceChanged; }

        public Appearance Appearance
        {
            get => _appearance;
            set
            {
                if (_appearance != null) _appearance.Changed -= AppearanceChanged;
                _appearance = value ?? new Appearance();
                _appearance.Changed += AppearanceChanged;
                ApplyAppearance();
            }
        }

        public new ImageList ImageList { get; set; }
        public DefaultableBoolean UseOsThemes { get; set; }
        public bool ShowFocusRect { get; set; } = true;
        public Color ImageTransparentColor { get; set; }
        /// <summary>Space around the content, in pixels (width left/right, height top/bottom).</summary>
        public new Size Padding
        {
            get => new Size(base.Padding.Left, base.Padding.Top);
            set => base.Padding = new System.Windows.Forms.Padding(value.Width, value.Height, value.Width, value.Height);
        }
        /// <summary>Size the image is drawn in; empty keeps the image's own size.</summary>
        public Size ImageSize { get => _imageSize; set { _imageSize = value; ApplyAppearance(); } }

        protected override bool ShowFocusCues => ShowFocusRect && base.ShowFocusCues;

        private void AppearanceChanged(object sender, EventArgs e) => ApplyAppearance();

        private void ApplyAppearance()
        {
            var img = _appearance.GetImage(ImageList);
            if (img != null && !_imageSize.IsEmpty && img.Size != _imageSize) img = new Bitmap(img, _imageSize);
            base.Image = img;
            if (img != null) ImageAlign = string.IsNullOrEmpty(Text) ? ContentAlignment.MiddleCenter : ContentAlignment.MiddleLeft;
            if (!_appearance.BackColor.IsEmpty && _appearance.BackColor != Color.Transparent) BackColor = _appearance.BackColor;
            if (!_appearance.ForeColor.IsEmpty) ForeColor = _appearance.ForeColor;
            if (_appearance.TextHAlign != HAlign.Default) TextAlign = Appearance.ToContentAlignment(_appearance.TextHAlign);
        }
    }

    /// <summary>A button that opens its PopupItem (an UltraPopupControlContainer) below itself when clicked.</summary>
    public class UltraDropDownButton : UltraButton
    {
        public object PopupItem { get; set; }

        protected override void OnClick(EventArgs e)
        {
            if (PopupItem is UltraPopupControlContainer container) container.Show(this);
            else base.OnClick(e);
        }
    }

    /// <summary>Shows a control (PopupControl) in a drop-down window.</summary>
    public class UltraPopupControlContainer : Component
    {
        private static readonly Dictionary<Control, UltraPopupControlContainer> Shown = new Dictionary<Control, UltraPopupControlContainer>();
        private ToolStripDropDown _dropDown;

        public UltraPopupControlContainer() { }
        public UltraPopupControlContainer(IContainer container) { container?.Add(this); }

        public Control PopupControl { get; set; }
        public bool IsDisplayed => _dropDown != null && _dropDown.Visible;

        public void Show(Control owner)
        {
            if (PopupControl == null) return;
            Close();
            PopupControl.Visible = true;
            _dropDown = new ToolStripDropDown { Padding = System.Windows.Forms.Padding.Empty };
            _dropDown.Items.Add(new ToolStripControlHost(PopupControl) { Margin = System.Windows.Forms.Padding.Empty, AutoSize = false, Size = PopupControl.Size });
            _dropDown.Closed += (s, e) => Shown.Remove(PopupControl);
            Shown[PopupControl] = this;
            _dropDown.Show(owner, new Point(0, owner.Height));
        }

        public void Close()
        {
            if (_dropDown == null) return;
            var dd = _dropDown;
            _dropDown = null;
            dd.Close();
            if (PopupControl != null) Shown.Remove(PopupControl);
        }

        /// <summary>The container that currently shows the control, or Nothing.</summary>
        public static UltraPopupControlContainer FromControl(Control control)
        {
            return control != null && Shown.TryGetValue(control, out var c) ? c : null;
        }
    }
}
