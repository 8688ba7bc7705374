/*
 * A WinForms ComboBox base class that keeps a name in step with its text and fills its item list
 * from a background worker. Leaving the control or changing the selection copies Text into
 * ChooserName, whose setter raises ChooserNameChanged only when the value actually changes. The
 * worker's DoWork and RunWorkerCompleted are passed on to the public BackgroundworkerDoWork and
 * BackgroundworkerRunWorkerComplete events, and a List<string> result then replaces the items.
 * Exceptions in the control's own handlers go to Fehler.Message.Show instead of propagating.
 */
using System;
using System.ComponentModel;
using System.Collections.Generic;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace CynoDor.Win.Controls
{
    // CynoDor.Win (005) has a namespace Fehler of its own: Fehler here is CynoDor.Fehler.
    using Fehler = CynoDor.Fehler;
    [ComVisible(false)]
    public abstract class AbstractChooser : System.Windows.Forms.ComboBox
    {

        public delegate void ChooserNameChangedEventHandler(string valChooserName);

        public delegate void BackgroundworkerRunWorkerCompleteEventHandler();

        public delegate void BackgroundworkerDoWorkEventHandler(object sender, DoWorkEventArgs e);



        /// <summary>
        /// Backing delegates for the three custom events; each is null while no handler is
        /// subscribed.
        /// </summary>
        private ChooserNameChangedEventHandler ChooserNameChangedEvent;

        private BackgroundworkerDoWorkEventHandler BackgroundworkerDoWorkEvent;
        private BackgroundworkerRunWorkerCompleteEventHandler BackgroundworkerRunWorkerCompleteEvent;

        private string mChooserName = "";

        [DefaultValue("")]
        protected string ChooserName
        {
            get
            {
                return mChooserName;
            }
            set
            {
                // CompareString with false compares case-sensitively, and it treats null and "" as
                // equal, so setting null while the name is "" raises no event.
                if (Microsoft.VisualBasic.CompilerServices.Operators.CompareString(mChooserName, value, false) != 0)
                {
                    mChooserName = value;
                    // Text is updated before the event fires, so handlers already see the control
                    // showing the new name.
                    this.Text = mChooserName;

                    // Copied to a local so that a handler removed between the null check and the
                    // call cannot cause a null invocation.
                    ChooserNameChangedEventHandler handler = ChooserNameChangedEvent;
                    if (handler != null)
                    {
                        handler(mChooserName);
                    }

                }
            }
        }

        /// <summary>
        /// Assigning a worker detaches this control's handlers from the previous worker and
        /// attaches them to the new one. Synchronized makes the setter lock on the instance.
        /// </summary>
        protected virtual BackgroundWorker backgroundWorker
        {
            get
            {
                return _backgroundWorker;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                // Freshly created delegates compare equal to earlier ones with the same target and
                // method, so the -= below removes the handlers added by a previous assignment.
                DoWorkEventHandler doWorkEventHandler = new DoWorkEventHandler(this.backgroundWorker_DoWork);
                RunWorkerCompletedEventHandler runWorkerCompletedEventHandler = new RunWorkerCompletedEventHandler(this.backgroundWorker_RunWorkerCompleted);
                BackgroundWorker workerVar = _backgroundWorker;
                if (workerVar != null)
                {
                    workerVar.DoWork -= doWorkEventHandler;
                    workerVar.RunWorkerCompleted -= runWorkerCompletedEventHandler;
                }
                _backgroundWorker = value;
                workerVar = _backgroundWorker;
                if (workerVar != null)
                {
                    workerVar.DoWork += doWorkEventHandler;
                    workerVar.RunWorkerCompleted += runWorkerCompletedEventHandler;
                }
            }
        }

        [AccessedThroughProperty("backgroundWorker")]
        private BackgroundWorker _backgroundWorker;

        public AbstractChooser()
        {
            this.Leave += new EventHandler(this.AbstractChooser_Leave);
            this.SelectedIndexChanged += new EventHandler(this.AbstractChooser_SelectedIndexChanged);
            InitializeComponent();
        }

        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(AbstractChooser));
            this.backgroundWorker = new System.ComponentModel.BackgroundWorker();
            this.SuspendLayout();
            //
            // backgroundWorker
            //
            this.backgroundWorker.WorkerSupportsCancellation = true;
            //
            // AbstractChooser
            //
            this.AccessibleDescription = null;
            this.AccessibleName = null;
            resources.ApplyResources(this, "$this");
            this.BackgroundImage = null;
            this.Font = null;
            this.Items.AddRange(new object[] { resources.GetString("$this.Items") });
            this.ResumeLayout(false);

        }


        /// <summary>
        /// Reloads the resource items when the handle is created.
        /// </summary>
        protected override void OnCreateControl()
        {
            base.OnCreateControl();

            // Without this Clear, the item added in InitializeComponent would appear a second
            // time.
            this.Items.Clear();

            this.SuspendLayout();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(AbstractChooser));
            resources.ApplyResources(this, "$this");
            this.Items.AddRange(new object[] { resources.GetString("$this.Items") });
            this.ResumeLayout(false);
        }


        private void backgroundWorker_DoWork(object sender, DoWorkEventArgs e)
        {
            BackgroundworkerDoWorkEventHandler handler = BackgroundworkerDoWorkEvent;
            if (handler != null)
            {
                handler(sender, e);
            }
        }

        private void backgroundWorker_RunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            BackgroundworkerRunWorkerCompleteEventHandler handler = BackgroundworkerRunWorkerCompleteEvent;
            if (handler != null)
            {
                // Subscribers run before the list is replaced, so they still see the old items.
                handler();
            }


            try
            {
                // Reading Result throws when the work failed or was cancelled; the catch below
                // shows that exception. A null result leaves the items unchanged.
                if (e.Result != null)
                {
                    this.Items.Clear();
                    // The cast happens after Clear, so a result of another type throws
                    // InvalidCastException and leaves the list empty.
                    foreach (string entry in (List<string>)e.Result)
                    {
                        this.Items.Add(entry);

                    }

                }
            }
            catch (Exception ex)
            {
                Fehler.Message.Show(ex);
            }
        }

        public event BackgroundworkerDoWorkEventHandler BackgroundworkerDoWork
        {
            add
            {
                BackgroundworkerDoWorkEvent = (BackgroundworkerDoWorkEventHandler)Delegate.Combine(BackgroundworkerDoWorkEvent, value);
            }
            remove
            {
                BackgroundworkerDoWorkEvent = (BackgroundworkerDoWorkEventHandler)Delegate.Remove(BackgroundworkerDoWorkEvent, value);
            }
        }

        public event BackgroundworkerRunWorkerCompleteEventHandler BackgroundworkerRunWorkerComplete
        {
            add
            {
                BackgroundworkerRunWorkerCompleteEvent = (BackgroundworkerRunWorkerCompleteEventHandler)Delegate.Combine(BackgroundworkerRunWorkerCompleteEvent, value);
            }
            remove
            {
                BackgroundworkerRunWorkerCompleteEvent = (BackgroundworkerRunWorkerCompleteEventHandler)Delegate.Remove(BackgroundworkerRunWorkerCompleteEvent, value);
            }
        }

        public event ChooserNameChangedEventHandler ChooserNameChanged
        {
            add
            {
                ChooserNameChangedEvent = (ChooserNameChangedEventHandler)Delegate.Combine(ChooserNameChangedEvent, value);
            }
            remove
            {
                ChooserNameChangedEvent = (ChooserNameChangedEventHandler)Delegate.Remove(ChooserNameChangedEvent, value);
            }
        }

        /// <summary>
        /// Commits typed text as the name when focus moves away, even if no item was selected.
        /// </summary>
        private void AbstractChooser_Leave(object sender, EventArgs e)
        {
            try
            {
                this.ChooserName = this.Text;
            }
            catch (Exception ex)
            {
                Fehler.Message.Show(ex);
            }
        }

        /// <summary>
        /// Selecting an item copies its text into ChooserName.
        /// </summary>
        private void AbstractChooser_SelectedIndexChanged(object sender, EventArgs e)
        {
            try
            {
                this.ChooserName = this.Text;
            }
            catch (Exception ex)
            {
                Fehler.Message.Show(ex);
            }
        }


    }

}
