/*
 * Reads a workspace file once, at construction, and keeps its map section as text, from which
 * layers, legends and shades are derived on demand. ParseWorkspace streams the file in
 * Windows-1252, collects OPEN TABLE and ADD COLUMN commands, puts legend window lines and every
 * trimmed line from MAP FROM to the end into MapCommand, and lifts the first Position/Width pair
 * into MapSize and the CoordSys block into MapSettings; the file is then passed to
 * InOut.DeleteFile. MapLayer, Legends and Shades each split MapCommand on \n and are built on
 * first read; building Shades rebuilds MapLayer first, because shades are matched to layers by
 * position. Legends and Shades look up layer names in the ILayer list, which only the two-argument
 * constructor supplies.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Text;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using CynoDor.Contracts.Gis.IGisApplication.IMapper;
using CynoDor.Gis.MapInfo.Tools;
using CynoDor.Shared.Tools;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;

namespace CynoDor.Gis.MapInfo
{
    [ComVisible(false)]
    public partial class MIWorkspaceParser
    {
        private string _FileName;
        /// <summary>
        /// Filled by ParseWorkspace with OPEN TABLE lines that do not end in HIDE INTERACTIVE.
        /// </summary>
        private List<string> _OpenTableCommands;
        /// <summary>
        /// ADD COLUMN lines, later split into TempColumn entries.
        /// </summary>
        private List<string> _AddColumnCommands;

        /// <summary>
        /// Source text for every derived list; lists already built are not refreshed when it
        /// changes.
        /// </summary>
        private string _MapCommand;
        private string _MapSize;
        private string _MapSettings;
        private bool _IsValid;
        /// <summary>
        /// ILayer list indexed by layer id minus one; null when the one-argument constructor was
        /// used.
        /// </summary>
        private List<ILayer> _Layers;
        private List<Layer> _mapLayer;
        private List<Legend> _legends;
        private List<Shade> _shades;
        private List<TempColumn> _TempColumns;
        private int _WindowID;

        /// <summary>
        /// Parsing and the call to InOut.DeleteFile both happen inside the constructor, so the file
        /// must exist when the parser is created.
        /// </summary>
        public MIWorkspaceParser(string workspaceFileName, List<ILayer> mapinfolayer)
        {
            FileName = workspaceFileName;
            Layers = mapinfolayer;
            // A missing file leaves IsValid false; ParseWorkspace then does nothing, and
            // MapCommand, MapSize and MapSettings keep the empty values set by Init.
            IsValid = File.Exists(FileName);
            Init();
            ParseWorkspace();
        }

        /// <summary>
        /// Leaves Layers null, so Shades throws its explicit exception and Legends cannot look up
        /// layer names.
        /// </summary>
        public MIWorkspaceParser(string workspaceFileName)
        {
            FileName = workspaceFileName;
            IsValid = File.Exists(FileName);
            Init();
            ParseWorkspace();
        }

        /// <summary>
        /// Initializes the parser.
        /// </summary>
        private void Init()
        {
            MapSize = string.Empty;
            MapSettings = string.Empty;
            MapCommand = string.Empty;
        }

        private string FileName { get => _FileName; set => _FileName = value; }

        /// <summary>
        /// Both command lists are created on first access, so ParseWorkspace can add to them
        /// without setup.
        /// </summary>
        private List<string> OpenTableCommands { get { if (_OpenTableCommands.IsNull()) _OpenTableCommands = new List<string>(); return _OpenTableCommands; } }

        private List<string> AddColumnCommands { get { if (_AddColumnCommands.IsNull()) _AddColumnCommands = new List<string>(); return _AddColumnCommands; } }

        public string MapCommand { get => _MapCommand; set => _MapCommand = value; }

        public string MapSize { get => _MapSize; set => _MapSize = value; }

        public string MapSettings { get => _MapSettings; set => _MapSettings = value; }

        public bool IsValid { get => _IsValid; set => _IsValid = value; }

        private List<ILayer> Layers { get => _Layers; set => _Layers = value; }

        /// <summary>
        /// Built by CreateLayer on first read; CreateLayer assigns the result back through the
        /// setter.
        /// </summary>
        public List<Layer> MapLayer
        {
            get
            {
                if (_mapLayer == null)
                {
                    CreateLayer();
                }

                return _mapLayer;
            }

            set => _mapLayer = value;
        }

        public List<Legend> Legends
        {
            get
            {
                if (_legends == null)
                {
                    CreateLegend();
                }

                return _legends;
            }

            set => _legends = value;
        }

        public List<Shade> Shades
        {
            get
            {
                if (_shades == null)
                {
                    // CreateLayer runs every time the shade list is built, replacing any MapLayer
                    // list assigned earlier, because CreateShades filters MapLayer to pair shades
                    // with layers.
                    CreateLayer();
                    CreateShades();
                }

                return _shades;
            }

            set => _shades = value;
        }

        /// <summary>
        /// Built once from AddColumnCommands by splitting each command on spaces: for Add Column
        /// "Tab" (Col Char(10)) the tokens are Add, Column, "Tab", (Col and Char(10)), giving
        /// TableName Tab and Name Col.
        /// </summary>
        public List<TempColumn> TempColumns
        { get {
                if (_TempColumns == null)
                {
                    _TempColumns = new List<TempColumn>();
                    foreach (var x in AddColumnCommands)
                    {
                        var y = x.Split(' ');
                        _TempColumns.Add(new TempColumn { Name = y[3].Replace("(", ""), TableName = y[2].Replace("\"", "") });
                    }
                }
                return _TempColumns;
            }
        }

        public int WindowID { get => _WindowID; set => _WindowID = value; }

        private void ParseWorkspace()
        {
            if (IsValid)
            {
                try
                {
                    StringBuilder result = new StringBuilder();
                    string sizestring = "";
                    string settingstring = "";
                    // Code page 1252 is Windows-1252, so non-ASCII characters in names and titles
                    // decode from that single-byte encoding.
                    using (StreamReader reader = new StreamReader(FileName, Encoding.GetEncoding(1252)))
                    {
                        string line = reader.ReadLine();
                        while (line != null)
                        {
                            line = line.Trim();
                            var doReadLineAtTheEnd = true;
                            // Lines starting with ! are skipped only here; the MAP FROM loop below
                            // copies every following line without this test.
                            if (!line.StartsWithIC("!"))
                            {
                                // The legend window command continues on lines beginning with a
                                // space; these reads are not trimmed, so the continuation test
                                // sees the indentation and the lines go into the result with it.
                                if (line.StartsWithIC("SET WINDOW LEGEND"))
                                {
                                    result.AppendLine(line);
                                    line = reader.ReadLine();
                                    while (line.StartsWithIC(" "))
                                    {
                                        result.AppendLine(line);
                                        line = reader.ReadLine();
                                    }
                                    // The first line after the continuation has already been read,
                                    // so the end-of-loop read is skipped and that line gets its
                                    // own pass through the keyword tests.
                                    doReadLineAtTheEnd = false;
                                }
                                else if (line.StartsWithIC("OPEN WINDOW LEGEND"))
                                {
                                    result.AppendLine(line);
                                }
                                else if (line.StartsWithIC("OPEN TABLE"))
                                {
                                    if (!line.EndsWithIC("HIDE INTERACTIVE"))
                                        OpenTableCommands.Add(line);
                                }
                                else if (line.StartsWithIC("ADD COLUMN"))
                                {
                                    AddColumnCommands.Add(line);
                                }
                                else if (line.StartsWithIC("MAP FROM"))
                                {
                                    // From MAP FROM on, this loop consumes the rest of the file,
                                    // so line is null afterwards and the outer loop ends; the MAP
                                    // FROM line itself is appended at the bottom of the first
                                    // pass.
                                    while (line != null)
                                    {
                                        line = line.Trim();
                                        // Only the first POSITION line counts, since sizestring is
                                        // empty until then. The next line is read here and joined
                                        // on when it starts with WIDTH, e.g. Position (1,2) and
                                        // Width 3 give "Position (1,2) Width 3"; that next line is
                                        // appended once, by the shared append below, whether or
                                        // not it is WIDTH.
                                        if (line.StartsWithIC("POSITION") && string.IsNullOrEmpty(sizestring))
                                        {
                                            sizestring = line + " ";
                                            result.AppendLine(line);
                                            line = reader.ReadLine();
                                            line = line.Trim();
                                            if (line.StartsWithIC("WIDTH"))
                                            {
                                                sizestring += line;
                                            }
                                        }
                                        else if (line.StartsWithIC("COORDSYS") && string.IsNullOrEmpty(settingstring))
                                        {
                                            // Copies lines from COORDSYS up to, but not including,
                                            // the first line starting SET MAP into MapSettings
                                            // (space-joined, with a trailing space) and into the
                                            // result; the SET MAP line is then appended below.
                                            // Only the first COORDSYS block counts.
                                            while (line.IsNotNull() && !(line.StartsWithIC("SET MAP")))
                                            {
                                                settingstring = settingstring + line + " ";
                                                result.AppendLine(line);
                                                line = reader.ReadLine();
                                                line = line.Trim();
                                            }
                                        }

                                        result.AppendLine(line);
                                        line = reader.ReadLine();
                                    }
                                }
                            }

                            if (doReadLineAtTheEnd)
                                line = reader.ReadLine();
                        }
                    }

                    // MapCommand gets the collected lines, each ended by AppendLine, which is why
                    // the Create methods split it on \n.
                    MapCommand = result.ToString();
                    MapSize = sizestring;
                    MapSettings = settingstring;
                }
                finally
                {
                    // Runs whether parsing succeeds or throws, so the file is passed to
                    // InOut.DeleteFile in both cases; it is not reached when IsValid is false.
                    InOut.DeleteFile(FileName);
                }
            }
        }

        /// <summary>
        /// Turns each SHADE line and its following part lines into a Shade, then assigns layer
        /// names, ids, display types and zoom ranges by pairing shades with filtered layers in
        /// order.
        /// </summary>
        private void CreateShades()
        {
            // Throws when no ILayer list was passed to the constructor.
            if (Layers == null)
            {
                throw new Exception(string.Format("Zum korrekten Ermitteln von Legenden/Layerbeziehnung ist es erforderlich das dem MIWorkspaceparser beim Erstellen die betroffenen ILayer Objekte übergeben werden."));
            }
            List<Shade> structlist = new List<Shade>();
            var data = Regex.Split(this.MapCommand, "\\n");

            // errcheck lets the scan pass the first SET MAP line and stops it at the second; a SET
            // LEGEND line also ends the scan, so SHADE lines after it are ignored.
            var errcheck = 0;
            var z = data.Count() - 1;
            for (var i = 0; i <= z; i++)
            {
                if (data[i].StartsWithIC("SET MAP"))
                {
                    if (errcheck == 1)
                        break;
                    errcheck = 1;
                }


                if (data[i].StartsWithIC("SET LEGEND"))
                    break;
                if (data[i].StartsWithIC("SHADE"))
                {
                    // Tokens come from single spaces: for Shade 1 with Col values, token 1 is the
                    // id 1, token 3 the column expression Col and token 4 the type values. When
                    // token 4 is exactly ignore (case-sensitive compare), the type is read from
                    // token 6 instead.
                    var splitstring = data[i].Split(' ');
                    var shadestruct = new Shade();
                    shadestruct.AppendLine(data[i]);
                    shadestruct.Shadeid = splitstring[1].Trim();
                    shadestruct.ColumnExpression = splitstring[3].Trim();
                    shadestruct.Type = splitstring[4].Trim();
                    if (Operators.CompareString(splitstring[4], "ignore", false) == 0)
                        shadestruct.Type = splitstring[6].Trim();
                    var shadeparts = new List<Shadepart>();
                    // The match is case-sensitive; any other word, including a differently cased
                    // one, adds the shade with no parts.
                    switch (shadestruct.Type)
                    {
                        case "values":
                            {
                                shadestruct.ShadeDescription = shadestruct.ColumnExpression;
                                i += 1;
                                bool run = true;
                                // Part lines run until one starting with default or #; that line
                                // is not consumed here, so i ends on it for the check after the
                                // switch.
                                while (run == true)
                                {
                                    if (data[i] == null)
                                        break;
                                    if (data[i].Trim().StartsWithIC("default"))
                                        break;
                                    if (data[i].Trim().StartsWithIC("#"))
                                        break;
                                    shadestruct.AppendLine(data[i]);
                                    var shadepart = new Shadepart();
                                    var tester = data[i].Trim();
                                    tester = tester.TrimEnd(" ,".ToCharArray());
                                    // A quoted value is the text between the first two quotes, and
                                    // the style is the line with that quoted text removed, e.g.
                                    // "A" Brush (...) gives A and Brush (...); an empty quoted
                                    // value adds no part.
                                    if (tester.StartsWithIC("\""))
                                    {
                                        shadepart.ColumnValue = tester.Split('"')[1];
                                        if(!string.IsNullOrEmpty(shadepart.ColumnValue))
                                        {
                                            shadepart.Style = tester.Replace(string.Format("\"{0}\"", shadepart.ColumnValue), "").Trim();
                                            shadeparts.Add(shadepart);
                                        }
                                    }
                                    else
                                    {
                                        // An unquoted value is the first token; TrimStart removes
                                        // leading characters found in that token and stops at the
                                        // following space, leaving the style.
                                        shadepart.ColumnValue = tester.Split(' ')[0];
                                        shadepart.Style = tester.TrimStart(shadepart.ColumnValue.ToCharArray()).Trim();
                                        shadeparts.Add(shadepart);
                                    }
                                    // Binary InStr is case-sensitive and needs the exact double
                                    // spacing of style  replace  off.
                                    if (Strings.InStr(data[i], "style  replace  off", Microsoft.VisualBasic.CompareMethod.Binary) > 0)
                                    {
                                        shadestruct.StyleReplace = "style replace off";
                                    }
                                    i += 1;
                                }
                                break;
                            }
                        case "ranges":
                            {
                                shadestruct.ShadeDescription = shadestruct.ColumnExpression;
                                i += 1;
                                // For ranges the whole map text is searched, not only this shade's
                                // lines, so the phrase anywhere sets StyleReplace on this shade.
                                for (int k = 0, loopTo1 = data.Count() - 1; k <= loopTo1; k++)
                                {
                                    if (Strings.InStr(data[k], "style  replace  off", Microsoft.VisualBasic.CompareMethod.Binary) > 0)
                                    {
                                        shadestruct.StyleReplace = "style replace off";
                                    }
                                }
                                while (true)
                                {
                                    if (data[i] == null)
                                        break;
                                    if (data[i].Trim().StartsWithIC("default"))
                                        break;
                                    if (data[i].Trim().StartsWithIC("#"))
                                        break;
                                    shadestruct.AppendLine(data[i]);
                                    var tester = data[i].Trim();
                                    tester = tester.TrimEnd(" ,".ToCharArray());
                                    var sptstring = tester.Split(' ');
                                    var shadepart = new Shadepart();

                                    // A range part starts with two tokens, e.g. 0: 100 Brush (...)
                                    // gives ColumnValue 0: 100 and style Brush (...); the style is
                                    // cut before the colon is replaced, and the replacement then
                                    // yields 0 - 100.
                                    shadepart.ColumnValue = sptstring[0] + " " + sptstring[1];
                                    shadepart.Style = tester.Replace(shadepart.ColumnValue, "").Trim();
                                    shadepart.ColumnValue = shadepart.ColumnValue.Replace(":", " -");
                                    shadeparts.Add(shadepart);
                                    i += 1;
                                }

                                break;
                            }
                        case "bar":
                            {
                                shadestruct.ShadeDescription = shadestruct.ColumnExpression;
                                i += 1;
                                var style = false;
                                while (true)
                                {
                                    if (data[i] == null)
                                        break;
                                    if (data[i].Trim().StartsWithIC("default"))
                                        break;
                                    if (data[i].Trim().StartsWithIC("#"))
                                        break;
                                    shadestruct.AppendLine(data[i]);
                                    // A line starting with style turns on part collection; the
                                    // line after it is read in the same pass and becomes the first
                                    // part, and every later line up to default or # adds one more
                                    // part carrying only a style.
                                    if (data[i].StartsWithIC("style"))
                                    {
                                        style = true;
                                        i += 1;
                                        shadestruct.AppendLine(data[i]);
                                    }

                                    if (style == true)
                                    {
                                        var shadepart = new Shadepart();
                                        // Trailing spaces and commas are stripped in data itself,
                                        // so later checks over data see the trimmed text.
                                        data[i] = data[i].TrimEnd(" ,".ToCharArray());
                                        shadepart.Style = data[i].Trim();
                                        shadeparts.Add(shadepart);
                                    }

                                    i += 1;
                                }

                                break;
                            }

                        case "pie":
                            {
                                shadestruct.ShadeDescription = shadestruct.ColumnExpression;
                                i += 1;
                                var style = false;
                                while (data[i] != null && !(data[i].Trim().StartsWithIC("default")) && !(data[i].Trim().StartsWithIC("#")))
                                {
                                    shadestruct.AppendLine(data[i]);
                                    if (data[i].StartsWithIC("style"))
                                    {
                                        style = true;
                                        i += 1;
                                        shadestruct.AppendLine(data[i]);
                                    }

                                    if (style == true)
                                    {
                                        var shadepart = new Shadepart();
                                        data[i] = data[i].TrimEnd(" ,".ToCharArray());
                                        shadepart.Style = data[i].Trim();
                                        shadeparts.Add(shadepart);
                                    }

                                    i += 1;
                                }

                                break;
                            }
                    }

                    // i now sits on the line that ended the part loop, so the default or # line is
                    // checked as well.
                    if (Strings.InStr(data[i], "style  replace  off", Microsoft.VisualBasic.CompareMethod.Binary) > 0)
                    {
                        shadestruct.StyleReplace = "style replace off";
                    }

                    shadestruct.Shadeparts = shadeparts;
                    structlist.Add(shadestruct);
                }
            }

            // Only layers shown by value or off, with no label font, selectable off, no inflect,
            // no transparency and no grayscale count as shade layers.
            List<Layer> tmplist = MapLayer.Where(l => l.display == Layerdisplaytype.value | l.display == Layerdisplaytype.off)
                 .Where(l => string.IsNullOrEmpty(l.font) && l.selectable.ToLower() == "off" && l.inflect == false && string.IsNullOrEmpty(l.transparency) && string.IsNullOrEmpty(l.grayscale))
            .Select(l => l).ToList();
            // After reversal, the i-th remaining layer is paired with the i-th SHADE line; surplus
            // layers are ignored, and surplus shades keep Layername empty and Layerid -1. E.g.
            // filtered layers 2 and 5 become 5, 2, so the first shade gets layer 5.
            tmplist.Reverse();
            var q = tmplist.Count - 1;
            for (var i = 0; i <= q; i++)
            {
                if (i < structlist.Count)
                {
                    // Layer ids are 1-based, hence the minus one when indexing the ILayer list.
                    var layer = Layers[(tmplist[i].layerid - 1)];
                    var layername = layer.Name;
                    // Everything from the last opening parenthesis on is cut, so Streets (2)
                    // becomes Streets with its trailing space kept.
                    if (layername.Contains("("))
                    {
                        layername = layername.Remove(layername.LastIndexOf("("));
                    }
                    structlist[i].Layername = layername;
                    structlist[i].Shadedisplay = tmplist[i].display;
                    structlist[i].Layerid = tmplist[i].layerid;
                    if (layer.DisplayWithinRange)
                    {
                        structlist[i].Zoommax = layer.DisplayZoomMax;
                        structlist[i].Zoommin = layer.DisplayZoomMin;
                    }
                }
            }

            // Assigning through the property sets the backing field, so later reads of Shades do
            // not rebuild.
            Shades = structlist;
        }

        /// <summary>
        /// Reads each SET LEGEND block as a fixed run of lines: layer, display, shades, symbols,
        /// lines, count, title, subtitle, ascending, an optional style size line and the ranges
        /// font line, mostly keeping the second token; one Range follows for each later line.
        /// </summary>
        private void CreateLegend()
        {
            List<Legend> legends = new List<Legend>();
            var split = Regex.Split(MapCommand, "\\n").ToList();

            var z = split.Count() - 1;
            for (var i = 0; i <= z; i++)
            {
                if (split[i].StartsWithIC("SET LEGEND"))
                {
                    var legend = new Legend();
                    legend.AppendLine(split[i]);
                    i += 1;
                    legend.AppendLine(split[i]); // Zeile "SET LEGEND WINDOW 10 LAYER 3 EDIT ON"
                    legend.layerid = split[i].Trim().Split(' ')[1];
                    i += 1;
                    legend.AppendLine(split[i]);
                    legend.display = split[i].Trim().Split(' ')[1];
                    i += 1;
                    legend.AppendLine(split[i]);
                    legend.shades = split[i].Trim().Split(' ')[1];
                    i += 1;
                    legend.AppendLine(split[i]);
                    legend.symbols = split[i].Trim().Split(' ')[1];
                    i += 1;
                    legend.AppendLine(split[i]);
                    legend.lines = split[i].Trim().Split(' ')[1];
                    i += 1;
                    legend.AppendLine(split[i]);
                    legend.count = split[i].Trim().Split(' ')[1];
                    i += 1;
                    legend.AppendLine(split[i]); // Zeile "TITLE "Zeit und Weg""
                    legend.title = split[i].Trim();
                    // Title and subtitle keep everything after the first space, so Title "A B"
                    // becomes "A B" with its quotes; with no space, IndexOf gives -1 and Remove(0,
                    // 0) leaves the line unchanged.
                    int spaceValue = legend.title.IndexOf(" ");
                    legend.title = legend.title.Remove(0, spaceValue + 1);

                    i += 1;
                    legend.AppendLine(split[i]);
                    legend.subtitle = split[i].Trim();
                    spaceValue = legend.subtitle.IndexOf(" ");
                    legend.subtitle = legend.subtitle.Remove(0, spaceValue + 1);

                    i += 1;
                    legend.AppendLine(split[i]);
                    legend.ascending = split[i].Trim().Split(' ')[1];
                    // The style size line is optional and found by looking one line ahead; its
                    // third token is kept.
                    if (split[i + 1].StartsWithIC("style size"))
                    {
                        i += 1;
                        legend.AppendLine(split[i]);
                        legend.stylesize = split[i].Trim().Split(' ')[2];

                    }
                    i += 1;
                    legend.AppendLine(split[i]);
                    // Third token of the ranges font line.
                    legend.rangesFont = split[i].Trim().Split(' ')[2];
                    // legendname keeps the full ILayer name; layername is cut before the last
                    // opening parenthesis, as in CreateShades.
                    var legendName = Layers[(int.Parse(legend.layerid) - 1)].Name;
                    legend.legendname = legendName;
                    if (legendName.Contains("("))
                    {
                        legendName = legendName.Remove(legendName.LastIndexOf("("));
                    }
                    legend.layername = legendName;
                    var ranges = new List<Range>();
                    i += 1;
                    var check = 1;
                    // check never changes, so the loop ends only through a break: an empty line,
                    // CREATE CARTOGRAPHIC LEGEND, SET WINDOW FRONTWINDOW or SET LEGEND.
                    do
                    {
                        if (split[i] == null)
                            break;
                        if (string.IsNullOrEmpty(split[i]))
                            break;
                        if (split[i].StartsWithIC("CREATE CARTOGRAPHIC LEGEND"))
                            break;
                        if (split[i].StartsWithIC("SET WINDOW FRONTWINDOW"))
                            break;
                        if (split[i].StartsWithIC("SET LEGEND"))
                            break;
                        legend.AppendLine(split[i]);
                        var range = new Range();
                        // Splitting on display separates the label part from the on/off flag; a
                        // flag other than on or off leaves Display false.
                        var test = Regex.Split(split[i].Trim().TrimEnd(" ,".ToCharArray()), "display");
                        switch (test[1].Trim())
                        {
                            case "off":
                                {
                                    range.Display = false;
                                    break;
                                }
                            case "on":
                                {
                                    range.Display = true;
                                    break;
                                }
                        }
                        var ts = test[0].Trim();
                        if (ts.StartsWithIC("range"))
                        {
                            // The value runs from after "range " to the first double space: for
                            // range "A"  "Label A" the double space is at index 9, Substring(6, 3)
                            // gives "A" and then A, and the rest gives DisplayValue Label A.
                            var x = ts.IndexOf("  ");
                            var shacolval = ts.Substring("range".Length + 1, x - ("range".Length + 1)).TrimStart('"').TrimEnd('"');
                            range.Shadecolumnvalue = shacolval;
                            ts = ts.Substring(x);
                        }
                        range.DisplayValue = ts.Trim().TrimStart('"').TrimEnd('"');
                        // Entries whose value is default are dropped.
                        if(!range.Shadecolumnvalue.IsEqual("default",true))
                            ranges.Add(range);
                        i += 1;
                        // When the next line starts a new block, i steps back so the outer for
                        // loop's increment lands on that SET LEGEND line instead of skipping it.
                        if (split[i].StartsWithIC("SET LEGEND"))
                        {
                            i -= 1;
                            break;
                        }
                    }
                    while (check == 1);
                    legend.ranges = ranges;
                    // If any kept entry lacks a range value, the first entry in the list is
                    // removed, whichever one that is.
                    if (legend.ranges.Where(l => string.IsNullOrEmpty(l.Shadecolumnvalue)).Count() > 0)
                    {
                        legend.ranges.Remove(legend.ranges.First());
                    }
                    legends.Add(legend);
                }
            }

            this.Legends = legends;
        }

        /// <summary>
        /// Builds one Layer per LAYER line from its display type, optional tags and label lines,
        /// and assigns the list to MapLayer.
        /// </summary>
        private void CreateLayer()
        {
            List<Layer> layers = new List<Layer>();
            var split = Regex.Split(MapCommand, "\\n").ToList();

            var z = split.Count() - 1;
            for (var i = 0; i <= z; i++)
            {
                if (split[i].StartsWithIC("LAYER"))
                {
                    var layer = new Layer();

                    var splitedLayerLine = split[i].Trim().Split(' ');
                    int layerid;
                    // The layer id is the last token of the LAYER line, or -1 when that token is
                    // not an integer.
                    var isNumeric = int.TryParse(splitedLayerLine.Last(), out layerid);
                    layer.layerid = layerid;

                    if (!isNumeric)
                    {
                        layer.layerid = -1;
                    }

                    i += 1;
                    var splitedDisplayLine = split[i].Trim().Split(' ');
                    // Only a line whose first token is display sets the type; otherwise display
                    // stays off, the Layer default.
                    if (splitedDisplayLine.Count() > 0 && splitedDisplayLine[0].IsEqual("display", true))
                    {
                        var displayType = splitedDisplayLine[1];
                        if (displayType.IsEqual("global", true))
                        {
                            layer.display = Layerdisplaytype.global;
                            i += 1;
                            layer.globalstyle = split[i].Trim();
                            if (!string.IsNullOrEmpty(layer.globalstyle))
                                layer.globalstyle = layer.globalstyle.ToLower().TrimStart("global".ToCharArray()).Trim();
                        }
                        else if (displayType.IsEqual("value", true))
                        {
                            layer.display = Layerdisplaytype.value;
                        }
                        else if (displayType.IsEqual("off", true))
                        {
                            layer.display = Layerdisplaytype.off;
                        }
                        else
                        {
                            layer.display = Layerdisplaytype.graphic;
                        }
                    }

                    // Labels
                    var endReached = false;
                    // Walks forward to a LABEL or the next LAYER line, picking up optional
                    // INFLECT, TRANSPARENCY, GRAYSCALE and SELECTABLE tags; the value tags are
                    // read only from lines of exactly two tokens.
                    while (!split[i].StartsWithIC("LABEL") && !split[i].StartsWithIC("LAYER"))
                    {
                        i += 1; // make it fast the same way as mapbasic does. Check for possible optional tags next to Display and return

                        // The last line of the map text is never checked for tags.
                        if (split.Count - 1 > i)
                        {
                            if (split[i].StartsWithIC("INFLECT"))
                            {
                                layer.inflect = true;
                            }

                            if (split[i].StartsWithIC("TRANSPARENCY") && split[i].Trim().Split(' ').Length == 2)
                            {
                                layer.transparency = split[i].Trim().Split(' ')[1];
                            }
                            if (split[i].StartsWithIC("GRAYSCALE") && split[i].Trim().Split(' ').Length == 2)
                            {
                                layer.grayscale = split[i].Trim().Split(' ')[1];
                            }
                            if (split[i].StartsWithIC("SELECTABLE") && split[i].Trim().Split(' ').Length == 2)
                            {
                                layer.selectable = split[i].Trim().Split(' ')[1];
                            }
                        }

                        // Running past the end stops the whole scan, and the layer being read is
                        // not added.
                        if (i > split.Count - 1)
                        {
                            endReached = true;
                            break;
                        }
                    }

                    if (endReached)
                    {
                        break;
                    }

                    split[i] = split[i].Trim();

                    if (split[i].StartsWithIC("LAYER"))
                    {
                        // A label is defined by 3 lines("LABEL" + 2 additional lines -> See comment below)

                        i -= 1; // goes one step back so the next layer line is read again by the loop
                    }
                    else
                    {
                        var splitted1 = split[i].Split(' ');

                        for (int k = 0, loopTo3 = splitted1.Count() - 1; k <= loopTo3; k++)
                        {
                            // After position, the next token is kept lowercased and an optional
                            // left or right token is appended, e.g. Position Above Right gives
                            // above right.
                            if (splitted1[k].IsEqual("position", true))
                            {
                                k += 1;

                                var temp = splitted1[k].ToLower();//Default Position
                                if (splitted1[k].IsEqual("above", true))
                                {
                                    temp = "above";
                                }

                                if (splitted1[k].IsEqual("below", true))
                                {
                                    temp = "below";
                                }

                                if (splitted1[k + 1].IsEqual("left", true))
                                {
                                    k += 1;
                                    temp += " left";
                                }

                                if (splitted1[k + 1].IsEqual("right", true))
                                {
                                    k += 1;
                                    temp += " right";
                                }

                                layer.position = temp;
                            }

                            // Only the single token after font is stored; CreateShades treats any
                            // non-empty value as a labelled layer and leaves it out.
                            if (splitted1[k].IsEqual("font", true))
                            {
                                k += 1;
                                layer.font = splitted1[k];
                            }
                        }

                        // Second line of abelcommand
                        i += 1; // Switch to LabelCommandArg2 and ignore line, compared to mapcommand language Arg1 is always "Etc" and Arg2 is not given 
                        i += 1; // Switch to LabelCommandArg3

                        // This line is always there even if there are no additional commands that are shown in more detail in Mapbasic Reference for "Set Map" - called LabelCommandArg3
                        split[i] = split[i].Trim();
                        //Acces MapText Description and assign
                        var splitted = split[i].Split(' ');
                        // Each of parallel, follow, auto and duplicates keeps the token that
                        // follows it on this line.
                        for (int k = 0, loopTo9 = splitted.Count() - 1; k <= loopTo9; k++)
                        {
                            if (splitted[k].IsEqual("parallel", true))
                            {
                                k += 1;
                                layer.parallel = splitted[k];
                            }

                            if (splitted[k].IsEqual("follow", true))
                            {
                                k += 1;
                                layer.follow = splitted[k];
                            }

                            if (splitted[k].IsEqual("auto", true))
                            {
                                k += 1;
                                layer.auto = splitted[k];
                            }

                            if (splitted[k].IsEqual("duplicates", true))
                            {
                                k += 1;
                                layer.duplicates = splitted[k];
                            }
                        }

                        i += 1; // Set line for visibility

                        split[i] = split[i].Trim();
                        // E.g. Visibility On becomes on.
                        layer.visibility = split[i].ToLower().Replace("visibility", "").Trim();
                    }

                    layers.Add(layer);
                }
            }

            // Assigning through MapLayer sets the field, so later reads return this list without
            // parsing again.
            MapLayer = layers;
        }
    }
}
