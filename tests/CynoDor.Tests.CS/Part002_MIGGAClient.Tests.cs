using System.Collections.Generic;
using System.ComponentModel.Composition;
using System.ComponentModel.Composition.Hosting;
using System.Linq;
using TeltaTro.MiPro.MIGGAClient;
using TeltaTro.MiPro.MiGeocode;
using Xunit;

namespace CynoDor.Tests
{
    public class Part002_MIGGAClientTests
    {
        // The geocoding host's part: import every IGeocodeClient with its export metadata.
        private class Host
        {
            [ImportMany]
            public IEnumerable<System.Lazy<IGeocodeClient, IDictionary<string, object>>> Clients { get; set; }
        }

        [Fact]
        public void PlugIn_FoundThroughMef_WithServiceMetadata()
        {
            var host = new Host();
            using (var container = new CompositionContainer(new AssemblyCatalog(typeof(LiApiGgaClient).Assembly)))
            {
                container.ComposeParts(host);
                var client = Assert.Single(host.Clients);
                Assert.Equal("PB Global Geocoder", client.Metadata["Service"]);
                Assert.IsType<LiApiGgaClient>(client.Value);
                Assert.Equal("/geocode", client.Value.RequestedUri);
                Assert.Equal("/capabilities", client.Value.RequestedCapability);
            }
        }
    }
}
