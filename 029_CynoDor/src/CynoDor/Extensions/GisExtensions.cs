using System.Linq;
using CynoDor.Gis.MapInfo;

namespace CynoDor.Extensions
{
    /// <summary>
    /// Provides extension methods for all gis related tasks.
    /// </summary>
    [System.Runtime.InteropServices.ComVisibleAttribute(false)]
    public static class GisExtensions
    {
        /// <summary>
        ///     Converts/casts <paramref name="dataGis" /> to MapInfo.Data
        /// </summary>
        public static Data ToMIDataGis(CynoDor.Contracts.Gis.IGisData dataGis)
        {
            // MapInfo data is returned unchanged. Mix data yields its MapInfo part, and anything
            // else yields null.
            var dataGisMi = dataGis as Data;
            if (dataGisMi.IsNotNull())
                return dataGisMi;

            var dataGis1 = dataGis as CynoDor.Gis.Mix.Data;
            // This is also null when the Mix data has no MapInfo part.
            return (dataGis1.IsNotNull() && dataGis1.MiDataGis.IsNotNull() ? dataGis1.MiDataGis : null);
        }

        /// <summary>
        ///     Converts/casts <paramref name="dataGis" /> to Mix.Data
        /// </summary>
        public static CynoDor.Gis.Mix.Data ToMixDataGis(CynoDor.Contracts.Gis.IGisData dataGis)
        {
            return (dataGis as Gis.Mix.Data);
        }

        /// <summary>
        ///     Converts/casts <paramref name="tableInfo" /> to MapInfo.Data.TableInfo
        /// </summary>
        public static Data.TableInfo ToMiTable(Contracts.Gis.IGisData.ITable tableInfo)
        {
            return (tableInfo as Data.TableInfo);
        }

        /// <summary>
        ///     Returns the corresponding <see cref="Contracts.Data.IDatabase" />-instance for a <see cref="Gis.Mix.Data" />
        ///     instance and one if it's contained tables (<paramref name="tableName" />).
        /// </summary>
        public static Contracts.Data.IDatabase GetIDatabase(Gis.Mix.Data mixDataGis, string tableName)
        {
            // Each branch depends on GisType matching the concrete class. A mismatch makes the
            // as-cast null, and reading DbObject then throws NullReferenceException. MapInfo and
            // other types return null.
            var baseTableGis = mixDataGis.TableManager.GetBaseTableGis(tableName, false);
            switch (baseTableGis.GisType)
            {
                case Contracts.Gis.IGis.GisType.SQLServer:
                    return (baseTableGis as Gis.SQLServer.Data).DbObject;
                case Contracts.Gis.IGis.GisType.Oracle:
                    return (baseTableGis as Gis.Oracle.Data).DbObject;
                case Contracts.Gis.IGis.GisType.PostGis:
                    return (baseTableGis as Gis.PostGis.Data).DbObject;
                default:
                    return null;
            }
        }

        /// <summary>
        ///     Returns the corresponding <see cref="Contracts.Data.IDatabase" />-instance for the data gis contained in
        ///     <paramref name="tableInfo" />.
        /// </summary>
        public static Contracts.Data.IDatabase GetIDatabase(Contracts.Gis.IGisData.ITable tableInfo)
        {
            // The switch uses the table's own TableType, not the GisType of its data, under the
            // same rule that the type and class must match.
            switch (tableInfo.TableType)
            {
                case Contracts.Gis.IGis.TableType.SQLServer:
                    return (tableInfo.DataGis as Gis.SQLServer.Data).DbObject;
                case Contracts.Gis.IGis.TableType.Oracle:
                    return (tableInfo.DataGis as Gis.Oracle.Data).DbObject;
                case Contracts.Gis.IGis.TableType.PostGis:
                    return (tableInfo.DataGis as Gis.PostGis.Data).DbObject;
                default:
                    return null;
            }
        }

        /// <summary>
        ///     Returns the corresponding <see cref="Contracts.Gis.IGis.TableType"/> for the data gis contained in
        ///     <paramref name="dataGis" />.
        /// </summary>
        public static Contracts.Gis.IGis.TableType GetTableType(Contracts.Gis.IGisData dataGis)
        {
            switch (dataGis.GisType)
            {
                case Contracts.Gis.IGis.GisType.SQLServer:
                    return Contracts.Gis.IGis.TableType.SQLServer;
                case Contracts.Gis.IGis.GisType.Oracle:
                    return Contracts.Gis.IGis.TableType.Oracle;
                case Contracts.Gis.IGis.GisType.PostGis:
                    return Contracts.Gis.IGis.TableType.PostGis;
                // Every type other than the three database types counts as MapInfo.
                default:
                    return Contracts.Gis.IGis.TableType.MapInfo;
            }
        }

        /// <summary>
        ///     Returns the primary key column of the specified <paramref name="tableInfo" />.
        /// </summary>
        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design",
            "CA1062:Validate arguments of public methods", MessageId = "2")]
        public static Contracts.Gis.IGisData.ITable.IColumn GetPrimaryKey(Contracts.Gis.IGisData.ITable tableInfo,
            bool showError = true)
        {
            // A null table returns null without error, even when showError is true.
            if (tableInfo.IsNull())
                return null;

            var pkColumns = tableInfo.PrimaryKeyColumns;
            // The exception is thrown only when showError is true. Otherwise a table with no key
            // gives null, and one with several keys gives the first key column.
            if (pkColumns.Count != 1 && showError)
                throw new System.ArgumentOutOfRangeException(string.Format(
                    "Für die Tabelle {0} muss in der Datenbank genau eine Spalte als Primärschlüssel gesetzt sein.",
                    tableInfo.Name.Highlight()));

            return pkColumns.FirstOrDefault();
        }

        /// <summary>
        ///     Closes tables which are a combination of multiple
        ///     tables.
        /// </summary>
        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design",
            "CA1062:Validate arguments of public methods", MessageId = "0")]
        public static void CloseMultiJoinTables(Contracts.Gis.IGisData dataGis)
        {
            var mixDataGis = dataGis as Gis.Mix.Data;
            // Data that is not Mix has no combined tables, so nothing happens.
            if (mixDataGis.IsNotNull())
            {
                foreach (var tableItem in mixDataGis.TableManager.GetTempTableNames())
                {
                    var tempTableName = tableItem;
                    // Only temp tables whose key starts with tmpMultiJoin are closed. Other temp
                    // tables stay open.
                    if (tempTableName.Key.StartsWithIC("tmpMultiJoin"))
                        mixDataGis.TableManager.GetTempTable(tempTableName.Key).Close();
                }
            }
        }
    }
}
