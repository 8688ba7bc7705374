namespace CynoDor.Shared.Tools
{
	/// <summary>
	/// Class Regexp
	/// </summary>
	public class Regexp
	{
		/// <summary>
		/// The is hyper link.
		/// </summary>
		/// <param name="strIn">
		/// The str in.
		/// </param>
		/// <returns>
		/// The <see cref="bool"/>.
		/// </returns>
		public static bool IsHyperLink(string strIn)
		{
			return strIn.StartsWith(@"http://") || strIn.StartsWith(@"https://") || strIn.StartsWith("www.") ||
					strIn.StartsWith(@"ftp://") || strIn.StartsWith(@"ftp.");
		}

		/// <summary>
		/// The is local path.
		/// </summary>
		/// <param name="strIn">
		/// The str in.
		/// </param>
		/// <returns>
		/// The <see cref="bool"/>.
		/// </returns>
		public static bool IsLocalPath(string strIn)
		{
			return strIn.IndexOf(@":") == 1 && System.Text.RegularExpressions.Regex.IsMatch(strIn, @"([a-zA-Z]\:\\)");
		}

		/// <summary>
		/// The is network path.
		/// </summary>
		/// <param name="strIn">
		/// The str in.
		/// </param>
		/// <returns>
		/// The <see cref="bool"/>.
		/// </returns>
		public static bool IsNetworkPath(string strIn)
		{
			return strIn.StartsWith(@"\\") && System.Text.RegularExpressions.Regex.IsMatch(strIn, @"(\\\\[a-zA-Z])");
		}

		/// <summary>
		/// The is regular path.
		/// </summary>
		/// <param name="strIn">
		/// The str in.
		/// </param>
		/// <returns>
		/// The <see cref="bool"/>.
		/// </returns>
		public static bool IsRegularPath(string strIn)
		{
			var isNetwork = System.Text.RegularExpressions.Regex.IsMatch(strIn, @"^((([a-zA-Z]:)|(\\{2}[\w,\-,_]+)|(\\{2}(?:(?:25[0-5]|2[0-4]\d|[01]\d\d|\d?\d)(?(?=\.?\d)\.)){4}))(\\(\w[\w ]*)))");

			return isNetwork;
		}

		/// <summary>
		/// The is integer.
		/// </summary>
		/// <param name="strIn">
		/// The str in.
		/// </param>
		/// <returns>
		/// The <see cref="bool"/>.
		/// </returns>
		public static bool IsInteger(string strIn)
		{
			return !string.IsNullOrEmpty(strIn) && System.Text.RegularExpressions.Regex.IsMatch(strIn, @"^-?[0-9]+\z");
		}
	}
}
