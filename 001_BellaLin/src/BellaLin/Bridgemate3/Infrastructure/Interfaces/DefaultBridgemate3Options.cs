/*
 * Supplies a fixed set of Bridgemate 3 settings values and turns any IBridgemate3Settings into a
 * flat string dictionary. Every option property getter returns a constant default and its setter
 * discards the value; only BarOrdering and LastUpdated actually store what is assigned. The static
 * Validate methods replace out-of-range numbers with their defaults, and GetSettingsDictionary
 * applies them to the five display and audio numbers before writing. Prune builds settings from a
 * raw dictionary through CompositeBridgemate3Options.CreateFromDictionary and serializes them back
 * with GetSettingsDictionary, so its result always has exactly the key set that method writes.
 */
using System;
using System.Collections.Generic;
using BellaLin.Framework.Net5.Extensions;

namespace BellaLin.Bridgemate3.Infrastructure.Interfaces;


public class DefaultBridgemate3Options : IBridgemate3Settings, IBridgemateSettings
{
    public const string DisplaySettings = "Display";
    public const string AudioSettings = "Audio";
    public const string EntrySettings = "Entry";
    public const string SummarySettings = "Summary";
    public const string HandrecordSettings = "Handrecords";
    public const string TdSettings = "TD";
    public const string PlayerSettings = "Players";
    public const string RegionSettings = "Region";
    public const string TimerSettings = "Timer";

    /// <summary>
    /// Each Default/Min/Max triple in this block holds the same numbers the matching Validate
    /// method and property getter use as literals. Those methods do not read these constants, so
    /// changing a value here alone changes neither the validation bounds nor the default a getter
    /// returns.
    /// </summary>
    public const int DefaultScreenDimMode = 2;
    public const int MinScreenDimMode = 0;
    public const int MaxScreenDimMode = 15;

    public const int DefaultScreenOffMode = 2;
    public const int MinScreenOffMode = 0;
    public const int MaxScreenOffMode = 15;

    /// <summary>
    /// The sleep range tops out at its own default, so a value from 121 to 255 is replaced by 120,
    /// the maximum.
    /// </summary>
    public const int DefaultSleepMode = 120;
    public const int MinSleepMode = 0;
    public const int MaxSleepMode = 120;

    public const int DefaultScreenBrightness = 6;
    public const int MinScreenBrightness = 1;
    public const int MaxScreenBrightness = 7;

    public const int DefaultAudioVolume = 2;
    public const int MinAudioVolume = 0;
    public const int MaxAudioVolume = 15;

    /// <summary>
    /// The enum defaults below name the same members that the property getters return directly,
    /// rather than being read from here.
    /// </summary>
    public const BM3ResultEntryMethod DefaultResultMethod = BM3ResultEntryMethod.AmericanStyle;

    public const Bm3LeadCardEntryOption DefaultLeadCardEntryOption = Bm3LeadCardEntryOption.EnabledNoValidation;

    public const Bm3PlayerRegistrationOption DefaultPlayerRegistrationOption = Bm3PlayerRegistrationOption.FirstRoundOnly;

    public const Bm3PlayerRegistrationOptionDuringPlay DefaultPlayerRegistrationDuringPlayOption = Bm3PlayerRegistrationOptionDuringPlay.Disabled;

    public const BM3StartingPositionsOption DefaultPlayerPositionsOption = BM3StartingPositionsOption.Disabled;

    public const BM3PlayerViewOption DefaultPlayerViewOption = BM3PlayerViewOption.NorthOnTop;

    public const Bm3RankingDisplayOption DefaultRankingDisplayOption = Bm3RankingDisplayOption.EndOfEachRound;

    public const Bm3ScoreRecapOption DefaultScoreRecapOption = Bm3ScoreRecapOption.Always;

    public const Bm3ViewResultsOption DefaultViewResultsOption = Bm3ViewResultsOption.OwnResultAndOtherResults;

    public const Bm3ScoreColumnOption DefaultScoreColumnOption = Bm3ScoreColumnOption.NorthSouthOnly;

    public const Bm3EnterHandrecordOption DefaultEnterHandrecordOption = Bm3EnterHandrecordOption.Disabled;

    public const Bm3ViewHandrecordOption DefaultViewHandrecordOption = Bm3ViewHandrecordOption.Disabled;

    public const Bm3LanguageOption DefaultLanguageOption = Bm3LanguageOption.English;

    public const BM3TdCallOption DefaultTdCallOption = BM3TdCallOption.Enabled;

    public const BM3ConfirmNPOption DefaultConfirmNPOption = BM3ConfirmNPOption.Disabled;

    public const Bm3ResultReentryOption DefaultResultReentryOption = Bm3ResultReentryOption.Enabled;

    public const Bm3NextRoundSeatingOption DefaultNextRoundSeatingOption = Bm3NextRoundSeatingOption.Enabled;

    public const Bm3ViewPercentagesOption DefaultViewOwnPercentageOption = Bm3ViewPercentagesOption.Enabled;

    public const Bm3HaltPlayOption DefaultHaltPLayOption = Bm3HaltPlayOption.Disabled;

    public const Bm3PlayerNumberMandatoryOption DefaultPlayerNumberMandatoryOption = Bm3PlayerNumberMandatoryOption.Disabled;

    public const Bm3SessionSummaryOption DefaultSessionSummaryOption = Bm3SessionSummaryOption.Enabled;

    public const Bm3KeepAliveOption DefaultKeepAliveOption = Bm3KeepAliveOption.Disabled;

    /// <summary>
    /// The timer values are bytes, and MaxTimerDuration equals byte.MaxValue, so any byte fits the
    /// duration range. The warning and break limits are 31. The timer getters return the Default
    /// constants, and no Validate method in this class covers these values.
    /// </summary>
    public const byte TimerDisabledValue = 0;
    public const byte DefaultTimerDuration = 30;
    public const byte DefaultWarningDuration = 4;
    public const byte DefaultBreakDuration = 2;
    public const byte MaxTimerDuration = 255;
    public const byte MaxWarningDuration = 31;
    public const byte MaxBreakDuration = 31;

    /// <summary>
    /// The settings argument is never read, so the result is a fresh all-defaults instance whatever
    /// the dictionary holds, including when it is null.
    /// </summary>
    public static IBridgemate3Settings CreateFromDictionary(Dictionary<string, string> settings)
    {
        return new DefaultBridgemate3Options();
    }

    public static Dictionary<string, string> Prune(Dictionary<string, string> settings)
    {
        // The round trip drops any key that GetSettingsDictionary does not write and re-serializes
        // the values it does write. The five display and audio numbers pass through the validators
        // on the way back out.
        return DefaultBridgemate3Options.GetSettingsDictionary(CompositeBridgemate3Options.CreateFromDictionary(settings, null));
    }

    /// <summary>
    /// Every key is passed through Uncapitalize before it is added. Dictionary.Add throws on a
    /// duplicate key, so the key names must stay distinct. The timer settings, BarOrdering and
    /// LastUpdated are not written, so they do not survive a Prune.
    /// </summary>
    public static Dictionary<string, string> GetSettingsDictionary(IBridgemate3Settings settings)
    {
        Dictionary<string, string> dictionary = new Dictionary<string, string>();
        // Out-of-range numbers are replaced before they are converted, so a DimMode of 20 is
        // written as "2". A null value stays null, and Nullable.ToString turns it into an empty
        // string.
        dictionary.Add("DimMode".Uncapitalize(), ValidateScreenDimModeOption(settings.DimMode).ToString());
        dictionary.Add("ScreenOffMode".Uncapitalize(), ValidateScreenOffOption(settings.ScreenOffMode).ToString());
        dictionary.Add("SleepMode".Uncapitalize(), ValidateSleepModeOption(settings.SleepMode).ToString());
        dictionary.Add("AudioVolume".Uncapitalize(), ValidateAudioVolumeOption(settings.AudioVolume).ToString());
        dictionary.Add("ScreenBrightness".Uncapitalize(), ValidateScreenBrightnessOption(settings.ScreenBrightness).ToString());
        // The PIN code is written as it is, without validation, and a null PIN is stored as a null
        // value rather than as text.
        dictionary.Add("TdPinCode".Uncapitalize(), settings.TdPinCode);
        // Casting to int? stores the enum's underlying number, such as "0" or "1", not the member
        // name. A null option becomes an empty string.
        dictionary.Add("ResultMethod".Uncapitalize(), ((int?)settings.ResultMethod).ToString());
        dictionary.Add("LeadcardEntry".Uncapitalize(), ((int?)settings.LeadcardEntry).ToString());
        dictionary.Add("PlayerRegistration".Uncapitalize(), ((int?)settings.PlayerRegistration).ToString());
        dictionary.Add("PlayerRegistrationDuringPlay".Uncapitalize(), ((int?)settings.PlayerRegistrationDuringPlay).ToString());
        dictionary.Add("StartingPositions".Uncapitalize(), ((int?)settings.StartingPositions).ToString());
        dictionary.Add("PlayerView".Uncapitalize(), ((int?)settings.PlayerView).ToString());
        dictionary.Add("ConfirmNP".Uncapitalize(), ((int?)settings.ConfirmNP).ToString());
        dictionary.Add("TdCall".Uncapitalize(), ((int?)settings.TdCall).ToString());
        dictionary.Add("RankingDisplay".Uncapitalize(), ((int?)settings.RankingDisplay).ToString());
        dictionary.Add("ResultReentry".Uncapitalize(), ((int?)settings.ResultReentry).ToString());
        dictionary.Add("NextRoundSeating".Uncapitalize(), ((int?)settings.NextRoundSeating).ToString());
        dictionary.Add("ScoreRecap".Uncapitalize(), ((int?)settings.ScoreRecap).ToString());
        dictionary.Add("ViewPercentages".Uncapitalize(), ((int?)settings.ViewPercentages).ToString());
        dictionary.Add("ScoreColumn".Uncapitalize(), ((int?)settings.ScoreColumn).ToString());
        dictionary.Add("ViewResults".Uncapitalize(), ((int?)settings.ViewResults).ToString());
        dictionary.Add("Language".Uncapitalize(), ((int?)settings.Language).ToString());
        dictionary.Add("ViewHandrecord".Uncapitalize(), ((int?)settings.ViewHandrecord).ToString());
        dictionary.Add("EnterHandrecord".Uncapitalize(), ((int?)settings.EnterHandrecord).ToString());
        dictionary.Add("PlayerRegistrationMandatory".Uncapitalize(), ((int?)settings.PlayerRegistrationMandatory).ToString());
        dictionary.Add("SessionSummary".Uncapitalize(), ((int?)settings.SessionSummary).ToString());
        // Unlike the other enum entries, GetValueOrDefault turns a null value into "0" here
        // instead of an empty string.
        dictionary.Add("WaitingForMovement".Uncapitalize(), ((int?)settings.WaitingForMovement).GetValueOrDefault().ToString());
        return dictionary;
    }

    /// <summary>
    /// Assigning a value has no effect: after setting DimMode to 9, reading it back still gives 2.
    /// The property is virtual, so a derived class can override it to return other values.
    /// </summary>
    public virtual byte? DimMode
    {
        get
        {
            return 2;
        }
        set
        {
        }
    }

    public virtual byte? ScreenOffMode
    {
        get
        {
            return 2;
        }
        set
        {
        }
    }

    public virtual byte? SleepMode
    {
        get
        {
            return 120;
        }
        set
        {
        }
    }

    public virtual byte? AudioVolume
    {
        get
        {
            return 2;
        }
        set
        {
        }
    }

    public virtual byte? ScreenBrightness
    {
        get
        {
            return 6;
        }
        set
        {
        }
    }

    /// <summary>
    /// Returns a fixed PIN string. Assigned values are discarded in the same way as for the numeric
    /// settings.
    /// </summary>
    public virtual string? TdPinCode
    {
        get
        {
            return "0000";
        }
        set
        {
        }
    }

    public virtual BM3ResultEntryMethod? ResultMethod
    {
        get
        {
            return BM3ResultEntryMethod.AmericanStyle;
        }
        set
        {
        }
    }

    public virtual Bm3LeadCardEntryOption? LeadcardEntry
    {
        get
        {
            return Bm3LeadCardEntryOption.EnabledNoValidation;
        }
        set
        {
        }
    }

    public virtual Bm3PlayerRegistrationOption? PlayerRegistration
    {
        get
        {
            return Bm3PlayerRegistrationOption.FirstRoundOnly;
        }
        set
        {
        }
    }

    public virtual Bm3PlayerRegistrationOptionDuringPlay? PlayerRegistrationDuringPlay
    {
        get
        {
            return Bm3PlayerRegistrationOptionDuringPlay.Disabled;
        }
        set
        {
        }
    }

    public virtual Bm3PlayerNumberMandatoryOption? PlayerRegistrationMandatory
    {
        get
        {
            return Bm3PlayerNumberMandatoryOption.Disabled;
        }
        set
        {
        }
    }

    /// <summary>
    /// Unlike most options here, this property is not virtual, so a derived class cannot override
    /// it. The same holds for PlayerView, ScoreColumn, ViewHandrecord, EnterHandrecord and
    /// WaitingForMovement.
    /// </summary>
    public BM3StartingPositionsOption? StartingPositions
    {
        get
        {
            return BM3StartingPositionsOption.Disabled;
        }
        set
        {
        }
    }

    public BM3PlayerViewOption? PlayerView
    {
        get
        {
            return BM3PlayerViewOption.NorthOnTop;
        }
        set
        {
        }
    }

    public virtual BM3ConfirmNPOption? ConfirmNP
    {
        get
        {
            return BM3ConfirmNPOption.Disabled;
        }
        set
        {
        }
    }

    public virtual BM3TdCallOption? TdCall
    {
        get
        {
            return BM3TdCallOption.Enabled;
        }
        set
        {
        }
    }

    public virtual Bm3RankingDisplayOption? RankingDisplay
    {
        get
        {
            return Bm3RankingDisplayOption.EndOfEachRound;
        }
        set
        {
        }
    }

    public virtual Bm3ResultReentryOption? ResultReentry
    {
        get
        {
            return Bm3ResultReentryOption.Enabled;
        }
        set
        {
        }
    }

    public virtual Bm3NextRoundSeatingOption? NextRoundSeating
    {
        get
        {
            return Bm3NextRoundSeatingOption.Enabled;
        }
        set
        {
        }
    }

    public virtual Bm3ScoreRecapOption? ScoreRecap
    {
        get
        {
            return Bm3ScoreRecapOption.Always;
        }
        set
        {
        }
    }

    public virtual Bm3ViewPercentagesOption? ViewPercentages
    {
        get
        {
            return Bm3ViewPercentagesOption.Enabled;
        }
        set
        {
        }
    }

    public virtual Bm3ViewResultsOption? ViewResults
    {
        get
        {
            return Bm3ViewResultsOption.OwnResultAndOtherResults;
        }
        set
        {
        }
    }

    public virtual Bm3SessionSummaryOption? SessionSummary
    {
        get
        {
            return Bm3SessionSummaryOption.Enabled;
        }
        set
        {
        }
    }

    public Bm3ScoreColumnOption? ScoreColumn
    {
        get
        {
            return Bm3ScoreColumnOption.NorthSouthOnly;
        }
        set
        {
        }
    }

    public virtual Bm3LanguageOption? Language
    {
        get
        {
            return Bm3LanguageOption.English;
        }
        set
        {
        }
    }

    public Bm3ViewHandrecordOption? ViewHandrecord
    {
        get
        {
            return Bm3ViewHandrecordOption.Disabled;
        }
        set
        {
        }
    }

    public Bm3EnterHandrecordOption? EnterHandrecord
    {
        get
        {
            return Bm3EnterHandrecordOption.Disabled;
        }
        set
        {
        }
    }

    /// <summary>
    /// Typed as Bm3KeepAliveOption, yet stored under the WaitingForMovement key, and it is the only
    /// option serialized with a 0 fallback.
    /// </summary>
    public Bm3KeepAliveOption? WaitingForMovement
    {
        get
        {
            return Bm3KeepAliveOption.Disabled;
        }
        set
        {
        }
    }

    /// <summary>
    /// This auto-property really stores its value and starts out null. GetSettingsDictionary does
    /// not include it.
    /// </summary>
    public Bm3BarOrderingOption? BarOrdering { get; set; }

    public Bm3HaltPlayOption? TimerHaltPlay
    {
        get { return Bm3HaltPlayOption.Disabled; }
        set { }
    }

    /// <summary>
    /// Reads the timer constants rather than literals, so changing DefaultTimerDuration,
    /// DefaultWarningDuration or DefaultBreakDuration does change these getters.
    /// </summary>
    public byte? TimerDuration
    {
        get { return DefaultTimerDuration; }
        set { }
    }

    public byte? TimerAlarm
    {
        get { return DefaultWarningDuration; }
        set { }
    }

    public byte? TimerBreak
    {
        get { return DefaultBreakDuration; }
        set { }
    }

    /// <summary>
    /// This property stores its value and holds DateTime.MinValue until it is set. It is copied by
    /// DefaultBM3Settings but is not serialized.
    /// </summary>
    public DateTime LastUpdated { get; set; }

    /// <summary>
    /// Always true for this class, whatever has been assigned.
    /// </summary>
    public bool IsDefault => true;

    /// <summary>
    /// Returns a shallow copy of this instance, cast to IBridgemate3Settings.
    /// </summary>
    public virtual IBridgemate3Settings DefaultBM3Settings()
    {
        // MemberwiseClone keeps the runtime type, so on a derived instance the copy is of the
        // derived class. Of the members in this class, only the stored BarOrdering and LastUpdated
        // values carry real state into the copy.
        return (IBridgemate3Settings)this.MemberwiseClone();
    }

    public virtual Dictionary<string, string> GetBM3SettingsDictionary()
    {
        // Passing this means any virtual getter overridden in a derived class supplies the
        // serialized value.
        return DefaultBridgemate3Options.GetSettingsDictionary(this);
    }

    /// <summary>
    /// Null passes through unchanged, 1 to 7 is kept, and anything else becomes the default. For
    /// example, 0 becomes 6, 8 becomes 6 and 5 stays 5.
    /// </summary>
    public static byte? ValidateScreenBrightnessOption(byte? brightness)
    {
        if (!brightness.HasValue)
        {
            return null;
        }

        if ((int)brightness.GetValueOrDefault() < 1 || (int)brightness.GetValueOrDefault() > 7)
        {
            return 6;
        }

        return brightness;
    }

    public static byte? ValidateScreenDimModeOption(byte? dimMode)
    {
        if (!dimMode.HasValue)
        {
            return null;
        }

        // A byte is never below zero, so only values above 15 are replaced. For example, 16
        // becomes 2 while 15 is kept.
        if ((int)dimMode.GetValueOrDefault() < 0 || (int)dimMode.GetValueOrDefault() > 15)
        {
            return 2;
        }

        return dimMode;
    }

    public static byte? ValidateScreenOffOption(byte? screenOff)
    {
        if (!screenOff.HasValue)
        {
            return null;
        }

        // The same rule as for dim mode applies: only a value from 16 to 255 is replaced with 2,
        // and null stays null.
        if ((int)screenOff.GetValueOrDefault() < 0 || (int)screenOff.GetValueOrDefault() > 15)
        {
            return 2;
        }

        return screenOff;
    }

    public static byte? ValidateSleepModeOption(byte? sleepMode)
    {
        if (!sleepMode.HasValue)
        {
            return null;
        }

        // Only values above 120 are replaced. For example, 121 becomes 120 and 0 is kept.
        if ((int)sleepMode.GetValueOrDefault() < 0 || (int)sleepMode.GetValueOrDefault() > 120)
        {
            return 120;
        }

        return sleepMode;
    }

    public static byte? ValidateAudioVolumeOption(byte? volume)
    {
        if (!volume.HasValue)
        {
            return null;
        }

        // Only values above 15 are replaced. For example, a volume of 200 becomes 2 and 15 is
        // kept.
        if ((int)volume.GetValueOrDefault() < 0 || (int)volume.GetValueOrDefault() > 15)
        {
            return 2;
        }

        return volume;
    }
}
