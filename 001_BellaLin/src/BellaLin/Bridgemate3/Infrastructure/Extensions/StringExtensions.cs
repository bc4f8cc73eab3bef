/*
 * Upper-cases the first character of a string, leaving the rest as it is, and returns string.Empty
 * for a null or empty string.
 */
namespace BellaLin.Bridgemate3.Infrastructure.Extensions
{
    public static class StringExtensions
    {
        public static string FirstLetterToUpperCaseOrConvertNullToEmptyString(this string s)
        {
            if (string.IsNullOrEmpty(s))
            {
                return string.Empty;
            }

            // The characters are copied to an array so that only the first one is replaced; for
            // example, "north" becomes "North".
            var chars = s.ToCharArray();
            chars[0] = char.ToUpper(chars[0]);
            return new string(chars);
        }

    }
}
