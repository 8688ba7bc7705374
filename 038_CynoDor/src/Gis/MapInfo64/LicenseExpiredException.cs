/*
 * Exception for an expired license, whose message comes from the SDK text resources.
 */
using System;

using CynoDor.Gis.MapInfo64.TextResources;

namespace CynoDor.Gis.MapInfo64
{
    public class LicenseExpiredException : Exception
    {
        public LicenseExpiredException()
            : base(ResourcesSDK.LicenseExpiredError)
        {
        }
    }
}
