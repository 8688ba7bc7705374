/*
 * WPF validation rules that test the ToString() text of an input against a regular expression,
 * returning Message as the error when the test fails.
 */
using System.Globalization;
using System.Text.RegularExpressions;
using System.Windows.Controls;

namespace CynoDor.SharedUI.Validation
{
    /// <summary>
    /// Passes when the text contains a match for Pattern (case matters; see
    /// RegexValidationRuleCaseInSensitive). A null value always fails.
    /// </summary>
    public class RegexValidationRule : ValidationRule
    {
        private string _pattern;
        /// <summary>
        /// Built only in the Pattern setter, so Pattern must be set before Validate runs.
        /// </summary>
        private Regex _regex;

        public string Pattern
        {
            get => _pattern;

            set
            {
                _pattern = value;
                // The Regex constructor throws for a null or malformed pattern, so a bad Pattern
                // fails at assignment rather than at validation.
                _regex = new Regex(_pattern);
            }
        }

        public string Message { get; set; }

        public RegexValidationRule()
        { }

        public override ValidationResult Validate(object value, CultureInfo cultureInfo)
        {
            // Match is unanchored: the pattern \d accepts "a1b" because one digit anywhere is
            // enough.
            if (value != null && _regex.Match(value.ToString()).Success)
            {
                return new ValidationResult(true, null);
            }
            else
            {
                return new ValidationResult(false, Message);
            }
        }
    }

    public class RegexValidationRuleCaseInSensitive : ValidationRule
    {
        private string _pattern;
        private Regex _regex;

        public string Pattern
        {
            get => _pattern;

            set
            {
                _pattern = value;
                _regex = new Regex(_pattern, RegexOptions.IgnoreCase);
            }
        }

        public string Message { get; set; }

        public RegexValidationRuleCaseInSensitive()
        { }

        public bool Negating { get; set; }


        public override ValidationResult Validate(object value, CultureInfo cultureInfo)
        {
            if (!Negating)
            {
                if (value != null && _regex.Match(value.ToString()).Success)
                {
                    return new ValidationResult(true, null);
                }
                else
                {
                    return new ValidationResult(false, Message);
                }
            }
            else
            {
                // This branch ignores _regex and compiles Pattern again with
                // IgnorePatternWhitespace, which drops spaces from the pattern. With Pattern "a
                // b", input "AB" counts as a match here and is rejected, whereas the non-negating
                // branch finds no match in "AB".
                if (value != null && !Regex.IsMatch(value.ToString(), Pattern, RegexOptions.IgnorePatternWhitespace | RegexOptions.IgnoreCase))
                {
                    return new ValidationResult(true, null);
                }
                else
                {
                    return new ValidationResult(false, Message);
                }
            }

        }
    }
}
