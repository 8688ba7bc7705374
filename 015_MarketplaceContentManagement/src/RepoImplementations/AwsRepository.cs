/*
 * Fetches marketplace product details and download links from a web API and posts install
 * transactions to it. Every call goes through
 * CredentialManager.DefaultCredentialManager.MakeRequest with the parent window handle, and each
 * reply is read as an ApiResponse envelope whose Body string holds the actual JSON. Getting an
 * item takes two requests in order: product details first, from which the newest entry is chosen,
 * then a download URL for that entry's version, which becomes the item's PathToItem. Failures are
 * rethrown as ProductNotFoundException or TransactionRecordingException, with the original
 * exception inside.
 */
using System;
using System.Collections.Generic;
using System.Net;
using System.Runtime.Serialization.Json;
using System.Text;
using AddinUtilities;
using MapInfo.MiPro.micm;
using MarketplaceContentManagement.Configuration;
using MarketplaceContentManagement.Exceptions;
using MarketplaceContentManagement.Interfaces;
using MarketplaceContentManagement.Models;
using Newtonsoft.Json;
using System.Linq;
using MarketplaceContentManagement.Properties;
using MapInfo.MiPro.micm.Models;

namespace MarketplaceContentManagement.RepoImplementations
{
    public class AwsRepository : IAppStoreRepository
    {
        private const string _getProductDetailsEndpoint = "product";
        private const string _getDownloadUrlEndpoint = "downloadurl";
        private const string _writeTransactionEndpoint = "transaction";

        /// <summary>
        /// Read once from settings when the type initializes; endpoint names are appended directly,
        /// so the base string must already end in the separator they need.
        /// </summary>
        private static readonly string _awsUrl = AwsRepositorySettings.AwsUriString;

        public IAppStoreItem GetAppStoreItemInfoFromRepository(string appStoreId, IntPtr parentWin)
        {
            AppStoreAddinItem appStoreAddInItem = null;

            try
            {

                using (var webResponse = CredentialManager.DefaultCredentialManager.MakeRequest(parentWin, GetProductInformationUri(appStoreId), 10, 10, true))
                {
                    ApiResponse apiResponse = webResponse.GetJsonResponse<ApiResponse>();

                    // A null or non-OK status skips both steps, and the method returns null
                    // without throwing.
                    if (HttpStatusCode.OK == apiResponse.StatusCode)
                    {
                        appStoreAddInItem = GetAppStoreAddinItemFromApiResponse(apiResponse);

                        // The second request depends on the first: it asks for the download link
                        // of exactly the version chosen from the product details.
                        using (var downloadUrlResponse = CredentialManager.DefaultCredentialManager.MakeRequest(parentWin, GetDownloadUri(appStoreId, appStoreAddInItem.Version), 30, 30, true))
                        {
                            apiResponse = downloadUrlResponse.GetJsonResponse<ApiResponse>();

                            var productDownloadMessage = GetProductDownloadUrlMessageFromApiResponse(apiResponse);
                            appStoreAddInItem.PathToItem = new Uri(productDownloadMessage.PresignedUrl);
                        }
                    }

                }
            }
            catch (Exception e)
            {

                // Any failure along the way, network, JSON or a missing field, becomes
                // ProductNotFoundException with the formatted resource message and the original
                // error as inner exception.
                throw new ProductNotFoundException(string.Format(Resources.Product_Not_Found_Error,appStoreId), e);
            }
            return appStoreAddInItem;
        }

        public IEnumerable<IAppStoreItem> GetAppStoreItemInfoFromRepository(IEnumerable<string> appStoreIdCollection, IntPtr parentWin)
        {
            throw new NotImplementedException();
        }

        public void WriteTransactionRecord(string productId, string userId, string productVersion, string miProVersion, string localeCode, IntPtr parentWin)
        {
            try
            {
                // The JSON body is built by hand, with each value inserted exactly as passed.
                var transactionMessage = $"{{\"product_id\":\"{productId}\"," +
                    $"\"subscriber_id\": \"{userId}\"," +
                    $"\"version\": \"{productVersion}\"," +
                    $"\"mipro_version\": \"{miProVersion}\"" +
                    $", \"device_name\":\"{Environment.MachineName}\"" +
                    $", \"locale_code\":\"{localeCode}\"";

                // device_id is added only for a non-empty GUID, written in "N" format as 32 hex
                // digits without hyphens.
                if (Common.DeviceId != Guid.Empty)
                {
                    transactionMessage += $",\"device_id\":\"{Common.DeviceId.ToString("N")}\"";
                }

                transactionMessage += "}";


                // The body is sent as ASCII bytes with an application/json content type.
                using (var webResponse = CredentialManager.DefaultCredentialManager.MakeRequest(parentWin, GetTransactionUri(), 10, 10, Encoding.ASCII.GetBytes(transactionMessage), "application/json", true))
                {
                    ApiResponse apiResponse = webResponse.GetJsonResponse<ApiResponse>();
                }
            }
            catch (Exception e)
            {

                // Wraps the failure with an empty message and the original as inner exception.
                throw new TransactionRecordingException("", e);
            }
        }

        public static AppStoreAddinItem GetAppStoreAddinItemFromApiResponse(ApiResponse apiResponse)
        {
            var itemArray = JsonConvert.DeserializeObject<AppStoreAddinItem[]>(apiResponse.Body);

            // OrderByDescending uses AppStoreAddinItem.CompareTo, which sorts by Name and then
            // Version. Example: entries "A" 1.0 and "A" 2.0 put 2.0 first, so it is returned.
            return itemArray.Length == 0
                ? null
                : itemArray.OrderByDescending(x => x).First();
        }

        public static ProductDownloadUrlMessage GetProductDownloadUrlMessageFromApiResponse(ApiResponse apiResponse)
        {
            return JsonConvert.DeserializeObject<ProductDownloadUrlMessage>(apiResponse.Body);
        }

        private static Uri GetTransactionUri()
        {
            return new Uri($"{_awsUrl}{_writeTransactionEndpoint}");
        }

        private static Uri GetProductInformationUri(string appStoreId)
        {
            return new Uri($"{_awsUrl}{_getProductDetailsEndpoint}?product_id={appStoreId}");
        }

        private static Uri GetDownloadUri(string appStoreId, Version version)
        {
            return new Uri($"{_awsUrl}{_getDownloadUrlEndpoint}?product_id={appStoreId}&version={version}");
        }
    }
}
