/*
 * Base exception for the application's errors, carrying a settable error number; its constructors
 * are protected, so only derived types such as InfoException create instances.
 */
using System;

namespace CynoDor.Shared.Error
{
    public class BaseException : Exception
    {
        public int ErrorNumber { get; set; }

        protected BaseException(string message)
            : base(message)
        {
        }

        protected BaseException(string message, Exception innerException)
            : base(message, innerException)
        {
        }
    }

    public class InfoException : BaseException
    {
        public InfoException(string message) : base(message)
        {
        }
    }
}
