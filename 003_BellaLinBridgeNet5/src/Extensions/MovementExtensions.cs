/*
 * Holds helpers over pairs-movement data. One finds a competitor's partner number, two group
 * Seating records into dictionaries keyed by table or by round, and one numbers board groups on
 * the Seating objects themselves. None of the methods depends on another, so they can be called in
 * any order.
 */
using BellaLin.Bridge.Net5.Domain;
using BellaLin.Framework.Net5.Extensions;
using System.Collections.Generic;
using System.Linq;

namespace BellaLin.Bridge.Net5.Extensions
{
    /// <summary>
    /// Convenience extension methods for Pairs movements
    /// </summary>
    public static class MovementExtensions
    {
        /// <summary>
        /// Pairs numbers as 1–2, 3–4 and so on: an odd number maps to the next number and an even
        /// one to the previous, so 3 gives 4 and 4 gives 3.
        /// </summary>
        public static int GetCompetititorNumberTeamMate(this int participantNumber)
        {
            if (participantNumber.IsEven())
            {
                return participantNumber - 1;
            }
            return participantNumber + 1;
        }

        public static Dictionary<int, List<Seating>> GetTableSeatingsDictionary(this IEnumerable<Seating> seatings)
        {
            var result = new Dictionary<int, List<Seating>>();
            // Each distinct Table becomes one key, and its list keeps the input order; the input
            // is scanned again for each table.
            foreach (var tableNumber in seatings.Select(s => s.Table).Distinct())
            {
                result.Add(tableNumber, seatings.Where(s => s.Table == tableNumber).ToList());
            }
            return result;
        }

        public static Dictionary<int, List<Seating>> GetRoundSeatingsDictionary(this IEnumerable<Seating> seatings)
        {
            var result = new Dictionary<int, List<Seating>>();
            // This works the same way as the table grouping, but the key is Round.
            foreach(var roundNumber in seatings.Select(s => s.Round).Distinct())
            {
                result.Add(roundNumber, seatings.Where(s => s.Round == roundNumber).ToList());
            }
            return result;
        }


        /// <summary>
        /// Computes BoardGroup for each Seating
        /// </summary>
        public static void AssignBoardGroupNumbers(this List<Seating> seatings)
        {
            // Seatings whose LowBoardLabel is zero or less are left out and keep their current
            // BoardGroup; the other groups are sorted by label in ascending order.
            var boardGroupGroups = seatings.Where(seating => seating.LowBoardLabel > 0).GroupBy(seating => seating.LowBoardLabel).OrderBy(grp => grp.Key).ToList();
            // The numbering has no gaps whatever the labels are: labels 1, 1, 4 and 7 give groups
            // 1, 1, 2 and 3.
            var boardGroup = 1;
            foreach (var boardGroupGroup in boardGroupGroups)
            {
                foreach (var item in boardGroupGroup)
                {
                    item.BoardGroup = boardGroup;
                }
                boardGroup++;
            }
        }

    }
}
