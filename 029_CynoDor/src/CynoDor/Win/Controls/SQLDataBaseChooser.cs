/*
 * A database chooser for one SQL Server, built on AbstractChooser. LoadList starts the base class
 * background worker, and its DoWork handler fetches the database names into e.Result. It uses the
 * server name alone when UserID is empty, and otherwise also passes UserID and UserPwd. The
 * constructor subscribes to the base events for name change, worker run completion and worker
 * work, and re-raises the first two as DataBaseChanged and backgroundWorkerRunComplete.
 */
using System.ComponentModel;
using System;

namespace CynoDor.Win.Controls
{
    // CynoDor.Win (005) has a namespace Fehler of its own: Fehler here is CynoDor.Fehler.
    using Fehler = CynoDor.Fehler;
    [global::System.Runtime.InteropServices.ComVisible(false)]
    public class SQLDataBaseChooser : AbstractChooser
    {

        #region "EventHandler"
        public delegate void DataBaseChangedEventHandler(string dbName);
        public event DataBaseChangedEventHandler DataBaseChanged;

        public delegate void BackgroundWorkerBusyEventHandler();
        public event BackgroundWorkerBusyEventHandler BackgroundWorkerBusy;


        public delegate void backgroundWorkerRunCompleteEventHandler();
        public event backgroundWorkerRunCompleteEventHandler backgroundWorkerRunComplete;

        #endregion



        public SQLDataBaseChooser()
        {
            ChooserNameChanged += NameChanged;
            BackgroundworkerRunWorkerComplete += worker_disposed;
            BackgroundworkerDoWork += BackgroundWorker1_DoWork;

            // Starts as "" so that LoadList's empty check treats a new chooser as having no
            // server.
            mServerName = "";
        }
        #region "private Variables"

        private string mServerName;
        private string mUserID;
        private string mUserPwd;

        #endregion


        #region "Public Properties"

        [System.ComponentModel.DefaultValue("")]
        public string ServerName {

            get { return mServerName; }
            set {
                // Null and "" count as equal, so changing "" to null (or the reverse) stores
                // nothing. Setting the server does not reload the list: LoadList must be called
                // for that.
                if (((mServerName ?? "") != (value ?? ""))) {
                    mServerName = value;
                }
            }
        }

        public string DBaseName {
            get { return ChooserName; }
            set { ChooserName = value; }
        }

        public string UserID {
            get { return mUserID; }
            set { mUserID = value; }
        }
        public string UserPwd {
            get { return mUserPwd; }
            set { mUserPwd = value; }
        }

        #endregion
        #region "Public Functions"

        /// <summary>
        /// Does nothing when ServerName is empty. If a run is still in progress, it raises
        /// BackgroundWorkerBusy and requests cancellation but does not start a new run, so the
        /// caller must call LoadList again afterwards.
        /// </summary>
        public void LoadList()
        {
            if (!string.IsNullOrEmpty(ServerName)) {
                if (backgroundWorker.IsBusy) {
                    BackgroundWorkerBusyEventHandler handler = BackgroundWorkerBusy;
                    if ((handler != null))
                        handler();
                    backgroundWorker.CancelAsync();
                } else {
                    backgroundWorker.RunWorkerAsync();
                }
            }
        }

        #endregion


        #region "Private Functions"

        private void NameChanged(string databasename)
        {
            DataBaseChangedEventHandler handler = DataBaseChanged;
            if ((handler != null))
                handler(databasename);
        }

        /// <summary>
        /// Runs when the base worker's run completes and passes that on as
        /// backgroundWorkerRunComplete.
        /// </summary>
        private void worker_disposed()
        {
            backgroundWorkerRunCompleteEventHandler handler = backgroundWorkerRunComplete;
            if ((handler != null))
                handler();
        }


        #endregion
        #region "Background Worker Function"
        /// <summary>
        /// When an exception is caught, e.Result is never set, and the run still ends without an
        /// error. SqlException messages are shown as a warning, and any other exception goes
        /// through Fehler.Message.
        /// </summary>
        private void BackgroundWorker1_DoWork(object sender, System.ComponentModel.DoWorkEventArgs e)
        {
            try {
                if (string.IsNullOrEmpty(UserID)) {
                    e.Result = CynoDor.Data.SQLServer.GetDatabaseList(mServerName);
                } else {
                    e.Result = CynoDor.Data.SQLServer.GetDatabaseList(mServerName, UserID, UserPwd);
                }
            } catch (System.Data.SqlClient.SqlException ex) {
                CynoDor.Win.Dialogs.MessageBox.ShowWarning(ex.Message);
            } catch (System.Exception ex) {
                Fehler.Message.Show(ex);
            }
        }
        #endregion


        private void InitializeComponent()
        {
            this.SuspendLayout();
            //
            //SQLDataBaseChooser
            //
            this.ResumeLayout(false);

        }
    }

}
