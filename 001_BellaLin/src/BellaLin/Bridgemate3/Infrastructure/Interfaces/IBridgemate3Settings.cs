using System.Diagnostics.CodeAnalysis;
using BellaLin.Bridge.Net5.Domain;
using System.ComponentModel.DataAnnotations;

namespace BellaLin.Bridgemate3.Infrastructure.Interfaces;

#region B3_System_Configuration_262
/// <summary>
/// Zero means no calculation option chosen.
/// </summary>
public enum DateScoreCalculationOption
{
    NotSet = 0,
    Omit10Percent = 1,
    UseNbbWekoAlgorith = 2,
    NoCorrection = 3
}

public enum Bm3RankingDisplayOption
{
    Disabled = 0,
    EndOfEachRound = 1,
    EndOfSession = 2,
    Always = 3

}

public enum Bm3ScoreRecapOption
{
    Disabled = 0,
    EnabledAtEndOfRoundOnly = 1,
    Always = 2

}

public enum Bm3PlayerRegistrationOption
{
    Disabled = 0,
    FirstRoundOnly = 1,
    AllRounds = 2

}

public enum Bm3PlayerRegistrationOptionDuringPlay
{
    Disabled = 0,
    Enabled = 1,
}

public enum Bm3PlayerNumberMandatoryOption
{
    Disabled = 0,
    Enabled = 1,
}

public enum Bm3NextRoundSeatingOption
{
    Disabled = 0,
    Enabled = 1
}

public enum Bm3SessionSummaryOption
{
    Disabled = 0,
    Enabled = 1,
}

public enum Bm3ScoreColumnOption
{
    NorthSouthOnly = 0,
    NorthSouthAndEastWest = 1
}

public enum BM3ResultEntryMethod
{
    UpDownTricks = 0,
    NumberOfTricks = 1,
    AmericanStyle = 2
}

public enum BM3PlayerViewOption
{
    NorthOnTop = 0,
    NorthOnTheBottom = 1
}

public enum Bm3ViewPercentagesOption
{
    Disabled = 0,
    Enabled = 1
}
#endregion

#region B3_ScoringTerminal_272
public enum Bm3ViewHandrecordOption
{
    Disabled = 0,
    Enabled = 1
}

public enum Bm3ViewResultsOption
{
    Disabled = 0,
    OwnResultOnly = 1,
    OwnResultAndOtherResults = 2,
    AtEndOfRound = 3
}
#endregion

#region B3_Advanced_282
public enum Bm3KeepAliveOption
{
    Disabled = 0,
    Enabled = 1
}

public enum Bm3BarOrderingOption
{
    Disabled = 0,
    Enabled = 1,
    AllField = Enabled
}

public enum Bm3ResultReentryOption
{
    Disabled = 0,
    Enabled = 1

}

public enum Bm3EnterHandrecordOption
{
    Disabled = 0,
    AtEndOfBoard = 1,
    AtEndOfRound = 2

}

public enum BM3TdCallOption
{
    Disabled = 0,
    Enabled = 1
}

public enum Bm3HaltPlayOption
{
    Disabled = 0,
    Enabled = 1

}

public enum BM3StartingPositionsOption
{
    Disabled = 0,
    Enabled = 1
}

public enum BM3ConfirmNPOption
{
    Disabled = 0,
    Enabled = 1
}

/// <summary>
/// The two validation options differ in whether a non-complying lead card may still be entered.
/// </summary>
public enum Bm3LeadCardEntryOption
{
    Disabled = 0,
    EnabledNoValidation = 1,
    EnabledWithValidationMustComply = 2,
    EnabledWithValidationAllowNonCompliance = 3
}
#endregion

// An older copy of IBridgemate3Settings; its implementers follow IBridgemate3Settings.2.cs, so this one stays out of the build.
#if OLDER_IBRIDGEMATE3SETTINGS
/// <summary>
/// Mostly non-nullable enum options, where zero is the first member. The decimal values are
/// nullable and may be unset.
/// </summary>
public interface IBridgemate3Settings : IBridgemateSettings, IValidatableObject 
{
	BridgemateStartupScreenOption StartupScreen { get; set; }
	DateScoreCalculationOption DateScoreCalculationOption { get; set; }
	VulnerabilityOption Vulnerability { get; set; }
	Bm3RankingDisplayOption RankingDisplay { get; set; }
	Bm3ScoreRecapOption ScoreRecap { get; set; }
	Bm3PlayerRegistrationOption PlayerRegistration { get; set; }
	Bm3PlayerRegistrationOptionDuringPlay PersistentPlayerRegistrationDuringPlay { get; set; }
	Bm3PlayerNumberMandatoryOption PlayerNumberMandatory { get; set; }
	Bm3NextRoundSeatingOption NextRoundSeating { get; set; }
	Bm3ScoreColumnOption ScoreColumns { get; set; }
	BM3ResultEntryMethod ResultEntryMethod { get; set; }
	BM3PlayerViewOption BridgematePlayerView { get; set; }
	Bm3ViewPercentagesOption ViewPercentages { get; set; }
	Bm3ViewHandrecordOption ViewHandrecord { get; set; }
	Bm3ViewResultsOption ViewResults { get; set; }
	decimal? MaximumResult { get; set; }
	Bm3KeepAliveOption KeepAlive { get; set; }
	Bm3BarOrderingOption BarOrdering { get; set; }
	Bm3ResultReentryOption ResultReentry { get; set; }
	Bm3LanguageOption Language { get; set; }
	decimal? VerificationTime { get; set; }
	Bm3EnterHandrecordOption EnterHandrecord { get; set; }
	decimal? AutopoweroffTime { get; set; }
	BM3TdCallOption TdCall { get; set; }
	Bm3HaltPlayOption HaltPlay { get; set; }
	BM3StartingPositionsOption StartingPositions { get; set; }
	BM3ConfirmNPOption ConfirmNP { get; set; }
	Bm3LeadCardEntryOption LeadCardEntry { get; set; }
    SessionStepTimerOption SessionStepTimer { get; set; }

    decimal? PlayerNumberMaxLength { get; set; }
    decimal? PlayerNumberMinLength { get; set; }
    decimal? FirstBoardNumber { get; set; }
    decimal? SectionsToSync { get; set; }
    bool Group1MixNsEw { get; set; }
    bool Group1PreferFixedDirection { get; set; }
    bool Group2MixNsEw { get; set; }
    bool Group2PreferFixedDirection { get; set; }

    bool Bm3TestMode { get; set; }

    /// <summary>
    /// Returns a settings copy of the same interface type.
    /// </summary>
    IBridgemate3Settings Clone();
    void SetDefaultsForUnspecifiedValues(IBridgemate3Settings defaults = null);
}
#endif
