using System.ComponentModel;

namespace CynoDor.Shared.Tools
{
  /// <summary>
  /// Holds the settings for one file transfer. Each Async method starts its own BackgroundWorker,
  /// and all of them report through Finished.
  /// </summary>
  public class FtpHelper
  {
    /// <summary>
    /// delegate for notifying, if ftp-action finishes
    /// </summary>
    public delegate void FinishedEventHandler(RunWorkerCompletedEventArgs e);

    /// <summary>
    /// event-handler for notifying, if ftp-action finishes
    /// </summary>
    public event FtpHelper.FinishedEventHandler Finished;

    /// <summary>
    /// Initializes a new instance of the <see cref="FtpHelper" /> class.
    /// </summary>
    /// <param name="filename">The local filename.</param>
    /// <param name="serverpath">The server path on file server including filename.</param>
    /// <param name="username">The FTP user.</param>
    /// <param name="password">The FTP password.</param>
    public FtpHelper(string filename, string serverpath, string username, string password, bool ssl, bool usePassive = true)
    {
      this.LocalFilename = filename;
      this.RemotePath = serverpath;
      this.FtpUser = username;
      this.FtpPassword = password;
      this.UseSsl = ssl;
      this.UsePassive = usePassive;
    }

    /// <summary>
    /// Gets or sets the local filename including path.
    /// </summary>
    /// <value>The local filename.</value>
    private string LocalFilename { get; set; }

    /// <summary>
    /// Gets or sets the remote path on file server including filename.
    /// </summary>
    /// <value>The remote path.</value>
    private string RemotePath { get; set; }

    /// <summary>
    /// Gets or sets the FTP user.
    /// </summary>
    /// <value>The FTP user.</value>
    private string FtpUser { get; set; }

    /// <summary>
    /// Gets or sets the FTP password.
    /// </summary>
    /// <value>The FTP password.</value>
    private string FtpPassword { get; set; }

    /// <summary>
    /// Gets or sets if SSL ist be used
    /// </summary>
    /// <value>The SSL.</value>
    private bool UseSsl { get; set; }

    /// <summary>
    /// Passed on to every Ftp call made by this instance.
    /// </summary>
    private bool UsePassive { get; set; }

    /// <summary>
    /// download file from FTP asynchron
    /// </summary>
    public void DownloadAsync()
    {
      // RunWorkerCompleted runs on the synchronization context captured here, so Finished is
      // raised on the UI thread when this is called from it.
      BackgroundWorker backgroundWorker = new BackgroundWorker();
      backgroundWorker.DoWork += new DoWorkEventHandler(this.Worker_Download);
      backgroundWorker.RunWorkerCompleted += new RunWorkerCompletedEventHandler(this.Worker_Completed);
      backgroundWorker.RunWorkerAsync();
    }

    /// <summary>
    /// upload file to FTP asynchron
    /// </summary>
    public void UploadAsync()
    {
      BackgroundWorker backgroundWorker = new BackgroundWorker();
      backgroundWorker.DoWork += new DoWorkEventHandler(this.Worker_Upload);
      backgroundWorker.RunWorkerCompleted += new RunWorkerCompletedEventHandler(this.Worker_Completed);
      backgroundWorker.RunWorkerAsync();
    }

    /// <summary>
    /// Returns a value if the file is existing.
    /// </summary>
    public void IsFileExistingAsync()
    {
      BackgroundWorker backgroundWorker = new BackgroundWorker();
      backgroundWorker.DoWork += new DoWorkEventHandler(this.Worker_IsFileExisting);
      backgroundWorker.RunWorkerCompleted += new RunWorkerCompletedEventHandler(this.Worker_Completed);
      backgroundWorker.RunWorkerAsync();
    }

    private void Worker_IsFileExisting(object sender, DoWorkEventArgs e)
    {
      // The result is a boxed bool. Read e.Result only when e.Error is null, because reading it
      // after a failure throws.
      e.Result = (object) Ftp.FileExists(this.RemotePath, this.FtpUser, this.FtpPassword, this.UseSsl, this.UsePassive);
    }

    /// <summary>
    /// worker for download
    /// </summary>
    private void Worker_Download(object sender, DoWorkEventArgs e)
    {
      // Exceptions thrown here do not escape. BackgroundWorker hands them to Finished as e.Error.
      Ftp.DownloadFile(this.LocalFilename, this.RemotePath, this.FtpUser, this.FtpPassword, this.UseSsl, this.UsePassive);
    }

    /// <summary>
    /// worker for upload
    /// </summary>
    private void Worker_Upload(object sender, DoWorkEventArgs e)
    {
      Ftp.UploadFileFtp(this.LocalFilename, this.RemotePath, this.FtpUser, this.FtpPassword, this.UseSsl, this.UsePassive);
    }

    /// <summary>
    /// raise the completed event
    /// </summary>
    private void Worker_Completed(object sender, RunWorkerCompletedEventArgs e)
    {
      // Copied to a local so that an unsubscribe between the check and the call cannot cause a
      // null call. With no subscriber, the outcome, including any error, is dropped.
      FtpHelper.FinishedEventHandler finishedEventHandler = this.Finished;
      if (finishedEventHandler == null)
        return;
      finishedEventHandler(e);
    }
  }
}
