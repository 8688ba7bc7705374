using System;
using System.Collections.Generic;
using System.Windows;
using CynoDor.Gis.MapInfo64.Ribbon;
using System.Windows.Input;
namespace CynoDor.Icons.IconChooser.Views
{
  public static class ViewHelper
  {
    /// <summary>
    /// Shared by all callers and never emptied, so each file name keeps one reader for the process
    /// lifetime. Keys compare case-sensitively, so differently cased paths get separate readers.
    /// </summary>
    private static readonly Dictionary<string, ResourceReader> ResourceReaderList = new Dictionary<string, ResourceReader>();

    /// <summary>
    /// Setzt den Cursor auf ein WartenCursor
    /// </summary>
    /// <param name="owner">Eine Form als referenz falls diese ein StackCursor hat</param>
    public static void SetWaitCursor(Window owner)
    {
      if (owner != null)
        owner.Cursor = Cursors.Wait;

      // OverrideCursor applies application-wide, not only to owner.
      Mouse.OverrideCursor = Cursors.Wait;
    }

    /// <summary>
    /// Setzt den Cursor zurück auf den Standard-Cursor
    /// </summary>
    /// <param name="owner">Eine Form als referenz falls diese ein StackCursor hat</param>
    public static void ResetCursor(Window owner)
    {
      if (owner != null)
        owner.Cursor = Cursors.Arrow;

      Mouse.OverrideCursor = null;
    }

    /// <summary>
    /// Gibt den ResourceReader-Instanz zurück.
    /// </summary>
    /// <param name="filename">Die Filename der DLL</param>
    public static ResourceReader GetResourceReader(string filename)
    {
      //Sollte den Resource reader schon ein Entrag sein dan wird dieser direckt zurück gegeben
      if (ResourceReaderList.ContainsKey(filename))
        return ResourceReaderList[filename];

      //Prüft ob es sich um eine DLL-Datei handelt. Es sollte keine Exception 
      //beim Laden bekommen, da die Datei vorher geprüft wird
      if (!ResourceReader.CheckFile(filename))
        return null;

      //ResourceReader anhängen und den Filenamen hinterlegen
      var reader = new ResourceReader
      {
        FileName = filename
      };
      // Files that fail CheckFile are not cached, so they are checked again on every call.
      ResourceReaderList.Add(filename, reader);

      return ResourceReaderList[filename];
    }
  }
}
