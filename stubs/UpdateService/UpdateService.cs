// Stand-in for the CynoDor update web service: answers from a folder of update zips named as the client's
// CommonConfig.QualifiedFileName gives them ("UpdateProject.Project 64_7.8To8.0.zip"; a client-specific component
// carries the customer id in place of the component name; "ToB8.0" = Beta). A zip's Metainfo (folder
// UpdateMetaInfoFolder) gives the update message. The zips are served for download under <baseUrl>UpdateFiles/.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.ServiceModel;
using System.Text.RegularExpressions;
using System.Threading;
using System.Xml.Serialization;
using CynoDor.Contracts.Update;
using CynoDor.Contracts.Update.Config;
using CynoDor.Contracts.Update.Model;
using Compression = System.IO.Compression;

namespace CynoDor.UpdateService
{
    [ServiceBehavior(InstanceContextMode = InstanceContextMode.Single, ConcurrencyMode = ConcurrencyMode.Multiple)]
    public class UpdateService : IUpdateService
    {
        private readonly string _folder;
        private readonly Uri _filesUri;
        private readonly CommonConfig _common;

        public UpdateService(string folder, Uri filesUri, CommonConfig common)
        {
            _folder = folder; _filesUri = filesUri; _common = common;
        }

        private class Zip { public string File; public VersionNumber2 Version; }

        /// <summary>Zips for app/component (or customer) newer than installedVersion and at least minimumStage, newest first.</summary>
        private List<Zip> Find(string appName, string componentName, string installedVersion, Guid customerID, UpdateStage minimumStage)
        {
            var component = _common.GetComponentByName(componentName);
            string namePart = component != null && component.IsClientSpecific ? customerID.ToString() : componentName;
            string prefix = string.Format(_common.QualifiedFileName, _common.ZipFileBaseName + appName + "." + namePart, "", "", "zip");
            prefix = prefix.Substring(0, prefix.IndexOf('_') + 1);
            var installed = Parse(installedVersion);
            return Directory.GetFiles(_folder, "*.zip")
                .Where(f => Path.GetFileName(f).StartsWith(prefix, StringComparison.OrdinalIgnoreCase))
                .Select(f => new Zip { File = f, Version = TargetVersion(f) })
                .Where(z => z.Version != null && z.Version.Stage >= minimumStage && Compare(z.Version, installed) > 0)
                .OrderByDescending(z => z.Version, Comparer<VersionNumber>.Create(Compare))
                .ToList();
        }

        private static VersionNumber2 TargetVersion(string file)
        {
            var m = Regex.Match(Path.GetFileNameWithoutExtension(file), @"To([ABR]?)(\d+(\.\d+){0,3})$", RegexOptions.IgnoreCase);
            if (!m.Success) return null;
            var v = Parse(m.Groups[2].Value);
            v.Stage = StageOf(m.Groups[1].Value);
            return v;
        }

        private static UpdateStage StageOf(string letter)
        {
            switch (letter.ToUpperInvariant())
            {
                case "A": return UpdateStage.Alpha;
                case "B": return UpdateStage.Beta;
                case "R": return UpdateStage.ReleaseCandidate;
                default: return UpdateStage.Final;
            }
        }

        /// <summary>"1.2", "B1.2.3": numbers after an optional stage letter; missing parts are 0.</summary>
        private static VersionNumber2 Parse(string version)
        {
            var v = new VersionNumber2 { Stage = UpdateStage.Final };
            if (string.IsNullOrEmpty(version)) return v;
            if (char.IsLetter(version[0])) { v.Stage = StageOf(version.Substring(0, 1)); version = version.Substring(1); }
            var p = version.Split('.').Select(s => int.TryParse(s, out int n) ? n : 0).ToArray();
            v.Major = p.Length > 0 ? p[0] : 0; v.Minor = p.Length > 1 ? p[1] : 0;
            v.Revision = p.Length > 2 ? p[2] : 0; v.Build = p.Length > 3 ? p[3] : 0;
            return v;
        }

        private static int Compare(VersionNumber a, VersionNumber b)
        {
            int c = a.Major.CompareTo(b.Major);
            if (c == 0) c = a.Minor.CompareTo(b.Minor);
            if (c == 0) c = a.Revision.CompareTo(b.Revision);
            if (c == 0) c = a.Build.CompareTo(b.Build);
            return c;
        }

        private Metainfo ReadMetainfo(string zipFile)
        {
            using (var zip = Compression.ZipFile.OpenRead(zipFile))
            {
                var entry = zip.Entries.FirstOrDefault(e => e.FullName.Replace('\\', '/').StartsWith(_common.UpdateMetaInfoFolder + "/", StringComparison.OrdinalIgnoreCase)
                                                            && e.FullName.EndsWith(".xml", StringComparison.OrdinalIgnoreCase));
                if (entry == null) return null;
                using (var s = entry.Open())
                    return (Metainfo)new XmlSerializer(typeof(Metainfo)).Deserialize(s);
            }
        }

        private UpdateInfo ToInfo(string appName, string componentName, Zip z)
        {
            var component = _common.GetComponentByName(componentName);
            var meta = ReadMetainfo(z.File);
            return new UpdateInfo
            {
                AppName = appName,
                ComponentName = componentName,
                Filename = Path.GetFileName(z.File),
                NewestVersion = z.Version,
                Title = component?.Title ?? componentName,
                UpdateMessage = meta?.MessageTip,
                WhatsNewFiles = string.IsNullOrEmpty(component?.HyperlinkUrl) ? new CynoDorHyperlink[0]
                    : new[] { new CynoDorHyperlink { Name = component.HyperlinkDescription, Url = component.HyperlinkUrl } },
                ZipFileSize = (new FileInfo(z.File).Length / 1024 + 1) + " KB"
            };
        }

        public UpdateInfo[] GetUpdateInfos(string appName, string componentName, string installedVersion, Guid customerID)
            => GetUpdateInfos2(appName, componentName, installedVersion, customerID, UpdateStage.Release);

        public UpdateInfo[] GetUpdateInfos2(string appName, string componentName, string installedVersion, Guid customerID, UpdateStage minimumStage)
            => Find(appName, componentName, installedVersion, customerID, minimumStage).Select(z => ToInfo(appName, componentName, z)).ToArray();

        public VersionNumber GetNewestVersion(string appName, string componentName, string installedVersion, Guid customerID)
            => GetNewestVersion2(appName, componentName, installedVersion, customerID, null, null, UpdateStage.Release);

        public VersionNumber GetNewestVersionEx(string appName, string componentName, string installedVersion, Guid customerID, string servername, string management)
            => GetNewestVersion2(appName, componentName, installedVersion, customerID, servername, management, UpdateStage.Release);

        /// <summary>The newest version above installedVersion, or null when there is none.</summary>
        public VersionNumber2 GetNewestVersion2(string appName, string componentName, string installedVersion, Guid customerID, string servername, string management, UpdateStage minimumStage)
        {
            Console.WriteLine("GetNewestVersion {0} {1} {2} (server {3}, db {4})", appName, componentName, installedVersion, servername, management);
            return Find(appName, componentName, installedVersion, customerID, minimumStage).FirstOrDefault()?.Version;
        }

        public Uri[] GetUpdateFile(string appName, string componentName, string installedVersion, Guid customerID)
            => GetUpdateFile2(appName, componentName, installedVersion, customerID, UpdateStage.Release);

        public Uri[] GetUpdateFile2(string appName, string componentName, string installedVersion, Guid customerID, UpdateStage minimalStage)
            => Find(appName, componentName, installedVersion, customerID, minimalStage)
                .Select(z => new Uri(_filesUri, Uri.EscapeDataString(Path.GetFileName(z.File)))).ToArray();
    }

    /// <summary>Hosts the service (basicHttp, ServiceHost) at baseUrl + "UpdateService" and the zips at baseUrl + "UpdateFiles/".</summary>
    public class UpdateServiceHost : IDisposable
    {
        private readonly ServiceHost _host;
        private readonly HttpListener _files = new HttpListener();
        private readonly string _folder;

        public Uri ServiceUri { get; }

        public UpdateServiceHost(string folder, string baseUrl, string commonConfigFile = null)
        {
            _folder = Path.GetFullPath(folder);
            var baseUri = new Uri(baseUrl.EndsWith("/") ? baseUrl : baseUrl + "/");
            ServiceUri = new Uri(baseUri, "UpdateService");
            var filesUri = new Uri(baseUri, "UpdateFiles/");
            var service = new UpdateService(_folder, filesUri, CommonConfig.Deserialize(commonConfigFile));
            _host = new ServiceHost(service);
            _host.AddServiceEndpoint(typeof(IUpdateService), new BasicHttpBinding { MaxReceivedMessageSize = 131072, HostNameComparisonMode = HostNameComparisonMode.Exact }, ServiceUri);
            _host.Open();
            _files.Prefixes.Add(filesUri.ToString());
            _files.Start();
            new Thread(ServeFiles) { IsBackground = true }.Start();
        }

        private void ServeFiles()
        {
            while (_files.IsListening)
            {
                HttpListenerContext ctx;
                try { ctx = _files.GetContext(); } catch { return; }
                try
                {
                    string file = Path.Combine(_folder, Path.GetFileName(Uri.UnescapeDataString(ctx.Request.Url.AbsolutePath)));
                    if (!File.Exists(file)) { ctx.Response.StatusCode = 404; }
                    else
                    {
                        ctx.Response.ContentLength64 = new FileInfo(file).Length;
                        using (var s = File.OpenRead(file)) s.CopyTo(ctx.Response.OutputStream);
                    }
                }
                catch (Exception ex) { Console.Error.WriteLine(ex.Message); }
                finally { try { ctx.Response.Close(); } catch { } }
            }
        }

        public void Dispose()
        {
            _files.Close();
            try { _host.Close(); } catch { _host.Abort(); }
        }
    }

    public static class Program
    {
        /// <summary>UpdateService.exe zipFolder [baseUrl=http://127.0.0.1:8733/] [CommonConfig.xml]; ends on Enter or end of input.</summary>
        public static int Main(string[] args)
        {
            if (args.Length < 1) { Console.Error.WriteLine("usage: UpdateService.exe <zipFolder> [baseUrl] [commonConfig.xml]"); return 2; }
            using (var host = new UpdateServiceHost(args[0], args.Length > 1 ? args[1] : "http://127.0.0.1:8733/", args.Length > 2 ? args[2] : null))
            {
                Console.WriteLine("UpdateService listening at {0}", host.ServiceUri);
                Console.ReadLine();
            }
            return 0;
        }
    }
}
