// Stand-in for MapInfo Pro's marketplace content manager API (namespaces MapInfo.MiPro.micm[.Models]): the web
// client that asks the marketplace store. The stand-in signs in no account: it sends the plain HTTP request.
using System;
using System.IO;
using System.Net;
using System.Runtime.Serialization.Json;

namespace MapInfo.MiPro.micm
{
    public class CredentialManager
    {
        public static CredentialManager DefaultCredentialManager { get; } = new CredentialManager();

        public HttpWebResponse MakeRequest(IntPtr parentWindow, Uri uri, int timeoutSeconds, int readWriteTimeoutSeconds, bool signIn)
        {
            return MakeRequest(parentWindow, uri, timeoutSeconds, readWriteTimeoutSeconds, null, null, signIn);
        }

        public HttpWebResponse MakeRequest(IntPtr parentWindow, Uri uri, int timeoutSeconds, int readWriteTimeoutSeconds, byte[] body, string contentType, bool signIn)
        {
            var request = (HttpWebRequest)WebRequest.Create(uri);
            request.Timeout = timeoutSeconds * 1000;
            request.ReadWriteTimeout = readWriteTimeoutSeconds * 1000;
            if (body != null)
            {
                request.Method = "POST";
                request.ContentType = contentType;
                using (var stream = request.GetRequestStream()) stream.Write(body, 0, body.Length);
            }
            return (HttpWebResponse)request.GetResponse();
        }
    }

    public static class WebResponseExtensions
    {
        /// <summary>Reads the response body as JSON into T (a data contract).</summary>
        public static T GetJsonResponse<T>(this WebResponse response)
        {
            using (var stream = response.GetResponseStream())
            {
                return (T)new DataContractJsonSerializer(typeof(T)).ReadObject(stream);
            }
        }
    }
}

namespace MapInfo.MiPro.micm.Models
{
    /// <summary>The project's files import this namespace but use none of its types; this keeps the namespace present.</summary>
    internal static class ModelsNamespace
    {
    }
}
