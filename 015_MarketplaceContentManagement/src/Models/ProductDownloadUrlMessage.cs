/*
 * Shape of the download-URL reply body; AwsRepository turns PresignedUrl into the item's download
 * path.
 */
using Newtonsoft.Json;

namespace MarketplaceContentManagement.Models
{
    public class ProductDownloadUrlMessage
    {
        [JsonProperty(PropertyName = "product_id")]
        public string ProductId { get; set; }
        [JsonProperty(PropertyName = "presignedURL")]
        public string PresignedUrl { get; set; }
        [JsonProperty(PropertyName = "version")]
        public string Version { get; set; }
        
    }
}
