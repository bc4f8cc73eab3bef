/*
 * SubArray copies length items starting at index into a new array; B converts an int to a byte,
 * throwing OverflowException outside 0 to 255.
 */
using System;

namespace BM3Infrastructure.Extensions;

public static class ByteExtensions
{
    public static T[] SubArray<T>(this T[] data, int index, int length)
    {
        T[] result = new T[length];
        Array.Copy(data, index, result, 0, length);
        return result;
    }

    public static byte B(this int value) => Convert.ToByte(value);
}
