namespace CynoDor.MapAndReport.Tools.MapInfoExport
{
    /// <summary>
    /// A layer a map image shows: a layer name of the map window or a Select query (a dynamic layer, Id numbers it),
    /// with an optional MapBasic style clause. Layers with the same name (any case) are equal.
    /// </summary>
    internal class Layer
    {
        public Layer(string value)
        {
            Value = value;
        }

        public int Id { get; set; }

        public string Value { get; }

        public string Style { get; set; }

        public override bool Equals(object obj)
        {
            return obj is Layer layer && string.Equals(layer.Value, Value, System.StringComparison.OrdinalIgnoreCase);
        }

        public override int GetHashCode()
        {
            return Value.ToLowerInvariant().GetHashCode();
        }

        public override string ToString()
        {
            return Value;
        }
    }
}
