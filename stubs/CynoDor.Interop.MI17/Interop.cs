// Stand-in for the interfaces of MapInfo Pro's COM type library (interop assembly CynoDor.Interop.MI17):
// only the members CynoDor.Gis (032) and the starter (021, Visible) call. No COM here: the class MapInfo.Application (Application.cs) implements them.
using System.Collections;

namespace CynoDor.Interop.MI17
{
    /// <summary>The MapInfo Pro automation object (Do/Eval of MapBasic).</summary>
    public interface MapInfoApplication
    {
        void Do(string command);
        string Eval(string expression);
        string Name { get; }
        string Version { get; }
        string FullName { get; }
        int LastErrorCode { get; }
        string LastErrorMessage { get; }
        object MBApplications { get; }
        object MIMapGen { get; }
        bool Visible { get; set; }
    }

    /// <summary>The MapBasic applications running in MapInfo Pro.</summary>
    public interface DMBApplications : IEnumerable
    {
        int Count { get; }
        DMapBasicApplication Item(object index);
    }

    public interface DMapBasicApplication
    {
        string FullName { get; }
        object MBGlobals { get; }
    }

    public interface DMBGlobals
    {
        DMBGlobal Item(object index);
    }

    public interface DMBGlobal
    {
        string Value { get; set; }
    }

    /// <summary>Access to the open tables' structure and rows.</summary>
    public interface DMIMapGen
    {
        object GetTable(string name);
    }

    public interface DMITable
    {
        object Fields { get; }
        object Rows { get; }
    }

    public interface DMIFields
    {
        int Count { get; }
        object Item(object index);
    }

    public interface DMIField
    {
        string Name { get; }
        short Type { get; }
        double Width { get; }
    }

    public interface DMIRows
    {
        int Count { get; }
        object Item(object index);
    }

    public interface DMIRow
    {
        string Value(object column);
    }
}
