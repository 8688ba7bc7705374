/*
 * Runs one marketplace product install as a background task, exposing progress, status, timing and
 * messages through ITimedTask members and events. The constructor looks up the product on the
 * calling thread to build Name and Description. Start then runs InstallPackage.InstallProduct on a
 * BackgroundWorker, feeding each progress report into ProgressMessage, CurrentProgress,
 * CurrentStatus and the message list. When the worker ends, the completion handler turns
 * FinalResult into a final status and shows an error box on failure. As a MarshalByRefObject, each
 * event raise ignores a RemotingException from a listener that is no longer connected.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows;
using System.Windows.Threading;
using MapInfo.Types;
using MarketplaceContentManagement.Interfaces;
using MarketplaceContentManagement.Properties;
using MarketplaceContentManagement.RepoImplementations;
using MarketplaceContentManagement.Exceptions;
using MarketplaceContentManagement.LocalAppInfoStorage;

namespace MarketplaceContentManagement
{
    /// <summary>
    /// Represents a backgrounded task
    /// </summary>
    public class ProductInstallTask : MarshalByRefObject, ITimedTask
    {
        TaskStatus _currentStatus;
        string _progressMessage;
        bool _isCancelPending;
        int _total;
        int _current;
        string _installingProductId;
        IMapInfoPro _pro;
        Dispatcher _uIDispatcher;
        IAppStoreItem _productForInstall;
        /// <summary>
        /// Each message added raises TaskMessagesChanged through OnMessageAdded.
        /// </summary>
        readonly ObservableCollectionEx<ITaskMessage> _messages = new ObservableCollectionEx<ITaskMessage>();

        public ProductInstallTask(string productId, IMapInfoPro pro, Dispatcher dispatcher)
        {
            CreateTime = DateTime.Now;
            _currentStatus = TaskStatus.NotStarted;
            _installingProductId = productId;
            _pro = pro;

            // 100 matches the percentage scale InstallPackage reports, so its progress amounts are
            // used as CurrentProgress unchanged.
            Total = 100; // arbitrary
            this._uIDispatcher = dispatcher;
            _messages.ItemAdded += OnMessageAdded;
            var mainHwnd = IntPtr.Zero;
            // The window handle is read through the dispatcher and is used only for the repository
            // lookup below.
            this._uIDispatcher.InvokeOnUi(() => mainHwnd = _pro?.MainHwnd ?? IntPtr.Zero);
            
            // get the product of the array in the App Store
            _productForInstall = RepositoryFactory.Instance.GetAppStoreItemInfoFromRepository(productId, 
                                                mainHwnd) as IAppStoreItem;
            // When the lookup returns nothing usable, _productForInstall is null, and the name and
            // description are formatted with a null product name.
            Name = string.Format(Resources.Installation_Task_Name, _productForInstall?.Name);
            Description = string.Format(Resources.Installation_Task_Description, _productForInstall?.Name);
        }

        /// <summary>
        /// Zero before the task starts, fixed once it has ended, and growing with the clock while
        /// it runs.
        /// </summary>
        public TimeSpan ElapsedTime
        {
            get
            {
                if (_currentStatus == TaskStatus.Pending || _currentStatus == TaskStatus.NotStarted)
                {
                    // the _startTime has not been initialized yet, so use Zero for the ElapsedTime
                    return TimeSpan.FromSeconds(0);
                }
                if (_currentStatus == TaskStatus.Failed || _currentStatus == TaskStatus.Completed || _currentStatus == TaskStatus.Cancelled)
                {
                    return EndTime - StartTime;
                }
                return DateTime.Now - StartTime;
            }
        }

        public string Name { get; set; }
        public string Description { get; set; }
        public string Image { get; set; }
        public int Total
        {
            get => _total;
            private set
            {
                _total = value;
                OnProgressTotalChanged(EventArgs.Empty);
            }
        }

        public int CurrentProgress
        {
            get => _current;
            private set
            {
                _current = value;
                OnProgressChanged(EventArgs.Empty);
            }
        }

        /// <summary>
        /// Every set raises TaskStatusChanged, even when the value is unchanged.
        /// </summary>
        public TaskStatus CurrentStatus
        {
            get => _currentStatus;
            set
            {
                _currentStatus = value;
                OnTaskStatusChanged(value);
            }
        }

        public string ProgressMessage
        {
            get => _progressMessage;
            private set
            {
                _progressMessage = value;
                OnProgressChanged(EventArgs.Empty);
            }
        }

        /// <summary>
        /// These are never assigned, so pause and cancellation support read false and TaskCommands
        /// is null.
        /// </summary>
        public bool IsPauseSupported { get; }
        public bool IsCancellationSupported { get; }
        public bool IsReRunnable => false;
        public IReadOnlyCollection<ITaskMessage> Messages => _messages;
        public IList<ITaskCommand> TaskCommands { get; }
        public DateTime CreateTime { get; private set; }
        public DateTime StartTime { get; private set; }
        public DateTime EndTime { get; private set; }
        public InstallResult FinalResult { get; private set; }

        #region Event definitions

        public event EventHandler ProgressChanged;

        protected virtual void OnProgressTotalChanged(EventArgs e)
        {
            try
            {
                ProgressTotalChanged?.Invoke(this, e);
            }
            catch (System.Runtime.Remoting.RemotingException ex)
            {
                // Marshalled object is not connected to anything
                // This happens because the Window that created this task is likely closed.
            }
        }

        private void OnProgressChanged(EventArgs e)
        {
            try
            {
                ProgressChanged?.Invoke(this, e);
            }
            catch (System.Runtime.Remoting.RemotingException ex)
            {
                // Marshalled object is not connected to anything
                // This happens because the Window that created this task is likely closed.
            }
        }

        public event EventHandler ProgressTotalChanged;

        protected void OnTaskStatusChanged(TaskStatus e)
        {
            try
            {
                TaskStatusChanged?.Invoke(this, e);
            }
            catch (System.Runtime.Remoting.RemotingException ex)
            {
                // Marshalled object is not connected to anything
                // This happens because the Window that created this task is likely closed.
            }
        }

        private void OnMessageAdded(object sender, ITaskMessage e)
        {
            try
            {
                TaskMessagesChanged?.Invoke(this, e);
            }
            catch (System.Runtime.Remoting.RemotingException ex)
            {
                // Marshalled object is not connected to anything
                // This happens because the Window that created this task is likely closed.
            }
        }

        public event EventHandler<ITaskMessage> TaskMessagesChanged;
        public event EventHandler<TaskStatus> TaskStatusChanged;

        #endregion Event definitions

        /// <summary>
        /// Only sets a flag. worker_DoWork checks it once before the install begins, and the
        /// completion handler then reports Cancelled.
        /// </summary>
        public void CancelAsync()
        {
            _isCancelPending = true;
        }

        /// <summary>
        /// Drops the references to MapInfo Pro and the dispatcher.
        /// </summary>
        public void Dispose()
        {
            _uIDispatcher = null;
            _pro = null;
        }

        public void PauseAsync()
        {
            throw new NotImplementedException();
        }

        public void ResumeAsync()
        {
            throw new NotImplementedException();
        }

        /// <summary>
        /// Resets cancellation and progress, stamps StartTime and returns at once, while the
        /// install runs on the worker. RunWorkerCompleted is raised through the synchronization
        /// context current at RunWorkerAsync, so starting from the UI thread brings the completion
        /// handler back there.
        /// </summary>
        public void Start(object argument = null)
        {
            _isCancelPending = false;
            CurrentProgress = 0;
            this.StartTime = DateTime.Now;
            var worker = new BackgroundWorker();
            //decouple actual install from the task to avoid needing to wait for UI to refresh; yield control to UI and let the BackgroundWord thread do install.
            //install will report progress.
            worker.DoWork += worker_DoWork;
            worker.RunWorkerCompleted += worker_RunWorkerCompleted;
            worker.RunWorkerAsync();
        }

        void worker_RunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            // A pending cancel marks the task Cancelled at full progress. The branches below may
            // still replace that status.
            if (_isCancelPending)
            {
                this._isCancelPending = false;
                CurrentStatus = TaskStatus.Cancelled;
                CurrentProgress = this.Total;
            }

            // FinalResult is null when DoWork returned early on cancellation or threw before
            // InstallProduct finished. With no error, the Cancelled status set above is kept.
            if (e.Error != null || FinalResult == null)
            {
                this.EndTime = DateTime.Now;
                if (e.Error != null)
                {
                    ProgressMessage = Resources.ProgressMessage_Error;
                    CurrentStatus = TaskStatus.Failed;
                    MessageBox.Show(string.Format(Resources.InstallationError_Text, Resources.InstallationError_AdditionalInfo), Resources.InstallationError_Caption, MessageBoxButton.OK, MessageBoxImage.Error);
                }
                return;
            }

            var resultCode = FinalResult.Result;

            this.EndTime = DateTime.Now;
            if (resultCode == EnumInstallResult.Failed)
            {
                ProgressMessage = Resources.ProgressMessage_Error;
                CurrentStatus = TaskStatus.Failed;

                // The result's Location carries the failure text shown in the box, or a generic
                // note when it is null.
                MessageBox.Show(string.Format(Resources.InstallationError_Text, FinalResult.Location ?? Resources.InstallationError_AdditionalInfo), Resources.InstallationError_Caption, MessageBoxButton.OK, MessageBoxImage.Error);
            }
            else
            {
                // The final description is set through the dispatcher; the Completed status
                // follows it.
                this._uIDispatcher.InvokeOnUi(() =>
                    this.Description = string.Format(Resources.Installation_Task_Final_Description,
                        _productForInstall.Name));
                ProgressMessage = Resources.ProgressMessage_Success;
                CurrentStatus = TaskStatus.Completed;
            }
        }

        void worker_DoWork(object sender, DoWorkEventArgs e)
        {
            // Both setters raise their events from the worker thread.
            CurrentStatus = TaskStatus.Started;
            ProgressMessage = Resources.ProgressMessage_StartInstall;

            // we still haven't started really. 
            // Check if some other thread could have terminated us before we even began our work
            if (_isCancelPending)
            {
                // Setting Cancel makes the completion handler see no error and a null FinalResult.
                e.Cancel = true;
                return;
            }

            // read out the user Id on the UI thread
            string userId = null;
            // The user id is read on the UI thread and passed on, so InstallProduct writes a
            // transaction record; a null id skips that record.
            _uIDispatcher.InvokeOnUi(() =>
            {
                userId = _pro.GetPbId((Window)null);
            });
            InstallPackage installController = new InstallPackage();
            installController.ProgressChanged += InstallController_ProgressChanged;
            installController.OutputLogMessage += InstallController_OutputLogMessage;
            // The product id is passed, so InstallProduct looks the product up again rather than
            // reusing _productForInstall. runApplication true runs the add-in after a non-failed
            // install.
            FinalResult = installController.InstallProduct(_installingProductId, _pro, _uIDispatcher, userId, true);
            // Handlers are detached after the call. An exception above skips this and surfaces as
            // e.Error in the completion handler.
            installController.ProgressChanged -= InstallController_ProgressChanged;
            installController.OutputLogMessage -= InstallController_OutputLogMessage;

            CurrentProgress = this.Total;
        }

        void InstallController_OutputLogMessage(object sender, LogMessageEvent e)
        {
            // The LogMessageEvent built in InstallPackage has no timestamp, so TimeStamp here is
            // the default DateTime value.
            _messages.Add(new TaskMessages(e.LogMessage, e.TimeStamp, e.Severity));                
        }

        void InstallController_ProgressChanged(object sender, InstallProgressChangedEvent e)
        {
            // Each report updates the message line, adds a timestamped message and moves the
            // progress bar. CurrentStatus follows the report, so InstallPackage's failure event
            // sets Failed before the worker ends.
            ProgressMessage = e.ProgressMessage;
            _messages.Add(new TaskMessages(e.ProgressMessage, DateTime.Now));
            CurrentProgress = e.ProgressAmount;
            CurrentStatus = e.CurrentStatus;
        }
    }

    /// <summary>
    /// Represent a (possible) log message from the background task controlled by this UI
    /// </summary>
    public class TaskMessages : MarshalByRefObject, ITaskMessage
    {
        /// <summary>
        /// Values are fixed at construction; severity defaults to Normal, which is what progress
        /// messages use.
        /// </summary>
        public TaskMessages(string message, DateTime timeStamp, 
                            MessageSeverity severity = MessageSeverity.Normal)
        {
            Severity = severity;
            Message = message;
            TimeStamp = timeStamp;
        }

        public MessageSeverity Severity { get; private set; }
        public string Message { get; private set; }
        public DateTime TimeStamp { get; private set; }
    }
}
