using System;
using BellaLin.Framework.Net5.Extensions;

namespace BellaLin.Bridge.Net5.Extensions
{
    /// <summary>
    /// Converts section numbers to letters and back, where AA is section 27 and AAA section 53.
    /// </summary>
    public static class SectionExtensions
    {
        /// <summary>
        /// Converts a string of upper case letters to an integer.
        /// A->1, B->2, ..., AA->27, BB->28 etc.
        /// </summary>
        /// <param name="sectionLetters">string of Alphabetic characters A-Z [a-z]* (case insensitive)</param>
        public static int ConvertToSectionNumber(this string sectionLetters)
        {
            // Null or empty text gives -1 and not an exception.
            if (sectionLetters.IsNullOrEmpty())
            {
                return -1;
            }

            // Only handle 1,2 or three character representations, no need for any other
            switch (sectionLetters.Length)
            {
                case 1: return sectionLetters[0].ToAsciiNumber();
                // Only the first letter is read, so "AB" gives the same number as "AA".
                case 2: return 26 + sectionLetters[0].ToAsciiNumber();
                case 3: return 52 + sectionLetters[0].ToAsciiNumber();
                default: throw new ArgumentOutOfRangeException("sectionLetters", "Section letters must be in the ranges: [A-Z],[AA-ZZ] or [AAA-ZZZ]");
            }
        }

        /// <summary>
        /// Converts 1->A, 2 -> B, 27 -> AA, 28 -> BB, 53 -> AAA, 54->BBB
        /// etc.
        /// </summary>
        public static string ConvertToSectionLetters(this int sectionNumber)
        {
            // Each band of 26 repeats one letter: 28 gives 28 - 26 = 2, which is "BB".
            if (sectionNumber > 0 && sectionNumber <= 26)
            {
                return sectionNumber.ToUpperCaseAscii().ToString();
            }
            else if (sectionNumber > 26 && sectionNumber <= 52)
            {
                var singleChar = (sectionNumber - 26).ToUpperCaseAscii().ToString();
                return singleChar + singleChar;
            }
            else if (sectionNumber > 52 && sectionNumber <= 78)
            {
                var singleChar = (sectionNumber - 52).ToUpperCaseAscii().ToString();
                return singleChar + singleChar + singleChar;
            }

            // Anything outside 1 to 78, including zero and negatives, comes back as "ZZZ".
            return "ZZZ";

        }
    }
}
