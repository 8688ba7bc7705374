// Stand-in for Microsoft.ReportingServices.RdlObjectModel (the RDL object model of Reporting Services / ReportViewer):
// every object is a view on one element of the report's XML, so what a caller sets is written into the XML and all
// the caller does not touch stays as it was loaded. Values of the RDL types (size, color, expression) are parsed from
// and written as the element text.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Globalization;
using System.Linq;
using System.Reflection;
using System.Text.RegularExpressions;
using System.Xml.Linq;

namespace Microsoft.ReportingServices.RdlObjectModel
{
    public abstract class ReportObject
    {
        /// <summary>The RDL namespace the upgrader brings every report to and new elements are made in.</summary>
        public static readonly XNamespace Ns = "http://schemas.microsoft.com/sqlserver/reporting/2016/01/reportdefinition";
        /// <summary>The report designer's namespace (rd:TypeName, rd:SecurityType).</summary>
        public static readonly XNamespace RdNs = "http://schemas.microsoft.com/SQLServer/reporting/reportdesigner";

        internal XElement Element { get; private set; }

        protected ReportObject(string elementName) { Element = new XElement(Ns + elementName); }
        protected ReportObject(XElement element) { Element = element; }

        /// <summary>The view of an element: report items by their element name, others as the type asked for.</summary>
        internal static T Wrap<T>(XElement element) where T : ReportObject
        {
            if (element == null) return null;
            var type = typeof(T);
            if (typeof(ReportItem).IsAssignableFrom(type))
            {
                switch (element.Name.LocalName)
                {
                    case "Textbox": type = typeof(Textbox); break;
                    case "Tablix": type = typeof(Tablix); break;
                    case "Rectangle": type = typeof(Rectangle); break;
                    case "Image": type = typeof(Image); break;
                    default: type = typeof(ReportItem); break;
                }
            }
            return (T)Activator.CreateInstance(type, BindingFlags.Instance | BindingFlags.NonPublic | BindingFlags.Public, null, new object[] { element }, null);
        }

        /// <summary>A view of the same kind on a copy of the element (not in any report).</summary>
        public object DeepClone() =>
            Activator.CreateInstance(GetType(), BindingFlags.Instance | BindingFlags.NonPublic | BindingFlags.Public, null, new object[] { new XElement(Element) }, null);

        public override bool Equals(object obj) => obj is ReportObject other && other.Element == Element;
        public override int GetHashCode() => Element.GetHashCode();

        protected string GetAttribute(string name) => (string)Element.Attribute(name);
        protected void SetAttribute(string name, string value) => Element.SetAttributeValue(name, value);

        protected string GetText(string name) => Element.Element(Ns + name)?.Value;

        protected void SetText(string name, string value)
        {
            var child = Element.Element(Ns + name);
            if (value == null) child?.Remove();
            else if (child == null) Element.Add(new XElement(Ns + name, value));
            else child.Value = value;
        }

        protected bool GetBool(string name) => string.Equals(GetText(name), "true", StringComparison.OrdinalIgnoreCase);
        protected void SetBool(string name, bool value) => SetText(name, value ? "true" : "false");

        protected TEnum GetEnum<TEnum>(string name, TEnum empty) where TEnum : struct =>
            Enum.TryParse(GetText(name), true, out TEnum value) ? value : empty;

        protected ReportSize GetSize(string name) => ReportSize.Parse(GetText(name));
        protected void SetSize(string name, ReportSize value) => SetText(name, value.ToString());

        /// <summary>The child element's view, or null when the report has none.</summary>
        protected T GetChild<T>(string name) where T : ReportObject => Wrap<T>(Element.Element(Ns + name));

        /// <summary>The child element's view; an empty element is added when the report has none.</summary>
        protected T GetOrAddChild<T>(string name) where T : ReportObject => Wrap<T>(GetOrAdd(Element, name));

        internal static XElement GetOrAdd(XElement parent, string name)
        {
            var child = parent.Element(Ns + name);
            if (child == null) parent.Add(child = new XElement(Ns + name));
            return child;
        }

        protected void SetChild(string name, ReportObject value)
        {
            Element.Element(Ns + name)?.Remove();
            if (value != null) Element.Add(Attach(value, Ns + name));
        }

        /// <summary>An element already in another tree is copied (as LINQ to XML does on Add); the view then shows the copy.</summary>
        internal static XElement Attach(ReportObject value, XName name)
        {
            if (value.Element.Parent != null) value.Element = new XElement(value.Element);
            value.Element.Name = name;
            return value.Element;
        }

        protected RdlCollection<T> GetList<T>(string containerName) where T : ReportObject =>
            new RdlCollection<T>(Element, Ns + containerName);
    }

    /// <summary>The items of a container element (ReportItems, TablixRows, ...); the container is added with the first item.</summary>
    public class RdlCollection<T> : IList<T> where T : ReportObject
    {
        private readonly XElement _parent;
        private readonly XName _containerName;

        internal RdlCollection(XElement parent, XName containerName) { _parent = parent; _containerName = containerName; }

        private IEnumerable<XElement> Items => _parent.Element(_containerName)?.Elements() ?? Enumerable.Empty<XElement>();

        private XElement Container
        {
            get
            {
                var container = _parent.Element(_containerName);
                if (container == null) _parent.Add(container = new XElement(_containerName));
                return container;
            }
        }

        private static XName ItemName(T item) =>
            typeof(ReportItem).IsAssignableFrom(typeof(T)) ? item.Element.Name : ReportObject.Ns + typeof(T).Name;

        public T this[int index]
        {
            get => ReportObject.Wrap<T>(Items.ElementAt(index));
            set => Items.ElementAt(index).ReplaceWith(ReportObject.Attach(value, ItemName(value)));
        }

        public int Count => Items.Count();
        public bool IsReadOnly => false;
        public void Add(T item) => Container.Add(ReportObject.Attach(item, ItemName(item)));
        public void Clear() => _parent.Element(_containerName)?.RemoveNodes();
        public bool Contains(T item) => Items.Contains(item.Element);
        public int IndexOf(T item) => Items.ToList().IndexOf(item.Element);
        public void CopyTo(T[] array, int arrayIndex) => this.ToList().CopyTo(array, arrayIndex);

        public void Insert(int index, T item)
        {
            if (index == Count) Add(item);
            else Items.ElementAt(index).AddBeforeSelf(ReportObject.Attach(item, ItemName(item)));
        }

        public bool Remove(T item)
        {
            var element = Items.FirstOrDefault(e => e == item.Element);
            element?.Remove();
            return element != null;
        }

        public void RemoveAt(int index) => Items.ElementAt(index).Remove();
        public IEnumerator<T> GetEnumerator() => Items.ToList().Select(ReportObject.Wrap<T>).GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    /// <summary>Text of an RDL element: a constant or an expression (starting with '=').</summary>
    public struct ReportExpression
    {
        public ReportExpression(string value) { Value = value; }
        public string Value { get; set; }
        public bool IsExpression => Value != null && Value.StartsWith("=");
        public static implicit operator ReportExpression(string value) => new ReportExpression(value);
        public override string ToString() => Value ?? "";
    }

    /// <summary>A typed RDL value; an expression has its text only.</summary>
    public struct ReportExpression<T>
    {
        public ReportExpression(T value) { Value = value; Expression = null; }
        public T Value { get; set; }
        public string Expression { get; set; }
        public bool IsExpression => Expression != null;
        public static implicit operator ReportExpression<T>(T value) => new ReportExpression<T>(value);
        public static bool operator ==(ReportExpression<T> a, ReportExpression<T> b) => a.Expression == b.Expression && Equals(a.Value, b.Value);
        public static bool operator !=(ReportExpression<T> a, ReportExpression<T> b) => !(a == b);
        public override bool Equals(object obj) => obj is ReportExpression<T> other && this == other;
        public override int GetHashCode() => Value?.GetHashCode() ?? 0;
        public override string ToString() => Expression ?? Convert.ToString(Value, CultureInfo.InvariantCulture);
    }

    public enum SizeTypes { Invalid, Cm, Inch, Mm, Point, Pica }

    /// <summary>An RDL size such as "2.5cm", "12pt", "1in".</summary>
    public struct ReportSize
    {
        private static readonly Regex Pattern = new Regex(@"^\s*(?<v>[-+]?[0-9]*\.?[0-9]+)\s*(?<u>cm|mm|in|pt|pc)\s*$", RegexOptions.IgnoreCase);

        public ReportSize(double value, SizeTypes type) { Value = value; Type = type; }
        public double Value { get; }
        public SizeTypes Type { get; }

        private static double PointsPer(SizeTypes type)
        {
            switch (type)
            {
                case SizeTypes.Cm: return 72 / 2.54;
                case SizeTypes.Mm: return 72 / 25.4;
                case SizeTypes.Inch: return 72;
                case SizeTypes.Pica: return 12;
                default: return 1;
            }
        }

        public double ToPoints() => Value * PointsPer(Type);
        public double ToCentimeters() => ToPoints() / PointsPer(SizeTypes.Cm);
        public double ToMillimeters() => ToPoints() / PointsPer(SizeTypes.Mm);
        public double ToInches() => ToPoints() / 72;

        /// <summary>Results are in the left operand's unit.</summary>
        public static ReportSize operator +(ReportSize a, ReportSize b) => new ReportSize((a.ToPoints() + b.ToPoints()) / PointsPer(a.Type), a.Type);
        public static ReportSize operator -(ReportSize a, ReportSize b) => new ReportSize((a.ToPoints() - b.ToPoints()) / PointsPer(a.Type), a.Type);

        /// <summary>Empty or unknown text gives 0pt.</summary>
        public static ReportSize Parse(string text)
        {
            var match = Pattern.Match(text ?? "");
            if (!match.Success) return new ReportSize(0, SizeTypes.Point);
            var value = double.Parse(match.Groups["v"].Value, CultureInfo.InvariantCulture);
            switch (match.Groups["u"].Value.ToLowerInvariant())
            {
                case "cm": return new ReportSize(value, SizeTypes.Cm);
                case "mm": return new ReportSize(value, SizeTypes.Mm);
                case "in": return new ReportSize(value, SizeTypes.Inch);
                case "pc": return new ReportSize(value, SizeTypes.Pica);
                default: return new ReportSize(value, SizeTypes.Point);
            }
        }

        public override string ToString()
        {
            string unit;
            switch (Type)
            {
                case SizeTypes.Cm: unit = "cm"; break;
                case SizeTypes.Mm: unit = "mm"; break;
                case SizeTypes.Inch: unit = "in"; break;
                case SizeTypes.Pica: unit = "pc"; break;
                default: unit = "pt"; break;
            }
            return Math.Round(Value, 5).ToString(CultureInfo.InvariantCulture) + unit;
        }
    }

    /// <summary>An RDL color: a color name or #RRGGBB.</summary>
    public struct ReportColor
    {
        public ReportColor(Color color) { Color = color; }
        public Color Color { get; }
        public override string ToString() => Color.IsNamedColor ? Color.Name : $"#{Color.R:x2}{Color.G:x2}{Color.B:x2}";
    }
}
