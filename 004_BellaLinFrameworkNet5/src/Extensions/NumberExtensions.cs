/*
 * Numeric helpers for a range of tasks: truncating and rounding decimals and doubles, testing
 * parity and multiples, and mapping 1–26 to letters and back. They also convert between nullable
 * values, plain values and sentinels, divide with a fallback for a zero divisor, read hex strings,
 * and pack and unpack BCD bytes. The double rounding methods share one lazily cached tolerance of
 * 10^-7 through FloatingPointCutOffValue. Conversion.Int (floor), Conversion.Fix (truncate toward
 * zero) and Strings.Asc/Chr come from Microsoft.VisualBasic.
 */
using System;
using System.Linq;
using System.Runtime.CompilerServices;
using Microsoft.VisualBasic;

namespace BellaLin.Framework.Net5.Extensions
{
    public static class NumberExtensions
    {
        #region Float Point
        public const int TruncateDecimalPlaces = 20;
        public static decimal TruncateFloat(this decimal value, int decimalPlaces = TruncateDecimalPlaces)
        {
            // The integer part is split off, the fraction is scaled by 10^decimalPlaces and
            // truncated, then scaled back. Example: 3.14159 with 2 places gives 14.159 → 14 →
            // 0.14, so 3.14, and -3.149 gives -3.14. Both round toward zero.
            var integerPart = Math.Truncate(value);
            var fraction = value - integerPart;
            // When decimalPlaces is above 28, 10^decimalPlaces exceeds the decimal range and
            // Convert.ToDecimal throws OverflowException.
            decimal exponent = Convert.ToDecimal((Math.Pow(10, decimalPlaces)));
            decimal multiple = Math.Truncate(fraction * exponent) / exponent;
            return integerPart + multiple;
        }
        public static decimal? TruncateFloat(this decimal? value, int decimalPlaces = TruncateDecimalPlaces)
        {
            if (value.HasValue)
            {
                return value.Value.TruncateFloat(decimalPlaces);
            }
            return null;
        }
        public static decimal ToPercentage(this decimal value, int decimalPlaces = 0, MidpointRounding rounding = MidpointRounding.AwayFromZero)
        {
            // Example: 0.1234 with 1 place gives 12.3, and 0.125 with 0 places gives 12.5, which
            // rounds to 13.
            return Math.Round(value * 100, decimalPlaces, rounding);
        }
        public static bool IsMultipleOf(this int value, int multiple)
        {
            // A zero multiple is handled first to avoid DivideByZeroException, so only 0 counts as
            // a multiple of 0.
            if (multiple == 0)
            {
                return value == 0;
            }
            return (value % multiple == 0);
        }
        public static bool IsMultipleOfTen(this int value)
        {
            return value.IsMultipleOf(10);
        }
        public static bool IsEven(this short number)
        {
            return (number % 2 == 0);
        }
        public static bool IsOdd(this short number)
        {
            return !IsEven(number);
        }
        public static bool IsEven(this int number)
        {
            return (number % 2 == 0);
        }
        public static bool IsOdd(this int number)
        {
            // % keeps the sign of the dividend, so -3 % 2 is -1. Defining odd as "not even" still
            // gives the right answer for negatives.
            return !IsEven(number);
        }
        public static bool IsEven(this long number)
        {
            return (number % 2) == 0;
        }
        public static bool IsOdd(this long number)
        {
            return !IsEven(number);
        }
        public static char ToUpperCaseAscii(this long number)
        {
            // Convert.ToInt32 throws OverflowException when number is outside the int range.
            return Convert.ToInt32(number).ToUpperCaseAscii();
        }
        public static char ToUpperCaseAscii(this int number)
        {
            // 0 maps to a space, 1–26 map to 'A'–'Z' (3 gives 'C'), and anything else maps to '?'.
            if (number == 0)
            {
                return ' ';
            }
            else if (number >= 1 && number <= 26)
            {
                return Strings.Chr(Strings.Asc("A") + number - 1);
            }
            else
            {
                return '?';
            }
        }
        public static Version ToVersion(this int number)
        {
            // The number is written as uppercase hex and padded to an even length, and each byte
            // becomes one version component. Example: 258 is "102", padded to "0102", giving bytes
            // [1, 2] and Version 1.2. A single byte b gives 0.b.
            var str = number.ToString("X");
            if (str.Length.IsOdd())
            {
                str = "0" + str;
            }
            var bytes = str.ToByteArray();
            if (bytes.Length == 1)
            {
                return new Version(0, bytes[0]);
            }
            else if (bytes.Length == 2)
            {
                return new Version(bytes[0], bytes[1]);
            }
            else if (bytes.Length == 3)
            {
                return new Version(bytes[0], bytes[1], bytes[2]);
            }
            else if (bytes.Length == 4)
            {
                return new Version(bytes[0], bytes[1], bytes[2], bytes[3]);
            }
            else
            {
                return new Version();
            }
        }
        public static byte[] ToByteArray(this string hexString)
        {
            // Each pair of hex digits becomes one byte, with an odd length rejected. byte.Parse
            // throws FormatException on a non-hex character. An empty string gives an empty array.
            if (hexString.Length % 2 != 0)
            {
                throw new ArgumentException(string.Format(System.Globalization.CultureInfo.InvariantCulture, "The binary key cannot have an odd number of digits: {0}", hexString));
            }
            var returnBytes = new byte[hexString.Length / 2];
            for (int i = 0; i < returnBytes.Length; i++)
            {
                var substring = hexString.Substring(i * 2, 2);
                returnBytes[i] = byte.Parse(substring, System.Globalization.NumberStyles.HexNumber, System.Globalization.CultureInfo.InvariantCulture);
            }
            return returnBytes;
        }
        public static char ToLowerCaseAscii(this int number)
        {
            if (number == 0)
            {
                return ' ';
            }
            else if (number >= 1 && number <= 26)
            {
                return Strings.Chr(Strings.Asc("a") + number - 1);
            }
            else
            {
                return '?';
            }
        }
        public static char ToLowerCaseAscii(this byte number)
        {
            return ToLowerCaseAscii((int)number);
        }
        public static int ToAsciiNumber(this char ch)
        {
            // The inverse of the letter mapping: 'c' is upper-cased to 'C', giving 67 - 65 + 1 =
            // 3. Characters that are not letters fall outside 1–26, so a space gives -32.
            return Strings.Asc(ch.ToString().ToUpper()) - Strings.Asc("A") + 1;
        }
        public static int ToAsciiNumber(this string s)
        {
            if (s.Length != 1)
            {
                throw new ArgumentException("Please provide a string of exactly one character");
            }
            return ToAsciiNumber(s[0]);
        }

        private const int FloatingPointCutoff = 7;
        /// <summary>
        /// Computed on first read and then cached, and used as a tolerance by the double versions
        /// of RoundTowards and RoundToMultipleOfTenNearestToZero.
        /// </summary>
        private static double? _floatingPointCutOffValue;
        public static double FloatingPointCutOffValue
        {
            get
            {
                if (!_floatingPointCutOffValue.HasValue)
                {
                    _floatingPointCutOffValue = Math.Pow(10, -FloatingPointCutoff);
                }
                return _floatingPointCutOffValue.Value;
            }
        }
        public static double RoundAwayFromZero(this double value, int digitsBehindComma)
        {
            // Halves move away from zero: 2.5 gives 3 and -2.5 gives -3.
            return Math.Round(value, digitsBehindComma, MidpointRounding.AwayFromZero);
        }
        public static decimal RoundAwayFromZero(this decimal value, int digitsBehindComma)
        {
            return Math.Round(value, digitsBehindComma, MidpointRounding.AwayFromZero);
        }
        public static double RoundAwayFromZero(this double? value, int digitsBehindComma)
        {
            if (value is null)
            {
                // A null input throws rather than mapping to a default.
                throw new ArgumentNullException(nameof(value));
            }
            return Convert.ToDouble(value).RoundAwayFromZero(digitsBehindComma);
        }
        public static decimal RoundAwayFromZero(this decimal? value, int digitsBehindComma)
        {
            if (value is null)
            {
                throw new ArgumentNullException(nameof(value));
            }
            return Convert.ToDecimal(value).RoundAwayFromZero(digitsBehindComma);
        }
        public static double RoundTowards(this double value, double toWards, int digitsBehindComma)
        {
            double MaxDivider = Math.Pow(10, digitsBehindComma);
            bool towardsLower = toWards < value;
            value *= MaxDivider;

            // Rounds to the nearest value, and a tie goes in the direction of toWards. Example:
            // 2.25 toward 0 with 1 digit scales to 22.5, and Ceiling(22.5 - 0.5 - 1e-7) gives 22,
            // so 2.2. Toward 10, Floor(22.5 + 0.5 + 1e-7) gives 23, so 2.3. The 1e-7 lets a scaled
            // value slightly off .5 still count as a tie. When toWards equals value, ties go
            // upward.
            value = towardsLower ? Math.Ceiling(value - 0.5 - FloatingPointCutOffValue) : Math.Floor(value + 0.5 + FloatingPointCutOffValue);

            return value / MaxDivider;
        }
        public static decimal RoundTowards(this decimal value, decimal toWards, int digitsBehindComma)
        {
            decimal MaxDivider = (decimal)Math.Pow(10, digitsBehindComma);
            bool towardsLower = toWards < value;
            value *= MaxDivider;

            // Decimal arithmetic is exact here, so ties are resolved with no tolerance: 2.25
            // toward 0 gives Ceiling(22.0) = 22, so 2.2.
            value = towardsLower ? Math.Ceiling(value - 0.5M) : Math.Floor(value + 0.5M);

            return decimal.Divide(value, MaxDivider);
        }
        public static double RoundTowards(this double? value, double towards, int digitsBehindComma)
        {
            if (value is null)
            {
                throw new ArgumentNullException(nameof(value));
            }
            return Convert.ToDouble(value).RoundTowards(towards, digitsBehindComma);
        }
        public static decimal RoundTowards(this decimal? value, decimal towards, int digitsBehindComma)
        {
            if (value is null)
            {
                throw new ArgumentNullException(nameof(value));
            }
            return Convert.ToDecimal(value).RoundTowards(towards, digitsBehindComma);
        }
        public static int RoundToMultipleOfTenNearestToZero(this double number)
        {
            if (number > 0)
            {
                // Values are measured in tens, and an exact half goes toward zero. Example: 25
                // gives 2.5 - 2 = 0.5, which is not above the threshold, so 20. 26 gives 0.6, so
                // Ceiling gives 30. The threshold adds 1e-8 in tens, so a fraction barely above .5
                // still counts as a half.
                if (((number / 10) - Conversion.Int(number / 10)) > (0.5 + FloatingPointCutOffValue / 10))
                {
                    return (int)Math.Ceiling(number / 10) * 10;
                }
                else
                {
                    return (int)(Conversion.Int(number / 10)) * 10;
                }

            }
            else
            {
                // For zero or negative values, Fix truncates toward zero. Example: -25 gives -2.5
                // - (-2) = -0.5, which is not below the threshold, so -20. -26 gives -0.6, so Int
                // gives -3 and the result is -30.
                if (((number / 10) - Conversion.Fix(number / 10)) < (-0.5 - FloatingPointCutOffValue / 10))
                {
                    return ((int)(Conversion.Int(number / 10)) * 10);
                }
                else
                {
                    return (int)Conversion.Fix(number / 10) * 10;
                }
            }
        }
        public static int RoundToMultipleOfTenNearestToZero(this decimal number)
        {
            var numberInTens = decimal.Divide(number, new decimal(10));
            if (number > decimal.Zero)
            {
                // Same rule in exact decimal with no tolerance: 25 gives 20 and 26 gives 30.
                if ((numberInTens - Conversion.Int(numberInTens)) > (new decimal(0.5d)))
                {
                    return (int)Math.Ceiling(numberInTens) * 10;
                }
                else
                {
                    return (int)(Conversion.Int(numberInTens)) * 10;
                }

            }
            else
            {
                if ((numberInTens - Conversion.Fix(numberInTens)) < (new decimal(-0.5d)))
                {
                    return ((int)(Conversion.Int(numberInTens)) * 10);
                }
                else
                {
                    return (int)(Conversion.Fix(numberInTens)) * 10;
                }
            }
        }
        public static int RoundToMultipleOfTenFarthestFromZero(this double number)
        {
            // Halves go away from zero: 25 gives 30, -25 gives -30, and 24 gives 20.
            return (int)Math.Round(number / 10, 0, MidpointRounding.AwayFromZero) * 10;
        }
        public static int RoundToMultipleOfTenFarthestFromZero(this decimal number)
        {
            return (int)Math.Round(decimal.Divide(number, new decimal(10)), 0, MidpointRounding.AwayFromZero) * 10;
        }
        public static int RoundToMultipleOfTenFarthestFromZero(this int number)
        {
            // Dividing by 10d keeps the fraction that integer division would drop, so 25 gives 2.5
            // and then 30.
            return (int)Math.Round(number / 10d, 0, MidpointRounding.AwayFromZero) * 10;
        }
        public static int RoundUpward(this double number)
        {
            // For a positive number this is the ceiling: 2.3 gives Int(-2.3) = -3 and then 3,
            // while 2.0 stays 2.
            return (int)(Math.Abs(Conversion.Int(-number)));
        }
        public static int RoundUpward(this decimal number)
        {
            return (int)(Math.Abs(Conversion.Int(-number)));
        }
        public static int RoundToEven(this double number)
        {
            // Takes the ceiling, then steps down one when it is odd. Example: 3.2 gives 4, 4.5
            // gives 5 and then 4, and -1.5 gives -1 and then -2.
            var roundedNumber = (int)Math.Ceiling(number);
            if (roundedNumber.IsEven())
            {
                return roundedNumber;
            }
            return roundedNumber - 1;
        }
        public static int RoundToEven(this decimal number)
        {
            var roundedNumber = (int)Math.Ceiling(number);
            if (roundedNumber.IsEven())
            {
                return roundedNumber;
            }
            return roundedNumber - 1;
        }
        public static int Median(this int number)
        {
            // Example: 5 gives Fix(3.0) = 3, and 4 gives Fix(2.5) = 2.
            return (int)Conversion.Fix((number + 1) / 2d);
        }
        public static int ToInt(this bool value)
        {
            return value ? 1 : 0;
        }
        public static int? ToInt(this bool? value)
        {
            if (value is null)
            {
                return null;
            }
            return value.Value ? 1 : 0;
        }
        public static int? ToNullable(this int value, int nullValue = 0)
        {
            // The sentinel value, 0 by default, becomes null, and any other value passes through.
            if (value == nullValue)
            {
                return null;
            }
            return value;
        }
        [System.Diagnostics.DebuggerStepThrough()]
        public static int ToInteger(this int? value, int nullConversion = 0)
        {
            return value ?? nullConversion;
        }
        public static int ToInteger(this long? value)
        {
            // A null value gives 0.
            return (int?)value ?? 0;
        }
        public static uint ToInteger(this uint? value, uint nullValue = 0)
        {
            return value ?? nullValue;
        }
        public static short ToShort(this short? value)
        {
            return value ?? 0;
        }
        public static long? ToNullable(this long value, long nullValue = 0)
        {
            if (value == nullValue)
            {
                return null;
            }
            return value;
        }
        public static long ToLong(this long? value, long nullValue = 0)
        {
            return value ?? nullValue;
        }
        public static decimal? ToNullable(this decimal value)
        {
            if (value == decimal.Zero)
            {
                return null;
            }
            return value;
        }
        public static decimal ToDecimal(this decimal? value)
        {
            return value ?? 0;
        }
        public static int ToTop(this int numberOfScores)
        {
            if (numberOfScores < 1)
            {
                return 0;
            }
            // Example: 3 scores give a top of 4, and anything below 1 gives 0.
            return 2 * (numberOfScores - 1);
        }
        public static int ToTop(this int? numberOfScores)
        {
            if (numberOfScores == null)
            {
                return 0;
            }
            return numberOfScores.Value.ToTop();
        }
        public static int ToNumberOfScores(this int top)
        {
            // The inverse of ToTop: 4 gives 3, and because the cast truncates, 5 also gives 3.
            return (int)(top / 2d) + 1;
        }
        public static string ToSignedString(this int number)
        {
            // A positive number gets a "+" prefix, while zero and negative numbers keep their
            // plain form (0 gives "0" and -4 gives "-4").
            if (number > 0)
            {
                return "+" + Convert.ToString(number);
            }
            else
            {
                return Convert.ToString(number);
            }
        }
        public static string ToSignedString(this int? number, string replaceZero = "0")
        {
            if (!number.HasValue)
            {
                return string.Empty;
            }
            // Null gives an empty string, and zero gives replaceZero in place of a sign.
            if (number > 0)
            {
                return "+" + Convert.ToString(number);
            }
            else if (number == 0)
            {
                return replaceZero;
            }
            else
            {
                return Convert.ToString(number);
            }
        }
        public static bool IsNullOrZero(this int? value)
        {
            if (!value.HasValue)
            {
                return true;
            }
            return (value == 0);
        }
        public static bool IsNullOrZero(this long? value)
        {
            if (!value.HasValue)
            {
                return true;
            }
            return (value == 0L);
        }
        public static bool IsNullOrZero(this decimal? value)
        {
            if (!value.HasValue)
            {
                return true;
            }
            return (value == decimal.Zero);
        }
        public static bool IsNullOrZero(this double? value)
        {
            if (!value.HasValue)
            {
                return true;
            }
            return (value == 0d);
        }
        public static string AllignNumberRightToLength(this decimal number, int length, int decimals = 0)
        {
            var text = Convert.ToString(number);
            if (decimals > 0)
            {
                // When decimals is set, the text is left-aligned to the integer digits (sign
                // included) plus the separator plus decimals. Example: 12.5 with decimals 2 gives
                // width 2 + 2 + 1 = 5. The result is then right-aligned to length.
                text = text.AlignLeftToLength(Convert.ToString(number.TruncateFloat(0)).Length + decimals + 1);
            }
            text = text.AlignRightToLength(length);
            return text;
        }
        public static decimal SafeDivideBy(this decimal number, decimal divideBy, decimal returnIfZero = 0)
        {
            // A zero divisor returns returnIfZero rather than throwing DivideByZeroException.
            if (divideBy == decimal.Zero)
            {
                return returnIfZero;
            }
            return decimal.Divide(number, divideBy);
        }
        public static decimal SafeDivideBy(this int number, decimal divideBy, decimal returnIfZero = 0)
        {
            if (divideBy == decimal.Zero)
            {
                return returnIfZero;
            }
            return decimal.Divide(number, divideBy);
        }
        public static decimal SafeDivideBy(this long number, decimal divideBy, decimal returnIfZero = 0)
        {
            if (divideBy == decimal.Zero)
            {
                return returnIfZero;
            }
            return decimal.Divide(number, divideBy);
        }
        public static decimal SafeDivideBy(this double number, decimal divideBy, decimal returnIfZero = 0)
        {
            if (divideBy == decimal.Zero)
            {
                return returnIfZero;
            }
            // Convert.ToDecimal throws OverflowException for NaN, infinity, or a double outside
            // the decimal range.
            return decimal.Divide(Convert.ToDecimal(number), divideBy);
        }
        public static decimal? SafeDivideBy(this decimal? number, decimal? divideBy, decimal? returnIfZero = 0)
        {
            // Null is checked before zero, so a null divisor gives null, not returnIfZero.
            if (!number.HasValue || !divideBy.HasValue)
            {
                return null;
            }
            if (divideBy == decimal.Zero)
            {
                return returnIfZero;
            }
            return decimal.Divide(number.Value, divideBy.Value);
        }
        public static bool ToBoolean(this bool? value, bool nullValue = false)
        {
            return value ?? nullValue;
        }
        public static bool ToBoolean(this int value)
        {
            return value != 0;
        }
        public static bool? ToBoolean(this int? value)
        {
            if (!value.HasValue)
            {
                return null;
            }
            return value != 0;
        }
        public static int RoundUpToEven(this int number)
        {
            // An odd number moves away from zero to the next even number: 3 gives 4 and -3 gives
            // -4, because -3 % 2 is -1.
            if (number % 2 == 1)
            {
                return number + 1;
            }
            else if (number % 2 == -1)
            {
                return number - 1;
            }
            return number;
        }
        public static int RoundUpToFourfold(this int number)
        {
            if (number % 4 == 0)
            {
                return number;
            }
            // Example: 5 gives 5 + 4 - 1 = 8, while 4 stays 4.
            return number + 4 - (number % 4);
        }
        public static byte[] ToBCD(this long number, byte adjustWith = 0)
        {
            var retVal = new System.Collections.Generic.List<byte>();
            // Expects a non-negative number: byte.Parse cannot parse a '-' sign as a digit and
            // throws. An odd digit count gets a leading zero, so 123 is handled as "0123".
            var digits = number.ToString();
            if (digits.Length.IsOdd())
            {
                digits = "0" + digits;
            }
            for (int i = digits.Length - 2; i >= 0; i -= 2)
            {
                byte firstPart = adjustWith;
                var part = digits.Substring(i, 2);
                firstPart += byte.Parse(part[0].ToString());
                // Within each byte, the pair's first digit plus adjustWith is the low nibble and
                // the second digit plus adjustWith is the high nibble. Example: 1234 gives 0x43
                // for "34" and 0x21 for "12".
                firstPart += (byte)((byte.Parse(part[1].ToString()) + adjustWith) << 4);
                retVal.Add(firstPart);
            }
            // The pairs were collected from the last digits first, so reversing puts the most
            // significant pair first: 1234 gives [0x21, 0x43].
            retVal.Reverse();
            return retVal.ToArray();
        }
        public static long FromBcdToInt(this System.Collections.Generic.IEnumerable<byte> bcd, int adjustWith = 0)
        {
            long retVal = 0;
            foreach (byte b in bcd)
            {
                // Reads the layout ToBCD writes, with the low nibble as the tens digit and the
                // high nibble as the ones digit. Example: [0x21, 0x43] gives 12 and then 1234. It
                // round-trips when adjustWith is the negative of the encoding value and each digit
                // plus that value stays within 0–15.
                var lsn = (b & 0b1111) + adjustWith;
                var msn = (b >> 4) + adjustWith;
                // A high nibble that is negative after adjustment adds only the low nibble's
                // single digit.
                if (msn >= 0)
                {
                    retVal *= 100;
                    retVal += 10 * lsn;
                    retVal += msn;
                }
                else
                {
                    retVal *= 10;
                    retVal += lsn;
                }
            }
            return retVal;
        }
        #endregion
    }
}
