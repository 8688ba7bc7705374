/*
 * Exception type that only passes its message to BaseException.
 */
namespace CynoDor.Shared.Error
{
    public class WarningException : BaseException
    {
        public WarningException(string message) : base(message)
        {
        }
    }
}
