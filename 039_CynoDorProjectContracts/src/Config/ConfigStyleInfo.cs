/*
 * Turns a style row into a font, a text colour and a target (label, editor or both) for display.
 * Reading Style calls GetFontStyle, which combines GetFont and GetColor with the Label and Editor
 * flags. Missing columns fall back to the system dialog font and the window text colour.
 */
using System;
using System.Data;
using System.Drawing;

namespace CynoDor.Project.Contracts.Config
{
    public class ConfigStyleInfo : ConfigInfoBase
    {
	    public ConfigStyleInfo(DataRow cfgRow) : base(cfgRow)
	    {
	    }

	    /// <summary>
	    /// Builds a fresh DeveloperFontStyle, including a new Font, on every read.
	    /// </summary>
	    public DeveloperFontStyle Style => GetFontStyle();

	    private DeveloperFontStyle GetFontStyle()
        {
            DeveloperFontStyle fs = new DeveloperFontStyle { Font = GetFont(), ForeColor = GetColor() };
            var l = GetBoolValue("Label");
            var e = GetBoolValue("Editor");
            // Both flags set gives All (3). Only Editor gives Editor (1). Only Label, or neither
            // flag, leaves Typ as Label (0), the enum's default.
            if(l && e) fs.Typ = DeveloperFontStyleType.All;
            else
            {
                if(l) fs.Typ = DeveloperFontStyleType.Label;
                if(e) fs.Typ = DeveloperFontStyleType.Editor;
            }
            return fs;
        }
        private Font GetFont()
        {
            // The dialog font supplies the defaults; Convert.ToByte rounds its size, so a size of
            // 8.25 becomes 8.
            var _backupFont = SystemFonts.DialogFont;
            byte _style = Convert.ToByte(_backupFont.Style);
            byte _size = Convert.ToByte(_backupFont.Size);
            FontFamily _family = _backupFont.FontFamily;

            if (!Row.IsNull("FontFamily")) _family = new FontFamily(GetStringValue("FontFamily", true));
            if (!Row.IsNull("FontSize"))
            {
                _size = GetByteValue("FontSize");
                // A stored size of 0 would make no usable font, so it falls back to the dialog
                // font's size.
                if (_size == 0) _size = Convert.ToByte(_backupFont.Size);
            }
            if (GetBoolValue("FontBold")) _style += Convert.ToByte(FontStyle.Bold);
            if (GetBoolValue("FontItalic")) _style += Convert.ToByte(FontStyle.Italic);
            if (GetBoolValue("FontUnderline")) _style += Convert.ToByte(FontStyle.Underline);
            _backupFont = new Font(_family, _size, (FontStyle)_style, GraphicsUnit.Point);
            return _backupFont;
        }
        private Color GetColor()
        {
            // Only when all three colour columns are null is WindowText used; otherwise each part
            // is read, and Color.FromArgb throws for any part outside 0 to 255.
            if (Row.IsNull("ColorRed") && Row.IsNull("ColorGreen") && Row.IsNull("ColorBlue")) return SystemColors.WindowText;
            int R = Convert.ToInt32(GetLongValue("ColorRed"));
            int G = Convert.ToInt32(GetLongValue("ColorGreen"));
            int B = Convert.ToInt32(GetLongValue("ColorBlue"));
            return Color.FromArgb(R, G, B);
        }

        public enum DeveloperFontStyleType : byte
        {
            Label = 0,
            Editor = 1,
            All = 3
        }
        public class DeveloperFontStyle
        {
            public Font Font;
            public Color ForeColor;
            public DeveloperFontStyleType Typ;
        }
    }
}
