/*
 * Exposes one row of the application configuration table as typed, read-write properties. Each
 * getter reads a column through the base class's typed helpers, and each setter writes straight
 * back into the same DataRow through the UpdateColumn extension, so every change is visible at
 * once to anyone holding that row. Column names come from the constants in ConfigApplication, the
 * class that also defines the table's schema. Several properties are marked obsolete but still map
 * to live columns.
 */
using System;
using CynoDor.Project.Contracts.Config.Tables;
using CynoDor.Contracts.Developer;
using CynoDor.Extensions;
using System.Data;

namespace CynoDor.Project.Contracts.Config
{
    public class ConfigApplicationInfo : ConfigInfoBase, IGcfFApplicationInfo
    {
        public ConfigApplicationInfo(DataRow cfgRow) : base(cfgRow)
        {
        }

        /// <summary>
        /// The int Id and the explicit long Id for IGcfFApplicationInfo read and write the same
        /// column, so both views always show one value.
        /// </summary>
        public int Id { get => GetIntValue(ConfigApplication.ColId); set => Row.UpdateColumn(ConfigApplication.ColId, value); }

        public string Name { get => GetStringValue(ConfigApplication.ColName, true); set => Row.UpdateColumn(ConfigApplication.ColName, value); }

        public double Version { get => Convert.ToDouble(GetStringValue(ConfigApplication.ColVersion, true)); set => Row.UpdateColumn(ConfigApplication.ColVersion, value); }

        public string HelpFile { get => GetStringValue(ConfigApplication.ColHelpfile, true); set => Row.UpdateColumn(ConfigApplication.ColHelpfile, value); }

        public string CopyRight { get => GetStringValue(ConfigApplication.ColCopyright, true); set => Row.UpdateColumn(ConfigApplication.ColCopyright, value); }

        public string Company { get => GetStringValue(ConfigApplication.ColCompany, true); set => Row.UpdateColumn(ConfigApplication.ColCompany, value); }

        public string PlugIn { get => GetStringValue(ConfigApplication.ColPlugin, true); set => Row.UpdateColumn(ConfigApplication.ColPlugin, value); }

        public bool CopyNewObject { get => GetBoolValue(ConfigApplication.ColCopyNewObject); set => Row.UpdateColumn(ConfigApplication.ColCopyNewObject, value); }

        public bool Objektgestaltung { get => GetBoolValue(ConfigApplication.ColObjektgestaltung); set => Row.UpdateColumn(ConfigApplication.ColObjektgestaltung, value); }

        public string HistorieTabelle { get => GetStringValue(ConfigApplication.ColHistorietabelle, true); set => Row.UpdateColumn(ConfigApplication.ColHistorietabelle, value); }

        public bool HistorieManuell { get => GetBoolValue(ConfigApplication.ColHistoriemanuell); set => Row.UpdateColumn(ConfigApplication.ColHistoriemanuell, value); }

        public string HistorieBearbeiterSpalten { get => GetStringValue(ConfigApplication.ColHistoriecolumnnames, true); set => Row.UpdateColumn(ConfigApplication.ColHistoriecolumnnames, value); }

        /// <summary>
        /// This explicit interface member is the one seen only by callers holding the object as
        /// IGcfFApplicationInfo; it reads the column through GetLongValue instead of GetIntValue.
        /// </summary>
        [Obsolete]
        long IGcfFApplicationInfo.Id { get => GetLongValue(ConfigApplication.ColId); set => Row.UpdateColumn(ConfigApplication.ColId, value); }

        public string StartMakro { get => GetStringValue(ConfigApplication.ColStartmakro, true); set => Row.UpdateColumn(ConfigApplication.ColStartmakro, value); }

        /// <summary>
        /// These obsolete members still read and write real columns, so removing one also drops
        /// access to that column's data through this class.
        /// </summary>
        [Obsolete]
        public bool MultiUserMapEdit { get => GetBoolValue(ConfigApplication.ColMultiusermapedit); set => Row.UpdateColumn(ConfigApplication.ColMultiusermapedit, value); }

        [Obsolete]
        public string Icon { get => GetStringValue(ConfigApplication.ColIcon, true); set => Row.UpdateColumn(ConfigApplication.ColIcon, value); }

        [Obsolete]
        public bool NoStartUpdate { get => GetBoolValue(ConfigApplication.ColNostartUpdate); set => Row.UpdateColumn(ConfigApplication.ColNostartUpdate, value); }

        [Obsolete]
        public bool ShowControlId { get => GetBoolValue(ConfigApplication.ColShowcontrolId); set => Row.UpdateColumn(ConfigApplication.ColShowcontrolId, value); }

        [Obsolete]
        public bool KarteiDirektButton { get => GetBoolValue(ConfigApplication.ColKarteiDirektButton); set => Row.UpdateColumn(ConfigApplication.ColKarteiDirektButton, value); }

        [Obsolete]
        public string Projektverwaltung { get => GetStringValue(ConfigApplication.ColProjektverwaltung, true); set => Row.UpdateColumn(ConfigApplication.ColProjektverwaltung, value); }

        [Obsolete]
        public bool KeineBemInLegende { get => GetBoolValue(ConfigApplication.ColKeineBemInLegende); set => Row.UpdateColumn(ConfigApplication.ColKeineBemInLegende, value); }

        [Obsolete]
        public bool ObjektgestaltungKartei { get => GetBoolValue(ConfigApplication.ColObjektgestaltungKartei); set => Row.UpdateColumn(ConfigApplication.ColObjektgestaltungKartei, value); }
    }
}
