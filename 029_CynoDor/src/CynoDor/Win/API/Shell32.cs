/*
 * Wraps three Shell32 calls: getting a file's icon, finding the program associated with a file,
 * and launching a document with that program. GetFileIcon fills an SHFILEINFO through
 * SHGetFileInfo and turns the returned handle into an Icon. GetBrowser creates an empty temporary
 * .html file so that GetExecutable can ask FindExecutable which program opens HTML.
 * RunFile(docFile) passes GetExecutable's result into RunFile(exeFile, docFile), which picks an NT
 * or 9x launcher by platform. Each launcher starts an .exe directly and runs a .dll through
 * rundll32.
 */
using System;
using System.Runtime.InteropServices;
using System.IO;

namespace CynoDor.Win.API
{
    /// <summary>
    /// Wrapper für die Shell32.dll-API
    /// </summary>
    [ComVisible(false)]
    public class Shell32
    {
        /// <summary>
        /// Verwendungsoptionen für die Icons
        /// </summary>
        public enum IconSize
        {
            /// <summary>
            /// kleine Grafik
            /// </summary>
            Small,
            /// <summary>
            /// große Grafik
            /// </summary>
            Large
        }

        /// <summary>
        /// Flags for SHGetFileInfo: the icon flag asks for an icon handle, and one of the two size
        /// flags is OR-ed with it to choose a small or a large icon.
        /// </summary>
        private const int SHGFI_ICON = 0x100;
        private const int SHGFI_SMALLICON = 0x1;
        private const int SHGFI_LARGEICON = 0x0;

        /// <summary>
        /// Layout handed to SHGetFileInfo. The two strings are inline character buffers of fixed
        /// length 260 and 80, so Marshal.SizeOf gives the size the API expects.
        /// </summary>
        private struct SHFILEINFO
        {
            public IntPtr hIcon;
            [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 260)]
            public string szDisplayName;
            [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 80)]
            public string szTypeName;
        }

        /// <summary>
        /// Dateiinfos von der API abfragen
        /// </summary>
        [DllImport("shell32.dll", EntryPoint = "SHGetFileInfo", CharSet = CharSet.Auto, SetLastError = true)]
        private static extern IntPtr SHGetFileInfo([MarshalAs(UnmanagedType.VBByRefStr)] ref string pszPath, int dwFileAttributes, ref SHFILEINFO psfi, int cbFileInfo, int uFlags);

        /// <summary>
        /// Datei-Icon von der API abfragen
        /// </summary>
        public static System.Drawing.Icon GetFileIcon(string fName, IconSize Size)
        {
            // Existing files and folders are expanded to full paths before the call. A name that
            // is neither is passed on unchanged.
            if(System.IO.File.Exists(fName))
                fName = new FileInfo(fName).FullName;
            else if(System.IO.Directory.Exists(fName))
                fName = new DirectoryInfo(fName).FullName;

            SHFILEINFO shinfo = new SHFILEINFO();
            // Both buffers are prefilled to their full lengths so they match the SizeConst of the
            // struct fields.
            shinfo.szDisplayName = new string('\0', 260);
            shinfo.szTypeName = new string('\0', 80);
            switch (Size)
            {
                case IconSize.Small:
                    SHGetFileInfo(ref fName, 0, ref shinfo, Marshal.SizeOf(shinfo), (SHGFI_ICON | SHGFI_SMALLICON));
                    break;
                case IconSize.Large:
                    SHGetFileInfo(ref fName, 0, ref shinfo, Marshal.SizeOf(shinfo), (SHGFI_ICON | SHGFI_LARGEICON));
                    break;
                // No other enum value makes a call, so hIcon stays zero and the method returns
                // null.
                default:
                    break;
            }

            // A zero handle means no icon came back, and the caller gets null instead of an Icon.
            if (shinfo.hIcon == IntPtr.Zero)
                return null;
            return System.Drawing.Icon.FromHandle(shinfo.hIcon);
        }

        [DllImport("shell32.dll", EntryPoint = "FindExecutableA", CharSet = CharSet.Ansi, ExactSpelling =true, SetLastError = true)]
        private static extern long FindExecutable([MarshalAs(UnmanagedType.VBByRefStr)] ref string lpFile, [MarshalAs(UnmanagedType.VBByRefStr)] ref string lpDirectory, [MarshalAs(UnmanagedType.VBByRefStr)] ref string lpResult);

        /// <summary>
        /// Standardbrowser ermitteln
        /// </summary>
        #region "If you wonder why the pragma's are necessary read level 2 of: https://blogs.msdn.microsoft.com/haibo_luo/2005/10/20/why-cant-i-delete-the-files-created-by-startinfo-filename-myapp-html-even-if-i-x-process-kill/"
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining | System.Runtime.CompilerServices.MethodImplOptions.NoOptimization)]
        public static string GetBrowser()
        {
            // The file must not exist yet, because FileMode.CreateNew throws an IOException when a
            // file of this name is already in the temp folder. The empty file only provides an
            // .html path for FindExecutable to look up, and it is deleted once the answer is
            // known.
            string tempPath = System.IO.Path.GetTempPath() + "~GetTempPath.html";
            new FileStream(tempPath, FileMode.CreateNew).Close();
            string theAnswer = GetExecutable(tempPath);
            Microsoft.VisualBasic.FileSystem.Kill(tempPath);
            return theAnswer;
        }
        #endregion

        /// <summary>
        /// Verknüpfte Applikation finden
        /// </summary>
        public static string GetExecutable(string fileName)
        {
            // FindExecutable writes its null-terminated result into this 256-character buffer. The
            // null directory makes the lookup rely on the file name alone.
            string strDeclaration = Microsoft.VisualBasic.Strings.Space(256);
            string strPath = null;
            FindExecutable(ref fileName, ref strPath, ref strDeclaration);
            // The result is cut before the first null character. For "C:\b.exe\0..." InStr returns
            // 9, so Left keeps the 8 characters of the path.
            if (!string.IsNullOrEmpty(strDeclaration))
            {
                strDeclaration = Microsoft.VisualBasic.Strings.Left(strDeclaration, Microsoft.VisualBasic.Strings.InStr(strDeclaration, "\0", Microsoft.VisualBasic.CompareMethod.Binary) - 1);
            }

            // A result equal to the file itself, compared without regard to case, is treated as no
            // association, so the caller gets an empty string.
            if (Microsoft.VisualBasic.Strings.UCase(strDeclaration) == Microsoft.VisualBasic.Strings.UCase(fileName))
            {
                strDeclaration = "";
            }

            return strDeclaration;
        }

        /// <summary>
        /// Datei öffnen
        /// </summary>
        public static void RunFile(string docFile)
        {
            // When GetExecutable returns an empty string, the NT launcher lets the shell open the
            // document by its own association.
            RunFile(GetExecutable(docFile), docFile);
        }

        /// <summary>
        /// Datei öffnen
        /// </summary>
        public static void RunFile(string exeFile, string docFile)
        {
            // Only NT-family and Windows 9x platforms are handled. Any other platform raises an
            // exception.
            switch (Environment.OSVersion.Platform)
            {
                case PlatformID.Win32NT:
                    RunFileNT(exeFile, docFile);
                    break;
                case PlatformID.Win32Windows:
                    RunFile98(exeFile, docFile);
                    break;
                default:
                    throw (new Exception("Operating Sytem not supported!"));
            }
        }

        /// <summary>
        /// Datei unter NT öffnen
        /// </summary>
        private static void RunFileNT(string exeFile, string docFile)
        {
            System.ComponentModel.Win32Exception win32Ex;
            // Without an associated program, the shell opens the document itself. If that fails
            // with a Win32Exception, the Open With dialog is shown through rundll32 instead.
            if (exeFile == null || exeFile == "")
            {
                try
                {
                    System.Diagnostics.Process.Start(docFile);
                }
                catch (System.ComponentModel.Win32Exception ex)
                {
                    win32Ex = ex;
                    System.Diagnostics.Process.Start("rundll32.exe", "shell32.dll,OpenAs_RunDLL " + docFile);
                }
            }
            else
            {
                System.IO.FileInfo exFile = new System.IO.FileInfo(exeFile);

                // Only .DLL and .EXE handlers are launched. Any other extension returns without
                // starting anything.
                switch (Microsoft.VisualBasic.Strings.UCase(exFile.Extension))
                {
                    case ".DLL":
                        // The image-viewer DLLs are called at their ImageView_Fullscreen entry
                        // point. Other DLLs are run through rundll32 with the document as
                        // argument.
                        if (Microsoft.VisualBasic.Strings.LCase(exFile.Name) == "shimgvw.dll" 
                            || Microsoft.VisualBasic.Strings.LCase(exFile.Name) == "photoviewer.dll")
                        {
                            System.Diagnostics.Process.Start("rundll32.exe", "\"" + exeFile + "\"" + ", ImageView_Fullscreen " + docFile);
                        }
                        else
                        {
                            System.Diagnostics.Process.Start("rundll32.exe", "\"" + exeFile + "\" " + docFile);
                        }
                        break;
                    case ".EXE":
                        System.Diagnostics.Process.Start("\"" + exeFile + "\"", "\"" + docFile + "\"");
                        break;
                }
            }
        }

        /// <summary>
        /// Datei unter Windows 98 öffnen
        /// </summary>
        private static void RunFile98(string exeFile, string docFile)
        {
            // Unlike the NT launcher, this one does not quote paths, and only shimgvw.dll gets the
            // fullscreen entry point.
            System.IO.FileInfo exFile = new System.IO.FileInfo(exeFile);
            switch (Microsoft.VisualBasic.Strings.UCase(exFile.Extension))
            {
                case ".DLL":
                    if (Microsoft.VisualBasic.Strings.LCase(exFile.Name) == "shimgvw.dll")
                    {
                        System.Diagnostics.Process.Start("rundll32.exe", exeFile + ",ImageView_Fullscreen " + docFile);
                    }
                    else
                    {
                        System.Diagnostics.Process.Start("rundll32.exe", exeFile + " " + docFile);
                    }
                    break;
                case ".EXE":
                    System.Diagnostics.Process.Start("\"" + exeFile + "\"", "\"" + docFile + "\"");
                    break;
            }
        }

    }

}
