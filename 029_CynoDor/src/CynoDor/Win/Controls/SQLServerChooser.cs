/*
 * Lets the user choose a SQL Server by building on an inherited chooser, exposing its name as
 * ServerName and relaying its name changes to ServerNameChanged subscribers. The constructor hooks
 * two handlers onto inherited events, so a base name change reaches NameChanged, and LoadList runs
 * BackgroundWorker_DoWork on the inherited worker to fetch the server list.
 */
using System;
using System.Collections.Generic;
using System.Threading;
using System.ComponentModel;
using System.Runtime.InteropServices;

namespace CynoDor.Win.Controls
{
    // CynoDor.Win (005) has a namespace Fehler of its own: Fehler here is CynoDor.Fehler.
    using Fehler = CynoDor.Fehler;
    [ComVisible(false)]
    public class SQLServerChooser : AbstractChooser
    {
        public delegate void ServerNameChangedEventHandler(string srvName);
        private ServerNameChangedEventHandler ServerNameChangedEvent;

        public SQLServerChooser()
        {
            // Both handlers must be attached here; without them the server events and LoadList
            // would do nothing.
            this.ChooserNameChanged += this.NameChanged;
            this.BackgroundworkerDoWork += this.BackgroundWorker_DoWork;
        }

        /// <summary>
        /// Reads the current list, builds a combined one, and stores it only if no other thread
        /// replaced the field meanwhile, retrying otherwise.
        /// </summary>
        public event ServerNameChangedEventHandler ServerNameChanged
        {
            add
            {
                ServerNameChangedEventHandler oldServerNameChangedEvent;
                ServerNameChangedEventHandler newServerNameChangedEvent;
                do
                {
                    oldServerNameChangedEvent = ServerNameChangedEvent;
                    newServerNameChangedEvent = (ServerNameChangedEventHandler)System.Delegate.Combine(oldServerNameChangedEvent, value);
                }
                while (Interlocked.CompareExchange(ref ServerNameChangedEvent, newServerNameChangedEvent, oldServerNameChangedEvent) != oldServerNameChangedEvent);
            }
            // Removing a handler that was never added leaves the list unchanged.
            remove
            {
                ServerNameChangedEventHandler oldServerNameChangedEvent;
                ServerNameChangedEventHandler newServerNameChangedEvent;
                do
                {
                    oldServerNameChangedEvent = ServerNameChangedEvent;
                    newServerNameChangedEvent = (ServerNameChangedEventHandler)System.Delegate.Remove(oldServerNameChangedEvent, value);
                }
                while (Interlocked.CompareExchange(ref ServerNameChangedEvent, newServerNameChangedEvent, oldServerNameChangedEvent) != oldServerNameChangedEvent);
            }
        }

        public string ServerName
        {
            get { return this.ChooserName; }
            set { this.ChooserName = value; }
        }

        public void LoadList()
        {
            // RunWorkerAsync throws while the worker is running, so a repeated call is ignored
            // instead.
            if (this.backgroundWorker.IsBusy)
                return;
            this.backgroundWorker.RunWorkerAsync();
            
        }

        private void NameChanged(string servername)
        {
            // Copying to a local keeps a concurrent removal from nulling the field between check
            // and call.
            ServerNameChangedEventHandler eventHandler = this.ServerNameChangedEvent;
            if (eventHandler != null)
            {
                eventHandler(servername);
            }
        }
        
        private void BackgroundWorker_DoWork(object sender, DoWorkEventArgs e)
        {
            try
            {
                e.Result = Data.SQLServer.GetSqlServerList();
            }
            catch (Exception ex)
            {
                // The exception is not rethrown, so e.Result stays unset.
                Fehler.Message.Show(ex);
            }
        }
    }
}
