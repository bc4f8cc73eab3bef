using System;
using System.Collections.Generic;
using System.Linq;

namespace BellaLin.Framework.Net5.Extensions
{
    /// <summary>
    /// Reads range texts such as "1-3,5" (the reverse of ConstructRangeDescription).
    /// </summary>
    public static class RangeTextExtensions
    {
        /// <summary>
        /// The distinct numbers that the valid parts of the text name; parts outside [min, max] or not
        /// numbers give none.
        /// </summary>
        public static IEnumerable<int> ParseToDistinctValues(this string text, int min, int max)
        {
            return SplitRanges(text)
                .Where(part => part.valid && part.from >= min && part.to <= max)
                .SelectMany(part => Enumerable.Range(part.from, part.to - part.from + 1))
                .Distinct();
        }

        /// <summary>
        /// The parts of the text (trimmed) that are no number or range, or reach outside [min, max].
        /// </summary>
        public static IEnumerable<string> ExtractInvalidRanges(this string text, int min, int max)
        {
            return SplitRanges(text)
                .Where(part => !part.valid || part.from < min || part.to > max)
                .Select(part => part.text);
        }

        private static IEnumerable<(string text, bool valid, int from, int to)> SplitRanges(string text)
        {
            foreach (var part in (text ?? "").Split(',', StringSplitOptions.RemoveEmptyEntries | StringSplitOptions.TrimEntries))
            {
                var ends = part.Split('-', StringSplitOptions.TrimEntries);
                if (ends.Length <= 2 && int.TryParse(ends[0], out var from) && int.TryParse(ends[^1], out var to))
                {
                    yield return (part, true, Math.Min(from, to), Math.Max(from, to));
                }
                else
                {
                    yield return (part, false, 0, 0);
                }
            }
        }
    }
}
