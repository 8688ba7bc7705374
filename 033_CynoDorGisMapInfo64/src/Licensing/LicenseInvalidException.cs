/*
 * Exception carrying the localized LicenseInvalidError text, thrown by CheckLicense when the
 * add-in names differ.
 */
using CynoDor.Gis.MapInfo64.TextResources;
using System;

namespace CynoDor.Gis.MapInfo64.Licensing
{
    public class LicenseInvalidException : Exception
    {
        public LicenseInvalidException() : base(ResourcesSDK.LicenseInvalidError)
        {
        }
    }
}
