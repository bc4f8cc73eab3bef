/*
 * Clamp only reports whether value lies in min..max inclusive (5 in 1..5 is true); it changes
 * nothing.
 */
using System;

namespace BM3Infrastructure.Extensions;

public static class InputExtensions
{
	public static bool Clamp<T>(this T value, T min, T max) where T : IComparable<T>
	{
		if (value.CompareTo(min) < 0) return false;
		if (value.CompareTo(max) > 0) return false;
		return true;
	}
}
