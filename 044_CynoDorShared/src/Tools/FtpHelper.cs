using System.ComponentModel;

namespace CynoDor.Shared.Tools
{
    /// <summary>
    /// Runs one Ftp operation for the stored file, path and credentials on a BackgroundWorker and
    /// reports the outcome through Finished.
    /// </summary>
    public class FtpHelper
    {
        /// <summary>
        /// Handlers receive the worker's completion args. Error holds an exception from the
        /// operation, and Result holds the bool from IsFileExistingAsync. Reading Result while
        /// Error is set throws.
        /// </summary>
        public delegate void FinishedEventHandler(RunWorkerCompletedEventArgs e);

        public event FinishedEventHandler Finished;

        public FtpHelper(string filename, string serverpath, string username, string password, bool ssl, bool usePassive = true)
        {
            LocalFilename = filename;
            RemotePath = serverpath;
            FtpUser = username;
            FtpPassword = password;
            UseSsl = ssl;
            UsePassive = usePassive;
        }

        private string LocalFilename { get; set; }

        private string RemotePath { get; set; }

        private string FtpUser { get; set; }

        private string FtpPassword { get; set; }

        private bool UseSsl { get; set; }

        private bool UsePassive { get; set; }

        #region "Async"
        /// <summary>
        /// Each call creates a new worker, so several operations can run at the same time with the
        /// same settings.
        /// </summary>
        public void DownloadAsync()
        {
            BackgroundWorker NewBackgroundWorker = new BackgroundWorker();

            // welche Methode soll Asynchron ausgeführt werden?
            NewBackgroundWorker.DoWork += Worker_Download;

            // wenn die Methode von "async" ausgeführt wird, soll beim Beenden dieser Methode die folgende Methode aufgerufen werden:
            NewBackgroundWorker.RunWorkerCompleted += Worker_Completed;

            // Und nun wird der asynchrone Lade-Vorgang entgültig gestartet
            NewBackgroundWorker.RunWorkerAsync();
        }

        public void UploadAsync()
        {
            BackgroundWorker NewBackgroundWorker = new BackgroundWorker();

            // welche Methode soll Asynchron ausgeführt werden?
            NewBackgroundWorker.DoWork += Worker_Upload;

            // wenn die Methode von "async" ausgeführt wird, soll beim Beenden dieser Methode die folgende Methode aufgerufen werden:
            NewBackgroundWorker.RunWorkerCompleted += Worker_Completed;

            // Und nun wird der asynchrone Vorgang entgültig gestartet
            NewBackgroundWorker.RunWorkerAsync();
        }

        public void IsFileExistingAsync()
        {
            BackgroundWorker NewBackgroundWorker = new BackgroundWorker();

            // welche Methode soll Asynchron ausgeführt werden?
            NewBackgroundWorker.DoWork += Worker_IsFileExisting;

            // wenn die Methode von "async" ausgeführt wird, soll beim Beenden dieser Methode die folgende Methode aufgerufen werden:
            NewBackgroundWorker.RunWorkerCompleted += Worker_Completed;

            // Und nun wird der asynchrone Vorgang entgültig gestartet
            NewBackgroundWorker.RunWorkerAsync();
        }

        void Worker_IsFileExisting(object sender, DoWorkEventArgs e)
        {
           // FileExists turns failures into false, so this check normally ends with a Result
           // rather than an Error.
           e.Result = Ftp.FileExists(RemotePath, FtpUser, FtpPassword, UseSsl, UsePassive);
        }

        void Worker_Download(object sender, DoWorkEventArgs e)
        {
            // Exceptions thrown here reach Finished as e.Error, not the caller of DownloadAsync.
            Ftp.DownloadFile(LocalFilename, RemotePath, FtpUser, FtpPassword, UseSsl, UsePassive);
        }

        void Worker_Upload(object sender, DoWorkEventArgs e)
        {
            Ftp.UploadFileFtp(LocalFilename, RemotePath, FtpUser, FtpPassword, UseSsl, UsePassive);
        }

        /// <summary>
        /// Raised on the thread that started the worker if that thread had a synchronization
        /// context (e.g. the UI thread), otherwise on a pool thread.
        /// </summary>
        private void Worker_Completed(object sender, RunWorkerCompletedEventArgs e)
        {
            Finished?.Invoke(e);
        }
        #endregion
    }
}
