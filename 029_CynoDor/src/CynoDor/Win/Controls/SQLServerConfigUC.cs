/*
 * Lets a user choose a SQL Server, a database and either Windows or SQL authentication, and keeps
 * the choice in the "SQL-Server" section of an XmlINI store. Init must run first: it keeps the
 * store, fills the controls from stored values through lazily loaded properties, then loads the
 * server list. Control events pass the server, user and password on to the database chooser so it
 * can list databases, and lblErrorMsg is shown while that chooser's background worker runs. OK
 * writes changed values back and raises ConfigurationChangeCommited before ButtonOKClicked, while
 * CanClose asks whether pending edits are saved or discarded.
 */
using CynoDor.Fehler;
using CynoDor.Tools;
using CynoDor.Win.Dialogs;
using System;
using System.ComponentModel;
using System.Windows.Forms;
using Message = CynoDor.Fehler.Message;
using MessageBox = CynoDor.Win.Dialogs.MessageBox;

namespace CynoDor.Win.Controls
{
	
	[global::Microsoft.VisualBasic.CompilerServices.DesignerGenerated()]
	[System.Runtime.InteropServices.ComVisible(false)]
	public partial class SQLServerConfigUC : UserControl
	{

		//event declarations
		public delegate void ButtonCancelClickedEventHandler();
		/// <summary>
		/// Raised only from BtnCancelClick; the control itself does nothing else on cancel.
		/// </summary>
		public event ButtonCancelClickedEventHandler ButtonCancelClicked;
		public delegate void ButtonOKClickedEventHandler();
		public event ButtonOKClickedEventHandler ButtonOKClicked;
		public delegate void ConfigurationChangeCommitedEventHandler();
		public event ConfigurationChangeCommitedEventHandler ConfigurationChangeCommited;

		/// <summary>
		/// Set only by Init; every stored-value property below reads and writes through it, so they
		/// may not be used before Init.
		/// </summary>
		private XmlINI _xmlIni;
		private string _servername;
		private string _dbaseName;
		private string _sqlUserName;
		private string _sqlUserPassword;


		/// <summary>
		/// A null backing field means "not read yet": the first get loads the value and caches it.
		/// The setter writes to the store only when the value differs from the cached one, so
		/// unchanged values cause no write.
		/// </summary>
		private string Servername
		{
			get
			{
				if (_servername == null)
				{
					_servername = _xmlIni.GetString("SQL-Server", "Server", "");
				}
				return _servername;
			}
			set
			{
				if (!string.Equals(_servername, value))
				{
					_servername = value;
					_xmlIni.WriteString("SQL-Server", "Server", _servername);
				}
			}
		}

		private string DBaseName
		{
			get
			{
				if (_dbaseName == null)
				{
					_dbaseName = _xmlIni.GetString("SQL-Server", "Database", "");
				}
				return _dbaseName;
			}
			set
			{
				if (!string.Equals(_dbaseName, value))
				{
					_dbaseName = value;
					_xmlIni.WriteString("SQL-Server", "Database", _dbaseName);
				}
			}
		}

		private string SqlUserName
		{
			get
			{
				if (_sqlUserName == null)
				{
					// The user name is stored encrypted; it is decrypted once and cached as plain
					// text.
					string encrypted = _xmlIni.GetString("SQL-Server", "SqlUserName", "");
					_sqlUserName = Verschluesselung.EntschluesselDBMS(encrypted);
				}
				return _sqlUserName;
			}
			set
			{
				if (!string.Equals(_sqlUserName, value))
				{
					_sqlUserName = value;
					//Verschlüsselung je nach Vorhandensein der Text-Eingabe des SQL-Users 
					string encrypted = "";
					// An empty user name is written as an empty string instead of being encrypted,
					// and InitData treats an empty stored user name as Windows authentication.
					if (!string.Equals(_sqlUserName, ""))
					{
						encrypted = Verschluesselung.VerschluesselDBMS(_sqlUserName);
					}
					_xmlIni.WriteString("SQL-Server", "SqlUserName", encrypted);
				}
			}
		}

		private string SqlUserPassword
		{
			get
			{
				if (_sqlUserPassword == null)
				{
					string encrypted = _xmlIni.GetString("SQL-Server", "SqlUserPassword", "");
					_sqlUserPassword = Verschluesselung.EntschluesselDBMS(encrypted);
				}
				return _sqlUserPassword;
			}
			set
			{
				if (!string.Equals(_sqlUserPassword, value))
				{
					_sqlUserPassword = value;
					//Verschlüsselung je nach Vorhandensein der Text-Eingabe des SQL-Users 
					string encrypted = "";
					// Whether the password is encrypted depends on the cached user name, not on
					// the password: with an empty user name an empty entry is written.
					// CommitChanges sets SqlUserName before SqlUserPassword, so this check sees
					// the newly committed user name.
					if (!string.Equals(_sqlUserName, ""))
					{
						encrypted = Verschluesselung.VerschluesselDBMS(_sqlUserPassword);
					}
					_xmlIni.WriteString("SQL-Server", "SqlUserPassword", encrypted);
				}
			}
		}

		public string HelpDirectory
		{
			get
			{
				return btnHelp.HelpDirectory;
			}
			set
			{
				btnHelp.HelpDirectory = value;
			}
		}

		public int HelpTopicID
		{
			get
			{
				return btnHelp.TopicID;
			}
			set
			{
				btnHelp.TopicID = value;
			}
		}


		public SQLServerConfigUC()
		{

			InitializeComponent();

		}

		/// <summary>
		/// Exceptions are shown to the user instead of being thrown, so a failure in InitData also
		/// skips loading the server list.
		/// </summary>
		public void Init(ref XmlINI xmlIni)
		{

			try
			{

				_xmlIni = xmlIni;
				InitData();

				cmbServer.LoadList();

			}
			catch (Exception ex)
			{
				Message.Show(ex);
			}
		}

		/// <summary>
		/// Used by Init and RejectChanges, overwriting whatever the controls hold with stored
		/// values. Setting rdoWin.Checked unchecks rdoSQL, which raises RdoSqlCheckedChanged if
		/// rdoSQL was checked.
		/// </summary>
		private void InitData()
		{
			cmbServer.Text = Servername;

			cmbDatabase.UserID = SqlUserName;
			cmbDatabase.UserPwd = SqlUserPassword;

			cmbDatabase.ServerName = Servername;
			cmbDatabase.Text = DBaseName;

			//Windows- oder SQL-Authentifizierung
			if (string.IsNullOrEmpty(SqlUserName))
			{
				//Eintrag Username nicht vorhanden dann...
				rdoWin.Checked = true;
				txtUserID.Enabled = false;
				txtPwd.Enabled = false;
			}
			else
			{
				rdoSQL.Checked = true;
				txtUserID.Text = SqlUserName;
				txtPwd.Text = SqlUserPassword;
			}
		}

		/// <summary>
		/// Re-adds the single item the designer loads from resources, so the list returns to its
		/// initial state.
		/// </summary>
		private void ResetDatabaseList()
		{
			cmbDatabase.Text = "";
			cmbDatabase.Items.Clear();
			ComponentResourceManager resources = new ComponentResourceManager(typeof(SQLServerConfigUC));
			cmbDatabase.Items.Add(resources.GetString("cmbDatabase.Items"));
		}

		/// <summary>
		/// Wired only to rdoSQL; because the two radio buttons toggle together, this one handler
		/// covers both directions. Choosing SQL refills the fields from stored values, not from
		/// text typed earlier.
		/// </summary>
		private void RdoSqlCheckedChanged(object sender, EventArgs e)
		{
			try
			{
				if (rdoSQL.Checked)
				{

					//SQL-Server
					txtUserID.Enabled = true;
					txtPwd.Enabled = true;
					txtUserID.Text = SqlUserName;
					txtPwd.Text = SqlUserPassword;
					cmbDatabase.UserID = SqlUserName;
					cmbDatabase.UserPwd = SqlUserPassword;
					lblUserID.Enabled = true;
					lblPassword.Enabled = true;
				}
				else
				{

					//WIN-Server                
					txtUserID.Text = "";
					txtPwd.Text = "";
					txtUserID.Enabled = false;
					txtPwd.Enabled = false;
					cmbDatabase.UserID = "";
					cmbDatabase.UserPwd = "";
					lblUserID.Enabled = false;
					lblPassword.Enabled = false;
				}
			}
			catch (Exception ex)
			{
				Message.Show(ex);
			}

		}

		private void CmbDatabaseListeClicked()
		{
			// The | operator binds tighter than &&, so the warning appears when SQL authentication
			// is chosen and either field is empty; user "sa" with an empty password still warns.
			if (rdoSQL.Checked && string.IsNullOrEmpty(txtUserID.Text) | string.IsNullOrEmpty(txtPwd.Text))
			{
				MessageBox.ShowWarning("Bitte geben sie zuerst Benutzername und Passwort ein.");
				cmbDatabase.Text = string.Empty;
				cmbDatabase.Items.Clear();
				return;
			}
			cmbDatabase.LoadList();
		}
		private void CmbDatabaseDropDown(object sender, EventArgs e)
		{
			CmbDatabaseListeClicked();
		}
		/// <summary>
		/// Tied to the database chooser's BackgroundWorkerBusy event; lblErrorMsg stays visible
		/// until backgroundWorkerRunComplete.
		/// </summary>
		private void DatabaseBackgroundWorkerBusy()
		{
			lblErrorMsg.Visible = true;
		}
		private void DatabaseBackgroundWorkerReady()
		{
			lblErrorMsg.Visible = false;
		}

		/// <summary>
		/// Credentials reach the database chooser only when editing ends, not on each keystroke.
		/// </summary>
		private void TxtUserIDAfterExitEditMode(object sender, EventArgs e)
		{
			try
			{
				cmbDatabase.UserID = txtUserID.Text;
			}
			catch (Exception ex)
			{
				Message.Show(ex);
			}
		}

		private void TxtPwdAfterExitEditMode(object sender, EventArgs e)
		{
			try
			{
				cmbDatabase.UserPwd = txtPwd.Text;
			}
			catch (Exception ex)
			{
				Message.Show(ex);
			}
		}

		private void CmbServerServerNameChanged(string srvName)
		{
			try
			{
				// A name equal to the DLG_0342 resource text is not passed on, but the database
				// list is reset in both cases.
				if (!string.Equals(srvName, Resource.GetResStr("DLG_0342")))
				{
					cmbDatabase.ServerName = srvName;
				}
				ResetDatabaseList();
			}
			catch (Exception ex)
			{
				Message.Show(ex);
			}
		}

		/// <summary>
		/// Changes are committed before ButtonOKClicked is raised, so its listeners see the saved
		/// values.
		/// </summary>
		private void BtnOkClick(object sender, EventArgs e)
		{
			try
			{
				if (HasChanges())
				{
					CommitChanges();
				}
				if (ButtonOKClicked != null)
					ButtonOKClicked();
			}
			catch (Exception ex)
			{
				Message.Show(ex);
			}
		}

		private void BtnCancelClick(object sender, EventArgs e)
		{

			try
			{
				if (ButtonCancelClicked != null)
					ButtonCancelClicked();
			}
			catch (Exception ex)
			{
				Message.Show(ex);
			}

		}

		private void CommitChanges()
		{

			Servername = cmbServer.Text;
			DBaseName = cmbDatabase.Text;
			SqlUserName = txtUserID.Text;
			SqlUserPassword = txtPwd.Text;

			//event message
			if (ConfigurationChangeCommited != null)
				ConfigurationChangeCommited();
		}

		private void RejectChanges()
		{
			InitData();
		}

		/// <summary>
		/// Returns true after either saving or discarding, and false only when an exception was
		/// shown; with no changes no dialog appears, and any answer other than Yes discards.
		/// </summary>
		public bool CanClose()
		{
			try
			{
				if (HasChanges())
				{
					SaveChangesDLG saveDlg = new SaveChangesDLG();
					if (saveDlg.ShowDialog() == DialogResult.Yes)
					{
						CommitChanges();
					}
					else
					{
						RejectChanges();
					}
				}
				return true;
			}
			catch (Exception ex)
			{
				Message.Show(ex);
				return false;
			}

		}

		/// <summary>
		/// Checks server, database, user and password in that order and stops at the first
		/// difference; the getters may load stored values on first use. string.Equals compares
		/// ordinally and case-sensitively, so "Master" versus "master" counts as a change.
		/// </summary>
		private bool HasChanges()
		{
			if (!string.Equals(cmbServer.Text, Servername))
			{
				return true;
			}
			else if (!string.Equals(cmbDatabase.Text, DBaseName))
			{
				return true;
			}
			else if (!string.Equals(txtUserID.Text, SqlUserName))
			{
				return true;
			}
			else if (!string.Equals(txtPwd.Text, SqlUserPassword))
			{
				return true;
			}
			return false;
		}
	}
}
