// Stand-in for the geocoding host's plug-in contract (TeltaTro.MiPro.MiGeocode): a geocode client plug-in exports
// IGeocodeClient through MEF and names the request paths of its service; the host finds it by its "Service" metadata.
namespace TeltaTro.MiPro.MiGeocode
{
    public interface IGeocodeClient
    {
        /// <summary>Request path of the service's geocoding calls.</summary>
        string RequestedUri { get; }

        /// <summary>Request path of the service's capabilities query.</summary>
        string RequestedCapability { get; }
    }

    /// <summary>Base class of the geocode client plug-ins.</summary>
    public abstract class GeocodeClient : IGeocodeClient
    {
        public abstract string RequestedUri { get; }

        public abstract string RequestedCapability { get; }
    }
}
