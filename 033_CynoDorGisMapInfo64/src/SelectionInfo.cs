/*
 * Reports the current selection. Its base table and count come from the catalog, and Name turns
 * the selection into a table alias, falling back to MapBasic SelectionInfo(2) when the catalog
 * call throws.
 */
using System;
using CynoDor.Extensions;

namespace CynoDor.Gis.MapInfo64
{
    public class SelectionInfo : BaseInfo
    {
        public SelectionInfo(string name, MapInfoGis mapInfoGis) : base(name, mapInfoGis)
        {
        }

        public string BaseTable => MapInfoGis.MapInfoProfessional.Catalog?.SelectionBaseTable()?.Alias;

        /// <summary>
        /// Hides BaseInfo.Name, so code holding this object as a BaseInfo reads the constructor
        /// name instead, which is null when it comes from MapInfoGis.Selection. A null alias is
        /// returned as it is, and only an exception triggers the fallback.
        /// </summary>
        public new string Name
        {
            get
            {
                try
                {
                    var selAlias = MapInfoGis.MapInfoProfessional.Catalog.ConvertSelectionToTable()?.Alias;
                    return selAlias;
                }
                catch (Exception)
                {
                    // ignored
                }

                return Eval("SelectionInfo(2)");
            }
        }

        public int Count => MapInfoGis.MapInfoProfessional.Catalog.SelectionCount();
    }
}
