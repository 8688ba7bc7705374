namespace TeltaTro.MiPro.MIGGAClient
{
    using System.ComponentModel.Composition;
    using TeltaTro.MiPro.MiGeocode;

    /// <summary>
    /// This is the entry point of the plugin. As a geocode client it derives from the <see cref="GeocodeClient"/> class.
    /// </summary>
    [Export(typeof(IGeocodeClient))]
    [ExportMetadata("Service", "PB Global Geocoder")]
    public class LiApiGgaClient : GeocodeClient
    {
        /// <summary>
        /// Request path for geocoding calls to the service named in the export metadata; it begins
        /// with a slash.
        /// </summary>
        public override string RequestedUri { get { return "/geocode"; } }
        /// <summary>
        /// Request path for querying the service's capabilities.
        /// </summary>
        public override string RequestedCapability { get { return "/capabilities"; } }
    }
}
