/*
 * Keys for stored user settings; most are bare names, and only four of them carry MetaData
 * attributes giving a description, a type and a default.
 */
using CynoDor.Project.Contracts.Attributes;

namespace CynoDor.Project.Contracts.Enums
{
    public enum UserSettingsKey
    {
        DebugType,
        DeveloperMode,
        IntegratedSecurity,
        UseMultiCynoDorManagement,
        CynoDorManagement,
        LastUser,
        ReportPfad,
        DefaultFormPath,
        ReportKarteikarte,
        LastGroupCollectionId,

        [MetaData("Sichtbarkeit", "bool", "false")]
        Visible,
        MainWindowCloseButton,

        /// <summary>
        /// The option texts Docked and Floating match the member names of WindowStateKey.
        /// </summary>
        [MetaData("Groupchooser docked/floating", "bool", "floating", new[] { "Docked", "Floating" })]
        WindowState,

        [MetaData("Groupchooser nach dem Laden Schließen ", "bool", "false")]
        CloseOnLoad,

        [MetaData("Mapinfo beim Beenden von CynoDor Schließen ", "bool", "true")]
        CloseMiOnExit,
    }
}
