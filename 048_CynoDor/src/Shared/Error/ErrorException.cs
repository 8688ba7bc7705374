/*
 * Exceptions that carry a settable ErrorNumber; Message.Show displays WarningException and
 * InfoException as plain message boxes and sends every other exception to the full error dialog.
 */
using System;

namespace CynoDor.Shared.Error
{
    public class BaseException : Exception
    {
        public int ErrorNumber { get; set; }

        /// <summary>
        /// Protected, so only derived types can be created.
        /// </summary>
        protected BaseException(string message)
            : base(message)
        {
        }

        protected BaseException(string message,
            Exception innerException)
            : base(message,
                innerException)
        {
        }
    }


    public class InfoException : BaseException
    {
        public InfoException(string message) : base(message)
        { }
    }


    public class WarningException : BaseException
    {
        public WarningException(string message) : base(message)
        { }
    }
}
