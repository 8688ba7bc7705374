using CynoDor.Contracts.Data;

namespace CynoDor
{
    /// <summary>
    /// Paths, user and session data and configuration access for the running application; it is
    /// kept out of COM.
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(false)]
    public interface IApplicationInfo
    {
        /// <summary>
        /// den _Name der Anwendung mit der Erweiterung
        /// ohne Pfadangabe
        /// </summary>
        string AppName { get; }

        /// <summary>
        /// _Pfad  zur Anwendung ohne Dateierweiterung
        /// 
        /// </summary> 
        string AppPath { get; }

        string ConfigPath { get; }

        string LogPath { get; }
        string ClientComputerName { get; }

        /// <summary>
        /// The only value here besides ConfigDB that can be replaced at run time.
        /// </summary>
        string UserName { get; set; }

        string SessionID { get; }


        System.Drawing.Font GetDefaultFont();

        /// <summary>
        /// das ini-Objekt
        /// </summary>
        INI Ini { get; }
        XmlINI GlobalXML { get; }

        /// <summary>
        /// die Verbindung zur Konfigurationsdatenbank
        /// </summary>
        IDatabase ConfigDB { get; set; }
        string HelpDirectory { get; }

    }
}
