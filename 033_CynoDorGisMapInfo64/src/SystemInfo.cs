/*
 * Exposes MapInfo system settings by evaluating MapBasic SystemInfo, GetFolderPath$ and
 * LocateFile$ with numeric codes taken from the enums. The typed helpers route through BaseInfo,
 * so failures become defaults such as 0, false or null rather than exceptions. Only OsCulture is
 * cached, and every other property queries MapInfo again on each read.
 */
using System;
using System.Globalization;

namespace CynoDor.Gis.MapInfo64
{
    public class SystemInfo : BaseInfo
    {
        public SystemInfo(MapInfoGis mapInfoGis) : base(null, mapInfoGis)
        {
        }

        public bool IsRuntime => GetSystemInfoBool(SystemInfoAttributeEnum.Runtime);

        /// <summary>
        /// The full version is formatted with escaped dots into three parts, and the build number
        /// is appended as a fourth: 1700 and 5 give 17.0.0.5.
        /// </summary>
        public Version Version => new Version(GetSystemInfoInt(SystemInfoAttributeEnum.MiFullVersion).ToString("##\\.#\\.#") + GetSystemInfoInt(SystemInfoAttributeEnum.MiBuildNumber).ToString("\\.##"));

        /// <summary>
        /// The integer result is returned as text, so a failed evaluation gives "0".
        /// </summary>
        public string MiVersion => GetSystemInfoInt(SystemInfoAttributeEnum.MiVersion).ToString();

        public string MiLocale => GetSystemInfoString(SystemInfoAttributeEnum.Culture);

        private CultureInfo _osCulture;
        public CultureInfo OsCulture
        {
            get
            {
                // The first value obtained, whether real or the fallback, is cached, so later
                // locale changes in MapInfo are not seen.
                if (_osCulture != null) return _osCulture;
                try
                {
                    _osCulture = new CultureInfo(GetSystemInfoString(SystemInfoAttributeEnum.Locale));
                }
                catch (Exception exc)
                {
                    // A null or unrecognized locale name makes the CultureInfo constructor throw.
                    // The error is logged and the current culture is used instead.
                    Console.WriteLine(exc);
                    _osCulture = CultureInfo.CurrentCulture;
                }

                return _osCulture;
            }
        }

        //https://help.pitneybowes.com/mapinfo/Pro.2019.0/en/12323/PRGUIDE/PROGRAMMING_2.Ch10.MapBasic_Command_and_Function_Summary_Tables.GetFolderPath.htm
        public string GetFolderPath(FolderPathEnum attribute)
        {
            // Casts the enum to its integer code, so Mydocs sends GetFolderPath$(5). A failed call
            // returns null.
            return Eval($"GetFolderPath$({(int)attribute})");
        }

        public enum FolderPathEnum
        {
            MiAppdata = -1,
            MiLocalAppdata = -2,
            MiPreference = -3,
            MiCommonAppdata = -4,
            Appdata = 26,
            LocalAppdata = 28,
            CommonAppdata = 35,
            CommonDocs = 46,
            Mydocs = 5,
            Mypics = 39
        }

        //https://help.pitneybowes.com/mapinfo/Pro.2019.0/en/12323/PRGUIDE/PROGRAMMING_2.Ch10.MapBasic_Command_and_Function_Summary_Tables.LocateFile.htm
        public string LocateFile(LocateFileEnum attribute)
        {
            // Follows the same pattern with LocateFile$, so PenFile sends LocateFile$(3), and a
            // failure returns null.
            return Eval($"LocateFile$({(int)attribute})");
        }

        public enum LocateFileEnum
        {
            PrefFile = 0,
            DefWor = 1,
            ClrFile = 2,
            PenFile = 3,
            FntFile = 4,
            AbbFile = 5,
            PrjFile = 6,
            MnuFile = 7,
            CustsymbDir = 8,
            ThmtmpltDir = 9,
            GraphDir = 10,
            WmsServerlist = 11,
            WfsServerlist = 12,
            GeocodeServerlist = 13,
            RoutingServerlist = 14,
            LayoutTemplateDir = 15
        }

        /// <summary>
        /// These are the codes for the SystemInfo function. Runtime, MiVersion, MiBuildNumber,
        /// MiFullVersion, Culture and Locale are the ones read by this class.
        /// </summary>
        private enum SystemInfoAttributeEnum
        {
            Platform = 1,
            AppVersion = 2,
            MiVersion = 3,
            Runtime = 4,
            Charset = 5,
            CopyProtected = 6,
            ApplicationWnd = 7,
            DdeStatus = 8,
            MapinfoWnd = 9,
            NumberFormat = 10,
            DateFormat = 11,
            DigInstalled = 12,
            DigMode = 13,
            MiPlatform = 14,
            MdiClientWnd = 15,
            ProductLevel = 16,
            AppIdispatch = 17,
            MiBuildNumber = 18,
            MiFullVersion = 19,
            ImapinfoApplication = 2,

            MapinfoInterface = 21,
            Unicode = 22,
            Culture = 23,

            Locale = 24
        }

        /// <summary>
        /// Goes through EvalBool, so any result starting with t or T counts as true.
        /// </summary>
        private bool GetSystemInfoBool(SystemInfoAttributeEnum attribute)
        {
            return EvalBool($@"SystemInfo({(int)attribute})");
        }

        private string GetSystemInfoString(SystemInfoAttributeEnum attribute)
        {
            return Eval($@"SystemInfo({(int)attribute})");
        }

        private int GetSystemInfoInt(SystemInfoAttributeEnum attribute)
        {
            return EvalInt($@"SystemInfo({(int)attribute})");
        }

        private double GetSystemInfoDouble(SystemInfoAttributeEnum attribute)
        {
            return EvalDouble($@"SystemInfo({(int)attribute})");
        }
    }
}
