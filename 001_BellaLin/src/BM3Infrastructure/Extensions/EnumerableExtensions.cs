/*
 * Helpers for random selection, direction letters, server-variable protocol strings, grouping
 * sections by scoring group, and mapping scoring types. All the random helpers rest on Shuffle,
 * which orders elements by a fresh Guid each, and both PickRandom overloads build on it.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using BM3Infrastructure.Enums;
using BM3Infrastructure.Enums.StringEnums;
using BellaLin.Bridgemate3.Infrastructure.Models;

namespace BM3Infrastructure.Extensions;

public static class EnumerableExtensions
{
    /// <summary>
    /// Picks one defined member of enum type t at random. Aliased values appear once per name in
    /// Enum.GetValues, so they are likelier to be picked. A type that is not an enum throws
    /// ArgumentException.
    /// </summary>
    public static Enum GetRandomEnumValue(this Type t)
    {
        return Enum.GetValues(t)
            .OfType<Enum>()
            .OrderBy(e => Guid.NewGuid())
            .FirstOrDefault()!;
    }

    public static T PickRandom<T>(this IEnumerable<T> source)
    {
        // Single throws InvalidOperationException when source is empty.
        return source.PickRandom(1).Single();
    }

    /// <summary>
    /// The result is deferred, so each enumeration reshuffles; a count above the source size yields
    /// all items, and zero or less yields none.
    /// </summary>
    public static IEnumerable<T> PickRandom<T>(this IEnumerable<T> source, int count)
    {
        return source.Shuffle().Take(count);
    }

    public static IEnumerable<T> Shuffle<T>(this IEnumerable<T> source)
    {
        return source.OrderBy(x => Guid.NewGuid());
    }

    public static B3I_Direction ToDirection(this char direction)
    {
        // Case-insensitive, so 'e' becomes East; any other character gives Invalid rather than
        // throwing.
        return char.ToUpper(direction) switch
        {
            'N' => B3I_Direction.North,
            'S' => B3I_Direction.South,
            'E' => B3I_Direction.East,
            'W' => B3I_Direction.West,
            _ => B3I_Direction.Invalid
        };
    }

    public static string ToProtocolString(this ServerVariableKeys key)
    {
        // NotSet, or any undefined number, throws ArgumentOutOfRangeException.
        switch (key)
        {
            case ServerVariableKeys.LogLevel:
                return ServerVariableKey.LogLevel;
            case ServerVariableKeys.TestFixedString:
                return ServerVariableKey.TestFixedString;
            case ServerVariableKeys.TestString:
                return ServerVariableKey.TestString;
            default:
                throw new ArgumentOutOfRangeException(nameof(key));
        }
    }

    public static string ToProtocolString(this ServerVariableValues value)
    {
        switch (value)
        {
            case ServerVariableValues.Trace:
                return ServerVariableValue.LogLevel_Trace;
            case ServerVariableValues.Info:
                return ServerVariableValue.LogLevel_Info;
            default:
                throw new ArgumentOutOfRangeException(nameof(value));
        }
    }

    public static Dictionary<int, List<string>> GetScoringGroupMapping(this IEnumerable<SectionModel> sections)
    {
        // Groups section letters by ScoringGroupId in input order: sections A and C in group 1 and
        // B in group 2 give {1: [A, C], 2: [B]}.
        return sections.GroupBy(s => s.ScoringGroupId).ToDictionary(g => g.Key, g => g.Select(s => s.SectionLetterId).ToList());
    }

    public static bool IsTeamsScoringType(this ScoringTypes scoringType)
    {
        return scoringType == ScoringTypes.TeamIMP || scoringType == ScoringTypes.TeamsVPDiscrete || scoringType == ScoringTypes.TeamsVPContinuous;
    }

    public static ScoringTypes ToSupportedScoringType(this ScoringTypes scoringType)
    {
        // Teams scoring types and Patton map to XIMP2_Average, and Bam maps to MatchPoints; every
        // other value, including NotSetOrDefault, comes back unchanged.
        if (IsTeamsScoringType(scoringType) || scoringType == ScoringTypes.Patton)
        {
            return ScoringTypes.XIMP2_Average;
        }

        if (scoringType == ScoringTypes.Bam)
        {
            return ScoringTypes.MatchPoints;
        }

        return scoringType;
    }
}
