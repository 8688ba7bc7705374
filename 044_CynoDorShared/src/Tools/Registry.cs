namespace CynoDor.Shared.Tools
{
	/// <summary>
	/// Registry access used by OsInfo (internal: outside this assembly Registry stays Microsoft.Win32.Registry).
	/// </summary>
	internal static class Registry
	{
		/// <summary>
		/// Value of the entry <paramref name="name"/> under the full key path (e.g. HKEY_LOCAL_MACHINE\SOFTWARE\...)
		/// as text, or <paramref name="default"/> when the key or the entry is missing.
		/// </summary>
		public static string RegistryRead(string keyPath, string name, string @default)
		{
			object value = Microsoft.Win32.Registry.GetValue(keyPath, name, null);
			return value == null ? @default : value.ToString();
		}
	}
}
