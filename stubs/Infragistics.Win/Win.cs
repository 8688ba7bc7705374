// Stand-in for the namespace Infragistics.Win (Infragistics NetAdvantage for WinForms): appearance objects, shared
// enums and the UI element hit test; only the members the CynoDor parts use.
using System;
using System.Drawing;
using System.Windows.Forms;
using Infragistics.Shared;

namespace Infragistics.Win
{
    public enum DefaultableBoolean { Default, True, False }
    public enum HAlign { Default, Left, Center, Right }
    public enum VAlign { Default, Top, Middle, Bottom }
    public enum Alpha { Default, Opaque, Transparent, UseAlphaLevel }
    public enum GradientStyle { Default, None, Vertical, Horizontal }
    public enum BackHatchStyle { Default, None }
    public enum ImageBackgroundStyle { Default, Centered, Stretched, Tiled }
    public enum UIElementBorderStyle { Default, None, Solid, Dotted, Dashed, Inset, Raised, Etched }
    public enum HeaderStyle { Default, Standard, WindowsXPCommand, XPThemed }

    /// <summary>Colours, alignment and image of a control part. Image is an Image or an index into the owner's image list.</summary>
    public class Appearance
    {
        private Color _backColor = Color.Empty, _foreColor = Color.Empty;
        private object _image;
        private HAlign _textHAlign;
        /// <summary>Raised when a property that a control shows changes, so the control applies it.</summary>
        public event EventHandler Changed;

        public Color BackColor { get => _backColor; set { _backColor = value; OnChanged(); } }
        public Color ForeColor { get => _foreColor; set { _foreColor = value; OnChanged(); } }
        public object Image { get => _image; set { _image = value; OnChanged(); } }
        public HAlign TextHAlign { get => _textHAlign; set { _textHAlign = value; OnChanged(); } }
        public FontData FontData { get; } = new FontData();
        public Alpha ThemedElementAlpha { get; set; }
        public Color BorderColor { get; set; }
        public Color BorderColor3DBase { get; set; }
        public Color BackColor2 { get; set; }
        public Color BackColorDisabled { get; set; }
        public Color BackColorDisabled2 { get; set; }
        public Color ForeColorDisabled { get; set; }
        public Cursor Cursor { get; set; }
        public Alpha BackColorAlpha { get; set; }
        public Alpha BorderAlpha { get; set; }
        public Alpha ForegroundAlpha { get; set; }
        public Alpha ImageBackgroundAlpha { get; set; }
        public GradientStyle BackGradientStyle { get; set; }
        public BackHatchStyle BackHatchStyle { get; set; }
        public ImageBackgroundStyle ImageBackgroundStyle { get; set; }
        public HAlign ImageHAlign { get; set; }
        public VAlign ImageVAlign { get; set; }

        public Appearance Clone()
        {
            var copy = (Appearance)MemberwiseClone();
            copy.Changed = null;
            return copy;
        }

        private void OnChanged() => Changed?.Invoke(this, EventArgs.Empty);

        /// <summary>The image to draw: an Image as is, an index through the given list, else none.</summary>
        public Image GetImage(ImageList list)
        {
            if (_image is Image img) return img;
            if (_image is IConvertible && list != null)
            {
                int ndx = Convert.ToInt32(_image);
                if (ndx >= 0 && ndx < list.Images.Count) return list.Images[ndx];
            }
            return null;
        }

        public static ContentAlignment ToContentAlignment(HAlign align)
        {
            switch (align)
            {
                case HAlign.Left: return ContentAlignment.MiddleLeft;
                case HAlign.Right: return ContentAlignment.MiddleRight;
                default: return ContentAlignment.MiddleCenter;
            }
        }
    }

    /// <summary>A part of a control under a point: the selectable item there and the objects it belongs to.</summary>
    /// <summary>Font settings of an appearance (the record card's styles).</summary>
    public class FontData
    {
        public DefaultableBoolean Bold { get; set; }
        public DefaultableBoolean Italic { get; set; }
        public DefaultableBoolean Underline { get; set; }
        public DefaultableBoolean Strikeout { get; set; }
        public string Name { get; set; }
        public float SizeInPoints { get; set; }
    }

    public class AppearanceBase : Appearance { }

    /// <summary>UI elements of an editor (what a creation filter sees of it).</summary>
    public class EditorWithTextUIElement : UIElement { public EditorWithTextUIElement() : base((ISelectableItem)null) { } }
    public class EditorWithComboUIElement : UIElement { public EditorWithComboUIElement() : base((ISelectableItem)null) { } }
    public class DropDownButtonUIElement : UIElement { public DropDownButtonUIElement() : base((ISelectableItem)null) { } }

    public class UIElement
    {
        // the record card (025/027)
        public System.Collections.Generic.List<UIElement> ChildElements { get; } = new System.Collections.Generic.List<UIElement>();
        public Rectangle Rect { get; set; }
        public Rectangle RectInsideBorders => Rect;
        public UIElement GetDescendant(Type type) { foreach (var c in ChildElements) { if (type.IsInstanceOfType(c)) return c; var d = c.GetDescendant(type); if (d != null) return d; } return null; }
        private readonly Func<Point, UIElement> _hitTest;
        private readonly object[] _context;

        public UIElement(ISelectableItem selectableItem, params object[] context)
        {
            SelectableItem = selectableItem;
            _context = context ?? new object[0];
        }

        public UIElement(Func<Point, UIElement> hitTest) : this((ISelectableItem)null) { _hitTest = hitTest; }

        public ISelectableItem SelectableItem { get; }
        /// <summary>The element this one lies in.</summary>
        public UIElement Parent { get; set; }

        /// <summary>The nearest element around this one of the given type.</summary>
        public UIElement GetAncestor(Type type)
        {
            for (var p = Parent; p != null; p = p.Parent) if (type.IsInstanceOfType(p)) return p;
            return null;
        }

        /// <summary>The element at a point in the control's coordinates, or Nothing.</summary>
        public UIElement ElementFromPoint(Point point) => _hitTest?.Invoke(point);

        public object GetContext(Type type)
        {
            foreach (var c in _context)
                if (c != null && type.IsInstanceOfType(c)) return c;
            if (SelectableItem != null && type.IsInstanceOfType(SelectableItem)) return SelectableItem;
            return null;
        }
    }
}

namespace Infragistics.Win.UltraWinMaskedEdit
{
    public enum MaskMode { Raw, IncludeLiterals, IncludePromptChars, IncludeBoth, IncludeLiteralsWithPadding }
}
