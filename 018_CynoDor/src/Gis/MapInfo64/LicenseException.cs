using CynoDor.Gis.MapInfo64.TextResources;
using System;

namespace CynoDor.Gis.MapInfo64
{
    /// <summary>
    /// Two Exception Classes thats will be thrown if a errors has occurred
    /// by initialize the gui like expired license or an invalid license
    /// </summary>
    public class LicenseExpiredException : Exception
    {
        /// <summary>
        /// Message text comes from ResourcesSDK. There is no constructor for a custom message or an
        /// inner exception.
        /// </summary>
        public LicenseExpiredException()
            : base(ResourcesSDK.LicenseExpiredError)
        {
        }

    }

    public class LicenseInvalidException : Exception
    {
        public LicenseInvalidException()
            : base(ResourcesSDK.LicenseInvalidError)
        {
        }

    }
}
