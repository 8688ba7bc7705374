// Settings of the icon chooser (Properties/Settings.settings): the last searches, kept per user.
namespace CynoDor.Icons.IconChooser.Properties
{
    [global::System.Runtime.CompilerServices.CompilerGeneratedAttribute()]
    internal sealed partial class Settings : global::System.Configuration.ApplicationSettingsBase
    {
        private static Settings defaultInstance = (Settings)Synchronized(new Settings());

        public static Settings Default => defaultInstance;

        [global::System.Configuration.UserScopedSettingAttribute()]
        public string[] IconChooserSearchHistory
        {
            get => (string[])this["IconChooserSearchHistory"];
            set => this["IconChooserSearchHistory"] = value;
        }
    }
}
