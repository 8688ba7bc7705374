using System.Runtime.InteropServices;
using System.Text;

namespace CynoDor.Shared.Tools
{
	/// <summary>
	/// The win 32 api.
	/// </summary>
	public class Win32API
	{
		#region Constants and Fields

		/// <summary>
		/// The f ind executable a.
		/// </summary>
		[DllImport("shell32.dll", EntryPoint = "FindExecutable")]
		private static extern System.IntPtr FindExecutableA(string lpFile, string lpDirectory, StringBuilder lpResult);

		#endregion

		#region Public Methods

		/// <summary>
		/// The find executable.
		/// </summary>
		/// <param name="filename">
		/// The filename.
		/// </param>
		/// <returns>
		/// The <see cref="string"/>.
		/// </returns>
		public static string FindExecutable(string filename)
		{
			var sb = new StringBuilder(1024);
			long result = FindExecutableA(filename, string.Empty, sb).ToInt64();

			// Return code <32 is an error value
			if (result < 32) 
				return string.Format("Error: ({0})", result);
			
			return sb.ToString();
		}

		#endregion
	}
}
