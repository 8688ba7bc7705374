/*
 * Wraps one MapInfo table by its alias. Each property looks the alias up in the catalog again and
 * falls back to false, 0 or null when the lookup gives null. ClearData and OpenTable act on the
 * table through MapBasic and the catalog. OpenTable can rename the wrapper, and that also changes
 * the name MapInfoGis compares against in its cached TableInfo.
 */
using System;
using System.Data;

namespace CynoDor.Gis.MapInfo64
{
    public class TableInfo : BaseInfo
    {
        public TableInfo(string name, MapInfoGis mapInfoGis) : base(name, mapInfoGis)
        {
        }

        public bool Mappable => MapInfoGis.MapInfoProfessional.Catalog.Tables[Name]?.IsMappable ?? false;

        public bool Readonly => MapInfoGis.MapInfoProfessional.Catalog.Tables[Name]?.IsReadOnly ?? false;

        public string CoordSysString => MapInfoGis.MapInfoProfessional.Catalog.Tables[Name]?.CoordSysWithoutBounds;

        public long RowCount()
        {
            return MapInfoGis.MapInfoProfessional.Catalog.Tables[Name]?.RowCount() ?? 0;
        }

        public void Close(bool interactive = true)
        {
            MapInfoGis.MapInfoProfessional.Catalog.Tables[Name]?.Close(interactive);
        }

        /// <summary>
        /// The name is inserted unquoted into Delete From, and failures are only logged because
        /// throwException is false.
        /// </summary>
        public void ClearData()
        {
            MapInfoGis.Exec($"Delete From {Name}", false);
        }

        public class TableParams
        {
            public string Path { get; set; }

            public bool AddMap { get; set; }

            public bool Hide { get; set; }

            public bool IsTempTable { get; set; }

            public bool ReadOnly { get; set; }

            public string Name { get; set; }

            public bool CloseIfOpen { get; set; }

            public bool UserEditOff { get; set; }
        }

        /// <summary>
        /// An empty param.Name keeps the current name. Otherwise the wrapper takes the new alias
        /// before opening param.Path under it.
        /// </summary>
        public void OpenTable(TableParams param)
        {
            var name = param.Name;
            if (string.IsNullOrEmpty(name))
            {
                name = Name;
            }

            Name = name;
            MapInfoGis.MapInfoProfessional.Catalog.OpenTable(param.Path, Name, false);
        }

        public bool Open => MapInfoGis.MapInfoProfessional.Catalog.Tables[Name] != null;

        /// <summary>
        /// Returns a new, empty DataTable named after the table, with no rows or columns loaded
        /// from MapInfo.
        /// </summary>
        public DataTable DataTable
        {
            get
            {
                try
                {
                    return new DataTable(Name);
                }
                catch (Exception)
                {
                    return null;
                }
            }
        }
    }
}
