/*
 * Returns control descriptions selected by a filter string, and a path string.
 */
namespace CynoDor.Developer
{
    [System.CLSCompliant(true)]
    [System.Runtime.InteropServices.ComVisible(false)]
    public interface IGCFInfo
    {
        IGCFControlInfo[] GetControlInfos(string filter);

        string GetGCFPath();
    }
}
