using System.Globalization;

namespace LanraNix.Utilities
{
    /// <summary>
    /// Formatting used by the program's input screens.
    /// </summary>
    public static class ValidationList
    {
        /// <summary>
        /// Formats an amount with thousands separators and two decimals ("1234.5" gives "1,234.50",
        /// or "$1,234.50" with the currency sign). Text that is not a number comes back unchanged.
        /// </summary>
        public static string FormatNumber(string value, bool currencySign)
        {
            if (!decimal.TryParse((value ?? string.Empty).Replace("$", "").Trim(), NumberStyles.Number, CultureInfo.InvariantCulture, out var amount))
            {
                return value;
            }
            var text = amount.ToString("#,##0.00", CultureInfo.InvariantCulture);
            return currencySign ? "$" + text : text;
        }
    }
}
