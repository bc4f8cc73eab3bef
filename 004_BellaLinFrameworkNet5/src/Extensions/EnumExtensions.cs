/*
 * Bit-level helpers for enum and integer flag values, plus enum parsing, listing, and lookup by
 * Category attribute. Most methods work on the integer behind a value: OR sets bits, AND NOT
 * clears them, XOR flips them, and a test checks that every requested bit is present. ExtractBits
 * and PlaceBits read and write a run of consecutive bits inside an int. ExtractBits uses
 * CountSetBits and GetHighestSetBit to find where that run starts. HasSingleValue relies on the
 * int IsOdd from NumberExtensions, and the uint? SetBits relies on its uint? ToInteger to turn
 * null into 0.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Reflection;

namespace BellaLin.Framework.Net5.Extensions
{
    public static class EnumExtensions
    {
        #region  Enum Value 
        /// <summary>
        /// Matching ignores case. Enum.TryParse also accepts numeric strings, including numbers
        /// that no member defines. A null or unmatched string returns null rather than throwing.
        /// </summary>
        public static TEnum? ParseToEnum<TEnum>(this string enumValue) where TEnum : struct
        {
            if (Enum.TryParse<TEnum>(enumValue, true, out var definition))
            {
                return definition;
            }

            return null;
        }
        public static uint ToInteger(this Enum fullEnum)
        {
            // A null reference gives 0. Otherwise Convert.ToUInt32 throws OverflowException when
            // the enum's underlying value is negative.
            if (fullEnum == null)
            {
                return 0;
            }
            else
            {
                return Convert.ToUInt32(fullEnum);
            }
        }

        public static uint SetBits(this Enum fullEnum, uint value)
        {
            return Convert.ToUInt32(fullEnum) | value;
        }

        public static uint SetBits(this uint? enumValue, uint value)
        {
            // This calls the uint? ToInteger in NumberExtensions, so a null enumValue counts as 0
            // and the result is just value.
            return enumValue.ToInteger() | value;
        }

        public static int SetBits(this int value, int bits)
        {
            return value | bits;
        }

        public static byte SetBits(this byte value, int bits)
        {
            return (byte)(value | bits);
        }

        public static int ResetBit(this int fullEnum, int value)
        {
            // Clears every bit of value in fullEnum, for example 0b1111 reset by 0b0101 gives
            // 0b1010.
            return fullEnum & ~value;
        }

        public static int ResetBit(this byte fullEnum, int value)
        {
            // The byte is widened to int, so the result is an int and not a byte.
            return fullEnum & ~value;
        }

        public static TEnum ResetFlag<TEnum>(this TEnum fullEnum, TEnum flag) where TEnum : Enum
        {
            // Both values pass through int, so the enum's values must fit in an int. Example:
            // fullEnum 3 with flag 2 gives 3 & ~2 = 1, which Enum.ToObject turns back into TEnum.
            var bits = (int)Convert.ChangeType(fullEnum, typeof(int)) & ~(int)Convert.ChangeType(flag, typeof(int));
            return (TEnum)Enum.ToObject(typeof(TEnum), bits);
        }

        public static TEnum SetFlag<TEnum>(this TEnum fullEnum, TEnum flag) where TEnum : Enum
        {
            var bits = (int)Convert.ChangeType(fullEnum, typeof(int)) | (int)Convert.ChangeType(flag, typeof(int));
            return (TEnum)Enum.ToObject(typeof(TEnum), bits);
        }

        public static bool HasSetBits(this int value, int bits)
        {
            // True only when every bit of bits is also set in value, so bits 0 is always true.
            // Example: 0b1101 with 0b0101 is true, but with 0b0011 it is false.
            return (value & bits) == bits;
        }

        public static bool HasSetBits(this byte value, int bits)
        {
            return (value & bits) == bits;
        }

        public static bool HasSetBits(this byte value, byte bits)
        {
            return (value & bits) == bits;
        }

        public static bool HasSetBits(this int value, byte bits)
        {
            return (value & bits) == bits;
        }

        public static uint ToggleBits(this Enum fullEnum, uint value)
        {
            // XOR flips each bit named in value, for example 0b0110 ^ 0b0011 = 0b0101.
            return Convert.ToUInt32(fullEnum) ^ value;
        }

        public static TEnum[] GetAllValues<TEnum>()
        {
            // Enum.GetValues returns an array of the enum type itself, so the cast succeeds only
            // when TEnum is that enum. A non-enum TEnum makes GetValues throw ArgumentException.
            return (TEnum[])Enum.GetValues(typeof(TEnum));
        }

        public static List<Enum> GetSetFlags(this Enum input)
        {
            var retVal = new List<Enum>();
            foreach (Enum value in Enum.GetValues(input.GetType()))
            {
                // HasFlag reports a zero member as set for any input, and a combined member as set
                // when all its bits are present. Combined members can therefore appear alongside
                // their parts.
                if (input.HasFlag(value) == true)
                {
                    // Drops members whose value is zero or negative, which keeps a zero member out
                    // of the result.
                    if (Convert.ToInt32(value) > 0)
                    {
                        retVal.Add(value);
                    }
                }
            }
            return retVal;
        }

        #endregion
        #region Flags
        public static T Condense<T>(this IEnumerable<T> flags) where T : struct, IConvertible
        {
            if (!typeof(T).IsEnum)
                throw new InvalidOperationException("This function can only be called on enums.");
            // Only members defined in T are checked, so an entry in flags that matches no defined
            // member adds nothing. Empty flags give 0.
            var result = 0;
            foreach (T flag in Enum.GetValues(typeof(T)))
            {
                if (flags.Contains(flag))
                    result |= flag.ToInt32(null);
            }
            // Enum.Parse accepts the numeric string, so a combination that has no single member
            // name still converts.
            return (T)Enum.Parse(typeof(T), result.ToString());
        }

        public static bool HasSingleValue(this int value)
        {
            // Halves an even value recursively until it reaches 1, so the result is true for 0 and
            // for powers of two. Example: 8 → 4 → 2 → 1 is true, but 6 → 3 is odd and false.
            if (value == 0 | value == 1)
            {
                return true;
            }
            if (value.IsOdd())
            {
                return false;
            }
            return (value / 2).HasSingleValue();
        }

        public static int ExtractBits(this int enumValue, int mask)
        {
            // Example: enumValue 0b1011 with mask 0b1100 gives masked 0b1000, 2 bits, highest bit
            // 3, shift 3 - 2 + 1 = 2, result 0b10 = 2. The true argument makes CountSetBits throw
            // when the mask's ones are not one unbroken run.
            var maskedValue = enumValue & mask;
            var numberOfBits = mask.CountSetBits(true);
            var highestBit = mask.GetHighestSetBit();
            // With a mask that selects no set bits, maskedValue is zero and so is the result.
            return maskedValue >> (highestBit - numberOfBits + 1);
        }

        public static int PlaceBits(this int enumValue, int bits, int length, int position)
        {
            if (position > 31)
            {
                throw new ArgumentOutOfRangeException(string.Format("The position {0} is out of range for a 32 bit integer.", position));
            }
            if (bits > (2L << position))
            {
                throw new ArgumentOutOfRangeException(string.Format("The bits {0} must be smaler than or equal to {1}.", bits, (2L << position)));
            }
            // position is the index of the field's highest bit and length is its width, so the
            // field spans bits position - length + 1 to position. Example: enumValue 0xFF, bits 1,
            // length 2, position 3 gives mask 0b1100, cleared value 0xF3, new bits 0b100, result
            // 0xF7.
            var mask = (0b1 << length) - 1;
            var shiftDistance = position - length + 1;
            mask <<= shiftDistance;
            var newBits = bits << shiftDistance;
            var notMask = ~mask;
            var clearedValue = enumValue & notMask;
            return clearedValue | newBits;
        }

        /// <summary>
        /// Please provide a number that is 32 bits or smaler.
        /// </summary>
        [System.Diagnostics.DebuggerStepThrough()]
        public static int CountSetBits(this int value, bool mustBeConsecutive = false)
        {
            // Bits are read from the least significant end while value stays positive, so a
            // negative value returns 0. A zero after a one marks a hole, and with
            // mustBeConsecutive a later one throws. Zeros below the lowest one are not holes:
            // 0b0110 gives 2, while 0b0101 throws.
            int count = 0;
            bool bitWasOne = false;
            bool hasBeenHole = false;
            while (value > 0)
            {
                if ((value & 1) == 1)
                {
                    if (hasBeenHole && mustBeConsecutive)
                    {
                        throw new ArgumentException(string.Format("The value {0} does not contain solely consecutve ones. Set the mustBeConsecutive parameter to'False' to prevent this exception.", Convert.ToString(value, 2)));
                    }
                    bitWasOne = true;
                    count++;
                }
                else
                {
                    if (bitWasOne)
                    {
                        hasBeenHole = true;
                    }
                }
                value = value >> 1;
            }
            return count;
        }

        /// <summary>
        /// Please provide a number that is 32 bits or smaler.
        /// </summary>
        public static int GetHighestSetBit(this int value)
        {
            // Returns the zero-based index of the highest one, for example 12 (0b1100) gives 3.
            // Both 0 and 1 give 0. A negative value also gives 0, because the loop needs a
            // positive value.
            int count = 0;
            value = value >> 1;
            while (value > 0)
            {
                count++;
                value = value >> 1;
            }
            return count;
        }
        #endregion
        #region ToString
        public static string ToBinaryString(this int number)
        {
            // Convert.ToString with base 2 writes a negative number as its 32-character two's
            // complement form.
            return Convert.ToString(number, 2);
        }
        #endregion
        #region Attribute
        public static IEnumerable<TEnum> GetEnumValues<TEnum>(this string category)
        {
            // Keeps members whose first CategoryAttribute has a Category exactly equal to
            // category, with case mattering. Members without the attribute compare as an empty
            // string. The query is lazy, so the reflection runs again each time the result is
            // enumerated.
            return Enum.GetValues(typeof(TEnum)).OfType<TEnum>()
                            .Select(value => new
                            {
                                value = value,
                                memberInfo = typeof(TEnum).GetMember(value.ToString())
                            })
                            .Select(member => new
                            {
                                member,
                                attributes = member.memberInfo[0].GetCustomAttributes(typeof(CategoryAttribute), false).ToList()
                            })
                            .Select(member => new
                            {
                                member,
                                description = member.attributes.Count > 0 ? ((CategoryAttribute)member.attributes[0]).Category : string.Empty
                            })
                            .Where(item => item.description == category)
                            .Select(item => item.member.member.value);
        }
        #endregion
    }
}
