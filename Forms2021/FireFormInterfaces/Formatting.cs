using System.Collections.Generic;
using System.Linq;

namespace FireFormInterfaces
{
    public static class StringExtensions
    {
        /// <summary>
        /// The string cut to at most maxLength characters.
        /// </summary>
        public static string Truncate(this string value, int maxLength)
        {
            if (value == null || value.Length <= maxLength)
            {
                return value;
            }
            return value.Substring(0, maxLength);
        }
    }

    /// <summary>
    /// Joins the city, state, ZIP and country of an address into the one line a form prints:
    /// "City, ST 12345", followed by the country code when it is not US. Blank parts are left out.
    /// </summary>
    public class CityStateZipCountryFormatter
    {
        public string City { get; set; }
        public string State { get; set; }
        public string Zip { get; set; }
        public string Country { get; set; }

        public string Format()
        {
            string city = City?.Trim() ?? "";
            string stateZip = string.Join(" ", new[] { State, Zip }
                .Where(q => !string.IsNullOrWhiteSpace(q)).Select(q => q.Trim()));

            var parts = new List<string>();
            if (city.Length > 0 && stateZip.Length > 0)
            {
                parts.Add(city + ",");
            }
            else if (city.Length > 0)
            {
                parts.Add(city);
            }
            if (stateZip.Length > 0)
            {
                parts.Add(stateZip);
            }
            string country = Country?.Trim() ?? "";
            if (country.Length > 0 && country != "US")
            {
                parts.Add(country);
            }
            return string.Join(" ", parts);
        }
    }
}
