using System;

namespace CynoDor.Fehler
{
    /// <summary>
    /// Base of the application exceptions; ErrorNumber defaults to 0 and is never set by the shown
    /// constructors.
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(false)]
    public class BaseException : Exception
    {
        private int _ErrorNumber = 0;

        /// <summary>
        /// Creates a new instance of the BaseException class.
        /// </summary>
        protected BaseException(string message)
            : base(message)
        {

        }

        /// <summary>
        /// Creates a new instance of the BaseException class with a specified error message.
        /// </summary>
        protected BaseException(string message, Exception innerException)
            : base(message, innerException)
        {
            
        }

        public int ErrorNumber
        {
            get
            {
                return _ErrorNumber;
            }
            set
            {
                _ErrorNumber = value;
            }
        }
    }
}
