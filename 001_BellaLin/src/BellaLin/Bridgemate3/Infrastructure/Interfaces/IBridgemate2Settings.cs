/*
 * Bridgemate 2 device settings as a validatable object, mostly nullable so that a value can be
 * left unspecified, with copy and default-filling methods. IValidatableObject comes both directly
 * and through IBridgemateSettings, so an implementation supplies one Validate method for both.
 * SetDefaultsForUnspecifiedValues takes an optional defaults object.
 */
using System.ComponentModel.DataAnnotations;
using System.Diagnostics.CodeAnalysis;

namespace BellaLin.Bridgemate3.Infrastructure.Interfaces;

public interface IBridgemate2Settings : IBridgemateSettings, IValidatableObject 
{
    string Profile { get; set; }
    /// <summary>
    /// A nullable bool holds three states: true, false and null.
    /// </summary>
    bool? ShowResults { get; set; }
    bool? ShowOwnResult { get; set; }
    bool? RepeatResults { get; set; }
    bool? ShowPercentage { get; set; }
    bool? GroupSections { get; set; }
    Bm2PointScorePerspectiveOption? ScorePoints { get; set; }
    BM2ResultEntryMethod? EnterResultsMethod { get; set; }
    bool? ShowPairNumbers { get; set; }
	bool? IntermediateResults { get; set; }
	int?  AutopoweroffTime { get; set; }
	int?  VerificationTime { get; set; }
    Bm2ContractRepresentationOption? ShowContract { get; set; }
	bool? LeadCard { get; set; }
	int?  MaximumResults { get; set; }
    bool? MemberNumbers { get; set; }
	bool? MemberNumbersNoBlankEntry { get; set; }
    bool? BoardOrderVerification { get; set; }
    bool? HandRecordValidation { get; set; }
    /// <summary>
    /// Nullable here, unlike the plain bool AutoShutDownBPC in IApplicationSettings.
    /// </summary>
    bool? AutoShutDownBPC { get; set; }



    /// <summary>
    /// A string rather than a number, so any leading zeros in the code are kept.
    /// </summary>
    string BM2PINcode { get; set; }
    bool? BM2ConfirmNP { get; set; }
    bool? BM2RemainingBoards { get; set; }
    bool? BM2NextSeatings { get; set; }

    /// <summary>
    /// ScoreRecapOption, an enum, and BM2ScoreRecap, a bool, both exist and are set separately.
    /// </summary>
    Bm2ScoreRecapOption? ScoreRecapOption { get; set; }
    bool? BM2ScoreRecap { get; set; }
    bool? BM2AutoShowScoreRecap { get; set; }
    bool? BM2ScoreCorrection { get; set; }

    bool? BM2AutoBoardNumber { get; set; }
    bool? BM2FirstBoardManually { get; set; }
    bool? BM2ValidateLeadCard { get; set; }
    Bm2ResultsOverviewOption? BM2ResultsOverview { get; set; }
    Bm2ShowPlayerNamesOption? BM2ShowPlayerNames { get; set; }
    Bm2ShowRankingOption? BM2Ranking { get; set; }
    bool? BM2GameSummary { get; set; }
    Bm2SummaryPointOption? BM2SummaryPoints { get; set; }
    Bm2PairNumberEntryOption? BM2PairNumberEntry { get; set; }
    bool? BM2ResetFunctionKey { get; set; }
    bool? BM2RecordBidding { get; set; }
    bool? BM2RecordPlay { get; set; }
    bool? BM2ValidateRecording { get; set; }
    bool? BM2ShowHands { get; set; }

    Bm2NumberValidationOption? NumberValidation { get; set; }
    bool? BM2NumberEntryEachRound { get; set; }
    bool? BM2NumberEntryPreloadValues { get; set; }
    Bm2NameSource? BM2NameSource { get; set; }

    bool? BM2ViewHandRecord { get; set; }
    bool? BM2EnterHandRecord { get; set; }
    Bm2EnterHandrecordWhenOption? BM2EnterHandRecordWhen { get; set; }
    bool? BM2TextBasedNumber { get; set; }

    bool? BM2TDCall { get; set; }

    /// <summary>
    /// Returns the copy typed as the interface, so callers need no cast to keep using it.
    /// </summary>
    IBridgemate2Settings Clone();
    /// <summary>
    /// The defaults argument is optional and is null when omitted.
    /// </summary>
    void SetDefaultsForUnspecifiedValues(IBridgemate2Settings defaults = null);
}
