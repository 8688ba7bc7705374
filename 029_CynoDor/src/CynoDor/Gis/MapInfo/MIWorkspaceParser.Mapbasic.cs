/*
 * Holds the records that MIWorkspaceParser fills from the map text of a workspace: a Layer per
 * LAYER block, a Legend with its Range entries per SET LEGEND block, a Shade with its Shadepart
 * entries per SHADE line, and a TempColumn per ADD COLUMN command. Most properties keep raw text
 * tokens cut from those lines rather than typed values, so they carry the workspace's own wording.
 * Shade and Legend also collect the lines they were parsed from through AppendLine, so the source
 * text stays available next to the parsed fields. Layerdisplaytype records which display keyword a
 * layer or shade carries.
 */
using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using System.Text;
using CynoDor.Gis.MapInfo.Tools;
using CynoDor.Shared.Tools;

namespace CynoDor.Gis.MapInfo
{
    [ComVisible(false)]
    public partial class MIWorkspaceParser
    {
        /// <summary>
        /// One LAYER block as read by CreateLayer; each text field holds the token that followed
        /// its keyword in the workspace.
        /// </summary>
        public class Layer
        {
            /// <summary>
            /// Number taken from the last token of the LAYER line, or -1 when that token is not an
            /// integer; CreateShades uses it as a 1-based index into the ILayer list.
            /// </summary>
            private int _layerid;
            /// <summary>
            /// Not set in the constructor, so it stays off (the enum's zero value) for a block
            /// without a Display line; CreateShades treats off layers as shade candidates just like
            /// value layers.
            /// </summary>
            private Layerdisplaytype _display;
            /// <summary>
            /// Only filled for Display Global: the line after it, lowercased, with the leading
            /// keyword trimmed away.
            /// </summary>
            private string _globalstyle;
            private string _position;
            private string _font;
            private string _parallel;
            private string _follow;
            private string _auto;
            private string _overlap;
            private string _duplicates;
            private string _offset;
            private string _visibility;
            /// <summary>
            /// True when any line between Display and the label section starts with INFLECT; such
            /// layers are left out of shade matching.
            /// </summary>
            private bool _inflect;
            /// <summary>
            /// Text after SELECTABLE; CreateShades only pairs a layer with a shade when this reads
            /// off, so the empty default excludes the layer.
            /// </summary>
            private string _selectable;
            private string _transparency;
            private string _grayscale;

            /// <summary>
            /// Text fields start empty rather than null, so the shade filter can call ToLower and
            /// IsNullOrEmpty on them directly.
            /// </summary>
            public Layer()
            {
                globalstyle = string.Empty;
                position = string.Empty;
                font = string.Empty;
                parallel = string.Empty;
                follow = string.Empty;
                auto = string.Empty;
                overlap = string.Empty;
                duplicates = string.Empty;
                offset = string.Empty;
                visibility = string.Empty;
                inflect = false;
                selectable = string.Empty;
                transparency = string.Empty;
                grayscale = string.Empty;
            }

            public int layerid { get => _layerid; set => _layerid = value; }
            public Layerdisplaytype display { get => _display; set => _display = value; }
            public string globalstyle { get => _globalstyle; set => _globalstyle = value; }
            public string position { get => _position; set => _position = value; }
            public string font { get => _font; set => _font = value; }
            public string parallel { get => _parallel; set => _parallel = value; }
            public string follow { get => _follow; set => _follow = value; }
            public string auto { get => _auto; set => _auto = value; }
            public string overlap { get => _overlap; set => _overlap = value; }
            public string duplicates { get => _duplicates; set => _duplicates = value; }
            public string offset { get => _offset; set => _offset = value; }
            public string visibility { get => _visibility; set => _visibility = value; }
            public bool inflect { get => _inflect; set => _inflect = value; }
            public string selectable { get => _selectable; set => _selectable = value; }
            public string transparency { get => _transparency; set => _transparency = value; }
            public string grayscale { get => _grayscale; set => _grayscale = value; }
        }

        /// <summary>
        /// One SET LEGEND block, filled by CreateLegend from a fixed sequence of lines followed by
        /// one Range per legend entry.
        /// </summary>
        public class Legend
        {
            /// <summary>
            /// Kept as text: the second token of the line after SET LEGEND; CreateLegend parses it
            /// to an int only to look up the layer name.
            /// </summary>
            private string _layerid;
            /// <summary>
            /// layername is the ILayer name cut before its last opening parenthesis, while
            /// legendname keeps the full name.
            /// </summary>
            private string _layername;
            private string _legendname;
            private string _display;
            private string _shades;
            private string _symbols;
            private string _lines;
            private string _count;
            private string _title;
            private string _subtitle;
            private string _ascending;
            private string _rangesFont;
            /// <summary>
            /// Null until CreateLegend assigns it; the constructor creates no list.
            /// </summary>
            private List<Range> _ranges;
            private string _stylesize;
            private StringBuilder mText; //this holds each line from the workspace

            public Legend()
            {
                layerid = string.Empty;
                layername = string.Empty;
                legendname = string.Empty;
                display = string.Empty;
                shades = string.Empty;
                symbols = string.Empty;
                lines = string.Empty;
                count = string.Empty;
                title = string.Empty;
                subtitle = string.Empty;
                ascending = string.Empty;
                rangesFont = string.Empty;
                stylesize = string.Empty;
            }

            public string layerid { get => _layerid; set => _layerid = value; }
            public string layername { get => _layername; set => _layername = value; }
            public string legendname { get => _legendname; set => _legendname = value; }
            public string display { get => _display; set => _display = value; }
            public string shades { get => _shades; set => _shades = value; }
            public string symbols { get => _symbols; set => _symbols = value; }
            public string lines { get => _lines; set => _lines = value; }
            public string count { get => _count; set => _count = value; }
            public string title { get => _title; set => _title = value; }
            public string subtitle { get => _subtitle; set => _subtitle = value; }
            public string ascending { get => _ascending; set => _ascending = value; }
            public string rangesFont { get => _rangesFont; set => _rangesFont = value; }
            public List<Range> ranges { get => _ranges; set => _ranges = value; }
            public string stylesize { get => _stylesize; set => _stylesize = value; }
            public StringBuilder Text
            {
                get
                {
                    if (mText == null)
                    {
                        mText = new StringBuilder();
                    }
                    return mText;
                }
            }

            /// <summary>
            /// Unlike Shade.AppendLine, the line goes through ReplaceWith with a pattern for \n or
            /// \r and an empty replacement before it is appended; lines come from a split on \n
            /// alone and can still end in \r.
            /// </summary>
            public void AppendLine(string value)
            {
                Text.AppendLine(value.ReplaceWith(@"\n|\r", ""));
            }
        }

        /// <summary>
        /// One legend entry: Shadecolumnvalue is the quoted value after range, DisplayValue the
        /// label text before display, and Display whether display was followed by on.
        /// </summary>
        public class Range
        {
            private string _DisplayValue;
            /// <summary>
            /// Defaults to false, which is also the result when the text after display is neither
            /// on nor off.
            /// </summary>
            private bool _Display;
            private string _Shadecolumnvalue;

            public Range()
            {
                DisplayValue = string.Empty;
                Shadecolumnvalue = string.Empty;
            }

            public string DisplayValue { get => _DisplayValue; set => _DisplayValue = value; }
            public bool Display { get => _Display; set => _Display = value; }
            public string Shadecolumnvalue { get => _Shadecolumnvalue; set => _Shadecolumnvalue = value; }
        }

        /// <summary>
        /// Built by the TempColumns property from an ADD COLUMN command: TableName is the third
        /// space-separated token without quotes and Name the fourth without an opening parenthesis.
        /// </summary>
        public class TempColumn
        {
            private string _Name;
            private string _TableName;

            public TempColumn()
            {
            }

            public string Name { get => _Name; set => _Name = value; }
            public string TableName { get => _TableName; set => _TableName = value; }
        }

        /// <summary>
        /// One SHADE line with its following part lines, filled by CreateShades and then paired
        /// with a layer by position.
        /// </summary>
        public class Shade
        {
            private string _Shadeid;
            private int _Layerid;
            private double _Zoommax;
            private double _Zoommin;
            private Layerdisplaytype _Shadedisplay;
            private string _ColumnExpression;
            private string _Type;
            private string _Layername;
            private string _ShadeDescription;
            /// <summary>
            /// Null until CreateShades assigns the part list.
            /// </summary>
            private List<Shadepart> _Shadeparts;
            /// <summary>
            /// Holds the text style replace off when CreateShades finds that phrase, spelled with
            /// double spaces, in the lines it checks; otherwise empty.
            /// </summary>
            private string _StyleReplace;
            private StringBuilder _text;

            public Shade()
            {
                Shadeid = string.Empty;
                // -1 in Layerid, Zoommax and Zoommin marks values CreateShades has not assigned:
                // Layerid stays -1 when no layer is paired with this shade, and the zoom pair
                // stays -1 unless the paired ILayer reports DisplayWithinRange.
                Layerid = -1;
                Zoommax = -1d;
                Zoommin = -1d;
                // Defaults to value; only overwritten with the paired layer's display type.
                Shadedisplay = Layerdisplaytype.value;
                ColumnExpression = string.Empty;
                Type = string.Empty;
                Layername = string.Empty;
                ShadeDescription = string.Empty;
                StyleReplace = string.Empty;
            }

            public string Shadeid { get => _Shadeid; set => _Shadeid = value; }
            public int Layerid { get => _Layerid; set => _Layerid = value; }
            public double Zoommax { get => _Zoommax; set => _Zoommax = value; }
            public double Zoommin { get => _Zoommin; set => _Zoommin = value; }
            public Layerdisplaytype Shadedisplay { get => _Shadedisplay; set => _Shadedisplay = value; }
            public string ColumnExpression { get => _ColumnExpression; set => _ColumnExpression = value; }
            public string Type { get => _Type; set => _Type = value; }
            public string Layername { get => _Layername; set => _Layername = value; }
            public string ShadeDescription { get => _ShadeDescription; set => _ShadeDescription = value; }
            public List<Shadepart> Shadeparts { get => _Shadeparts; set => _Shadeparts = value; }
            public string StyleReplace { get => _StyleReplace; set => _StyleReplace = value; }
            public StringBuilder Text
            {
                get
                {
                    if (_text == null)
                    {
                        _text = new StringBuilder();
                    }
                    return _text;
                }
            }

            /// <summary>
            /// Appends the line unchanged, so a carriage return left by the split on \n stays in
            /// Text.
            /// </summary>
            public void AppendLine(string value)
            {
                Text.AppendLine(value);
            }
        }

        /// <summary>
        /// One value, range or bar/pie part of a shade: ColumnValue is the value or range text and
        /// Style the rest of the line.
        /// </summary>
        public class Shadepart
        {
            private string _Label;
            private string _ColumnValue;
            private string _style;

            public Shadepart()
            {
                Label = string.Empty;
                ColumnValue = string.Empty;
                _style = string.Empty;
            }

            public string Label { get => _Label; set => _Label = value; }
            public string ColumnValue { get => _ColumnValue; set => _ColumnValue = value; }
            public string Style
            {
                get => _style;
                set
                {
                    // A style naming a brush but no pen gets a fixed pen clause appended, so every
                    // stored brush-only style also carries a pen; both keywords are tested with
                    // ContainsIC.
                    if (value.ContainsIC("BRUSH") && !value.ContainsIC("PEN"))
                    {
                        value = value + " Pen (1,2,0)";
                    }
                    _style = value;
                }
            }
        }

        /// <summary>
        /// CreateLayer maps Display Global, Value and Off to the matching members and any other
        /// Display word to graphic; off is 0, so a Layer that never saw a Display line reports off.
        /// </summary>
        public enum Layerdisplaytype
        {
            off = 0,
            graphic = 1,
            @global = 2,
            value = 3,
        }
    }
}
