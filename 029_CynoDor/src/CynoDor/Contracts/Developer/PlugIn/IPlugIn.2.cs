/*
 * Gives a plug-in an IKarteiBl through InitializeKarteiBl, and runs named functions through
 * ExecuteFunction.
 */
using System.Runtime.InteropServices;

namespace CynoDor.Contracts.Developer.PlugIn
{
  [ComVisible(false)]
  public interface IPlugIn
  {
    void InitializeKarteiBl(IKarteiBl karteiBL);
    void ExecuteFunction(string functionName);
  }
}
