/*
 * Thrown by AwsRepository when fetching a product's details or download link fails.
 */
using System;

namespace MarketplaceContentManagement.Exceptions
{
    public class ProductNotFoundException : Exception
    {
        public ProductNotFoundException(string exceptionMessage, Exception innerException = null) :base(exceptionMessage, innerException)
        {
        }
    }
}
