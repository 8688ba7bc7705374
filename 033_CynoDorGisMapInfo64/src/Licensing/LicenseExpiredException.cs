/*
 * Exception carrying the localized LicenseExpiredError text, thrown by CheckLicense when ValidTo
 * has passed.
 */
using CynoDor.Gis.MapInfo64.TextResources;
using System;

namespace CynoDor.Gis.MapInfo64.Licensing
{
    public class LicenseExpiredException : Exception
    {
        public LicenseExpiredException() : base(ResourcesSDK.LicenseExpiredError)
        {
        }
    }
}
