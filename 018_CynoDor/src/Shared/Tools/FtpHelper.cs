using System.ComponentModel;

namespace CynoDor.Shared.Tools
{
    /// <summary>
    /// Runs one FTP download, upload or existence check on a BackgroundWorker and reports the
    /// outcome through Finished. All settings are fixed when the object is constructed.
    /// </summary>
    public class FtpHelper
    {
        #region Private properties

        /// <summary>
        /// Gets or sets the name of the file to (up|down)load.
        /// </summary>
        /// <value>The name of the file.</value>
        private string LocalFilename { get; set; }

        /// <summary>
        /// Gets the remote path where the file is located/the file will be uploaded to.
        /// </summary>
        /// <value>The remote path.</value>
        private string RemotePath { get; set; }

        /// <summary>
        /// Gets the FTP user name.
        /// </summary>
        /// <value>The FTP user.</value>
        private string FtpUser { get; set; }

        /// <summary>
        /// Gets the FTP password.
        /// </summary>
        /// <value>The FTP password.</value>
        private string FtpPassword { get; set; }
        
        /// <summary>
        /// Gets or sets a value indicating whether to use FTPS.
        /// </summary>
        /// <value><c>true</c> if FTPS should be used; otherwise, <c>false.</c></value>
        private bool UseSsl { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether to use use the passive mode of FTP.
        /// The default is true, set it to <c>false</c> to switch to the active mode.
        /// </summary>
        /// <value><c>true</c> if [use passive]; otherwise, <c>false</c>.</value>
        private bool UsePassive { get; set; }

        #endregion

        #region public delegatesm, events

        /// <summary>
        /// e.Error carries any exception from the Ftp call. e.Result is set only by the existence
        /// check, where it is a bool.
        /// </summary>
        public delegate void FinishedEventHandler(RunWorkerCompletedEventArgs e);
        public event FinishedEventHandler Finished;

        #endregion

        #region Konstruktor(en)

        /// <summary>
        /// Initializes a new instance of the FtpHelper class and sets the properties needed for the methods above
        /// </summary>
        /// <param name="filename">The filename (with path) to (up|download).</param>
        /// <param name="serverpath">The serverpath. (if ftp://.... is to long, <see cref="Ftp.DownloadFile"/> explains how to build the ftp-path.</param>
        /// <param name="username">The FTP username/nickname.</param>
        /// <param name="password">The  FTP password.</param>
        /// <param name="ssl">Establishes a secured FTP-connection via <see cref="FtpWebRequest.EnableSsl">ssl</see></param>
        /// <param name="usePassive">Ob der Server im passiven Modus gelegt wird. <see cref="FtpWebRequest.UsePassive"/></param>
        public FtpHelper(string filename, string serverpath, string username, string password, bool ssl, bool usePassive = true)
        {
            LocalFilename = filename;
            RemotePath = serverpath;
            FtpUser = username;
            FtpPassword = password;
            UseSsl = ssl;
            UsePassive = usePassive;
        }

        #endregion

        #region Public methodes

        /// <summary>
        /// Downloads a file in background.
        /// </summary>
        public void DownloadAsync()
        {
            // Each call creates its own worker, so calls can overlap. Every completion raises
            // Finished separately, and nothing in the event args tells which call it belongs to.
            var worker = new BackgroundWorker();
            worker.DoWork += this.Worker_Download;
            worker.RunWorkerCompleted += this.Worker_Completed;
            // RunWorkerCompleted is raised on the synchronization context captured here, so a call
            // from the UI thread gets Finished back on the UI thread.
            worker.RunWorkerAsync();
        }

        /// <summary>
        /// Uploads a file in background.
        /// </summary>
        public void UploadAsync()
        {
            var worker = new BackgroundWorker();
            worker.DoWork += this.Worker_Upload;
            worker.RunWorkerCompleted += this.Worker_Completed;
            worker.RunWorkerAsync();
        }

        public void IsFileExistingAsync()
        {
            var worker = new BackgroundWorker();
            worker.DoWork += this.Worker_IsFileExisting;
            worker.RunWorkerCompleted += this.Worker_Completed;
            worker.RunWorkerAsync();
        }

        #endregion

        #region Private methodes

        /// <summary>
        /// Checks if a file does exist or not
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void Worker_IsFileExisting(object sender, DoWorkEventArgs e)
        {
            // Ftp.FileExists catches all exceptions, so this handler always sets Result.
            e.Result = Ftp.FileExists(RemotePath, FtpUser, FtpPassword, UseSsl, UsePassive);
        }

        /// <summary>
        /// Downloads the file in a background worker.
        /// </summary>
        /// <param name="sender"><see cref="BackgroundWorker"/>.</param>
        /// <param name="e"><see cref="DoWorkEventArgs"/></param>
        private void Worker_Download(object sender, DoWorkEventArgs e)
        {
            // An exception thrown here is caught by the BackgroundWorker and handed over in
            // e.Error. Reading e.Result in that case rethrows it.
            Ftp.DownloadFile(LocalFilename, RemotePath, FtpUser, FtpPassword, UseSsl, UsePassive);
        }

        /// <summary>
        /// Uploads a file in a background worker.
        /// </summary>
        /// <param name="sender"><see cref="BackgroundWorker"/>.</param>
        /// <param name="e"><see cref="DoWorkEventArgs"/></param>
        private void Worker_Upload(object sender, DoWorkEventArgs e)
        {
            Ftp.UploadFileFtp(LocalFilename, RemotePath, FtpUser, FtpPassword, UseSsl, UsePassive);
        }

        /// <summary>
        /// Raises <see cref="Finished"/> when the background work is finished.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void Worker_Completed(object sender, RunWorkerCompletedEventArgs e)
        {
            // With no subscribers, completion is silently ignored.
            Finished?.Invoke(e);
        }

        #endregion
    }
}
