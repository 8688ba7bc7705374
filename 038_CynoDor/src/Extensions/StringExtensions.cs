/*
 * Null-safe emptiness checks for strings: null and "" both count as empty, while whitespace such
 * as " " does not.
 */
namespace CynoDor.Extensions
{
    public static class StringExtensions
    {
        public static bool IsEmpty(this string value)
        {
            return string.IsNullOrEmpty(value);
        }

        public static bool IsNotEmpty(this string value)
        {
            return !string.IsNullOrEmpty(value);
        }
    }
}
