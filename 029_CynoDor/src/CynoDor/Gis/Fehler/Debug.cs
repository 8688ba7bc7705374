/*
 * Appends semicolon-separated diagnostic lines to Debug.txt in a Log folder under the application
 * directory, and passes exceptions on to a shared protocol writer. Each static Write overload
 * builds a fresh Debug instance and calls WriteFile, so the cached path lives only for that one
 * call. Once the file reaches 1,000,000 bytes, WriteFile starts it over with a header row instead
 * of appending.
 */
using System;
using System.Text;
using System.Runtime.InteropServices;
using System.IO;

namespace CynoDor.Gis.Fehler {
  #region class Debug
  // --------------------------------------------------------------------------
  /// <summary>
  /// Die Klasse Debug schreibt Debugmeldungen in die Datei Debug.txt im Unterverzeichnis Log des Programmverzeichnisses
  /// </summary>
  // --------------------------------------------------------------------------
  [ComVisible(false)]
  public class Debug {

    #region constructor
    // ---------------------------------------------------------
    // Konstruktor:
    // ---------------------------------------------------------
    public Debug() {
    }
    #endregion constructor

    /// <summary>
    /// Die eindeutige Idantifizierung der Anwendung
    /// </summary>
    /// <value>String</value>
    /// <returns>String</returns>
    // -------------------------------------------------
    private string InstanceID { get; set; }
    // -------------------------------------------------

    #region property DebugFile
    // ------------------------------------------------
    private string _debugFile;

    /// <summary>
    /// Resolves the path on first read and creates the Log folder if it is missing. Later reads on
    /// the same instance return the cached value without touching the disk.
    /// </summary>
    private string DebugFile {
      get {
        if (_debugFile == null) {
          string dir = Path.Combine(My.MyProject.Application.Info.DirectoryPath, "Log");

          if (!Directory.Exists(dir)) {
            Directory.CreateDirectory(dir);
          }

          _debugFile = Path.Combine(dir, "Debug.txt");
        }
        return _debugFile;
      }
    }
    #endregion property DebugFile


    // ---------------------------------------------
    public static void Write(Exception ex) {
      (new Debug()).WriteFile(ex.Message, "Exception");
    }
    // ---------------------------------------------


    // ---------------------------------------------
    public static void Write(String msg) {
      (new Debug()).WriteFile(msg, null);
    } // Write
    // ---------------------------------------------

    // ---------------------------------------------
    public static void Write(String msg, String category) {
      (new Debug()).WriteFile(msg, category);
    } // Write
    // ---------------------------------------------

    // ---------------------------------------------
    private void WriteFile(String message, String category) {
      // Appends only to an existing file below 1,000,000 bytes. File.Exists is checked first
      // because FileInfo.Length throws for a missing file. A file of 1,200,000 bytes gives append
      // = false, so the writer below overwrites it.
      bool append = (File.Exists(DebugFile) && ((new FileInfo(DebugFile)).Length < 1000000));

      // Recreates the folder in case it was removed after DebugFile first created it.
      if (!Directory.Exists(Path.GetDirectoryName(DebugFile))) {
        Directory.CreateDirectory(Path.GetDirectoryName(DebugFile));
      }

      // A null category becomes an empty string, so the Category column is left blank.
      if (string.IsNullOrEmpty(category)) {
        category = "";
      }

      // Fields follow the header order written below. They are the culture-dependent short date,
      // 24-hour time with milliseconds, machine name, user name, InstanceID, category and message.
      String
        Entry =
            String.Format("{0};{1};{2};{3};{4};{5};{6}",
                      DateTime.Now.ToShortDateString(),
                      DateTime.Now.ToString("HH:mm:ss:fff"),
                      System.Environment.MachineName,
                      System.Environment.UserName,
                      this.InstanceID,
                      category,
                      message
                      );

      // The file is written in Windows-1252. With append false, the writer creates the file or
      // truncates an existing one.
      using (StreamWriter SW = new StreamWriter(DebugFile, append, Encoding.GetEncoding(1252))) {
        if (append == false) {
          // The column header is written only when the file starts fresh, so each restart begins
          // with the column names.
          SW.WriteLine("Date;Time;Client;Username;Instance;Category;Message");
        }
        SW.WriteLine(Entry);
      }

    }
    // ---------------------------------------------

  } // end of class Debug
  // --------------------------------------------------------------------------
  #endregion class Debug

  #region class Protocol
  [ComVisible(false)]
  // --------------------------------------------------------------------------
  /// <summary>
  /// Die Klasse Protokoll schreibt das Programm-Protokoll
  /// </summary>
  // --------------------------------------------------------------------------
  public class Protocol {

    #region constructor
    // ---------------------------------------------------------
    // Konstruktor:
    // ---------------------------------------------------------
    public Protocol() {
    }
    #endregion constructor

    // ---------------------------------------------
    public static void Write(Exception ex) {
      // Hands the exception unchanged to the Protocol class in CynoDor.Fehler.Base, which this
      // class only wraps.
      CynoDor.Fehler.Base.Protocol.Write(ex);
    }
    // ---------------------------------------------

  } // end of class Protocol
    // --------------------------------------------------------------------------
  #endregion class Protocol

} // end of namespace CynoDor.Gis.Fehler
