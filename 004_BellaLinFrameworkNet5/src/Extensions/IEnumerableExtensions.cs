/*
 * Checks whether a collection of integers forms one unbroken range, with duplicates ignored, and
 * filters null items out of a sequence.
 */
using System.Collections.Generic;
using System.Linq;

namespace BellaLin.Framework.Net5.Extensions
{
    public static class IEnumerableExtensions
    {
        public static bool IsConsecutiveFrom1(this IEnumerable<int> numbers)
        {
            // Min throws InvalidOperationException on an empty sequence. Example: {1, 2, 2, 3} has
            // 3 distinct values for the range 1–3, so the result is true.
            var min = numbers.Min();
            if (min != 1)
            {
                return false;
            }
            var max = numbers.Max();
            return numbers.ToHashSet().Count == (max - min + 1);
        }

        public static bool IsConsecutive(this IEnumerable<int> numbers)
        {
            var set = numbers.ToHashSet();
            if (!set.Any())
            {
                // An empty sequence counts as consecutive.
                return true;
            }
            return set.Count == (set.Max() - set.Min() + 1);
        }

        public static IEnumerable<T> ThatAreNotNothing<T>(this IEnumerable<T> items) => items.Where(item => item != null);
    }
}
