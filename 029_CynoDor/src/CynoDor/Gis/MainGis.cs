/*
 * Holds a GIS application reference fixed at construction and a data reference that callers can
 * replace later. The two-argument constructor chains to the one-argument one, so the application
 * is set before the data.
 */
using CynoDor.Gis;

using CynoDor.Contracts.Gis;
using CynoDor.Contracts.Toolbar;
using CynoDor.Contracts.VO;
using Ionic.Zip;
using Microsoft.VisualBasic;
using System.Data.Entity;
using System.Data.SqlClient;
using System.Management;
using System.Runtime.InteropServices;
using System.Runtime.Serialization.Formatters.Soap;
using System.Runtime.Serialization.Json;
using System.Security;
using System.Security.Permissions;
using System.Windows.Forms;
using Devart.Data.Oracle;
using Npgsql;
using Microsoft.Win32;
using System.Security.Cryptography;

namespace CynoDor.Gis
{
    /// <summary>
    /// Hides this class from COM clients even if the assembly exposes types to COM.
    /// </summary>
    [ComVisible(false)]
    public class MainGis : IGisMain
    {
        #region el
        private IGisApplication _GisApplication;
        private IGisData _GisData;
        /// <summary>
        /// Has no setter, so only a constructor can assign the application.
        /// </summary>
        public IGisApplication GisApplication
        {
            get { return _GisApplication; }
        }
        #endregion

        /// <summary>
        /// The single-argument constructor leaves this null until a caller assigns it.
        /// </summary>
        public IGisData GisData {

            get{ return _GisData;}
            set{ _GisData=value;}
        }

        public MainGis(IGisData gisData, IGisApplication gisApplication)
            : this(gisApplication)
        {
            GisData = gisData;
        }

        public MainGis(IGisApplication gisApplication)
        {
            _GisApplication = gisApplication;
        }


    }
}
