// Stand-in for the MapInfo Marketplace web store: the API that 015's AwsRepository asks and the bucket its download
// links point at. It serves a store folder on 127.0.0.1:
//   <store>/<product_id>/<version>/product.json   the product as the store lists it (product_id, product_name, version, ...)
//   <store>/<product_id>/<version>/package.zip    the product package (Metadata.xml and AppContent/)
// Requests (under any path prefix, such as /prod/appstore/v1/):
//   GET  .../product?product_id=X                  every version of X (an empty list when X is unknown)
//   GET  .../downloadurl?product_id=X&version=V    the download link of that version's package
//   POST .../transaction                           an install record (JSON), kept and appended to <store>/transactions.log
//   GET  /files/<product_id>/<version>/package.zip the package (404 when the version has none)
// Every API answer is the store's envelope: {"statusCode":…, "headers":{"Content-Type":…}, "body":"<JSON>"}.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;

namespace MarketplaceStore
{
    public class StoreServer : IDisposable
    {
        private readonly string _root;
        private readonly HttpListener _listener = new HttpListener();
        private readonly Thread _thread;

        /// <summary>Serves the store folder on 127.0.0.1 at the port given, or at a free one for 0.</summary>
        public StoreServer(string storeFolder, int port = 0)
        {
            _root = storeFolder;
            if (port == 0)
            {
                var probe = new TcpListener(IPAddress.Loopback, 0);
                probe.Start();
                port = ((IPEndPoint)probe.LocalEndpoint).Port;
                probe.Stop();
            }
            BaseAddress = $"http://127.0.0.1:{port}/";
            _listener.Prefixes.Add(BaseAddress);
            _listener.Start();
            _thread = new Thread(Serve) { IsBackground = true };
            _thread.Start();
        }

        public string BaseAddress { get; }

        /// <summary>The install records received, as sent.</summary>
        public List<string> Transactions { get; } = new List<string>();

        private void Serve()
        {
            while (_listener.IsListening)
            {
                HttpListenerContext context;
                try
                {
                    context = _listener.GetContext();
                }
                catch (Exception)
                {
                    return;
                }
                try
                {
                    Answer(context);
                }
                catch (Exception e)
                {
                    Send(context.Response, 500, "text/plain", Encoding.UTF8.GetBytes(e.Message));
                }
            }
        }

        private void Answer(HttpListenerContext context)
        {
            var request = context.Request;
            var path = request.Url.AbsolutePath;
            var endpoint = path.TrimEnd('/').Split('/').Last();
            var productId = request.QueryString["product_id"];

            if (path.StartsWith("/files/"))
            {
                var file = Path.Combine(_root, Uri.UnescapeDataString(path.Substring("/files/".Length)).Replace('/', Path.DirectorySeparatorChar));
                if (File.Exists(file))
                    Send(context.Response, 200, "application/zip", File.ReadAllBytes(file));
                else
                    Send(context.Response, 404, "text/plain", Encoding.UTF8.GetBytes("Not found"));
            }
            else if (endpoint == "product" && request.HttpMethod == "GET")
            {
                var versions = new JArray(VersionFolders(productId).Select(v => JObject.Parse(File.ReadAllText(Path.Combine(v, "product.json")))));
                SendEnvelope(context.Response, HttpStatusCode.OK, versions.ToString(Formatting.None));
            }
            else if (endpoint == "downloadurl" && request.HttpMethod == "GET")
            {
                Version.TryParse(request.QueryString["version"] ?? "", out var wanted);
                var folder = VersionFolders(productId).FirstOrDefault(v => Version.TryParse(Path.GetFileName(v), out var found) && found == wanted);
                if (folder == null)
                {
                    SendEnvelope(context.Response, HttpStatusCode.NotFound, "{}");
                    return;
                }
                var message = new JObject
                {
                    ["product_id"] = productId,
                    ["version"] = Path.GetFileName(folder),
                    ["presignedURL"] = $"{BaseAddress}files/{Uri.EscapeDataString(productId)}/{Path.GetFileName(folder)}/package.zip",
                };
                SendEnvelope(context.Response, HttpStatusCode.OK, message.ToString(Formatting.None));
            }
            else if (endpoint == "transaction" && request.HttpMethod == "POST")
            {
                string body;
                using (var reader = new StreamReader(request.InputStream, request.ContentEncoding)) body = reader.ReadToEnd();
                JObject.Parse(body);
                lock (Transactions) Transactions.Add(body);
                File.AppendAllText(Path.Combine(_root, "transactions.log"), body + Environment.NewLine);
                SendEnvelope(context.Response, HttpStatusCode.OK, "{}");
            }
            else
            {
                SendEnvelope(context.Response, HttpStatusCode.NotFound, "{}");
            }
        }

        /// <summary>The version folders of a product; none for an unknown or missing id.</summary>
        private IEnumerable<string> VersionFolders(string productId)
        {
            if (string.IsNullOrEmpty(productId) || productId.IndexOfAny(Path.GetInvalidFileNameChars()) >= 0 || productId.Contains(".."))
                return Enumerable.Empty<string>();
            var folder = Path.Combine(_root, productId);
            return Directory.Exists(folder)
                ? Directory.GetDirectories(folder).Where(v => File.Exists(Path.Combine(v, "product.json")))
                : Enumerable.Empty<string>();
        }

        private static void SendEnvelope(HttpListenerResponse response, HttpStatusCode status, string body)
        {
            var envelope = new JObject
            {
                ["statusCode"] = (int)status,
                ["headers"] = new JObject { ["Content-Type"] = "application/json" },
                ["body"] = body,
            };
            Send(response, 200, "application/json", Encoding.UTF8.GetBytes(envelope.ToString(Formatting.None)));
        }

        private static void Send(HttpListenerResponse response, int status, string contentType, byte[] content)
        {
            response.StatusCode = status;
            response.ContentType = contentType;
            response.ContentLength64 = content.Length;
            response.OutputStream.Write(content, 0, content.Length);
            response.Close();
        }

        public void Dispose()
        {
            _listener.Close();
        }
    }
}
