/*
 * Thrown by AwsRepository when posting a transaction record fails, wrapping the original error.
 */
using System;

namespace MarketplaceContentManagement.Exceptions
{
    public class TransactionRecordingException : Exception
    {
        public TransactionRecordingException(string message, Exception innerException = null) : base(message, innerException)
        {
        }
    }
}
