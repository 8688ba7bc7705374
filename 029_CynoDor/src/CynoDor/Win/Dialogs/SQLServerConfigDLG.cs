/*
 * Shows a configuration dialog whose whole client area is filled by a SQL Server settings user
 * control. The constructor hands the caller's XmlINI to the control's Init. Both the OK and Cancel
 * events from the control only call Close. Every close request then passes through the FormClosing
 * handler, which keeps the form open while the control's CanClose returns false. Exceptions from
 * Init and CanClose are shown with Fehler.Message.Show and swallowed.
 */
using CynoDor.Fehler;
using Microsoft.VisualBasic.CompilerServices;
using System;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Windows.Forms;

namespace CynoDor.Win.Dialogs
{
    [DesignerGenerated, ComVisible(false)]
    public class SQLServerConfigDLG : BaseDLG
    {
        private System.ComponentModel.IContainer components;
        [AccessedThroughProperty("SqlServerConfigUC1")]
        private Controls.SQLServerConfigUC _SqlServerConfigUC1;

        [DebuggerNonUserCode]
        protected override void Dispose(bool disposing)
        {
            try
            {
                if (disposing && this.components != null)
                {
                    this.components.Dispose();
                }
            }
            finally
            {
                base.Dispose(disposing);
            }
        }

        [DebuggerStepThrough]
        private void InitializeComponent()
        {
            components = new System.ComponentModel.Container();
            SqlServerConfigUC1 = new Controls.SQLServerConfigUC();
            SuspendLayout();
            SqlServerConfigUC1.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
            SqlServerConfigUC1.Location = new System.Drawing.Point(0, 0);
            SqlServerConfigUC1.MinimumSize = new System.Drawing.Size(255, 306);
            SqlServerConfigUC1.Name = "SqlServerConfigUC1";
            SqlServerConfigUC1.Size = new System.Drawing.Size(257, 306);
            SqlServerConfigUC1.TabIndex = 0;
            AutoScaleDimensions = new SizeF(6f, 13f);
            AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            ClientSize = new System.Drawing.Size(256, 310);
            Controls.Add(SqlServerConfigUC1);
            MinimumSize = new System.Drawing.Size(272, 346);
            Name = "SQLServerConfigDLG";
            Text = "CynoDor Konfiguration";
            ResumeLayout(false);
        }

        internal virtual Controls.SQLServerConfigUC SqlServerConfigUC1
        {
            get
            {
                return this._SqlServerConfigUC1;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                // New delegates are built on each set, but removing them from the old control
                // still works because delegates compare equal by target and method.
                Controls.SQLServerConfigUC.ButtonCancelClickedEventHandler cancelClickedEventHandler = new CynoDor.Win.Controls.SQLServerConfigUC.ButtonCancelClickedEventHandler(SqlServerConfigUC1_ButtonCancelClicked);
                Controls.SQLServerConfigUC.ButtonOKClickedEventHandler okClickedEventHandler = new CynoDor.Win.Controls.SQLServerConfigUC.ButtonOKClickedEventHandler(SqlServerConfigUC1_ButtonOKClicked);
                Controls.SQLServerConfigUC sqlServerConfigUC = this._SqlServerConfigUC1;
                if (sqlServerConfigUC != null)
                {
                    sqlServerConfigUC.ButtonCancelClicked -= cancelClickedEventHandler;
                    sqlServerConfigUC.ButtonOKClicked -= okClickedEventHandler;
                }
                // Detach from the old control before storing the new one, so a replaced control
                // can no longer close this dialog or get duplicate handlers.
                _SqlServerConfigUC1 = value;
                sqlServerConfigUC = this._SqlServerConfigUC1;
                if (sqlServerConfigUC != null)
                {
                    sqlServerConfigUC.ButtonCancelClicked += cancelClickedEventHandler;
                    sqlServerConfigUC.ButtonOKClicked += okClickedEventHandler;
                }
            }
        }

        public SQLServerConfigDLG(ref XmlINI xmlIni)
        {
            // Subscribed before InitializeComponent, so every Close call, including those from the
            // control's buttons, is checked by CanClose.
            FormClosing += new System.Windows.Forms.FormClosingEventHandler(SQLServerConfigDLG_FormClosing);
            InitializeComponent();
            try
            {
                // If Init throws, the error is shown but construction still finishes, so the
                // caller gets a dialog whose control may not be initialised.
                SqlServerConfigUC1.Init(ref xmlIni);
            }
            catch (System.Exception ex)
            {
                ProjectData.SetProjectError(ex);
                System.Exception exception = ex;
                CynoDor.Fehler.Message.Show(exception);
                ProjectData.ClearProjectError();
            }
        }

        private void SqlServerConfigUC1_ButtonCancelClicked()
        {
            Close();
        }

        private void SqlServerConfigUC1_ButtonOKClicked()
        {
            // OK and Cancel both just close; whether the form may really close is decided only by
            // CanClose in the closing handler.
            Close();
        }


        private void SQLServerConfigDLG_FormClosing(object sender, System.Windows.Forms.FormClosingEventArgs e)
        {
            try
            {
                // Setting e.Cancel keeps the dialog open. If CanClose throws instead, e.Cancel
                // stays false and the form closes after the error is shown.
                if (!SqlServerConfigUC1.CanClose())
                {
                    e.Cancel = true;
                }
            }
            catch (System.Exception ex)
            {
                ProjectData.SetProjectError(ex);
                System.Exception exception = ex;
                CynoDor.Fehler.Message.Show(exception);
                ProjectData.ClearProjectError();
            }
        }
    }
}
