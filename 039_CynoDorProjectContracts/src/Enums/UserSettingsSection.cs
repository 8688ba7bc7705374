/*
 * Names of user-settings sections; Allgemein has the value 0 and is the default.
 */
namespace CynoDor.Project.Contracts.Enums
{
    public enum UserSettingsSection
    {
        Allgemein,
        GroupSwitcher,
        Editor,
        WindowStartupLocation
    }
}
