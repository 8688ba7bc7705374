#region using
using System;
using System.Configuration;
using System.Security.Cryptography;
using System.Text;
#endregion using

namespace CynoDor.RibbonDesigner
{
    /// <summary>
    /// The designer's user settings: window position and size, registration key, and the proxy
    /// credentials (kept encrypted for the current Windows user).
    /// </summary>
    public sealed class UserSettings : ApplicationSettingsBase
    {
        public static UserSettings Default { get; } = (UserSettings)Synchronized(new UserSettings());

        [UserScopedSetting, DefaultSettingValue("0")]
        public double WindowLeft { get => (double)this[nameof(WindowLeft)]; set => this[nameof(WindowLeft)] = value; }

        [UserScopedSetting, DefaultSettingValue("0")]
        public double WindowTop { get => (double)this[nameof(WindowTop)]; set => this[nameof(WindowTop)] = value; }

        [UserScopedSetting, DefaultSettingValue("0")]
        public double WindowWidth { get => (double)this[nameof(WindowWidth)]; set => this[nameof(WindowWidth)] = value; }

        [UserScopedSetting, DefaultSettingValue("0")]
        public double WindowHeight { get => (double)this[nameof(WindowHeight)]; set => this[nameof(WindowHeight)] = value; }

        [UserScopedSetting, DefaultSettingValue("")]
        public string RegistrationKey { get => (string)this[nameof(RegistrationKey)]; set => this[nameof(RegistrationKey)] = value; }

        [UserScopedSetting, DefaultSettingValue("")]
        public string ProxyUsername { get => (string)this[nameof(ProxyUsername)]; set => this[nameof(ProxyUsername)] = value; }

        [UserScopedSetting, DefaultSettingValue("")]
        public string ProxyPassword { get => (string)this[nameof(ProxyPassword)]; set => this[nameof(ProxyPassword)] = value; }

        public string ProxyUsernameDecrypted { get => Decrypt(ProxyUsername); set => ProxyUsername = Encrypt(value); }

        public string ProxyPasswordDecrypted { get => Decrypt(ProxyPassword); set => ProxyPassword = Encrypt(value); }

        static string Encrypt(string value)
        {
            return value.IsEmpty() ? string.Empty
                : Convert.ToBase64String(ProtectedData.Protect(Encoding.UTF8.GetBytes(value), null, DataProtectionScope.CurrentUser));
        }

        static string Decrypt(string value)
        {
            return value.IsEmpty() ? string.Empty
                : Encoding.UTF8.GetString(ProtectedData.Unprotect(Convert.FromBase64String(value), null, DataProtectionScope.CurrentUser));
        }
    }
}
