/*
 * Static extension helpers for strings, characters, GUIDs and string sequences, grouped as checks
 * (private IP address, digit, letter, GUID), prefix and suffix handling, sorting, space cleanup,
 * padding and alignment, parsing to numbers, quote escaping and diacritic removal. Most methods
 * are independent; several build on the shared IsNullOrEmpty and IsNullOrWhiteSpace wrappers,
 * RemovePrefix relies on ReplaceFirst, and AddLeadingZeros relies on AlignRightToLength. Null and
 * empty input is handled per method: some return it unchanged, some return an empty string and
 * some throw.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;

namespace BellaLin.Framework.Net5.Extensions
{
    public static class TextExtensions
    {
        public static bool IsLocalIpAddress(this string ipAddress, bool excludeLocalHost = true)
        {
            if (ipAddress is null)
            {
                return false;
            }

            var allLocalIpAddressesPattern =
                "^(?:" +
                //10.x.x.x
                @"10(?:\.\d{1,3}){3}" + "|" +
                //172.16.x.x - 172.31.x.x
                @"172\.(?:1[6-9]|2\d|3[0-1])(?:\.\d{1,3}){2}" + "|" +
                //192.168.x.x
                @"192\.168(?:\.\d{1,3}){2}" + "|" +
                //localhost
                @"127\.0\.0\.1" +
                ")$";


            var excludingLocalHostPattern =
                "^(?:" +
                //10.x.x.x
                @"10(?:\.\d{1,3}){3}" + "|" +
                //172.16.x.x - 172.31.x.x
                @"172\.(?:1[6-9]|2\d|3[0-1])(?:\.\d{1,3}){2}" + "|" +
                //192.168.x.x
                @"192\.168(?:\.\d{1,3}){2}" +
                ")$";
            var pattern = excludeLocalHost ? excludingLocalHostPattern : allLocalIpAddressesPattern;
            return Regex.IsMatch(ipAddress, pattern);
        }
        /// <summary>
        /// An empty sequence gives an empty string; null and empty entries are skipped before
        /// joining, so {"a", null, "b"} with "-" gives "a-b".
        /// </summary>
        public static string Concatenate(this IEnumerable<string> elements, string connector = "")
        {
            var result = string.Empty;
            if (!elements.Any())
            {
                return result;
            }
            result = string.Join(connector, elements.Where(el => !el.IsNullOrEmpty()));
            return result;
        }

        /// <summary>
        /// Format "N" gives 32 hex digits without dashes, which are then upper-cased.
        /// </summary>
        public static string ToUpperCaseUndashedString(this Guid guid)
        {
            return guid.ToString("N").ToUpper();
        }

        public static string ToUpperCaseUndashedString(this Guid? guid)
        {
            // A null GUID gives an empty string instead of throwing.
            return guid == null ? string.Empty : guid.Value.ToString("N").ToUpper();
        }

        public static string EnsurePrefix(this string text, string prefix)
        {
            // A null or empty prefix throws instead of returning the text.
            if (prefix.IsNullOrEmpty())
            {
                throw new ArgumentNullException("Prefix must be at least one character.");
            }

            if (text.StartsWith(prefix))
            {
                return text;
            }

            return prefix + text;
        }

        /// <summary>
        /// A null or empty prefix leaves the text as it is. Because the text is known to start with
        /// the prefix, the first occurrence that ReplaceFirst removes is the leading one.
        /// </summary>
        public static string RemovePrefix(this string text, string prefix)
        {
            if (prefix.IsNullOrEmpty())
            {
                return text;
            }

            if (!text.StartsWith(prefix))
            {
                return text;
            }

            text = text.ReplaceFirst(prefix, "");
            return text;
        }

        /// <summary>
        /// Builds the whole list at once, and each item goes through the single-string
        /// EnsurePrefix.
        /// </summary>
        public static List<string> EnsurePrefix(this IEnumerable<string> texts, string prefix)
        {
            var list = new List<string>();
            foreach (var item in texts)
            {
                list.Add(item.EnsurePrefix(prefix));
            }

            return list;
        }

        public static string EnsureSuffix(this string text, string suffix)
        {
            // A null or empty suffix throws, as in EnsurePrefix.
            if (suffix.IsNullOrEmpty())
            {
                throw new ArgumentNullException("Prefix must be at least one character.");
            }

            if (text.EndsWith(suffix))
            {
                return text;
            }

            return text + suffix;
        }

        public static List<string> EnsureSuffix(this IEnumerable<string> texts, string suffix)
        {
            var list = new List<string>();
            foreach (var item in texts)
            {
                list.Add(item.EnsureSuffix(suffix));
            }

            return list;
        }

        /// <summary>
        /// Deferred through yield, so nothing is concatenated until the result is enumerated.
        /// </summary>
        public static IEnumerable<string> Surround(this IEnumerable<string> texts, string prefix, string suffix)
        {
            foreach (var text in texts)
            {
                yield return prefix + text + suffix;
            }
        }

        public static string Sorted(this string text)
        {
            if (text is null)
            {
                return string.Empty;
            }
            // Chars are ordered by their UTF-16 values, so "dcba" gives "abcd" and capitals come
            // before lower-case letters.
            var sortedText = string.Concat(text.OrderBy(c => c));
            return sortedText;
        }

        public static string SortedDistinct(this string text)
        {
            if (text is null)
            {
                return string.Empty;
            }
            // Duplicates are dropped after sorting, so "banana" gives "abn".
            var sortedText = string.Concat(text.OrderBy(c => c).Distinct());
            return sortedText;
        }

        public static string RemoveUnnecessarySpaces(this string text)
        {
            if (text.IsNullOrEmpty())
            {
                return string.Empty;
            }

            text = text.Trim();

            text = text.RemoveMultipleSpaces();

            return text;
        }

        /// <summary>
        /// Each Replace pass halves runs of spaces, and the recursion repeats until no pair is
        /// left: five spaces become three, then two, then one. Only the space character is handled,
        /// not tabs or newlines.
        /// </summary>
        private static string RemoveMultipleSpaces(this string text)
        {
            if (text.Contains(new string(' ', 2)))
            {
                text = text.Replace(new string(' ', 2), new string(' ', 1));
                text = text.RemoveMultipleSpaces();
            }

            return text;
        }

        public static string RemoveLastCharacter(this string text)
        {
            // An empty string throws, because the length becomes -1.
            return text.Substring(0, text.Length - 1);
        }

        public static bool IsNullOrEmpty(this string text)
        {
            return string.IsNullOrEmpty(text);
        }

        public static bool IsNullOrWhiteSpace(this string text)
        {
            return string.IsNullOrWhiteSpace(text);
        }

        public static string ToNonNullable(this string text, string nullValue = "")
        {
            return text ?? nullValue;
        }

        /// <summary>
        /// Current-culture title casing upper-cases the first letter of each word and lower-cases
        /// the rest, but leaves all-capital words alone, so "hello WORLD foo" gives "Hello WORLD
        /// Foo".
        /// </summary>
        public static string Capitalize(this string text)
        {
            return text.IsNullOrWhiteSpace() ? text : CultureInfo.CurrentCulture.TextInfo.ToTitleCase(text);
        }

        public static string Uncapitalize(this string text)
        {
            // Only the first character changes; null or whitespace is returned untouched.
            return text.IsNullOrWhiteSpace() ? text : text.Substring(0, 1).ToLower() + text.Substring(1);
        }

        /// <summary>
        /// Null and any non-numeric or out-of-range text throw, with the input shown in the
        /// message.
        /// </summary>
        public static long ToLong(this string stringId)
        {
            if (!long.TryParse(stringId, out var longId))
            {
                throw new ArgumentException($"Parameter '{stringId}' cannot be parsed to an Int64.");
            }

            return longId;
        }

        public static int ToInteger(this string value)
        {
            if (value.IsNullOrEmpty())
            {
                return 0;
            }
            int result;
            // A failed parse leaves result at 0, so unparseable text also yields 0 instead of
            // throwing.
            int.TryParse(value,out result);
            return result;
        }

        public static int ToInteger(this char value)
        {
            // Gives the distance from '0', so '7' gives 7, while a non-digit such as 'A' gives 17.
            return value - '0';
        }

        public static byte ToByte(this string value)
        {
            // Parses base 2, so "101" gives 5.
            return Convert.ToByte(value, 2);
        }

        /// <summary>
        /// Only the first match is replaced, and text without a match is returned unchanged:
        /// "a-b-c" with "-" and "+" gives "a+b-c".
        /// </summary>
        public static string ReplaceFirst(this string textToParse, string textToReplace, string replace = "")
        {
            var place = textToParse.IndexOf(textToReplace);
            return place < 0
                ? textToParse
                : textToParse.Substring(0, place) + replace +
                  textToParse.Substring(place + textToReplace.Length);
        }

        public static char RevolvingNextLetter(this char letter)
        {
            // 'Z' wraps to 'A'; every other character is moved on by one through ToAsciiNumber and
            // ToUpperCaseAscii.
            letter = letter == 'Z' ? 'A' : (letter.ToAsciiNumber() + 1).ToUpperCaseAscii();
            return letter;
        }

        public static string RemoveLeadingZeroes(this string number)
        {
            // "0042" gives "42", and an all-zero string such as "000" becomes empty.
            return number.IsNullOrEmpty() ? number : number.TrimStart('0');
        }

        public static string AddLeadingZeros(this string number, int length)
        {
            // Right-aligns with spaces and then turns every space into a zero, so "42" at length 5
            // gives "00042"; spaces inside the text also become zeros.
            return number.AlignRightToLength(length).Replace(" ", "0");
        }

        public static string AlignRightToLength(this string text, int length)
        {
            // A composite format width pads on the left, so "ab" at 4 gives "  ab"; longer text is
            // not cut.
            return string.Format("{0," + Convert.ToString(length) + "}", text);
        }

        public static string AlignLeftToLength(this string text, int length)
        {
            // A negative width pads on the right instead, so "ab" at 4 gives "ab  ".
            return string.Format("{0,-" + Convert.ToString(length) + "}", text);
        }

        public static string AlignToCenter(this string text, int length)
        {
            var totalPadding = length - text.Length;
            // Any odd space goes to the right: "ab" at 5 has 3 spaces of padding, split as 1 on
            // the left (floor) and 2 on the right (ceiling), giving " ab  ".
            return totalPadding <= 0
                ? text
                : string.Format("{0}{1}{2}", new string(' ', (int)Math.Floor((double)totalPadding / 2)), text,
                    new string(' ', (int)Math.Ceiling((double)totalPadding / 2)));
        }

        public static string PadLeftAndRight(this string text, int desiredTotalLength)
        {
            // Unlike AlignToCenter, null or empty input gives an empty string rather than a padded
            // one.
            if (string.IsNullOrEmpty(text))
            {
                return string.Empty;
            }

            var innerPaddingCharactersAmount = desiredTotalLength - text.Length;

            if (innerPaddingCharactersAmount <= 0)
            {
                return text;
            }

            // Integer division puts the smaller half on the left; the right side gets one extra
            // space when IsOdd holds for the padding.
            var leftPaddingCharactersAmount = innerPaddingCharactersAmount / 2;
            var rightPaddingCharactersAmount = leftPaddingCharactersAmount;

            if (innerPaddingCharactersAmount.IsOdd())
            {
                rightPaddingCharactersAmount++;
            }

            return new string(' ', leftPaddingCharactersAmount) + text + new string(' ', rightPaddingCharactersAmount);
        }

        public static int IntValue(this string value)
        {
            var regex = new Regex("[^0-9]+", RegexOptions.Compiled);
            // Any non-digit character, including a minus sign, is removed before converting, so
            // "a1b2" gives 12 and "-5" gives 5. Text with no digits at all throws a
            // FormatException, and values beyond the int range throw an OverflowException.
            return regex.IsMatch(value)
                ? Convert.ToInt32(Regex.Replace(value, "[^0-9]+", ""))
                : int.Parse(value);

        }

        /// <summary>
        /// Upper-cases first and then keeps only ASCII letters and digits, so "Ab-1 ç" gives "AB1".
        /// </summary>
        public static string ToSearchString(this string value)
        {
            var result = "";
            value = value.ToUpper();
            for (var i = 0; i <= value.Length - 1; i++)
            {
                var letter = value[i];
                if (letter.IsLetterOrNumber())
                {
                    result = result + letter;
                }
            }

            return result;
        }

        public static string EscapeSingleQuotes(this string value)
        {
            if (value.IsNullOrWhiteSpace())
            {
                return value;
            }

            // Each apostrophe becomes two; null or whitespace-only input is returned unchanged.
            return value.Replace("'", "''");
        }

        public static string EscapeDoubleQuotes(this string value)
        {
            if (value.IsNullOrWhiteSpace())
            {
                return value;
            }

            return value.Replace("\"", "\"\"");
        }

        /// <summary>
        /// Null or empty input is returned as it is. Each listed character is replaced in turn, so
        /// "a;b" with ';' and a space as the replacement gives "a b".
        /// </summary>
        public static string ToCsvExportableString(this string s, IEnumerable<char> charactersToBeReplaced, char replacement)
        {
            if (s.IsNullOrEmpty())
            {
                return s;
            }

            // The replacement may not be among the characters to replace.
            if (charactersToBeReplaced.Contains(replacement))
            {
                throw new InvalidOperationException(
                    $"The replacement characters {String.Join(",", charactersToBeReplaced)} contain the replacement '{replacement}'");
            }

            foreach (var char2Replace in charactersToBeReplaced)
            {
                s = s.Replace(char2Replace, replacement);
            }

            return s;
        }

        /// <summary>
        /// Only ASCII digits and letters count, so accented letters give false.
        /// </summary>
        public static bool IsLetterOrNumber(this char value)
        {
            if (value >= '0' && value <= '9')
            {
                return true;
            }

            return value.IsLetter();
        }

        public static bool IsNumber(this char value)
        {
            if (value >= '0' && value <= '9')
            {
                return true;
            }

            return false;
        }

        public static bool IsNumber(this string text)
        {
            // Uses current-culture double parsing, so decimals, signs and exponents such as "1e3"
            // also count as numbers.
            return double.TryParse(text, out _);
        }

        public static bool IsLetter(this char value)
        {
            if (value >= 'a' && value <= 'z')
            {
                return true;
            }

            if (value >= 'A' && value <= 'Z')
            {
                return true;
            }

            return false;
        }

        public static bool StartsWithNumber(this string text)
        {
            if (text.IsNullOrEmpty())
            {
                return false;
            }

            // Only the first character decides, and it must be an ASCII digit.
            return text.First().IsNumber();
        }

        public static uint ParseBinary(this string input)
        {
            // Only zeros and ones are allowed, so "1010" gives 10; more than 32 significant digits
            // overflow in the conversion.
            if (!Regex.IsMatch(input, "^[01]+$"))
            {
                throw new ArgumentException($"The string '{input}' does not represent a binary number");
            }
            return Convert.ToUInt32(input, 2);
        }

        public static IEnumerable<int> SplitToIntegers(this string input, char separator)
        {
            // Null or whitespace-only input gives an empty list.
            if (input.IsNullOrWhiteSpace())
            {
                return new List<int>();
            }
            var result = new List<int>();
            var stringIntegers = input.Split(separator).ToList();
            foreach (var item in stringIntegers)
            {
                try
                {
                    // An empty element, as in "1,,2", fails here, and every failure is rethrown
                    // with the item named in the message.
                    var intValue = Convert.ToInt32(item);
                    result.Add(intValue);
                }
                catch (Exception)
                {
                    throw new InvalidOperationException($"Value of {item} could not be converted to integer");
                }

            }
            return result;
        }

        /// <summary>
        /// Not an extension method. Only full chunks are taken and a shorter remainder is dropped,
        /// so "abcdefg" split by 3 gives "abc" and "def".
        /// </summary>
        public static IEnumerable<string> SplitString(string inputString, int numberOfCharacters)
        {
            var result = new List<string>();
            for (var i = 0; i + numberOfCharacters <= inputString.Length; i += numberOfCharacters)
            {
                result.Add(inputString.Substring(i, numberOfCharacters));
            }
            return result;
        }

        public static string SafeTrim(this string text)
        {
            if (text.IsNullOrEmpty())
            {
                // Null is returned as null rather than as an empty string.
                return text;
            }

            return text.Trim();
        }

        public static string StripSpaces(this string input)
        {
            // An empty separator array splits on every whitespace character, so runs of tabs,
            // newlines and spaces collapse to single spaces and the ends are trimmed: "  a\t\tb "
            // gives "a b".
            return string.Join(" ", input.Split(new char[0], StringSplitOptions.RemoveEmptyEntries));
        }

        public static bool MultiContains(this string str, params string[] values)
        {
            // Returns true on the first value found; no values at all gives false.
            foreach (var value in values)
            {
                if (str.Contains(value))
                {
                    return true;
                }
            }

            return false;
        }

        /// <summary>
        /// Remove diacritical marks
        /// </summary>
        public static string RemoveDiacritics(this string input)
        {
            if (input.IsNullOrEmpty())
            {
                return input;
            }

            var builder = new StringBuilder();
            // FormD splits a letter such as "é" into "e" plus a combining accent; the accent is a
            // non-spacing mark and is dropped, and FormC then recomposes the rest, so "Café" gives
            // "Cafe".
            var normalized = input.Normalize(NormalizationForm.FormD);

            foreach (var c in normalized)
            {
                var uc = CharUnicodeInfo.GetUnicodeCategory(c);
                if (uc != UnicodeCategory.NonSpacingMark)
                {
                    builder.Append(c);
                }
            }

            return builder.ToString().Normalize(NormalizationForm.FormC);
        }

        /// <summary>
        /// Append a blank after the content of the text. If the text itself is empty or consists only of blanks, an empty string is returned
        /// </summary>
        public static string AddSpaceIfNotEmpty(this string text)
        {
            // "  ab " gives "ab ", and whitespace-only text gives an empty string.
            var result = text.Trim();

            return result.IsNullOrWhiteSpace() ? string.Empty : $"{result} ";
        }

        /// <summary>
        /// Nested string.Format functions will cause an escaped underscore to be displayed as a single underscore. This method fixes this issue.
        /// </summary>
        public static string FixUnderscore(this string text)
        {
            if (text.IsNullOrEmpty())
                return text;
            // Every underscore is doubled, so "a_b" gives "a__b".
            return text.Replace("_", "__");
        }

        public static string ToEnumerationText<T>(this IEnumerable<T> items, string separator = ",")
        {
            // Each item is joined through its ToString, and an empty sequence gives an empty
            // string.
            return string.Join(separator, items);
        }

        /// <summary>
        /// Not an extension method; it returns true only when Guid.TryParse accepts the value.
        /// </summary>
        public static bool IsValidGuid(string value)
        {
            return Guid.TryParse(value, out _);
        }

        public static string EmbedInDoubleQuotes(this string text)
        {
            // Inner quotes are doubled before the text is wrapped, so a"b becomes "a""b"; null or
            // empty text is returned as is.
            return string.IsNullOrEmpty(text) ? text : $@"""{text.DoubleDoubleQuotes()}""";
        }

        public static string DoubleDoubleQuotes(this string input)
        {
            // Null input gives null through the null-conditional operator.
            return input?.Replace("\"", "\"\"");
        }

        public static string DoubleSingleQuotes(this string input)
        {
            return input?.Replace("'", "''");
        }
        
    }
}
