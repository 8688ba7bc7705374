using Microsoft.VisualBasic.CompilerServices;

namespace CynoDor.Extensions
{
    /// <summary>
    /// The extensions Visual Basic files call without a receiver: IsEqual(a, b, True), IsNotEmpty(s),
    /// TrimToMaxLength(s, n) anywhere; IsNull(x), ConvertTo(Of T)(x, d), ToBool(x) in modules (inside a
    /// class VB binds those to Me.IsNull...). A StandardModule, so Imports CynoDor.Extensions brings
    /// them in scope. Plain methods (no extension), so x.IsNull still binds to ObjectExtensions alone;
    /// no name here may repeat a Microsoft.VisualBasic function (IsDBNull, IsNumeric...), or VB calls
    /// of it turn ambiguous.
    /// </summary>
    [StandardModule]
    public static class ExtensionFunctions
    {
        public static bool IsNull(object value)
        {
            return ObjectExtensions.IsNull(value);
        }

        public static bool IsNotNull(object value)
        {
            return ObjectExtensions.IsNotNull(value);
        }

        public static T ConvertTo<T>(object value, T defaultValue = default(T))
        {
            return ObjectExtensions.ConvertTo(value, defaultValue);
        }

        public static string ConvertToString(object value, string defaultValue = "")
        {
            return ObjectExtensions.ConvertToString(value, defaultValue);
        }

        public static bool ToBool(object value)
        {
            return ObjectExtensions.ToBool(value);
        }

        public static bool IsNotEmpty(string value)
        {
            return StringExtensions.IsNotEmpty(value);
        }

        public static bool IsEqual(string value, string other, bool ignoreCase = false)
        {
            return StringExtensions.IsEqual(value, other, ignoreCase);
        }

        public static string TrimToMaxLength(string value, int maxLength)
        {
            return StringExtensions.TrimToMaxLength(value, maxLength);
        }
    }
}
