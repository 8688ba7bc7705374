/*
 * Exception for an invalid license, whose message comes from the SDK text resources.
 */
using System;

using CynoDor.Gis.MapInfo64.TextResources;

namespace CynoDor.Gis.MapInfo64
{
    public class LicenseInvalidException : Exception
    {
        public LicenseInvalidException()
            : base(ResourcesSDK.LicenseInvalidError)
        {
        }
    }
}
