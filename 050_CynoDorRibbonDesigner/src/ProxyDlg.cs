#region using
using System.Net;
#endregion using

namespace CynoDor.RibbonDesigner
{
    /// <summary>
    /// Proxy access of the program (for the licence service).
    /// </summary>
    public static class ProxyDlg
    {
        /// <summary>
        /// Gives the system proxy the credentials stored in the user settings.
        /// </summary>
        public static void InitProxy()
        {
            var proxy = WebRequest.GetSystemWebProxy();
            proxy.Credentials = new NetworkCredential(UserSettings.Default.ProxyUsernameDecrypted, UserSettings.Default.ProxyPasswordDecrypted);
            WebRequest.DefaultWebProxy = proxy;
        }
    }
}
