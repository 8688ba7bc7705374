/*
 * Downloads a marketplace package, unpacks it, reads its Metadata.xml and installs it, reporting
 * progress through ProgressChanged and errors through OutputLogMessage. InstallProduct reads
 * MapInfo Pro's version and language through the UI dispatcher, hands off to InstallWithChecks,
 * then can run the installed MBX and write a transaction record. InstallWithChecks runs the stages
 * in order: download and extract to a fresh temp folder, then parse the metadata into the item.
 * After that it either runs a package installer or, for add-in items, stores the item, stops any
 * running copy, copies AppContent into the install folder and registers it under the Tools64
 * registry key. Calls that touch MapInfo Pro go through the dispatcher, while waits and file work
 * stay on the calling thread.
 */
using System;
using System.IO;
using MarketplaceContentManagement.Interfaces;
using System.Net;
using System.IO.Compression;
using System.Xml;
using System.Linq;
using System.Collections.Generic;
using System.Xml.Xsl;
using System.Diagnostics;
using MapInfo.Types;
using System.Windows;
using Microsoft.Win32;
using System.Windows.Threading;
using System.Threading;
using MarketplaceContentManagement.Exceptions;
using MarketplaceContentManagement.LocalAppInfoStorage;
using MarketplaceContentManagement.Models;
using MarketplaceContentManagement.Properties;
using MarketplaceContentManagement.RepoImplementations;
using AddinUtilities;

namespace MarketplaceContentManagement
{
    /// <summary>
    /// Manages installation of a package and handles progress reporting.
    /// </summary>
    public class InstallPackage
    {
        /// <summary>
        /// Percentages sent with each stage's progress event. They rise in the order the stages
        /// run, from 5 at the start to 100 when the install completes or fails.
        /// </summary>
        private int _progressAmount_Begin = 5;
        private int _progressAmount_Downloading = 10;
        private int _progressAmount_Extracting = 30;
        private int _progressAmount_Metadata = 40;
        private int _progressAmount_Terminate = 50;
        private int _progressAmount_CopyContents = 75;
        private int _progressAmount_RegisterAddin = 85;
        private int _progressAmount_Complete = 100;
        /// <summary>
        /// Subfolder of the extracted package whose contents are copied to the add-in's install
        /// location.
        /// </summary>
        private const string _appContentFolderName = @"AppContent";
        /// <summary>
        /// This is an absolute XPath, so SelectSingleNode on the document element finds it only
        /// when the root element itself is MarketplaceProduct. Otherwise root is null and the loop
        /// over its children throws into the general catch.
        /// </summary>
        private const string _metaDataFileRootnode = @"/MarketplaceProduct";

        /// <summary>
        /// Returns MapInfo Pro's main window handle, read through the dispatcher, or IntPtr.Zero
        /// when mapInfo is null. A null dispatcher is replaced by the calling thread's dispatcher.
        /// Because the parameter is passed by ref, the caller keeps using that same dispatcher
        /// afterwards.
        /// </summary>
        IntPtr GetMainWindowHandleAndUIThread(ref Dispatcher uiDispatcher, IMapInfoPro mapInfo)
        {
            IntPtr ptr = IntPtr.Zero;
            if (uiDispatcher == null)
            {
                uiDispatcher = Dispatcher.CurrentDispatcher;
            }
            uiDispatcher.InvokeOnUi(() =>
            {
                ptr = mapInfo?.MainHwnd ?? IntPtr.Zero;
            });
            return ptr;
        }
        /// <summary>
        /// Install a product from the App-Store
        /// </summary>
        /// <param name="productId">the unique app-store product id</param>
        /// <param name="mapInfo">Reference to the hosting MapInfo Pro</param>
        /// <param name="uiDispatcher">Dispatcher to use for scheduling UI activity</param>
        /// <param name="runApplication">If true, run the application after installation (if Addin)</param>
        /// <param name="userId"></param>
        /// <returns></returns>
        public InstallResult InstallProduct(string productId, IMapInfoPro mapInfo, Dispatcher uiDispatcher = null,
                                            string userId = null, bool runApplication = false)
        {
            // Besides reading the handle, this fills a null uiDispatcher, so the overload below
            // receives a non-null dispatcher.
            IntPtr mainHwnd = GetMainWindowHandleAndUIThread(ref uiDispatcher, mapInfo);
			
			var repo = RepositoryFactory.Instance;
            // A lookup failure is not caught here, so it propagates to the caller.
            var newProduct = repo.GetAppStoreItemInfoFromRepository(productId, mainHwnd);
            
            return InstallProduct(newProduct, mapInfo, uiDispatcher, userId, runApplication);
        }
        /// <summary>
        /// Install a product from the App-Store
        /// </summary>
        /// <param name="newProduct">The product to install</param>
        /// <param name="mapInfo">Reference to the hosting MapInfo Pro</param>
        /// <param name="uiDispatcher">Dispatcher to use for scheduling UI activity</param>
        /// <param name="runApplication">If true, run the application after installation (if Addin)</param>
        /// <param name="userId"></param>
        /// <returns></returns>
        public InstallResult InstallProduct(IAppStoreItem newProduct, IMapInfoPro mapInfo, Dispatcher uiDispatcher = null,
                                            string userId = null, bool runApplication = false)
        {
            var result = new InstallResult();

            // The dispatcher is resolved first because every InvokeOnUi call below needs it.
            IntPtr mainHwnd = GetMainWindowHandleAndUIThread(ref uiDispatcher, mapInfo);
            
            // This block collects values that are on UI thread
            string majorVersion = null;
            string fullVersion = null;
            string lang = null;
            
            // majorVersion later selects the registry key used for tool registration. fullVersion
            // and lang go only into the transaction record.
            uiDispatcher.InvokeOnUi(() =>
            {
                mainHwnd = mapInfo?.MainHwnd ?? IntPtr.Zero;
                majorVersion = Common.GetMiProMajorVersion(mapInfo);
                fullVersion = Common.GetMiProFullVersion(mapInfo);
                lang = Common.GetCurrentLanguage(mapInfo);
            });

            // A null product skips all work and returns the default result, whose Result is Failed
            // and Location is null.
            if (newProduct != null)
            {
                result = InstallWithChecks(newProduct, majorVersion, userId, mapInfo, uiDispatcher);

                // IF we were successful, see if we're supposed to run the app, then write DB entry
                if (result.Result != EnumInstallResult.Failed)
                {
                    // if its an add-in and we're suppose to run the app after installation, do so
                    if ((newProduct.Type == ProductType.Addin) & runApplication)
                    {
                        // Builds a MapBasic run command with the path in double quotes. Embedded
                        // quotes are doubled, and a trailing backslash is trimmed so exactly one
                        // separator sits between folder and file. For InstallLocation
                        // C:\Tools\Demo\ and MbxName Demo.mbx, the command is run application
                        // "C:\Tools\Demo\Demo.mbx".
                        uiDispatcher.InvokeOnUi(() =>
                        {
                            mapInfo.RunMapBasicCommand(string.Format(@"run application ""{0}\{1}""",
                                newProduct.InstallLocation.TrimEnd(new char[] { '\\' }).Replace("\"", "\"\""),
                                (newProduct.MbxName ?? string.Empty).Replace("\"", "\"\"")), false);
                        });
                    }

                    // Write a transaction record if this product is in the store
                    if (userId != null)
                    {
                        // A failed transaction write is swallowed, so it cannot turn a completed
                        // install into a failed result.
                        try
                        {
                            RepositoryFactory.Instance.WriteTransactionRecord(newProduct.AppStoreId, userId,
                                newProduct.Version.ToString(), fullVersion, lang, 
                                mainHwnd);
                        }
                        catch (Exception e)
                        {
                            // Can't do anything here.
                        }
                    }
                }
            }
            return result;
        }

        /// <summary>
        /// Installs a product for the given MapInfo Pro version.
        /// </summary>
        /// <param name="appStoreItem"></param>
        /// <param name="version"></param>
        /// <param name="userId"></param>
        /// <returns></returns>
        public InstallResult InstallWithChecks(IAppStoreItem appStoreItem, string version, 
                                string userId = null, IMapInfoPro mapInfo = null, Dispatcher uiDispatcher = null)
        {
            // This event is raised before any null check, so a null appStoreItem throws here
            // instead of returning a result.
            OnProgressChanged(new InstallProgressChangedEvent(string.Format(Resources.ProgressMessage_BeginInstall, appStoreItem.Name), 
                                                                DateTime.Now, _progressAmount_Begin));

            var result = new InstallResult();

            // Without a dispatcher, the current thread's dispatcher is used. A null mapInfo is
            // also allowed; the running-app check below then finds nothing to stop.
            if (uiDispatcher == null)
            {
                uiDispatcher = Dispatcher.CurrentDispatcher;
            }

            // Begin installation
            var packagePath = DownloadandExtractPackage(appStoreItem.PathToItem);

            // An empty path means the download or extraction failed, and the else branch reports
            // that as NoAppContents.
            if (string.IsNullOrEmpty(packagePath) == false)
            {
                try
                {
                    // Addin stays the type when the metadata has no ProductType node.
                    ProductType productType = ProductType.Addin;
                    string installScript = null;

                    OnProgressChanged(new InstallProgressChangedEvent(Resources.ProgressMessage_MetaData,
                                                DateTime.Now, _progressAmount_Metadata));
                    // Read Metadata
                    XmlDocument doc = new XmlDocument { XmlResolver = null };
                    // XmlResolver is null, so external references in the document are not
                    // resolved. A missing Metadata.xml throws and lands in the catch at the end.
                    doc.Load(Path.Combine(packagePath, @"Metadata.xml"));
                    XmlNode root = doc.DocumentElement.SelectSingleNode(_metaDataFileRootnode);

                    // Children are applied in document order, so a repeated node overwrites the
                    // earlier value. Unknown node names are ignored.
                    foreach (XmlNode metaNode in root.ChildNodes)
                    {
                        string metaNodeName = metaNode.Name;
                        switch (metaNodeName)
                        {
                            case "ProductType":
                                {
                                    // First throws when the Type child is missing. If TryParse
                                    // fails, productType becomes the enum's zero value rather than
                                    // staying Addin.
                                    string strXmlType =
                                        metaNode.ChildNodes.Cast<XmlNode>().First(x => x.Name == "Type").InnerText;
                                    Enum.TryParse(strXmlType, out productType);
                                    if (ProductType.Other == productType)
                                    {
                                        // Only Other products read an installationProcess, the
                                        // program that RunInstallScript launches.
                                        installScript = metaNode.ChildNodes.Cast<XmlNode>()
                                            .First(x => x.Name == "installationProcess").InnerText;
                                    }
                                    break;
                                }
                            case "IconUri":
                                {
                                    // These assignments change the passed-in item itself, so the
                                    // caller sees the metadata's values after the call.
                                    appStoreItem.ImageUri = metaNode.InnerText;
                                    break;
                                }
                            case "MbxName":
                                {
                                    appStoreItem.MbxName = metaNode.InnerText;
                                    break;
                                }
                            case "InstallationFolder":
                                {
                                    // Leading backslashes are trimmed because Path.Combine returns
                                    // a rooted second argument unchanged. With the trim, \Demo
                                    // becomes ToolFolder\Demo instead of just \Demo.
                                    var installationLocation = Path.Combine(AppInfoStorageFactory.ToolFolder,
                                        metaNode.InnerText.TrimStart(new[] { '\\' }));
                                    appStoreItem.InstallLocation = installationLocation;
                                    break;
                                }
                        }
                    }

                    // Other runs the package's own installer. Every other type, including unknown
                    // values, follows the add-in path, which acts only when the item is an
                    // AppStoreAddinItem.
                    switch (productType)
                    {
                        case ProductType.Other:
                            RunInstallScript(packagePath, installScript);
                            break;
                        case ProductType.Addin:
                        case ProductType.Symbol:
                        case ProductType.Font:
                        default:

                            // For an item that is not an AppStoreAddinItem, nothing is copied and
                            // result keeps its default.
                            var addInItem = appStoreItem as AppStoreAddinItem;
                            if (addInItem != null)
                            {
                                // Write to storage
                                bool isInDb = CheckForAddinInDb(addInItem);
                                // Storage is written only when it lacks this id at this exact
                                // version, and this happens before any files are copied.
                                if (!isInDb)
                                {
                                    AppInfoStorageFactory.AppInfoStorageInstance.UpsertProduct(addInItem);
                                }

                                // shouldWebreak skips the copy when the running app could not be
                                // stopped. isTerminating records that a stop was requested.
                                var shouldWebreak = false;
                                var isTerminating = false;

                                // Check if Add-in is running
                                // If so, terminate it on UI thread
                                uiDispatcher.InvokeOnUi(() =>
                                {
                                    // Only an active application is terminated. A loaded but
                                    // inactive one is left running, and the copy proceeds.
                                    var runningApp = mapInfo?.GetMapBasicApplication(addInItem.MbxName);
                                    if (runningApp != null)
                                    {
                                        if (runningApp.IsActive)
                                        {
                                            OnProgressChanged(new InstallProgressChangedEvent(
                                                Resources.ProgressMessage_TerminateRunningApp, DateTime.Now,
                                                _progressAmount_Terminate));
                                            Common.TerminateMapBasicApplication(mapInfo, addInItem.MbxName);
                                            isTerminating = true;
                                        }                                       
                                    }
                                });

                                // Wait up to five seconds for it to end; here and not on the UI thread,
                                // which MapInfo Pro needs meanwhile to end it
                                bool IsAppRunning()
                                {
                                    // mapInfo is used here without a null check. This is only
                                    // reached after isTerminating was set, which required a
                                    // non-null mapInfo.
                                    var isRunning = false;
                                    uiDispatcher.InvokeOnUi(() => isRunning = mapInfo.GetMapBasicApplication(addInItem.MbxName) != null);
                                    return isRunning;
                                }

                                if (isTerminating)
                                {
                                    int nWait = 0;

                                    // Polls once per second. If the app is gone after two seconds,
                                    // the loop runs twice and exits. If it never ends, five sleeps
                                    // pass and the check below still finds it.
                                    while ( nWait < 5 && IsAppRunning())
                                    {
                                        ++nWait;
                                        Thread.Sleep(1000);
                                    }

                                    // Result stays Failed with ErrorType
                                    // UnableToTerminateRunningApp, and the copy is skipped.
                                    if (IsAppRunning())
                                    {
                                        result = new InstallResult()
                                        {
                                            Location = Resources.InstallResult_AppNotShutdown,
                                            ErrorType = EnumErrorType.UnableToTerminateRunningApp
                                        };
                                        shouldWebreak = true;
                                    }
                                }

                                if (!shouldWebreak)
                                {
                                    // Begin file copy
                                    try
                                    {
                                        OnProgressChanged(
                                            new InstallProgressChangedEvent(Resources.ProgressMessage_CopyContents,
                                                DateTime.Now, _progressAmount_CopyContents));
                                        // Overwrites existing files in the install folder and
                                        // recurses into subfolders.
                                        DirectoryCopy(Path.Combine(packagePath, _appContentFolderName), addInItem.InstallLocation,
                                            true);

                                        // Register if tool and not self-register
                                        if (addInItem.RegisterTool && addInItem.AppStoreId != "1")
                                        {
                                            OnProgressChanged(new InstallProgressChangedEvent(
                                                Resources.ProgressMessage_RegisterProduct, DateTime.Now,
                                                _progressAmount_RegisterAddin));
                                            // A missing Tools64 key throws ArgumentNullException.
                                            // That is not an IOException, so it falls through to
                                            // the general catch below.
                                            RegisterAddinWithMapInfo(addInItem, version);
                                        }
                                    }
                                    catch (IOException ioException)
                                    {
                                        // It is possible to get a file in use or access denied if the app is still running.
                                        // We need to stop and return in that case.
                                        result = new InstallResult()
                                        {
                                            Location = ioException.Message,
                                            ErrorType = EnumErrorType.CopyFileIssue
                                        };
                                        // This also catches the DirectoryNotFoundException from
                                        // DirectoryCopy when the package has no AppContent folder,
                                        // since it derives from IOException. Returning here skips
                                        // the completion progress event.
                                        return result;
                                    }

                                    // This is the only place Result becomes Successful; Location
                                    // then points at the installed MBX file.
                                    result = new InstallResult() { Location = Path.Combine(addInItem.InstallLocation, addInItem.MbxName), Result = EnumInstallResult.Successful };
                                }
                            }

                            break;

                    };

                }
                catch (Exception ex)
                {
                    // Any other exception, such as bad metadata or a failed installer launch,
                    // leaves Result at Failed with the exception message as Location. The error is
                    // also logged and reported as a Failed status at 100 percent.
                    result = new InstallResult() {Location = ex.Message};
                    OnLogMessage(new LogMessageEvent(ex.Message, MessageSeverity.Error));
                    OnProgressChanged(new InstallProgressChangedEvent(
                        Resources.ProgressMessage_InstallFailed, DateTime.Now, _progressAmount_Complete, TaskStatus.Failed));
                }
            }
            else
            {
                // Download or extraction failed. No exception detail survives, since
                // DownloadandExtractPackage returned only an empty string.
                result = new InstallResult() { Location = Resources.InstallResult_NoAppContents };
            }

            // Completion is announced only for non-failed results. The Failed progress event comes
            // only from the catch, which leaves Result at Failed, so one call never reports both.
            if (result.Result != EnumInstallResult.Failed)
            {
                OnProgressChanged(new InstallProgressChangedEvent(
                    Resources.Progressmessage_InstallComplete, DateTime.Now, _progressAmount_Complete));
            }

            return result;

        }

        /// <summary>
        /// Starts the package's installer with the shell's runas verb, which requires
        /// UseShellExecute and asks Windows for elevation. The extracted folder is passed as both
        /// working directory and argument. The call blocks until the installer exits; its exit code
        /// is not read, and a failure to start throws to the caller.
        /// </summary>
        private void RunInstallScript(string appDirectory, string executableName)
        {
            Process process = new Process
            {
                StartInfo = { WorkingDirectory = appDirectory, FileName = executableName, CreateNoWindow = false, Verb = "runas", UseShellExecute = true, Arguments = appDirectory }
            };
            process.Start();
            process.WaitForExit();
        }

        /// <summary>
        /// Returns true only when storage already holds this AppStoreId at an equal Version. A
        /// missing entry or any other version, older or newer, returns false.
        /// </summary>
        private static bool CheckForAddinInDb(AppStoreAddinItem addin)
        {
            var dbAddin = AppInfoStorageFactory.AppInfoStorageInstance.GetProductInformation(addin.AppStoreId);
            if (dbAddin != null && (addin.Version == (dbAddin).Version))
            {
                return true;
            }

            return false;
        }

        /// <summary>
        /// Copies every file from sourceDirName into destDirName, creating the target folder if
        /// needed, and recurses into subfolders when copySubDirs is set. A missing source throws
        /// DirectoryNotFoundException.
        /// </summary>
        private static void DirectoryCopy(string sourceDirName, string destDirName, bool copySubDirs)
        {
            DirectoryInfo dir = new DirectoryInfo(sourceDirName);

            if (!dir.Exists)
            {
                throw new DirectoryNotFoundException();
            }

            if (!Directory.Exists(destDirName))
            {
                Directory.CreateDirectory(destDirName);
            }

            FileInfo[] files = dir.GetFiles();
            foreach (FileInfo file in files)
            {
                try
                {
                    file.CopyTo(Path.Combine(destDirName, file.Name), true);
                }
                catch (IOException)
                {
                    // An IOException on a .jpg, .jpeg, .png, .gif or .bmp file is ignored, and
                    // that file is left as it was; any other file rethrows. The comparison is
                    // case-sensitive, so a .PNG file rethrows.
                    if (file.Extension != ".jpg" &&
                        file.Extension != ".jpeg" &&
                        file.Extension != ".png" &&
                        file.Extension != ".gif" &&
                        file.Extension != ".bmp")
                    {
                        throw;
                    }
                }
            }

            if (copySubDirs)
            {
                var dirs = dir.GetDirectories();
                foreach (var subDir in dirs)
                {
                    DirectoryCopy(subDir.FullName, Path.Combine(destDirName, subDir.Name), copySubDirs);
                }
            }
        }

        /// <summary>
        /// Downloads the package to the temp folder as MIPro\&lt;new GUID&gt;\AppPackage.zip,
        /// extracts it into an AppPackage folder beside it and returns that folder. A fresh GUID
        /// per call gives each install an empty folder, which matters because ExtractToDirectory
        /// throws on existing files. Any failure yields an empty string.
        /// </summary>
        private string DownloadandExtractPackage(Uri packageurl)
        {
            try
            {
                string downloadBaseDirectory = Path.Combine(Path.GetTempPath(), @"MIPro");
                string downloadDirectory = Path.Combine(downloadBaseDirectory, Guid.NewGuid().ToString());

                var downloadFilePath = Path.Combine(downloadDirectory, @"AppPackage.zip");

                OnProgressChanged(new InstallProgressChangedEvent(Resources.ProgressMessage_DownloadProduct, DateTime.Now, _progressAmount_Downloading));

                if (DownloadPackage(packageurl, downloadFilePath, downloadDirectory))
                {
                    var extractpath = Path.Combine(downloadDirectory, @"AppPackage");
                    OnProgressChanged(new InstallProgressChangedEvent(Resources.ProgressMessage_ExtractingProduct, DateTime.Now, _progressAmount_Extracting));
                    ZipFile.ExtractToDirectory(downloadFilePath, extractpath);
                    return extractpath;
                }
                return string.Empty;
            }
            catch (Exception)
            {
                return string.Empty;
            }
        }

        /// <summary>
        /// Creates the folder if needed, fetches the file synchronously, then waits two seconds
        /// before reporting success. Any exception, including a network error, returns false.
        /// </summary>
        private static bool DownloadPackage(Uri url, string downloadFilePath, string downloadDirectory)
        {
            try
            {
                if (!Directory.Exists(downloadDirectory))
                {
                    Directory.CreateDirectory(downloadDirectory);
                }

                using (var client = new WebClient())
                {
                    client.DownloadFile(url, downloadFilePath);

                    System.Threading.Thread.Sleep(new TimeSpan(0, 0, 2));
                }

                return true;
            }
            catch (Exception)
            {
                return false;
            }
        }

        /// <summary>
        /// Adds or updates the add-in's entry under
        /// HKCU\SOFTWARE\MapInfo\MapInfo\Professional\&lt;version&gt;\Tools64, where each tool is a
        /// numbered subkey.
        /// </summary>
        private static void RegisterAddinWithMapInfo(AppStoreAddinItem addin, string version)
        {
            RegistryKey key = Registry.CurrentUser;
            string rkSoftString = @"SOFTWARE\MapInfo\MapInfo\Professional\" + version + @"\Tools64";
            RegistryKey rkSoft = key.OpenSubKey(rkSoftString, true);

            // Throws when that MapInfo Pro version has no Tools64 key for the current user.
            if (rkSoft == null)
            {
                throw new ArgumentNullException(@"rkSoft");
            }

            var isInstalled = false;
            // An existing entry matches either by AppStoreId or by a Location equal to the new MBX
            // path, ignoring case. The first match is updated and the loop stops. Autoload is not
            // rewritten on update.
            foreach (var subKey in rkSoft.GetSubKeyNames())
            {
                var rkTool = rkSoft.OpenSubKey(subKey, true);
                var appstoreId = rkTool?.GetValue("AppStoreId") as string;
                var location = rkTool?.GetValue("Location") as string;
                if (appstoreId == addin.AppStoreId)
                {
                    isInstalled = true;
                }
                else if (Path.Combine(addin.InstallLocation, addin.MbxName).ToLower().Equals(
                    location?.ToLower()))
                {
                    // This tools for all intents and purposes is the same as the one being installed
                    // Mark this one with the marketplace ID
                    rkTool?.SetValue("AppStoreId", addin.AppStoreId);
                    isInstalled = true;
                }

                if (isInstalled)
                {
                    // update registration
                    rkTool?.SetValue("Title", addin.Name);
                    rkTool?.SetValue("Location", Path.Combine(addin.InstallLocation, addin.MbxName));
                    rkTool?.SetValue("ImageUri", addin.ImageUri);
                    rkTool?.SetValue("Description", addin.ShortDescription);
                    rkTool?.SetValue("Owner", addin.Author);
                    rkTool?.SetValue("Version", addin.Version.ToString());
                    break;
                }
            }

            if (!isInstalled)
            {
                // store the registration entry in the MapInfo Pro registry
                var subkeyintvalue = rkSoft.GetSubKeyNames().Select(p => int.TryParse(p, out var n) ? n : 0).DefaultIfEmpty(0).Max() + 1;
                RegistryKey rkTool = rkSoft.CreateSubKey(subkeyintvalue.ToString());
                if (rkTool != null)
                {
                    rkTool.SetValue("Title", addin.Name);
                    rkTool.SetValue("Location", Path.Combine(addin.InstallLocation, addin.MbxName));
                    rkTool.SetValue("ImageUri", addin.ImageUri);
                    rkTool.SetValue("Description", addin.ShortDescription);
                    rkTool.SetValue("Owner", addin.Author);
                    rkTool.SetValue("Autoload", addin.AutoLoad, RegistryValueKind.DWord);
                    rkTool.SetValue("AppStoreId", addin.AppStoreId);
                    rkTool.SetValue("Version", addin.Version.ToString());
                }
            }
        }

        #region Event Definitions

        /// <summary>
        /// This event is fired when there is progress to report about the installation
        /// </summary>
        public event EventHandler<InstallProgressChangedEvent> ProgressChanged;

        /// <summary>
        /// Raises the event synchronously, so handlers run on the reporting thread. For the
        /// termination notice, that is inside the dispatcher callback.
        /// </summary>
        private void OnProgressChanged(InstallProgressChangedEvent ipce)
        {
            ProgressChanged?.Invoke(this, ipce);
        }

        /// <summary>
        /// This event is fired when there is something to log.
        /// This is not supposed to be user-facing.
        /// </summary>
        public event EventHandler<LogMessageEvent> OutputLogMessage;

        /// <summary>
        /// Only exceptions caught in InstallWithChecks are logged here, each without a timestamp.
        /// </summary>
        private void OnLogMessage(LogMessageEvent lme)
        {
            OutputLogMessage?.Invoke(this, lme);
        }

        #endregion Event Definitions
    }
}
