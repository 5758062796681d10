/*
 * Part of W_2C with a helper that strips an underscore placed before a digit, plus an empty static
 * array.
 */
using FireFormCode;
using FireFormInterfaces;
using FireFormInterfaces.Forms2021;

namespace RalriTo.Forms2021
{
    public partial class W_2C :
        IW_2C
    {
        private string StripLeadingUnderscore(string value)
        {
            // Only an underscore followed by a digit is removed: "_2a" gives "2a", while "_a" and
            // "_" stay unchanged.
            if (value.Length >= 2 && value[0] == '_' && char.IsDigit(value[1]))
                return value.Substring(1);
            return value;
        }

        private static readonly string[] StateFiling = new string[0];
    }
}
