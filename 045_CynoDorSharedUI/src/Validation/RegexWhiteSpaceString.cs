/*
 * Rejects any value that is not a string, is empty, or contains only whitespace, reporting
 * Message; a string with at least one non-whitespace character passes.
 */
using System.Globalization;
using System.Windows.Controls;

namespace CynoDor.SharedUI.Validation
{
    public class RegexWhiteSpaceString : ValidationRule
    {
        public override ValidationResult Validate(object value, CultureInfo cultureInfo)
        {
            string input = value as string;

            if (input == null || input.Length == 0 || (input.Length > 0 && input.Trim().Length == 0))
            {
                return new ValidationResult(false, Message);
            }
            return new ValidationResult(true, null);
        }

        public string Message { get; set; }
    }
}
