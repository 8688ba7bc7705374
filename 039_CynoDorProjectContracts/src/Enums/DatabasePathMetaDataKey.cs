/*
 * Keys for database-path metadata, linked to DatabasePathMetaData and MetaDataTable.DatabasePath;
 * each MetaData attribute gives a label, type name, string default, allowed values and a subLabel
 * naming the database system.
 */
using System;
using CynoDor.Project.Contracts.Attributes;

namespace CynoDor.Project.Contracts.Enums
{
    /// <summary>
    ///     Definiert Datenbankverbindung
    /// </summary>
    [MetaDataEnum(nameof(DatabasePathMetaData), MetaDataTable.DatabasePath)]
    public enum DatabasePathMetaDataKey
    {
        [MetaData("Datenbankverbindung ohne Oracle-Client (nicht in Mapinfo)", nameof(Boolean), "True", new[] { "True", "False" }, subLabel: "Oracle")]
        Direct,
        [MetaData("Schemaname (abweichend vom Benutzernamen)", nameof(String), "", null, showInUi: false)]
        Schema,
        /// <summary>
        /// Each allowed value pairs a version with a year, split by a semicolon, e.g. 10;2008.
        /// </summary>
        [MetaData("Sql Server Native Client Version", nameof(String), "10", new[] { "10;2008", "11;2012" }, subLabel: "SQL Server")]
        OdbcClientVersion,
        /// <summary>
        /// The type is the literal Integer rather than a nameof value.
        /// </summary>
        [MetaData("Port", "Integer", "5432", subLabel: "PostGIS")]
        Port
    }
}
