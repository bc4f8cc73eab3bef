/*
 * Declares the contract for one set of Bridgemate 3 device options, built on the shared settings
 * contract so every instance also carries a last-updated timestamp. Apart from the PIN code string
 * and the IsDefault flag, each option is a nullable byte or a nullable enum, so any single option
 * can be left without a value. Two methods go with the values: one gives a settings object with
 * defaults, and one gives a string-keyed dictionary view.
 */
using System.Collections.Generic;

namespace BellaLin.Bridgemate3.Infrastructure.Interfaces
{
    public interface IBridgemate3Settings : IBridgemateSettings
    {
        /// <summary>
        /// Get-only, unlike the options below, so callers can inspect it but never set it through
        /// this interface.
        /// </summary>
        bool IsDefault { get; }
        byte? DimMode { get; set; }
        byte? ScreenOffMode { get; set; }
        byte? SleepMode { get; set; }
        byte? AudioVolume { get; set; }
        byte? ScreenBrightness { get; set; }

        /// <summary>
        /// Held as a string rather than a number, so any leading zeros survive as typed.
        /// </summary>
        string TdPinCode { get; set; }

        BM3ResultEntryMethod? ResultMethod { get; set; }
        Bm3LeadCardEntryOption? LeadcardEntry { get; set; }
        Bm3PlayerRegistrationOption? PlayerRegistration { get; set; }
        Bm3PlayerRegistrationOptionDuringPlay? PlayerRegistrationDuringPlay { get; set; }
        Bm3PlayerNumberMandatoryOption? PlayerRegistrationMandatory { get; set; }
        BM3StartingPositionsOption? StartingPositions { get; set; }
        BM3PlayerViewOption? PlayerView { get; set; }
        BM3ConfirmNPOption? ConfirmNP { get; set; }
        BM3TdCallOption? TdCall { get; set; }
        Bm3RankingDisplayOption? RankingDisplay { get; set; }
        Bm3ResultReentryOption? ResultReentry { get; set; }
        Bm3NextRoundSeatingOption? NextRoundSeating { get; set; }
        Bm3ScoreRecapOption? ScoreRecap { get; set; }
        Bm3ViewPercentagesOption? ViewPercentages { get; set; }
        Bm3ViewResultsOption? ViewResults { get; set; }
        Bm3SessionSummaryOption? SessionSummary { get; set; }
        Bm3ScoreColumnOption? ScoreColumn { get; set; }
        Bm3LanguageOption? Language { get; set; }
        Bm3ViewHandrecordOption? ViewHandrecord { get; set; }
        Bm3EnterHandrecordOption? EnterHandrecord { get; set; }
        Bm3KeepAliveOption? WaitingForMovement { get; set; }
        Bm3HaltPlayOption? TimerHaltPlay { get; set; }
        byte? TimerDuration { get; set; }
        byte? TimerAlarm { get; set; }
        byte? TimerBreak { get; set; }
        Bm3BarOrderingOption? BarOrdering { get; set; }
        /// <summary>
        /// Returns the interface type rather than void, so callers get a settings object back; the
        /// signature does not say whether that object is this instance or a new one.
        /// </summary>
        IBridgemate3Settings DefaultBM3Settings();
        /// <summary>
        /// Keys and values are both strings, so every byte and enum option must be turned into text
        /// before it can appear in this view.
        /// </summary>
        Dictionary<string, string> GetBM3SettingsDictionary();
    }
}
