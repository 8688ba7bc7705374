/*
 * Writes a MapInfo workspace for a map window to a temporary file and lists a map window's layers.
 * ExportWorkspace works only while a front map exists: it temporarily renames the project window
 * to "workbook", writes the file, then restores the old name. A failure in any of these steps
 * returns null instead of a path.
 */
using CynoDor.Contracts.Gis;
using CynoDor.Contracts.Gis.IGisApplication.IMapper;
using CynoDor.Shared.Tools;
using Microsoft.VisualBasic.CompilerServices;
using System;
using System.Collections.Generic;
using System.IO;
using System.Runtime.InteropServices;

namespace CynoDor.Gis.MapInfo
{
    [ComVisible(false)]
    public class MIWorkspaceExporter
    {
        /// <summary>
        /// Создает временный WOR
        /// </summary>
        /// <param name="mapinfoApplication">MapInfo Application</param>
        /// <param name="windowId">окно с которого будет экспортирована карта в WOR файл</param>
        /// <returns>Путь к созданному файлу/NULL</returns>
        public static string ExportWorkspace(Application mapinfoApplication, int windowId)
        {
            string projectWindowName;
            // If the front map alias converts to zero or less, no file is touched and null is
            // returned.
            if (Conversions.ToInteger(mapinfoApplication.FrontMapAlias()) > 0)
            {
                string originalWindowName = null;
                int projektWindowId = 0;
                // The file name is fixed, so each call overwrites the file from the previous call.
                string text = Path.Combine(Path.GetTempPath(), "tmpMapWindow.wor");
                try
                {
                    projektWindowId = Conversions.ToInteger(mapinfoApplication.ProjektWindowId);
                    originalWindowName = mapinfoApplication.Window(projektWindowId).Name;
                    mapinfoApplication.Window(projektWindowId).Name = "workbook";
                    InOut.DeleteFile(text);
                    // A windowId of zero or less exports the whole workspace, not a single window.
                    if (windowId > 0)
                    {
                        string windowInfo = mapinfoApplication.MiEval(string.Format("WindowInfo({0},15)", windowId));
                        // Code page 1250 is used when writing the WindowInfo text.
                        File.WriteAllText(text, windowInfo, System.Text.Encoding.GetEncoding(1250));
                    }
                    else
                    {
                        mapinfoApplication.ExportWorkspace(text);
                    }
                }
                catch (Exception)
                {
                    // Null tells the caller the export failed, but the window name is still
                    // restored below.
                    text = null;
                }

                // The name is restored only if it was read before any failure.
                if (Conversions.ToInteger(mapinfoApplication.FrontMapAlias()) > 0 && !string.IsNullOrEmpty(originalWindowName))
                {
                    mapinfoApplication.Window(projektWindowId).Name = originalWindowName;
                }
                projectWindowName = text;
            }
            else
            {
                projectWindowName = null;
            }
            return projectWindowName;
        }


        /// <summary>
        /// Получить список слоев окна в порядке отображения
        /// </summary>
        /// <param name="mapinfoApplication">MapInfo Application</param>
        public static List<ILayer> GetMapinfoLayers(Application mapinfoApplication, int windowId)
        {
            var windowLayers = new List<ILayer>();

            // Indexes run from 0 to Count - 1, so a map with 3 layers adds layers 0, 1 and 2 in
            // that order.
            for (int j = 0, loopTo = mapinfoApplication.Map(windowId).Layers.Count - 1; j <= loopTo; j++)
            {
                windowLayers.Add(mapinfoApplication.Map(windowId).Layer(j));
            }

            return windowLayers;
        }
    }
}
