using System;
using System.IO;
using System.Windows.Forms;

namespace ValnoRia
{
	/// <summary>
	/// Static helpers for picking and handling files. FILE_OpenFileDialog stores the selection in
	/// the shared filenames array, and FILE_GetFileList copies it out later, so the dialog has to
	/// return OK at least once before the list is read.
	/// </summary>
	class FILEFunctions
	{
		/// <summary>
		/// Holds the paths from the most recent dialog that returned OK. It is null until then, and
		/// a cancelled dialog leaves the earlier selection in place.
		/// </summary>
		public static string[] filenames;

		public static Int32 FILE_OpenFileDialog(string prompt, string directory, string filetypes, Int32 filetypeindex)
		{
			OpenFileDialog openFileDialog1 = new OpenFileDialog();

    		openFileDialog1.InitialDirectory = directory;
    		openFileDialog1.Filter = filetypes;
    		openFileDialog1.FilterIndex = filetypeindex;
    		// RestoreDirectory puts the process's current directory back after the dialog closes,
    		// so browsing does not change how relative paths resolve.
    		openFileDialog1.RestoreDirectory = true;
    		openFileDialog1.Title = prompt;
            openFileDialog1.Multiselect = true;

    		if (openFileDialog1.ShowDialog() == DialogResult.OK)
        	{
        		// Return the number of files selected
				int i = 0;
				// The array is sized to the selection, for example three chosen files give a
				// length of 3, and that same number is returned below.
				filenames = new string[openFileDialog1.FileNames.Length];
				
				foreach (string filename in openFileDialog1.FileNames)
				{
					filenames[i] = filename;
					i++;
				}

				return openFileDialog1.FileNames.Length;
        	}

        	// Nothing selected
    		return 0;
		}

		/// <summary>
		/// The caller's filelist must hold at least as many slots as the last count returned by
		/// FILE_OpenFileDialog, or the copy throws. If no selection has been stored yet, filenames
		/// is null and the foreach throws.
		/// </summary>
		public static Int32 FILE_GetFileList(string[] filelist)
		{
			Int32 i = 0;

			foreach (string filename in filenames)
			{
				filelist[i] = filename;
				i++;
			}
			return i;
		}

		/// <summary>
		/// Returns 1 on success. It returns 0 with the exception text in err only for an
		/// IOException, so other exception types from File.Move reach the caller.
		/// </summary>
		public static Int32 FILE_Move(string curpath, string newpath, ref string err)
		{
			try
			{
				File.Move(curpath, newpath);
				return 1;
			}
			catch (IOException e)
			{
				err = e.ToString();
				return 0;
			}
		}

		public static Int32 FILE_Copy(string curpath, string newpath, Int32 overwrite, ref string err)
		{
			bool over;
			// Any positive overwrite replaces an existing target. Zero or a negative value makes
			// File.Copy refuse, and that failure comes back as 0 with text in err.
			if (overwrite > 0)
				over = true;
			else
				over = false;

			try
			{
				File.Copy(curpath, newpath, over);
				return 1;
			}
			catch (Exception e)
			{
				err = e.ToString();
				return 0;
			}
		}
	}

	/// <summary>
	/// Folder helpers. Each count call caches an array of paths in a static field, and the matching
	/// Get...Paths call copies that cached array, so the count call must come first.
	/// </summary>
	class FOLDERFunctions
	{
		public static string[] filepaths;
		public static string[] dirpaths;

		public static string FOLDER_Browse(String directory, String prompt)
		{
			FolderBrowserDialog folderBrowser = new FolderBrowserDialog();

			// An empty directory keeps the dialog's default selection. A null directory throws on
			// Length.
			if (directory.Length > 0)
				folderBrowser.SelectedPath = directory;

			folderBrowser.ShowNewFolderButton = true;
        	folderBrowser.Description = prompt;

        	if (folderBrowser.ShowDialog() == DialogResult.OK)
        	{
        		return folderBrowser.SelectedPath;
        	}

			// Nothing happened
    		return "";
		}

		public static Int32 FOLDER_Create(string path, ref string err)
		{
			try
			{
				// Checking first turns an existing folder into a 0 result with a message, because
				// Directory.CreateDirectory would otherwise succeed without reporting anything.
				if (Directory.Exists(path))
				{
					err = "The specified directory already exists.";
					return 0; // Directory already exists
				}

				Directory.CreateDirectory(path);
				return 1;
			}
			catch (Exception e)
			{
				err = e.ToString();
			}

			return 0;
		}

		public static Int32 FOLDER_Exists(string path)
		{
			if (Directory.Exists(path))
				return 1;

			return 0;
		}

		public static Int32 FOLDER_Delete(string path, ref string err)
		{
			try
			{
				// The true argument deletes all contents recursively.
				Directory.Delete(path, true);
				return 1;
			}
			catch (Exception e)
			{
				err = e.ToString();
			}

			return 0;
		}

		public static Int32 FOLDER_GetNumFiles(string path, ref string err)
		{
			try
			{
				// Directory.GetFiles lists only the top level. A failure returns -1, which keeps
				// it apart from an empty folder's 0.
				filepaths = Directory.GetFiles(path);
				return filepaths.Length;
			}
			catch (Exception e)
			{
				err = e.ToString();
			}

			return -1;
		}

		/// <summary>
		/// paths must be at least as long as the count from the last FOLDER_GetNumFiles call.
		/// </summary>
		public static Int32 FOLDER_GetFilePaths(string[] paths)
		{
			Int32 i = 0;

			foreach (string path in filepaths)
			{
				paths[i] = path;
				i++;
			}
			return i;
		}

		public static Int32 FOLDER_GetNumSubDirs(string path, ref string err)
		{
			try
			{
				dirpaths = Directory.GetDirectories(path);
				return dirpaths.Length;
			}
			catch (Exception e)
			{
				err = e.ToString();
			}

			return -1;
		}

		public static Int32 FOLDER_GetDirPaths(string[] paths)
		{
			Int32 i = 0;

			foreach (string path in dirpaths)
			{
				paths[i] = path;
				i++;
			}
			return i;
		}
	}

	/// <summary>
	/// Drive helpers. DRIVE_GetNumDrives takes a snapshot into parallel arrays that share one index
	/// per drive. Each getter then finds that index by name through GetIndex.
	/// </summary>
	class DRIVEFunctions
	{
		public static string[] drivetype;
		public static string[] drivenames;
		public static string[] driveformat;
		public static string[] driverootdir;
		public static Int64[] drivetotalfreespace;
		public static Int64[] driveavailablespace;
		public static Int64[] drivetotalsize;
		public static bool[] driveisready;

		public static Int32 DRIVE_GetNumDrives()
		{
			DriveInfo[] drives = DriveInfo.GetDrives();

			drivetype = new string[drives.Length];
			drivenames = new string[drives.Length];
			driveformat = new string[drives.Length];
			driverootdir = new string[drives.Length];
			drivetotalfreespace = new Int64[drives.Length];
			driveavailablespace = new Int64[drives.Length];
			drivetotalsize = new Int64[drives.Length];
			driveisready = new bool[drives.Length];

			Int32 i = 0;

			foreach (DriveInfo di in drives)
			{
				drivetype[i] = di.DriveType.ToString();
				drivenames[i] = di.Name;

				// A drive that is not ready gets "N/A" and -1 placeholders instead of its format,
				// root and size values.
				if (di.IsReady)
				{
					driveformat[i] = di.DriveFormat;
					driverootdir[i] = di.RootDirectory.Root.ToString();
					drivetotalfreespace[i] = di.TotalFreeSpace;
					driveavailablespace[i] = di.AvailableFreeSpace;
					drivetotalsize[i] = di.TotalSize;
					driveisready[i] = di.IsReady;
				}
				else
				{
					driveformat[i] = "N/A";
					driverootdir[i] = "N/A";
					drivetotalfreespace[i] = -1;
					driveavailablespace[i] = -1;
					drivetotalsize[i] = -1;
					driveisready[i] = false;
				}

				i++;
			}

			return drives.Length;
		}

		public static string DRIVE_GetDriveType(string name)
		{
			if (name != null)
			{
				Int32 index = GetIndex(name);
				if (index >= 0)
				{
					return drivetype[index];
				}
			}

			return "";
		}

		public static Int32 DRIVE_GetDriveNames(string[] names)
		{
			Int32 i = 0;

			foreach (string name in drivenames)
			{
				// A null name is copied out as an empty string.
				if (name == null)
					names[i] = "";
				else
					names[i] = name;

				i++;
			}

			return i;
		}

		public static string DRIVE_GetDriveFormat(string name)
		{
			if (name != null)
			{
				Int32 index = GetIndex(name);
				if (index >= 0)
				{
					return driveformat[index];
				}
			}

			return "";
		}

		public static string DRIVE_GetRootDir(string name)
		{
			if (name != null)
			{
				Int32 index = GetIndex(name);
				if (index >= 0)
				{
					return driverootdir[index];
				}
			}

			return "";
		}

		public static double DRIVE_GetTotalFreeSpace(string name)
		{
			if (name != null)
			{
				Int32 index = GetIndex(name);
				if (index >= 0)
				{
					// Converts bytes to GiB, for example 2147483648 / 1073741824 = 2.0. For a
					// drive that is not ready, the stored -1 becomes about -9.3e-10 rather than
					// -1.
					return drivetotalfreespace[index] /  Math.Pow(1024, 3);
				}
			}

			// Returns -1 for a null name or a name that is not in the snapshot.
			return -1;
		}

		public static double DRIVE_GetAvailableFreeSpace(string name)
		{
			if (name != null)
			{
				Int32 index = GetIndex(name);
				if (index >= 0)
				{
					return driveavailablespace[index] /  Math.Pow(1024, 3);
				}
			}

			return -1;
		}

		public static double DRIVE_GetTotalSize(string name)
		{
			if (name != null)
			{
				Int32 index = GetIndex(name);
				if (index >= 0)
				{
					return drivetotalsize[index] /  Math.Pow(1024, 3);
				}
			}

			return -1;
		}

		public static Int32 DRIVE_IsReady(string name)
		{
			if (name != null)
			{
				Int32 index = GetIndex(name);
				if (index >= 0)
				{
					if (driveisready[index])
						return 1;
					else
						return 0;
				}
			}

			// Returns -1 for an unknown name, 0 for a known drive that is not ready, and 1 for a
			// ready drive.
			return -1;
		}

		/// <summary>
		/// Finds the first exact, case-sensitive match against DriveInfo.Name, which includes the
		/// trailing separator, such as "C:\". Returns -1 when nothing matches.
		/// </summary>
		private static Int32 GetIndex(string name)
		{
			Int32 index = 0;

			foreach (string drivename in drivenames)
			{
				if (name == drivename)
				{
					return index;
				}
				index++;
			}

			return -1;
		}
	}
}
