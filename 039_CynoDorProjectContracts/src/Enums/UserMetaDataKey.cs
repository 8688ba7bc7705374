/*
 * Keys for per-user metadata, tied by the MetaDataEnum attribute to the name UserMetaData and to
 * MetaDataTable.User. Each member's MetaData attribute lists, in order, a German description, a
 * type name, a default text, the allowed values, a flag and a category. The eight Sync keys share
 * the category Ausschnitt Export/Import, and most of them preset a control on an export or import
 * dialog and lock it. Url stands apart under the category CynoDor web.
 */
using CynoDor.Project.Contracts.Attributes;

namespace CynoDor.Project.Contracts.Enums
{
    [MetaDataEnum("UserMetaData", MetaDataTable.User)]
    public enum UserMetaDataKey
    {
        [MetaData(@"Setzt die Checkbox [Primärschlüssel ... prüfen] auf den Ausschnitt-Dialogen auf TRUE bzw. FALSE und ist sperrt sie (disable).", "Boolean", "True", new[] { "True", "False" }, false, "Ausschnitt Export/Import")]
        SyncPrimaryKeyCheck,

        /// <summary>
        /// Unlike the checkbox keys, this key and SyncIgnoreWarning grant the user an import
        /// permission rather than presetting a dialog control.
        /// </summary>
        [MetaData(@"Erlaubt dem User auch Importe anderer User durchzuführen", "Boolean", "True", new[] { "True", "False" }, false, "Ausschnitt Export/Import")]
        SyncAdmin,

        [MetaData(@"Erlaubt dem User auch Importe durchzuführen, die aufgrund von Datenfehlern eigentlich abgebrochen werden müssten.", "Boolean", "True", new[] { "True", "False" }, false, "Ausschnitt Export/Import")]
        SyncIgnoreWarning,

        [MetaData(@"Setzt die Checkbox [automatisch speichern] auf dem Ausschnitt-Import Dialog auf TRUE bzw. FALSE und sperrt sie (disable).", "Boolean", "True", new[] { "True", "False" }, false, "Ausschnitt Export/Import")]
        SyncAutoCommit,

        [MetaData(@"Setzt die Checkbox [automatisch komprimieren] auf dem Ausschnitt-Import Dialog auf TRUE bzw. FALSE und sperrt sie (disable).", "Boolean", "True", new[] { "True", "False" }, false, "Ausschnitt Export/Import")]
        SyncAutoPack,

        /// <summary>
        /// Typed String with an empty default and a null list, where the Boolean keys list True and
        /// False.
        /// </summary>
        [MetaData(@"Trägt ein fixes Exportverzeichnis für den Datenaustausch im Eingabefeld des Ausschnitt-Export-Dialogs ein und sperrt es (disable).", "String", "", null, false, "Ausschnitt Export/Import")]
        SyncExportPath,

        [MetaData(@"Setzt die Checkbox [Fortschrittsbalken anzeigen] auf den Ausschnitt-Dialogen auf TRUE bzw. FALSE und sperrt sie (disable).", "Boolean", "True", new[] { "True", "False" }, false, "Ausschnitt Export/Import")]
        SyncProgressbars,

        [MetaData(@"Setzt die Checkbox [SyncID an die Namen der Exportdateien anhängen] auf dem Ausschnitt-Export-Dialog auf TRUE bzw. FALSE und sperrt sie (disable).", "Boolean", "True", new[] { "True", "False" }, false, "Ausschnitt Export/Import")]
        SyncAddSyncID,

        [MetaData(@"Start URL", "String", "", null, false, "CynoDor web")]
        Url
    }
}
