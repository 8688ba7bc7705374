/*
 * Static WinForms helpers that show folder-browse, open-file and save-file dialogs. The shorter
 * overloads fill in defaults and delegate to the fullest one. Results differ by dialog. The folder
 * browser returns a path ending in a backslash, or "" on cancel. Open-file returns null on cancel.
 * Save-file returns the dialog's FileName whatever the dialog result was.
 */
using System;
using System.IO;
using System.Windows.Forms;
using CynoDor.Extensions.TypeExtensions;


namespace CynoDor.Shared.Tools
{
	public class Dialogs
	{
		public static string BrowseFolderDlg(string startFolder)
		{
			return BrowseFolderDlg(Environment.SpecialFolder.Desktop, startFolder, null, false);
		}


		public static string BrowseFolderDlg(string startFolder, string description)
		{
			return BrowseFolderDlg(Environment.SpecialFolder.Desktop, startFolder, description, false);
		}


		public static string BrowseFolderDlg(string startFolder, string description, bool showNewFolderBtn)
		{
			return BrowseFolderDlg(Environment.SpecialFolder.Desktop, startFolder, description, showNewFolderBtn);
		}


		public static string BrowseFolderDlg(Environment.SpecialFolder rootFolder, string startFolder, string description, bool showNewFolderBtn)
		{
			using (var dlg = new FolderBrowserDialog())
			{
				dlg.RootFolder = rootFolder;
				dlg.ShowNewFolderButton = showNewFolderBtn;
				if (description != null)
					dlg.Description = description;

				// UNC start path: splitting "\\\\srv\\share" on backslashes gives "", "", "srv",
				// "share", so index 2 is the server.
				if (startFolder.StartsWith("\\\\"))
				{
					// Serverpfad
					var server = startFolder.Split('\\')[2];
					// A last backslash beyond index 2 means something follows "\\\\srv". "\\\\srv"
					// (last index 1) is taken as a bare server name.
					if (startFolder.LastIndexOf("\\", StringComparison.Ordinal) > 2)
					{
						// "\\\\srv\\" splits with an empty element 3 and is used as given.
						// "\\\\srv\\share" is preselected if it exists, otherwise only "\\\\srv".
						if (startFolder.Split('\\')[3] != "")
						{
							// ServerAndPfad
							dlg.SelectedPath = Directory.Exists(startFolder) ? startFolder : "\\\\" + server;
						}
						else
							// NurServerName
							dlg.SelectedPath = startFolder;
					}
					else
						// NurServerName
						dlg.SelectedPath = startFolder;
				}
				else
				{
					// Nur Pfad
					if (Directory.Exists(startFolder))
						dlg.SelectedPath = startFolder;
				}

				// The dialog is owned by the active form. On OK the chosen path is passed through
				// EnsureEndsWith with a backslash; any other result gives "".
				return dlg.ShowDialog(Form.ActiveForm) == DialogResult.OK
					? dlg.SelectedPath.EnsureEndsWith("\\")
					: "";
			}
		}


		/// <summary>
		/// Single-selection wrapper that returns the first chosen file, or null when the dialog is
		/// cancelled.
		/// </summary>
		public static string OpenFileDlg(string initDirectory, string filter, string title)
		{
			var results = OpenFileDlg(initDirectory, filter, title, null, false);
			return results != null && results.Length > 0 ? results[0] : null;
		}


		public static string OpenFileDlg(string initDirectory, string filter, string title, string fName)
		{
			var results = OpenFileDlg(initDirectory, filter, title, fName, false);
			return results != null && results.Length > 0 ? results[0] : null;
		}


		/// <summary>
		/// InitialDirectory and the other options are set only when the directory exists or the
		/// argument is non-null. FileNames is returned on OK, otherwise null.
		/// </summary>
		public static string[] OpenFileDlg(string initDirectory, string filter, string title, string fName, bool multiselect)
		{
			string[] results = null;
			var dlg = new OpenFileDialog();
			if (Directory.Exists(initDirectory))
				dlg.InitialDirectory = initDirectory;
			if (filter != null)
				dlg.Filter = filter;
			if (title != null)
				dlg.Title = title;
			dlg.Multiselect = multiselect;
			if (fName != null)
				dlg.FileName = fName;
			if (dlg.ShowDialog() == DialogResult.OK)
			{
				results = dlg.FileNames;
			}
			dlg.Dispose();
			return results;
		}


		public static string SaveFileDlg()
		{
			// Defaults to "C:\\" with the dialog's own filter and title.
			return SaveFileDlg("C:\\", null, null);
		}


		public static string SaveFileDlg(string initDirectory)
		{
			return SaveFileDlg(initDirectory, null, null);
		}


		public static string SaveFileDlg(string initDirectory, string filter, string title)
		{
			using (var dlg = new SaveFileDialog())
			{
				if (filter != null) dlg.Filter = filter;
				if (title != null) dlg.Title = title;
				if (Directory.Exists(initDirectory))
					dlg.InitialDirectory = initDirectory;
				// Prüft, ob der angegebene Datei bereits vorhanden ist!! Falls ja, erfolgt eine Warnung
				dlg.OverwritePrompt = true;

				// The dialog result is not checked; the caller receives whatever FileName the
				// dialog holds afterwards.
				dlg.ShowDialog(Form.ActiveForm);
				return dlg.FileName;
			}
		}
	}
}
