using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Ionic.Zip;

using StringWriter = System.IO.StringWriter;


namespace CynoDor.Shared.Tools {
	/// <summary>
	/// Class for all ZIP-File operations. Uses the DotNetZip
	/// library.
	/// </summary>
	public class Zip {
		#region Classes, Enums, Structs & Interfaces

		public abstract class Entry4Zip {
			public Entry4Zip(string sourceName, string targetName) {
				SourceName = sourceName;
				TargetName = targetName;
			}

			#region Properties

			public string SourceName { get; set; }

			public string TargetName { get; set; }

			#endregion
		}

		public class File4Zip : Entry4Zip {
			public File4Zip(string sourceName, string targetName)
				: base(sourceName, targetName) {
			}
		}

		public class Directory4Zip : Entry4Zip {
			public Directory4Zip(string sourceName, string targetName)
				: base(sourceName, targetName) {
			}
		}

		public class Entry4ZipCollection : Dictionary<string, Entry4Zip> {
			public Entry4ZipCollection() : base(StringComparer.OrdinalIgnoreCase){}

			public void AddFile(string sourceName, string targetName) {
				Add(sourceName, new File4Zip(sourceName, targetName));
			}
			public void AddFile(string name) {
				Add(name, new File4Zip(name, string.Empty));
			}
			public void AddDirectory(string sourceName, string targetName) {
				Add(sourceName, new Directory4Zip(sourceName, targetName));
			}
			public void AddDirectory(string name) {
				Add(name, new Directory4Zip(name, name));
			}
		}

		#endregion

		#region Public Methods

		/// <summary>
		/// Creates a directory with all its subfolders and files in a ZIP File.
		/// </summary>
		/// <param name="directory">The directory.</param>
		/// <param name="rootDirectory">The root directory the paths in the archive are relative to</param>
		/// <param name="destFileName">Destination Filename</param>
		/// <param name="overwriteDestFile">if set to <c>true</c> [overwrite dest file].</param>
		public static void CreateDirectory(DirectoryInfo directory, DirectoryInfo rootDirectory, string destFileName, bool overwriteDestFile) {
			if (!directory.Exists) return;

			if (File.Exists(destFileName) & overwriteDestFile) {
				File.Delete(destFileName);
			}

			using (ZipFile zipFile = new ZipFile(destFileName)) {
				string directoryPathInDestination = string.Empty;
				if ((directory.FullName.Length > rootDirectory?.FullName.Length)) {
					directoryPathInDestination = directory.FullName.Remove(0, rootDirectory.FullName.TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar).Length + 1);
				}
				zipFile.AddDirectory(directory.FullName, directoryPathInDestination);
				zipFile.UseZip64WhenSaving = Zip64Option.AsNecessary;
				zipFile.ParallelDeflateThreshold = -1;
				zipFile.Save();
			}
		}

		/// <summary>
		/// Creates the specified src filename.
		/// </summary>
		/// <param name="srcFilename">
		/// The src filename.
		/// </param>
		/// <param name="zipFileName">
		/// Name of the zip file.
		/// </param>
		/// <param name="overwriteZipFile">
		/// The overwrite zip file.
		/// </param>
		public static void Create(string srcFilename, string zipFileName, bool overwriteZipFile) {
			if (!File.Exists(srcFilename)) return;

			if (File.Exists(zipFileName) & overwriteZipFile) {
				File.Delete(zipFileName);
			}

			using (ZipFile zipFile = new ZipFile(zipFileName)) {
				zipFile.AddFile(srcFilename);
				zipFile.ParallelDeflateThreshold = -1;
				zipFile.Save();
			}
		}

		/// <summary>
		/// Creates the specified src files.
		/// </summary>
		/// <param name="srcFiles">
		/// The src files.
		/// </param>
		/// <param name="zipFileName">
		/// The zip file name.
		/// </param>
		/// <param name="overwriteZipFile">
		/// The overwrite zip file.
		/// </param>
		public static void Create(List<FileInfo> srcFiles, string zipFileName, bool overwriteZipFile) {
			if ((srcFiles == null) || (srcFiles.Count <= 0)) return;

			if (File.Exists(zipFileName) & overwriteZipFile) {
				File.Delete(zipFileName);
			}
			using (ZipFile zipFile = new ZipFile(zipFileName)) {
				foreach (FileInfo t in srcFiles) {
					if (t.Exists) zipFile.AddFile(t.FullName, "");
				}
				zipFile.ParallelDeflateThreshold = -1;
				zipFile.Save();
			}
		}


		public static Dictionary<string, Exception> Create(Entry4ZipCollection filesToZip, string zipFileName,
														   string password, bool overwriteZipFile) {
			Dictionary<string, Exception> failedFiles = new Dictionary<string, Exception>(StringComparer.OrdinalIgnoreCase);
			if (overwriteZipFile && File.Exists(zipFileName)) {
				File.Delete(zipFileName);
			}

			using (ZipFile zip = new ZipFile(zipFileName)) {
				if (!string.IsNullOrEmpty(password)) {
					zip.Password = password;
					zip.Encryption = EncryptionAlgorithm.WinZipAes256;
				}

				foreach (var zippedEntry in filesToZip.Values) {
					try {
						if (zippedEntry is File4Zip) {
							if (File.Exists(zippedEntry.SourceName)) {
								zip.AddFile(zippedEntry.SourceName, zippedEntry.TargetName);
							} else {
								failedFiles.Add(zippedEntry.SourceName, new FileNotFoundException() );
							}
						} else {
							if (Directory.Exists(zippedEntry.SourceName)) {
								zip.AddDirectory(zippedEntry.SourceName, zippedEntry.TargetName);
							}else {
								failedFiles.Add(zippedEntry.SourceName, new FileNotFoundException());
							}
						}
					}
					catch (Exception ex) {
						failedFiles.Add(zippedEntry.SourceName, ex );
					}
				}
				zip.UseZip64WhenSaving = Zip64Option.AsNecessary;
				zip.ParallelDeflateThreshold = -1;
				zip.Save();
			}
			return failedFiles;
		}

		/// <summary>
		/// Creates the specified src files.
		/// </summary>
		/// <param name="files">
		/// The src files.
		/// </param>
		/// <param name="rootDirectory"></param>
		/// <param name="zipFileName">
		/// The zip file name.
		/// </param>
		/// <param name="overwriteZipFile">
		/// The overwrite zip file.
		/// </param>
		public static Dictionary<string, Exception> Create(List<string> files, string rootDirectory, string zipFileName, bool overwriteZipFile) {
			return Create(files, rootDirectory, zipFileName, overwriteZipFile, null);
		}
		/// <summary>
		/// Creates the specified src files.
		/// </summary>
		/// <param name="files">
		/// The src files.
		/// </param>
		/// <param name="rootDirectory">
		/// </param>
		/// <param name="zipFileName">
		/// The zip file name.
		/// </param>
		/// <param name="overwriteZipFile">
		/// The overwrite zip file.
		/// </param>
		/// <param name="password"></param>
		public static Dictionary<string, Exception> Create(List<string> files, string rootDirectory, string zipFileName, bool overwriteZipFile, string password) {
			Dictionary<string, Exception> failedFiles = new Dictionary<string, Exception>(StringComparer.OrdinalIgnoreCase);
			if (files == null || files.Count <= 0) return failedFiles;


			if (File.Exists(zipFileName) & overwriteZipFile) {
				File.Delete(zipFileName);
			}

			using (ZipFile zip = new ZipFile(zipFileName)) {
				if (!string.IsNullOrEmpty(password)) {
					zip.Password = password;
					zip.Encryption = EncryptionAlgorithm.WinZipAes256;
				}

				foreach (var filename in files) {
					try {
						if (File.Exists(filename)) {
							var filenameInTargetZip = filename.Remove(0, rootDirectory.Length);
							zip.AddFile(filename, Path.GetDirectoryName(filenameInTargetZip));
						} else {
							failedFiles.Add(filename, new FileNotFoundException());
						}
					} catch (Exception ex) {
						failedFiles.Add(filename, ex );
					}
				}
				zip.UseZip64WhenSaving = Zip64Option.AsNecessary;
				zip.ParallelDeflateThreshold = -1;
				zip.Save();
			}
			return failedFiles;
		}

		public static string Extract(string fileName, string targetDirectory) {
			return Extract(fileName, targetDirectory, true);
		}

		public static string Extract(string fileName, string targetDirectory, bool overwrite) {
			if (!File.Exists(fileName)) return "";

			ExtractExistingFileAction overWriteMode = overwrite
														   ? ExtractExistingFileAction.OverwriteSilently
														   : ExtractExistingFileAction.DoNotOverwrite;

			using (var sw = new StringWriter()) {
				using (var zip = ZipFile.Read(fileName)) {
					zip.StatusMessageTextWriter = sw;
					zip.ExtractAll(targetDirectory, overWriteMode);
					return sw.ToString();
				}
			}
		}

		/// <summary>
		/// Extracts the specified zip file name.
		/// </summary>
		/// <param name="zipfileName">
		/// Name of the zip file.
		/// </param>
		/// <param name="fileFilter">
		/// The file filter.
		/// </param>
		/// <param name="directoryInZipFilter">
		/// The folder to filter.
		/// </param>
		/// <param name="targetDirectory">
		/// The target directory.
		/// </param>
		/// <param name="overwrite">
		/// The overwrite.
		/// </param>
		/// <param name="breakOnError">
		/// The break on error.
		/// </param>
		/// <returns>
		/// The list of the extracted files.
		/// </returns>
		public static List<string> Extract(string zipfileName, string fileFilter, string directoryInZipFilter, string targetDirectory, bool overwrite, bool breakOnError) {
			var extractedFiles = new List<string>();

			ExtractExistingFileAction overWriteMode = overwrite ? ExtractExistingFileAction.OverwriteSilently : ExtractExistingFileAction.DoNotOverwrite;

			if (string.IsNullOrEmpty(fileFilter)) fileFilter = @"*";


			using (var zip = new ZipFile(zipfileName)) {
				var query = zip.SelectEntries(string.Format("name={0}", fileFilter));

				foreach (ZipEntry e in query) {
					var entryname = e.FileName.Replace(@"/", @"\");

					if (string.IsNullOrEmpty(directoryInZipFilter) ||
						entryname.ToLower().StartsWith(@directoryInZipFilter.ToLower())) {
						try {
							//Replace spaces in ZIP file to get the right entry (SelectEntry does not work otherwise)
							var entryname4Query = entryname.Replace(@" ", @"?");
							CreateDirectory(Path.Combine(targetDirectory, Path.GetDirectoryName(entryname)));
							zip.ExtractSelectedEntries(@"name=" + entryname4Query, null, targetDirectory, overWriteMode);

							extractedFiles.Add(Path.Combine(targetDirectory, e.FileName.Replace('/', Path.DirectorySeparatorChar)));
						} catch {
							if (breakOnError) throw;
						}
					}
				}
			}

			return extractedFiles; //return the extracted FILES only!!!
		}
		/// <summary>
		/// Extracts a collection of files and directories from a zip archive
		/// </summary>
		/// <param name="zipfileName">The archive's filename</param>
		/// <param name="fileList">A FileList mapping the entries in the archive to their target filenames.</param>
		/// <param name="password">The password to decrypt the zip archive</param>
		/// <param name="overwrite">If the file already exists: Overwrite: Yes/No</param>
		/// <param name="breakOnError">If an Exception occurs: Yes: Stop at all, No: Continue anyway</param>
		/// <returns>A list of the target filenames that could not be extracted</returns>
		public static List<string> ExtractFiles(string zipfileName, Entry4ZipCollection fileList, string password, bool overwrite, bool breakOnError) {
			var extractedFiles = new List<string>();

			using (var zip = new ZipFile(zipfileName)) {
				string targetFilename = string.Empty;
				foreach (var e in zip) {
					try {
						if(!fileList.ContainsKey(e.FileName))
							continue;
						targetFilename = fileList[e.FileName].TargetName;
						if (overwrite || !File.Exists(targetFilename)) {
							// prepare the output directory structure
							CreateDirectory(Path.GetDirectoryName(targetFilename));

							using (FileStream fs = File.Create(targetFilename)) {
								e.ExtractWithPassword(fs, password);
							}
						}
					}
					catch (Exception) {
						extractedFiles.Add(targetFilename);
						if (breakOnError) {
							throw;
						}
					}
				}
			}

			return extractedFiles;
		}

		public static MemoryStream ExtractAsStream(string zipFilename, string fileToZip, string password) {
			using (var zip = ZipFile.Read(zipFilename)) {
				var entry = zip.Entries.Where(zipEntry => zipEntry.FileName.ToLower() == fileToZip.ToLower()).FirstOrDefault();

				if (entry != null) {
					var result = new MemoryStream();
					entry.ExtractWithPassword(result, password);
					result.Position = 0;
					return result;
				}
			}
			return null;
		}

		public static bool CheckPassword(string zipFilename, string password) {
			try {
				using (var zip = ZipFile.Read(zipFilename)) {
					var entry = zip.Entries.Where(zipEntry => !zipEntry.IsDirectory && zipEntry.UsesEncryption).FirstOrDefault();
					if (entry != null) {
						var result = new MemoryStream();
						entry.ExtractWithPassword(result, password);
						return true;
					}
				}
				return true;
			}
			catch (Exception) {
				return false;
			}
		}

		public static List<string> GetAllFilenames(string zipFilename) {
			return GetFilenames(zipFilename, x => true).ToList();
		}

		public static IEnumerable<string> GetFilenames(string zipFilename, Func<string, bool> filter) {
			using (var zip = ZipFile.Read(zipFilename)) {
				return (from ZipEntry e in zip where !e.IsDirectory select e.FileName).Where(filter);
			}
		}

		public static bool UsesEncryption(string zipFilename) {
			using (var zip = ZipFile.Read(zipFilename)) {
				return zip.Where(e => e.UsesEncryption).Any();
			}
		}
		public static bool IsFileExistingInZip(string zipFilename, string filename) {
			if (string.IsNullOrEmpty(zipFilename)) return false;
			using (var zip = new ZipFile(zipFilename)) {
				ZipEntry e = zip.Entries.Where(entry => entry.FileName.ToLower() == filename.Replace(@"\", @"/").ToLower()).FirstOrDefault();
				return e != null;
			}
		}

		public static void AddFile(string zipFilename, string filename) {
			if (string.IsNullOrEmpty(filename) || !File.Exists(filename)) return;
			if (string.IsNullOrEmpty(zipFilename)) return;

			using (var zip = new ZipFile(zipFilename)) {
				ZipEntry e = zip.Entries.Where(entry => entry.FileName.ToLower() == Path.GetFileName(filename).ToLower()).FirstOrDefault();
				if (e != null) {
					zip.UpdateFile(filename, @".");
				}
				else {
					zip.AddFile(filename, @".");
				}

				zip.UseZip64WhenSaving = Zip64Option.AsNecessary;
				zip.ParallelDeflateThreshold = -1;
				zip.Save();
			}
		}

		#endregion




		#region local Methods
		private static void CreateDirectory(string path) {
			if (!Directory.Exists(path)) {
				Directory.CreateDirectory(path);
			}
		}

		#endregion


	}
}
