/*
 * A plug-in is handed an IKarteiBL and runs functions chosen by name.
 */
using System.Runtime.InteropServices;

namespace CynoDor.Developer.PlugIn
{
    [ComVisible(false)]
    public interface IPlugIn
    {
        void InitializeKarteiBL(IKarteiBL karteiBL);

        void ExecuteFunction(string functionName);
    }
}
