/*
 * Keeps process-wide static state for the GIS layer: one TableManager created when the class
 * initializes, a session id that stays null until set, a cached en-US culture, and an error
 * protocol built on first use.
 */
using System.Runtime.InteropServices;
using CynoDor.Gis.Tables;

namespace CynoDor.Gis
{

	[ComVisible(false)]
	public class Globals
	{
		private static string _SessionId;
		private static TableManager _TableManager = new TableManager();
		protected internal static TableManager TableManager {
			get { return _TableManager; }
		}

		protected internal static string SessionId {
			get { return _SessionId; }
			set { _SessionId = value; }
		}

		private static System.Globalization.CultureInfo _CultureInfoEn = System.Globalization.CultureInfo.GetCultureInfo("en-US");
		protected internal static System.Globalization.CultureInfo CultureInfoEn {
			get { return _CultureInfoEn; }
		}

		private static CynoDor.Shared.Error.Protocol _protocol;
		internal static CynoDor.Shared.Error.Protocol Protocol {
			get {
				// Built on the first read, then the same instance is returned on every later read.
				if (_protocol.IsNull()) {
					_protocol = new CynoDor.Shared.Error.Protocol();
				}
				return _protocol;
			}
		}

	}
}
