/*
 * Indexes a set of sections once at construction: section letters to scoring group, section
 * letters to winners type, and combined-section target plus direction to the source section. The
 * lookups pass a fallback value for letters that are not mapped. Methods that hand out sections
 * return clones, so callers cannot change the stored data. Duplicate section letters make the
 * constructor throw, and every later Single call relies on that uniqueness.
 */
using BM3Infrastructure.Enums;
using BellaLin.Bridge.Net5.Extensions;

namespace BellaLin.Bridgemate3.Infrastructure.Models;

using System;
using System.Collections.Generic;
using System.Linq;
using BellaLin.Framework.Net5.Extensions;

/// <summary>
/// Mapping between SectionLetters and ScoringGroupId;
/// Mapping between SectionLetters and WinnersType
/// </summary>
public class SectionModelMapping
{
    /// <summary>
    /// The source for every query. The dictionaries below are derived from it once and, like it,
    /// are never modified afterwards.
    /// </summary>
    private readonly HashSet<SectionModel> _sections;
    private readonly Dictionary<string, int> _sectionToScoringGroupMapping;
    private readonly Dictionary<string, WinnersType> _sectionToWinnersMapping;
    /// <summary>
    /// Keyed by the combined section a source feeds and the direction it feeds from. The value is
    /// the source's own letters.
    /// </summary>
    private readonly Dictionary<(string, B3I_Direction), string> _combiSourceMapping;

    /// <summary>
    /// Static, so it is shared by all instances. It is filled on first access to
    /// AllowedSectionLetters.
    /// </summary>
    private static readonly List<string> _allowedSectionLetters = new List<string>();

    public static List<string> AllowedSectionLetters
    {
        get
        {
            // The first read fills the list with the letters for section numbers 1 to 78. Later
            // reads return that same shared list, not a copy.
            if (!_allowedSectionLetters.Any())
            {
                for (int i = 1; i <= 78; i++)
                {
                    _allowedSectionLetters.Add(ConvertToSectionLetters(i));
                }
            }

            return _allowedSectionLetters;
        }
    }

    public static ISet<int> GetScoringGroupIds(ISet<string> sectionLetters, SectionModelMapping sectionMapping)
    {
        var scoringGroupIds = sectionLetters.Select(sectionMapping.GetScoringGroupId).ToHashSet();
        // For each given letter this finds the combined section it feeds. Letters that feed none
        // yield a default entry whose letters are filtered out here. Example: if A feeds combined
        // section C, then passing {A} gives {group of A, group of C}. Unknown letters add -1.
        var sourceSectionLetters = sectionLetters.Select(s => sectionMapping.GetCombiDestinationSectionLetters(s).Item1).Where(s => !s.IsNullOrWhiteSpace()).Distinct();
        //Also add the sectionLetters of the source combisections
        scoringGroupIds.AddRange(sourceSectionLetters.Select(sectionMapping.GetScoringGroupId));
        return scoringGroupIds;
    }

    public static string ConvertToSectionLetters(int sectionNumber)
    {
        return SectionExtensions.ConvertToSectionLetters(sectionNumber);
    }

    public static int ConvertToSectionNumber(string sectionLetters)
    {
        return SectionExtensions.ConvertToSectionNumber(sectionLetters);
    }

    public SectionModelMapping(IEnumerable<SectionModel> sections)
    {
        _sections = sections.ToHashSet();
        // ToDictionary throws if two sections share letters, which keeps letters unique for the
        // rest of the class.
        _sectionToScoringGroupMapping = _sections.ToDictionary(s => s.SectionLetterId, s => s.ScoringGroupId);
        _sectionToWinnersMapping = _sections.ToDictionary(s => s.SectionLetterId, s => s.Winners);
        // Only sections with a combined direction take part. Two sources feeding the same target
        // from the same direction would throw.
        _combiSourceMapping = _sections.Where(s => s.CombinedSectionDirection != B3I_Direction.None).ToDictionary(s => (s.UsesCombiSection, s.CombinedSectionDirection), s => s.SectionLetterId);
    }

    public SectionModelMapping Clone()
    {
        // Builds a fresh mapping from clones, so the two share no section objects.
        return new SectionModelMapping(_sections.Select(s => s.Clone()));
    }

    public IEnumerable<string> GetSectionLetters()
    {
        foreach (var section in _sections)
        {
            yield return section.SectionLetterId;
        }
    }

    public WinnersType GetWinners(string sectionLetters)
    {
        return _sectionToWinnersMapping.SafeGet(sectionLetters, WinnersType.NotSetOrDefault);
    }

    public GameTypes GetGameType(string sectionLetters)
    {
        // DefaultIfEmpty gives NotSetOrDefault for unknown letters. Single cannot see duplicates
        // because the constructor rejects them.
        return _sections.Where(s => s.SectionLetterId == sectionLetters).Select(s => s.GameType).DefaultIfEmpty(GameTypes.NotSetOrDefault).Single();
    }

    public int GetScoringGroupId(string sectionLetters)
    {
        return _sectionToScoringGroupMapping.SafeGet(sectionLetters, -1);
    }

    public ISet<int> GetScoringGroupIds(IEnumerable<string>? sectionFilter = null)
    {
        bool doFilter = sectionFilter != null && sectionFilter.Any();
        var filter = sectionFilter == null ? new List<string>() : sectionFilter.ToList();
        // A null or empty filter returns the groups of all sections. The filter ["A"] returns only
        // A's group. A filter naming only unknown letters returns an empty set.
        return _sections.Where(s => doFilter ? filter.Contains(s.SectionLetterId) : true).Select(s => s.ScoringGroupId).ToHashSet();
    }

    public ScoringTypes GetScoringType(string sectionLetters)
    {
        return _sections.Where(s => s.SectionLetterId == sectionLetters).Select(s => s.IntendedScoringType).DefaultIfEmpty(ScoringTypes.NotSetOrDefault).Single();
    }

    public ScoringTypes GetScoringType(int scoringGroupNumber)
    {
        // Several sections can share a group, so First takes whichever the set yields first. An
        // unknown group gives NotSetOrDefault.
        return _sections.Where(s => s.ScoringGroupId == scoringGroupNumber).Select(s => s.IntendedScoringType).DefaultIfEmpty(ScoringTypes.NotSetOrDefault).First();
    }

    public bool isCombiScoringGroup(int scoringGroupId)
    {
        // True when any section of the group is combined. An unknown group gives false.
        return _sections.Where(s => s.ScoringGroupId == scoringGroupId).Any(s => s.IsCombiSection);
    }

    public IEnumerable<SectionModel> GetSectionsForScoringGroup(int scoringGroupId)
    {
        // Sorted by section letters and cloned lazily, one section at a time, as the caller
        // enumerates.
        foreach (var section in _sections.Where(s => s.ScoringGroupId == scoringGroupId).OrderBy(s => s.SectionLetterId))
        {
            yield return section.Clone();
        }
    }

    public IEnumerable<string> GetSectionLettersForScoringGroup(int scoringGroupId)
    {
        return _sections.Where(s => s.ScoringGroupId == scoringGroupId).OrderBy(s => s.SectionLetterId).Select(s => s.SectionLetterId);
    }

    public SectionModel? GetSection(string sectionLetters)
    {
        var section = _sections.SingleOrDefault(s => s.SectionLetterId == sectionLetters);
        return section == null ? null : section.Clone();
    }

    public List<string?> GetSessionGuids(IEnumerable<string> sections)
    {
        // One entry per input, in input order, with duplicates kept and null for unknown letters.
        return sections.Select(GetSessionGuid).ToList();
    }

    public HashSet<string?> GetSessionGuids()
    {
        // Distinct guids across all sections; null can appear once if some section has none.
        return GetSections().Select(s => s.SessionGuid).ToHashSet();
    }

    public List<string?> GetSessionGuids(int scoringGroupId)
    {
        var sectionLetters = GetSectionLettersForScoringGroup(scoringGroupId);
        return GetSessionGuids(sectionLetters);
    }

    public string? GetSessionGuid(string sectionLetters)
    {
        var section = _sections.SingleOrDefault(s => s.SectionLetterId == sectionLetters);
        return section == null ? null : section.SessionGuid;
    }

    public IEnumerable<SectionModel> GetSections()
    {
        foreach (var section in _sections)
        {
            yield return section.Clone();
        }
    }

    public IEnumerable<SectionModel> GetCombiSections()
    {
        foreach (var section in _sections.Where(s => s.IsCombiSection))
        {
            yield return section.Clone();
        }
    }

    public (string, B3I_ScoringSide) GetCombiDestinationSectionLetters(string sourceSectionLetters)
    {
        // Letters are unique, so a section is a value at most once. When it feeds nothing, the
        // default pair gives null letters and the direction enum's default value.
        var kvp = _combiSourceMapping.SingleOrDefault(v => v.Value == sourceSectionLetters);
        var destinationSectionLetters = kvp.Key.Item1;
        // North or South means the NorthSouth side; every other direction falls to EastWest.
        var scoringSide = kvp.Key.Item2 switch
        {
            B3I_Direction.North or B3I_Direction.South => B3I_ScoringSide.NorthSouth,
            _ => B3I_ScoringSide.EastWest
        };

        return (destinationSectionLetters, scoringSide);
    }

    public string GetCombiSourceSectionLetter(string combiSectionLetter, B3I_ScoringSide sourceDirection)
    {
        // Only the North or East key is looked up. Any other side throws, and a missing entry
        // gives the empty string fallback.
        var direction = sourceDirection switch
        {
            B3I_ScoringSide.NorthSouth => B3I_Direction.North,
            B3I_ScoringSide.EastWest => B3I_Direction.East,
            _ => throw new ArgumentOutOfRangeException(nameof(sourceDirection))
        };

        return _combiSourceMapping.SafeGet((combiSectionLetter, direction), "");
    }
}
