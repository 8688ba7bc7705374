namespace CynoDor.Fehler
{
    /// <summary>
    /// Exception type that Tools.ThrowException rethrows as the same type.
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(false)]
    public class InfoException : BaseException
    {
        /// <summary>
        /// Creates a new instance of the InfoException class.
        /// </summary>
        public InfoException(string message)
            : base(message)
        {

        }
    }
}
