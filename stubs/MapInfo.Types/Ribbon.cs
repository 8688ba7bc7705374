// Stand-in for MapInfo Pro's .NET API (MapInfo.Types.dll, namespace MapInfo.Ribbon).
namespace MapInfo.Ribbon
{
    /// <summary>The project's files import this namespace but use none of its types; this keeps the namespace present.</summary>
    internal static class RibbonNamespace
    {
    }
}
