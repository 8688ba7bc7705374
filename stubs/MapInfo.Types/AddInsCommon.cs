// Stand-in for MapInfo Pro's .NET API (MapInfo.Types.dll, namespace MapInfo.AddIns.Common).
namespace MapInfo.AddIns.Common
{
    /// <summary>The project's files import this namespace but use none of its types; this keeps the namespace present.</summary>
    internal static class AddInsCommonNamespace
    {
    }
}
