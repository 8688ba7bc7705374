namespace CynoDor.Extensions
{
    public static class StringExtensions
    {
        /// <summary>
        /// New IsNullOrEmpty method for Strings
        /// (Instead of duplicating the methods)
        /// </summary>
        public static bool IsEmpty(this string value )
        {
            // Extension methods can be called on a null reference, so this returns true for null
            // without throwing.
            return string.IsNullOrEmpty(value); 
        }

        /// <summary>
        /// The Method works as the negated IsNullOrEmpty method
        /// </summary>
        public static bool IsNotEmpty(this string value )
        {
            // Returns false for null as well as for an empty string.
            return !string.IsNullOrEmpty(value);
        }
    }
}
