using System.IO.Compression;
using System.Windows;
using MapInfo.Types;
using MarketplaceContentManagement.Interfaces;
using MarketplaceContentManagement.LocalAppInfoStorage;
using MarketplaceContentManagement.Models;
using Microsoft.Win32;
using System;
using System.Windows.Threading;
using Application = System.Windows.Application;
using AddinUtilities;
using MarketplaceContentManagement.Exceptions;
using MarketplaceContentManagement.Properties;
using MarketplaceContentManagement.RepoImplementations;

namespace MarketplaceContentManagement
{
    /// <summary>
    /// Define a class that manages MapInfo Pro Add-Ins for download and installation.
    /// </summary>
    public class AddinManagement
    {


        #region Public Methods

        /// <summary>
        /// Update an Add-in to the latest version
        /// </summary>
        /// <param name="appStoreItem">The item to be updated</param>
        /// <param name="miProVersionId">The Major version number of MapInfo Professional to use</param>
        /// <param name="parentWin">The parent window</param>
        /// <returns></returns>
        public static InstallResult UpdateToLatestVersion(IAppStoreItem appStoreItem, string miProVersionId,
            IntPtr parentWin)
        {
            InstallResult result = new InstallResult();
            if (appStoreItem != null)
            {
                try
                {
                    var productUpdate =
                        RepositoryFactory.Instance.GetAppStoreItemInfoFromRepository(appStoreItem.AppStoreId, 
                            parentWin);
                    var newProduct = productUpdate as IAppStoreItem;
                    if (newProduct != null && 
                        (newProduct.Version > appStoreItem.Version))
                    {
                        var installPackage = new InstallPackage();
                        result = installPackage.InstallWithChecks(newProduct, miProVersionId);
                    }
                    else
                    {
                        // Product not found in Store or Same version of Add-In is in Store
                        result = new InstallResult() {Location = System.IO.Path.Combine(appStoreItem.InstallLocation, 
                                                                ((AppStoreAddinItem)appStoreItem).MbxName), 
                                                Result = EnumInstallResult.AlreadyInstalled};
                    }
                }
                catch (ProductNotFoundException pnfex)
                {
                    result = new InstallResult() { Location = pnfex.Message };
                }
            }

            return result;
        }


        #endregion Public Methods
    }

    /// <summary>
    /// Define a class for the results of an installation activity
    /// </summary>
    public class InstallResult
    {
        #region Public Properties

        /// <summary>
        /// The location of the package that was installed,
        /// Or a non-specific message, such as could not install
        /// </summary>
        public string Location { get; set; }

        /// <summary>
        /// Was the install a success or failure?
        /// </summary>
        public EnumInstallResult Result { get; set; } = EnumInstallResult.Failed;

        /// <summary>
        /// If there is an error, what is the error's caterogy?
        /// </summary>
        public EnumErrorType ErrorType { get; set; } = EnumErrorType.Unknown;
        
        #endregion Public Properties
    }

    /// <summary>
    /// This class defines a class that identifies an event when the installation has process information
    /// to return to the caller of the install
    /// </summary>
    public class InstallProgressChangedEvent
    {
        #region Public Constructors

        /// <summary>
        /// Constructor for InstallProgressChangedEvent
        /// </summary>
        /// <param name="m">the actual message</param>
        /// <param name="ts">The timestamp</param>
        public InstallProgressChangedEvent(string m, DateTime ts, int progress, TaskStatus status = TaskStatus.Started)
        {
            ProgressMessage = m;
            TimeStamp = ts;
            ProgressAmount = progress;
            CurrentStatus = status;
        }
        #endregion Public Constructors

        #region Public Properties

        /// <summary>
        /// The progress information as a string
        /// </summary>
        public string ProgressMessage { get; set; }

        /// <summary>
        /// The progress information as a percentage
        /// </summary>
        public int ProgressAmount { get; set; }

        /// <summary>
        /// The time stamp associated with this progress event.
        /// </summary>
        public DateTime TimeStamp { get; set; }

        /// <summary>
        /// Current state of installation progress
        /// </summary>
        public TaskStatus CurrentStatus { get; set; }
        #endregion Public Properties
    }

    /// <summary>
    /// This file contains a class that implements the LogMessageEvent
    /// This class defines an event that passes log messages (possibly) to the caller
    /// </summary>
    public class LogMessageEvent
    {
        #region Public Constructors

        /// <summary>
        /// Constructor for LogMessageEvent
        /// </summary>
        /// <param name="message">the actual log message</param>
        /// <param name="s">The severity of the log message</param>
        /// <param name="ts">The timestamp</param>
        public LogMessageEvent(string message, MessageSeverity s, DateTime ts = new DateTime())
        {
            LogMessage = message;
            Severity = s;
            TimeStamp = ts;
        }
        #endregion Public Constructors

        #region Public Properties

        /// <summary>
        /// The log message
        /// </summary>
        public string LogMessage { get; set; }

        /// <summary>
        /// The severity of the log message
        /// </summary>
        public MessageSeverity Severity { get; set; }

        /// <summary>
        /// The time stamp associated with this log message.
        /// </summary>
        public DateTime TimeStamp { get; set; }

        #endregion Public Properties
    }
}
