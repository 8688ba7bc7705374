/*
 * Runs one Ftp operation off the calling thread, using the connection details passed to the
 * constructor. Each DownloadAsync, UploadAsync or IsFileExistingAsync call starts a new
 * BackgroundWorker whose DoWork calls the matching static Ftp method. Worker_Completed then hands
 * the worker's completion arguments to Finished. Exceptions from Ftp arrive in e.Error instead of
 * propagating, and for the existence check e.Result holds the bool.
 */
using System.ComponentModel;



namespace CynoDor.Shared.Tools
{
    public class FtpHelper
    {
        public delegate void FinishedEventHandler(RunWorkerCompletedEventArgs e);

        #region ctor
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

        #region public properties

        private string LocalFilename { set; get; }
        private string RemotePath { set; get; }
        private string FtpUser { set; get; }
        private string FtpPassword { set; get; }
        private bool UseSsl { set; get; }
        private bool UsePassive { set; get; }

        #endregion

        #region events

        /// <summary>
        /// Subscribe before starting an operation; if no handler is attached when the worker
        /// completes, the outcome is dropped.
        /// </summary>
        public event FinishedEventHandler Finished;

        #endregion

        #region public methods
        public void DownloadAsync()
        {
            BackgroundWorker worker = new BackgroundWorker();
            worker.DoWork += Worker_Download;
            worker.RunWorkerCompleted += Worker_Completed;
            // RunWorkerCompleted is raised on the synchronization context current at this call, so
            // an operation started on a UI thread raises Finished on that UI thread.
            worker.RunWorkerAsync();

        }
        public void UploadAsync()
        {
            BackgroundWorker worker = new BackgroundWorker();
            worker.DoWork += Worker_Upload;
            worker.RunWorkerCompleted += Worker_Completed;
            worker.RunWorkerAsync();

        }
        public void IsFileExistingAsync()
        {
            BackgroundWorker worker = new BackgroundWorker();
            worker.DoWork += Worker_IsFileExisting;
            worker.RunWorkerCompleted += Worker_Completed;
            // Several operations can run at once on one instance, and all of them use the same
            // stored paths and credentials.
            worker.RunWorkerAsync();
        }

        #endregion

        #region private methods
       

        private void Worker_IsFileExisting(object sender, DoWorkEventArgs e)
        {
            e.Result = Ftp.FileExists(RemotePath, FtpUser, FtpPassword, UseSsl, UsePassive);
        }


        private void Worker_Download(object sender, DoWorkEventArgs e)
        {
            Ftp.DownloadFile(LocalFilename, RemotePath, FtpUser, FtpPassword, UseSsl, UsePassive);
        }

        private void Worker_Upload(object sender, DoWorkEventArgs e)
        {
            Ftp.UploadFileFtp(LocalFilename, RemotePath, FtpUser, FtpPassword, UseSsl, UsePassive);
        }

        private void Worker_Completed(object sender, RunWorkerCompletedEventArgs e)
        {
            if (Finished == null) return;

            Finished(e);
        }
        #endregion



    }
}
