// Stands in for FormatUtils of the maker's Basler.Utilities library: number text in the user's culture.
using System.Globalization;

namespace Basler.Utilities
{
    public static class FormatUtils
    {
        /// <summary>The number text with its decimal point ('.' or ',') written as the current culture's separator.</summary>
        public static string SetDecimalSeparator(string value)
        {
            if (string.IsNullOrEmpty(value)) return value;
            string separator = CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator;
            return value.Replace(",", separator).Replace(".", separator);
        }
    }
}
