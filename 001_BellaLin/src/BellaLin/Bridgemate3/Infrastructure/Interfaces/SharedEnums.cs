/*
 * Option enums for Bridgemate language, vulnerability, and many Bridgemate 2 display and entry
 * settings. Most start at zero, so a default or unset field takes the first member.
 */
namespace BellaLin.Bridgemate3.Infrastructure.Interfaces;

public enum Bm3LanguageOption
{
    English = 0,
    Dutch = 1,
    French = 2,
    German = 3,
    Italian = 4
}

public enum VulnerabilityOption
{
    /// <summary>
    /// All is zero, so default(VulnerabilityOption) is All, while None is 3.
    /// </summary>
    All = 0,
    ChicagoVulnerability = 1,
    RotationVulnerability = 2,
    None = 3
} 
public enum Bm2AutoBoardNumberOption
{
    NoAutoBoardNumber = 0,
    AutoBoardNumber = 1,
    FirstBoardManually = 2
}

public enum Bm2ContractRepresentationOption
{
    UseSymbols = 0,
    UseLetter = 1
}

public enum Bm2EnterHandrecordWhenOption
{
    /// <summary>
    /// AtEndOfRound is the zero default here, while DoNotEnter is 2.
    /// </summary>
    AtEndOfRound = 0,
    AtEndOfBoard = 1,
    DoNotEnter = 2
}


public enum Bm2NameSource
{
    PlayerNamesTable = 0,
    BMPlayerDB = 1,
    NoExternalSource = 2,
    PlayerNamesTableThenBMPlayerDB = 3
}

/// <summary>
/// Zero is NoValidation, so the default means no number validation.
/// </summary>
public enum Bm2NumberValidationOption
{
    NoValidation = 0,
    ACBL = 1,
    FFB = 2,
    ABF = 3,
    JCBL = 4
}

public enum Bm2PairNumberEntryOption
{
    NoEntry = 0,
    Optional = 1,
    Required = 2
}

public enum Bm2PointScorePerspectiveOption
{
    FromNorthSouth = 0,
    FromDeclarer = 1

}

public enum Bm2ResultsOverviewOption
{
    FrequencyList6lines1column = 0,
    FrequencyList6lines2columns = 1,
    FrequencyList4lines1column = 2,
    Traveler6lines1column = 3,
    Traveler6lines2columns = 4,
    Traveler4lines1column = 5
}

public enum Bm2ScoreRecapOption
{
    NoScoreRecap = 0,
    UseScoreRecap = 1,
    AutomaticScoreRecap = 2
}

public enum Bm2ShowPlayerNamesOption
{
    DoNotShow = 0,
    ShowInAllRounds = 1,
    ShowInFirstRoundOnly = 2
}

public enum Bm2ShowRankingOption
{
    DoNotShow = 0,
    ShowAllRounds = 1,
    ShowAfterLastRound = 2
}

#region Match Point Scoring method options

public enum Bm2SummaryPointOption
{
    /// <summary>
    /// NoSummary is -1, so default(Bm2SummaryPointOption) is Matchpoints, not NoSummary.
    /// </summary>
    NoSummary = -1,
    Matchpoints = 0,
    Percentage = 1
}
#endregion
public enum BM2ResultEntryMethod
{
    /// <summary>
    /// Same names and numbers as BM3ResultEntryMethod, so a cast between the two maps each name to
    /// its namesake.
    /// </summary>
    UpDownTricks = 0,
    NumberOfTricks = 1,
    AmericanStyle = 2
}
