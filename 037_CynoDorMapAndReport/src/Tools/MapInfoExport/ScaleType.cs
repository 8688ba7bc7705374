/*
 * Three options, Value, Map and Selection, numbered 0 to 2 by their order.
 */
namespace CynoDor.MapAndReport.Tools.MapInfoExport
{
    internal enum ScaleType
    {
        Value,
        Map,
        Selection,
    }
}
