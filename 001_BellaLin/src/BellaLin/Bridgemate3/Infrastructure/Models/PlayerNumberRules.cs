using BM3Infrastructure.Enums;
using System.Collections.Generic;
using System.Linq;

namespace BellaLin.Bridgemate3.Infrastructure.Models
{
    /// <summary>
    /// Rules for hold numbers (system-generated placeholders for unseated positions).
    ///
    /// A generated number begins with an asterisk and embeds the seat it stands for, so the
    /// placeholder uniquely identifies the who-sits-where slot it represents. Because the prefix
    /// makes every generated number distinct from any real (numeric) player number, hold players
    /// never collide with a player determined later and are never seen by humans (they are blank).
    ///
    /// Format: "*" + section(2) + table(3) + position(1) + round(3)  →  e.g. "*020001002"
    /// </summary>
    public static class PlayerNumberRules
    {
        /// <summary>
        /// Prefix marking system-generated player numbers (a leading asterisk, illegal in BM3).
        /// </summary>
        public const string GeneratedNumberPrefix = "*";

        /// <summary>
        /// Create a hold number for the supplied section/table/round/position combination.
        /// </summary>
        public static string GenerateForSeat(string sectionLetters, int tableNumber, int roundNumber, B3I_Direction direction)
        {
            int index = SectionModelMapping.ConvertToSectionNumber(sectionLetters);
            // The section index is padded to 2 digits, table and round to 3, and direction to its
            // integer value. For example, section index 2, table 1, direction 0 and round 2 give
            // "*020010002". Values beyond the padding widen the string, and then the fixed layout
            // no longer holds.
            return $"{GeneratedNumberPrefix}{index.ToString("00")}{tableNumber.ToString("000")}{(int)direction}{roundNumber.ToString("000")}";
        }

        /// <summary>
        /// True when the supplied number is a hold (system-generated) number rather than a real player number.
        /// </summary>
        public static bool IsSeatGenerated(string? playerNumber)
        {
            // Only the leading asterisk is tested, so any number starting with "*" counts as a
            // hold, whatever follows.
            return (playerNumber ?? "").StartsWith(GeneratedNumberPrefix);
        }

        /// <summary>
        /// Return the empty string when the supplied number is a hold (system-generated) number; otherwise
        /// return the number as supplied.  (Holds are never shown to the masses.)
        /// </summary>
        public static string BlankIfGenerated(string? playerNumber)
        {
            return IsSeatGenerated(playerNumber) ? string.Empty : playerNumber ?? string.Empty;
        }

        /// <summary>
        /// Roster only holds identified players. If a player has no number at all, or a system hold
        /// placeholder, they must not be registered. A player with a real number but no name is eligible
        /// so they can later be recognised once their name arrives.
        /// </summary>
        public static bool IsEligibleForPlayerStore(PlayerModel player)
        {
            if (player == null || string.IsNullOrWhiteSpace(player.PlayerNumberId))
                return false;
            return !IsSeatGenerated(player.PlayerNumberId);
        }

        /// <summary>
        /// Hold placeholders are not real players and must never be ranked by their surrogate number; assign
        /// each identified player their real BM3 number at ranking time.
        ///
        /// Identities: a real (positive) number is dense, sortable and public. A hold placeholder (or anyone
        /// lacking a number) gets a unique name-based identity that is NOT a publishable number. Because any
        /// meaningful playerNumberId also suppresses the public "No #" entry, providing a name identity for
        /// holds is what hides them from the not-yet-claimed memberships list while keeping them sortable.
        /// </summary>
        /// <param name="playerNumberId">The player's number (real, hold, or blank)</param>
        /// <param name="compositeName">The player's composite name, used for name-based identities</param>
        /// <returns>A ranking identity string, or null if the player is unidentifiable</returns>
        public static string? GetRankingIdentity(string? playerNumberId, string? compositeName)
        {
            // Only positive integers count as real numbers. Leading zeros are normalised away, so
            // "007" and "7" give the same identity, "7".
            if (int.TryParse((playerNumberId ?? string.Empty).Trim(), out int realNumber) && realNumber > 0)
            {
                return realNumber.ToString();
            }
            if (IsSeatGenerated(playerNumberId))
            {
                string name = (compositeName ?? string.Empty).Trim();
                // A hold with no name gets no identity, so it cannot be ranked.
                return name.Length > 0 ? "*name:" + name.ToUpperInvariant() : null;
            }
            string number = (playerNumberId ?? string.Empty).Trim();
            // Non-numeric, zero or negative numbers keep their trimmed text under a separate
            // prefix, so they never match a real number.
            return number.Length > 0 ? "#num:" + number : null;
        }

        /// <summary>
        /// Resolve each distinct identity to the BM3 playerNumberId to publish for it. Real numbers are used
        /// as-is; each name-based (hold/unidentified) identity receives a unique temporary negative surrogate,
        /// so it can never collide with a real number.
        /// </summary>
        /// <param name="identities">The distinct identities produced by <see cref="GetRankingIdentity"/></param>
        /// <returns>Identity to ranking number mapping</returns>
        public static IReadOnlyDictionary<string, int> AssignRankingNumbers(IEnumerable<string?> identities)
        {
            Dictionary<string, int> result = new ();
            SortedSet<string> unidentified = new (System.StringComparer.Ordinal);
            // Null identities are skipped, and a repeated identity simply overwrites its own
            // entry.
            foreach (string identity in identities.Where(id => id != null))
            {
                if (int.TryParse(identity!, out int realNumber) && realNumber > 0)
                {
                    result[identity!] = realNumber;
                }
                else
                {
                    unidentified.Add(identity!);
                }
            }

            // Surrogates count down from -1 in ordinal order of identity. For example, "#num:x"
            // gets -1 and "*name:A" gets -2, because '#' sorts before '*'. The numbers therefore
            // stay stable for the same set of identities.
            int surrogate = 0;
            foreach (string name in unidentified)
            {
                result[name] = --surrogate;
            }
            return result;
        }

        /// <summary>
        /// True when the participant is an unidentified (hold/name) with a temporary surrogate sort number.
        /// </summary>
        public static bool IsSurrogateRankingNumber(int participantNumber)
        {
            return participantNumber < 0;
        }

        /// <summary>
        /// Blank for unidentified participants so the public displays no number (consistent with holds).
        /// </summary>
        public static string DisplayRankingNumber(int participantNumber)
        {
            // Zero and surrogate negatives both display as blank.
            return participantNumber > 0 ? participantNumber.ToString() : string.Empty;
        }
    }
}
