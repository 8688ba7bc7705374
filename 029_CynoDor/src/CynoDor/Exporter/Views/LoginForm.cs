/*
 * Login dialog that shows which database is being opened and a preset username, and lets the
 * caller read back the typed password. OK and Cancel close it through their DialogResult values.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;

namespace CynoDor.Exporter.Views
{
    public partial class LoginForm : Form
    {
        private IContainer components;
        internal Button cntOk;
        internal Button cntCancel;
        internal TextBox cntPassword;
        internal Label cntLabelPassword;
        internal TextBox cntUser;
        internal Label cntLabelUser;
        internal Label cntDb;

        public LoginForm()
        {
            InitializeComponent();
            // The username is filled only through the Username setter, and the box stays disabled
            // so the user cannot edit it.
            cntUser.Enabled = false;
            cntPassword.TextChanged += Password_TextChanged;
        }

        public string DbName
        {
            // Value is passed as format argument 0 into the DbLoginInfo resource text.
            set => cntDb.Text = string.Format(Properties.Resources.DbLoginInfo, value);
        }

        public string Username
        {
            set => cntUser.Text = value;
        }

        public string Password => cntPassword.Text;

        private void Password_TextChanged(object sender, EventArgs e)
        {
            // Rechecked on every password change: clearing the box disables OK again, and any
            // character enables it.
            cntOk.Enabled = !string.IsNullOrEmpty(cntPassword.Text);
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
                components.Dispose();

            base.Dispose(disposing);
        }
    }
}
