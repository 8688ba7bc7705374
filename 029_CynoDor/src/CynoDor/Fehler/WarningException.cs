namespace CynoDor.Fehler
{
    /// <summary>
    /// Exception type that Tools.ThrowException rethrows as the same type.
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(false)]
    public class WarningException : BaseException
    {
        /// <summary>
        /// Creates a new instance of the WarningException class.
        /// </summary>
        public WarningException(string message)
            : base(message)
        {

        }
    }
}
