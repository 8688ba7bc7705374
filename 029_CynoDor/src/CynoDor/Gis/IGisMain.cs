/*
 * Holds the GIS data object, which is settable, and the application object, which is read-only.
 */
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;


namespace CynoDor.Gis
{
    [ComVisible(false)]
    public interface IGisMain
    {
        IGisData GisData { get; set; }
        IGisApplication GisApplication { get; }
    }
}
