/*
 * Keys for per-user application data, linked to UserAppData and MetaDataTable.UserAppData; only
 * SaveOnClose carries a MetaData attribute, with Boolean type and default False.
 */
using System;
using CynoDor.Project.Contracts.Attributes;

namespace CynoDor.Project.Contracts.Enums
{
    /// <summary>
    /// AppData-Metadatenenum
    /// </summary>
    [MetaDataEnum(nameof(UserAppData), MetaDataTable.UserAppData)]
    public enum UserAppDataKey
    {
        /// <summary>
        /// Value 0, so it is the enum default.
        /// </summary>
        LastApplicationType,
        ///<summary>
        ///Beim Beenden speichern True/False
        ///</summary>
        [MetaData("Beim Beenden speichern", nameof(Boolean), "False")]
        SaveOnClose,
        ManagementStartupTab,
        Rights,
        UseAlkis,
        LicenceType,
        MachineName,
        LastGroupStatus,
        InterfaceName,
        StartGroupCollection,
        LoginMessage,
        Message,
        UseWindowsLogin,
        UserAliasName,
        ArchivingFolder
    }
}
