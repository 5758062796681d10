using System.Globalization;
using System.Linq;
using System.Text.RegularExpressions;

namespace FireFormValidations
{
    /// <summary>
    /// The checks that the forms' Validate() methods build their rules from. Each one answers a
    /// plain question about a field's value; the form decides which answer is an error.
    /// </summary>
    public static class ValidationExtensions
    {
        /// <summary>True when nothing was entered: null, empty or only blanks.</summary>
        public static bool IsEmpty(this string value)
        {
            return string.IsNullOrWhiteSpace(value);
        }

        /// <summary>True when no amount was entered; zero is an entered amount.</summary>
        public static bool IsEmpty(this decimal? value)
        {
            return !value.HasValue;
        }

        /// <summary>True when the box was neither checked nor cleared.</summary>
        public static bool IsEmpty(this bool? value)
        {
            return !value.HasValue;
        }

        /// <summary>True when the whole value matches the pattern; null is matched as "".</summary>
        public static bool IsMatch(this string value, string pattern)
        {
            return Regex.IsMatch(value ?? "", pattern);
        }

        /// <summary>
        /// True when the amount, written without grouping in invariant culture (for example
        /// "-1234.5"), matches the pattern; no amount is matched as "".
        /// </summary>
        public static bool IsMatch(this decimal? value, string pattern)
        {
            string text = value.HasValue ? value.Value.ToString(CultureInfo.InvariantCulture) : "";
            return Regex.IsMatch(text, pattern);
        }

        /// <summary>True when both strings are the same, case included.</summary>
        public static bool IsEqual(this string value, string other)
        {
            return string.Equals(value, other, System.StringComparison.Ordinal);
        }

        /// <summary>True when the amount is zero or blank.</summary>
        public static bool IsZero(this decimal? value)
        {
            return (value ?? 0m) == 0m;
        }

        // The three comparisons below weigh an entered amount against the sum of the others, in
        // which blank amounts count as 0. A blank amount itself is neither greater nor less than
        // anything, so they answer false for it (the forms test blanks with IsEmpty / IsZero).

        /// <summary>True when the amount was entered and is greater than the sum of the others.</summary>
        public static bool IsGreaterThan(this decimal? value, params decimal?[] others)
        {
            return value.HasValue && value.Value > Sum(others);
        }

        /// <summary>True when the amount was entered and is less than the sum of the others.</summary>
        public static bool IsLessThan(this decimal? value, params decimal?[] others)
        {
            return value.HasValue && value.Value < Sum(others);
        }

        /// <summary>True when the amount was entered and is at least the sum of the others.</summary>
        public static bool IsGreaterThanOrEqualTo(this decimal? value, params decimal?[] others)
        {
            return value.HasValue && value.Value >= Sum(others);
        }

        /// <summary>
        /// True when the Kind of Payer is one of the W-2/W-2C codes: A = 943 (Agricultural),
        /// H = Household, M = Military, Q = Medicare govt. emp., X = Railroad (CT-1),
        /// F = 944 (Annual), R = 941 (Regular). A blank kind is not a wrong code: the forms check
        /// that it is entered on its own.
        /// </summary>
        public static bool IsSupportedPayerKind(this string value)
        {
            return value.IsEmpty() || PayerKinds.Contains(value);
        }

        /// <summary>
        /// True when the Kind of Employer is one of the W-2/W-2C codes: F = Federal govt.,
        /// S = State/local non-501c, T = 501c non-govt., Y = State/local 501c, N = None apply.
        /// A blank kind is not a wrong code: the forms check that it is entered on its own.
        /// </summary>
        public static bool IsSupportedEmployerKind(this string value)
        {
            return value.IsEmpty() || EmployerKinds.Contains(value);
        }

        private static readonly string[] PayerKinds = { "A", "H", "M", "Q", "X", "F", "R" };
        private static readonly string[] EmployerKinds = { "F", "S", "T", "Y", "N" };

        private static decimal Sum(decimal?[] values)
        {
            return values == null ? 0m : values.Sum(q => q ?? 0m);
        }
    }
}
