/*
 * Declares HandleQuotes, a string-to-string helper that IGisApplication inherits.
 */
using System;
using System.Runtime.InteropServices;

namespace CynoDor.Contracts.Gis
{
  [CLSCompliant(true), ComVisible(false)]
  public interface IGisCommon
  {
    string HandleQuotes(string val);
  }
}
