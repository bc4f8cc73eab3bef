/*
 * Holds one section of a session: its letters, which are also its Key, the session guid, scoring
 * and moving group, game settings, combination-section details and tables. Some getters supply
 * defaults: SectionName falls back to a formatted resource text, and MovingGroupId falls back to
 * the section number derived from the letters. GetMovementsForTable and GetMovementsForPair query
 * movements across all tables.
 */
using BM3Infrastructure.Enums;
using BellaLin.Bridgemate3.Infrastructure.Properties;
using BellaLin.Framework.Net5.Extensions;
using System;
using System.Collections.Generic;
using System.Linq;

namespace BellaLin.Bridgemate3.Infrastructure.Models;

public class SectionModel : Model
{
    /// <summary>
    /// The Guid is turned into a string with ToUpperCaseUndashedString before the string overload
    /// stores it.
    /// </summary>
    public SectionModel(Guid sessionGuid, string letters, int scoringGroupId)
        : this(sessionGuid.ToUpperCaseUndashedString(), letters, scoringGroupId) { }

    public SectionModel(string ssessionGuid, string letters, int scoringGroupId)
        : this()
    {
        SessionGuid = ssessionGuid;
        SectionLetterId = letters;
        ScoringGroupId = scoringGroupId;
    }

    public SectionModel()
    {
        Tables = new BridgeTableListModel();
        SectionLetterId = string.Empty;
        UsesCombiSection = string.Empty; // for new sessions this was once default null, but that is incompatible with FatJson
        GameType = GameTypes.Pairs;
        Winners = WinnersType.One;
        SettingsForAllTables = new Dictionary<string, string>();
    }

    private string _sessionGuid;
    public string SessionGuid
    {
        get { return _sessionGuid; }
        // Null is stored as an empty string; UsesCombiSection does the same.
        set { _sessionGuid = value ?? string.Empty; }
    }

    private string _sectionLetterId;
    public string SectionLetterId
    {
        get { return _sectionLetterId; }
        set { _sectionLetterId = value; }
    }

    private string _sectionName;

    public string SectionName
    {
        // An explicit name wins; while none is set, the name is built from the Section_Name
        // resource format and the section letters.
        get { return _sectionName ?? string.Format(Resources.Section_Name, SectionLetterId); }
        set { _sectionName = value; }
    }

    private int _scoringGroupId;
    public int ScoringGroupId
    {
        get { return _scoringGroupId; }
        set { _scoringGroupId = value; }
    }

    private int _movingGroupId;
    public int MovingGroupId
    {
        // Zero means unset, and the moving group then equals the section number that
        // SectionModelMapping gives for these letters.
        get { return _movingGroupId != 0 ? _movingGroupId : SectionModelMapping.ConvertToSectionNumber(SectionLetterId); }
        set { _movingGroupId = value; }
    }

    private WinnersType _winners;
    public WinnersType Winners
    {
        get { return _winners; }
        set { _winners = value; }
    }

    private GameTypes _gameType;
    public GameTypes GameType
    {
        get { return _gameType; }
        set { _gameType = value; }
    }

    public bool HasExplicitParticipations { get; set; }

    public ScoringTypes IntendedScoringType { get; set; }

    public int MissingPair { get; set; }

    private bool _combinedFlag;
    public bool IsCombiSection
    {
        get { return _combinedFlag; }
        set { _combinedFlag = value; }
    }

    public bool HideCombiForBridgemate3 => true;

    private string _combinedSectionLetterId;
     public string UsesCombiSection 
     { 
         get { return _combinedSectionLetterId; }
         set { _combinedSectionLetterId = value ?? string.Empty; }
     }

    private B3I_Direction _combinedSectionDirection;
    public B3I_Direction CombinedSectionDirection
    {
        get { return _combinedSectionDirection;}
        set { _combinedSectionDirection = value; }
    }

    public int OnlineEventRoundDuration { get; set; }
    public string? OnlineEventGuid { get; set; }

    public Dictionary<string, string>? SettingsForAllTables { get; set; }


    public override object Key
    {
        get { return this.SectionLetterId; }
    }

    public BridgeTableListModel Tables { get; set; }

    public IEnumerable<MovementModel> GetMovementsForTable(int tableNumber)
    {
        // Several tables may carry the same number; the movements of all of them are returned.
        return this.Tables
            .Where(t => t.TableNumberId == tableNumber)
            .SelectMany(t => t.GetMovements());
    }

    public IEnumerable<MovementModel> GetMovementsForPair(int pairNumber, B3I_ScoringSide scoringSide)
    {
        // The query is deferred, so each of the filters below enumerates the tables again when its
        // result is iterated.
        var allMovements = Tables.SelectMany(t => t.GetMovements());
        var northSouthMovements = allMovements.Where(m => m.PairNorthSouth == pairNumber);
        var eastWestMovements = allMovements.Where(m => m.PairEastWest == pairNumber);
        // A movement matches on the pair number alone, with NorthSouth and EastWest selecting
        // which side must carry it; results are sorted by round.
        if (scoringSide == B3I_ScoringSide.NorthSouth)
            return northSouthMovements.OrderBy(m => m.RoundId);
        if (scoringSide == B3I_ScoringSide.EastWest)
            return eastWestMovements.OrderBy(m => m.RoundId);
        // Any other side returns both sides; OrderBy is a stable sort, so within one round a
        // North-South match comes before an East-West match.
        return northSouthMovements.Concat(eastWestMovements).OrderBy(m => m.RoundId);
    }

    /// <summary>
    /// Create a shallow copy of this item
    /// </summary>
    /// <returns>The copy</returns>
    public SectionModel Clone()
    {
        // MemberwiseClone copies references, so the clone shares the Tables list and the
        // SettingsForAllTables dictionary with the original.
        return MemberwiseClone() as SectionModel;
    }
}
