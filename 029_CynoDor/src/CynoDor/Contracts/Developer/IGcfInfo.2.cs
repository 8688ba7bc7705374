/*
 * Returns control descriptions matching a filter string, and a path through GetGcfPath.
 */
using System;
using System.Runtime.InteropServices;

namespace CynoDor.Contracts.Developer
{
  [CLSCompliant(true), ComVisible(false)]
  public interface IGcfInfo
  {
    IGcfControlInfo[] GetControlInfos(string filter);
    string GetGcfPath();
  }
}
