/*
 * DataContract mapping for the reply envelope with the JSON keys body, headers, isBase64Encoded
 * and statusCode; body carries a second JSON document that callers deserialize themselves.
 */
using System;
using System.Net;
using System.Runtime.Serialization;

namespace MarketplaceContentManagement.Models
{
    [DataContract]
    public class ApiResponse
    {
        [DataMember(Name = "body")]
        public string Body { get; set; }
        [DataMember(Name = "headers")]
        public Headers Headers { get; set; }
        [DataMember(Name = "isBase64Encoded")]
        public bool? IsBase64Encoded { get; set; }
        /// <summary>
        /// Nullable, so a reply without statusCode compares unequal to OK.
        /// </summary>
        [DataMember(Name = "statusCode")]
        public HttpStatusCode? StatusCode { get; set; }
    }

    [DataContract(Name = "headers")]
    public class Headers
    {
        [DataMember(Name = "Content-Type")]
        public string ContentType { get; set; }
    }
}
