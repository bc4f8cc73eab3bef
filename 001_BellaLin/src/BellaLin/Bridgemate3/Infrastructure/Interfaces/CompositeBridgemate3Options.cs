/*
 * Presents Bridgemate3 device settings as a layered view. Each getter reads a priority settings
 * object, then a fallback, then a default options instance, and takes the first non-null value.
 * Setters write only to the priority layer, so the fallback and defaults are never changed through
 * this class. Numeric getters clamp the chosen value to a per-setting ceiling, and the TD pin code
 * must be exactly four digits at a layer before that layer wins. CreateFromDictionary builds an
 * instance from string key/value pairs by filling a new EmptyBridgemate3Settings priority layer
 * through these setters.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text.RegularExpressions;
using static BellaLin.Bridgemate3.Infrastructure.Models.BridgemateModel;
using BellaLin.Framework.Net5.Extensions;

namespace BellaLin.Bridgemate3.Infrastructure.Interfaces;

public class CompositeBridgemate3Options : IBridgemate3Settings
{
    /// <summary>
    /// Ceiling applied when SleepMode is read, so a stored 200 reads back as 120.
    /// </summary>
    public const byte MaxSleepModeValue = 120;
    /// <summary>
    /// Ceiling applied when DimMode and ScreenOffMode are read.
    /// </summary>
    public const byte Max15Options = 15;
    /// <summary>
    /// Ceiling applied when AudioVolume and ScreenBrightness are read.
    /// </summary>
    public const byte Max7Options = 7;
    /// <summary>
    /// Exact digit count that IsValidTdPincode requires; it is built into the regex pattern there.
    /// </summary>
    public const int TdPincodeLength = 4;


    #region Static methods
    /// <summary>
    /// Builds a new default options object on every call and returns its dictionary form, so
    /// callers never share one instance.
    /// </summary>
    public static Dictionary<string, string> GetDefaultSettings()
    {
        return new DefaultBridgemate3Options().GetBM3SettingsDictionary();
    }

    /// <summary>
    /// Keys are looked up as property names with the first letter lowered by Uncapitalize, e.g.
    /// "dimMode". LastUpdated is the only key used as written, without Uncapitalize. A missing or
    /// unparsable entry leaves that property null, so reads fall through to fallbackSettings, or to
    /// the defaults when no fallback is given.
    /// </summary>
    public static CompositeBridgemate3Options CreateFromDictionary(
        Dictionary<string, string> settingsDic,
        IBridgemate3Settings fallbackSettings = null)
    {
        // A missing or non-numeric value gives 0, which makes LastUpdated a DateTime of 0 ticks
        // rather than failing.
        long ConvertToLong(string settingsString)
        {
            return long.TryParse(settingsDic.SafeGet(settingsString), out var result) ? result : 0;
        }
        // TryParse rejects text outside 0..255 or non-numeric, giving null: "300" becomes null,
        // and the getter then falls back. Values within 0..255 but above a ceiling are kept and
        // only clamped when read.
        byte? ConvertToByte(string settingsString)
        {
            return byte.TryParse(settingsDic.SafeGet(settingsString), out var result) ? result : null;
        }
        // Parsing to the enum is delegated to the ParseToEnum extension on the looked-up string.
        TEnum? ConvertToEnumNullable<TEnum>(string settingsString)
            where TEnum : struct
        {
            return settingsDic.SafeGet(settingsString).ParseToEnum<TEnum>();
        }
        // Empty or whitespace text becomes null here. Any other text is stored and only checked by
        // the TdPinCode getter.
        string? ConvertToString(string settingsString)
        {
            var str = settingsDic.SafeGet(settingsString);
            return str.IsNullOrWhiteSpace() ? null : str;
        }

        // Every assignment below runs a property setter, so layered values land in the new
        // priority layer. WaitingForMovement is an auto-property and is stored on this composite
        // instead.
        var settings = new CompositeBridgemate3Options(new EmptyBridgemate3Settings(), fallbackSettings)
        {
            WaitingForMovement = ConvertToEnumNullable<Bm3KeepAliveOption>(nameof(WaitingForMovement)
                .Uncapitalize()),
            LastUpdated = new DateTime(ConvertToLong(nameof(LastUpdated))),
            DimMode = ConvertToByte(nameof(DimMode).Uncapitalize()),
            Language = ConvertToEnumNullable<Bm3LanguageOption>(nameof(Language).Uncapitalize()),
            AudioVolume = ConvertToByte(nameof(AudioVolume).Uncapitalize()),
            LeadcardEntry = ConvertToEnumNullable<Bm3LeadCardEntryOption>(nameof(LeadcardEntry).Uncapitalize()),
            NextRoundSeating = ConvertToEnumNullable<Bm3NextRoundSeatingOption>(nameof(NextRoundSeating)
                .Uncapitalize()),
            PlayerRegistration = ConvertToEnumNullable<Bm3PlayerRegistrationOption>(nameof(PlayerRegistration)
                .Uncapitalize()),
            PlayerRegistrationDuringPlay = ConvertToEnumNullable<Bm3PlayerRegistrationOptionDuringPlay>(
                nameof(PlayerRegistrationDuringPlay)
                    .Uncapitalize()),
            StartingPositions = ConvertToEnumNullable<BM3StartingPositionsOption>(nameof(StartingPositions)
                .Uncapitalize()),
            PlayerView = ConvertToEnumNullable<BM3PlayerViewOption>(nameof(PlayerView).Uncapitalize()),
            ResultMethod = ConvertToEnumNullable<BM3ResultEntryMethod>(nameof(ResultMethod)
                .Uncapitalize()),
            RankingDisplay = ConvertToEnumNullable<Bm3RankingDisplayOption>(nameof(RankingDisplay)
                .Uncapitalize()),
            ResultReentry = ConvertToEnumNullable<Bm3ResultReentryOption>(nameof(ResultReentry)
                .Uncapitalize()),
            ScoreRecap = ConvertToEnumNullable<Bm3ScoreRecapOption>(nameof(ScoreRecap).Uncapitalize()),
            ScreenBrightness = ConvertToByte(nameof(ScreenBrightness).Uncapitalize()),
            ScreenOffMode = ConvertToByte(nameof(ScreenOffMode).Uncapitalize()),
            SleepMode = ConvertToByte(nameof(SleepMode).Uncapitalize()),
            ConfirmNP = ConvertToEnumNullable<BM3ConfirmNPOption>(nameof(ConfirmNP).Uncapitalize()),
            TdCall = ConvertToEnumNullable<BM3TdCallOption>(nameof(TdCall).Uncapitalize()),
            TdPinCode = ConvertToString(nameof(TdPinCode).Uncapitalize()),

            ViewPercentages = ConvertToEnumNullable<Bm3ViewPercentagesOption>(nameof(ViewPercentages).Uncapitalize()),
            ViewResults = ConvertToEnumNullable<Bm3ViewResultsOption>(nameof(ViewResults).Uncapitalize()),
            ScoreColumn = ConvertToEnumNullable<Bm3ScoreColumnOption>(nameof(ScoreColumn).Uncapitalize()),
            ViewHandrecord = ConvertToEnumNullable<Bm3ViewHandrecordOption>(nameof(ViewHandrecord).Uncapitalize()),
            EnterHandrecord = ConvertToEnumNullable<Bm3EnterHandrecordOption>(nameof(EnterHandrecord).Uncapitalize()),
            SessionSummary = ConvertToEnumNullable<Bm3SessionSummaryOption>(nameof(SessionSummary).Uncapitalize()),
            PlayerRegistrationMandatory = ConvertToEnumNullable<Bm3PlayerNumberMandatoryOption>(
                nameof(PlayerRegistrationMandatory)
                    .Uncapitalize())
        };
        return settings;
    }
    #endregion

    #region Members
    /// <summary>
    /// Receives every write made through the layered setters.
    /// </summary>
    private readonly IBridgemate3Settings _prioritySettings;
    /// <summary>
    /// Second layer read; it is the default instance itself when no fallback was passed.
    /// </summary>
    private readonly IBridgemate3Settings _fallbackSettings;

    /// <summary>
    /// Created per composite as the last layer. The numeric getters apply ! to its values, so they
    /// expect it to supply a value for each clamped setting.
    /// </summary>
    private readonly IBridgemate3Settings
        _defaultSettings;

    /// <summary>
    /// A null priority layer throws ArgumentException carrying the parameter name. A null fallback
    /// makes the defaults serve as both the second and third layer.
    /// </summary>
    public CompositeBridgemate3Options(
        IBridgemate3Settings prioritySettings,
        IBridgemate3Settings? fallbackSettings = null)
    {
        _prioritySettings = prioritySettings ?? throw new ArgumentException(nameof(prioritySettings));
        _defaultSettings = new DefaultBridgemate3Options();
        _fallbackSettings = fallbackSettings ?? _defaultSettings;
    }

    /// <summary>
    /// Has no fallback; both read and write pass straight to the priority layer.
    /// </summary>
    public DateTime LastUpdated
    {
        get => _prioritySettings.LastUpdated;
        set => _prioritySettings.LastUpdated = value;
    }

    /// <summary>
    /// Reports false whatever the layers contain.
    /// </summary>
    public bool IsDefault => false;

    public virtual byte? DimMode
    {
        // Example: priority null, fallback 20 gives Math.Min(15, 20) = 15. The getter always
        // yields a value, and the setter stores the unclamped value.
        get => Math.Min(Max15Options, _prioritySettings.DimMode ?? _fallbackSettings.DimMode ?? _defaultSettings.DimMode!.Value);
        set => _prioritySettings.DimMode = value;
    }

    public virtual byte? ScreenOffMode
    {
        get => Math.Min(Max15Options, _prioritySettings.ScreenOffMode ?? _fallbackSettings.ScreenOffMode ?? _defaultSettings.ScreenOffMode!.Value);
        set => _prioritySettings.ScreenOffMode = value;
    }

    public virtual byte? SleepMode
    {
        // Example: a priority value of 150 reads as 120.
        get => Math.Min(MaxSleepModeValue, _prioritySettings.SleepMode ?? _fallbackSettings.SleepMode ?? _defaultSettings.SleepMode!.Value);
        set => _prioritySettings.SleepMode = value;
    }

    public virtual byte? AudioVolume
    {
        // Example: priority null, fallback 9 reads as 7.
        get => Math.Min(Max7Options, _prioritySettings?.AudioVolume ?? _fallbackSettings.AudioVolume ?? _defaultSettings.AudioVolume!.Value);
        set => _prioritySettings.AudioVolume = value;
    }

    public virtual byte? ScreenBrightness
    {
        get => Math.Min(Max7Options, _prioritySettings?.ScreenBrightness ?? _fallbackSettings.ScreenBrightness ?? _defaultSettings.ScreenBrightness!.Value);
        set => _prioritySettings.ScreenBrightness = value;
    }

    /// <summary>
    /// Unlike the other getters, a layer is skipped when its pin fails validation, not only when it
    /// is null. Example: priority "12a4" or "123" is skipped, and a fallback of "0000" is returned.
    /// The default layer's pin is returned without any check.
    /// </summary>
    public virtual string? TdPinCode
    {
        get
        {
            // Validate priority settings first
            if (IsValidTdPincode(_prioritySettings.TdPinCode))
            {
                return _prioritySettings.TdPinCode;
            }

            // Validate fallback settings
            if (IsValidTdPincode(_fallbackSettings.TdPinCode))
            {
                return _fallbackSettings.TdPinCode;
            }

            // Use default settings as last resort
            return _defaultSettings.TdPinCode;
        }
        // The value is stored without validation. An invalid pin stays in the priority layer but
        // is ignored when read.
        set => _prioritySettings.TdPinCode = value;
    }

    public virtual BM3ResultEntryMethod? ResultMethod
    {
        // Enum settings take the first non-null layer with no range check, and return null if all
        // three layers are null.
        get => _prioritySettings?.ResultMethod ??
                    _fallbackSettings.ResultMethod ??
                    _defaultSettings.ResultMethod;
        set => _prioritySettings.ResultMethod = value;
    }

    public virtual Bm3LeadCardEntryOption? LeadcardEntry
    {
        get => _prioritySettings?.LeadcardEntry ??
                    _fallbackSettings.LeadcardEntry ??
                    _defaultSettings.LeadcardEntry;
        set => _prioritySettings.LeadcardEntry = value;
    }

    public virtual Bm3PlayerRegistrationOption? PlayerRegistration
    {
        get => _prioritySettings.PlayerRegistration ??
               _fallbackSettings.PlayerRegistration ??
               _defaultSettings.PlayerRegistration;
        set => _prioritySettings.PlayerRegistration = value;
    }

    public virtual Bm3PlayerRegistrationOptionDuringPlay? PlayerRegistrationDuringPlay
    {
        get => _prioritySettings.PlayerRegistrationDuringPlay ??
               _fallbackSettings?.PlayerRegistrationDuringPlay ??
               _defaultSettings.PlayerRegistrationDuringPlay;
        set => _prioritySettings.PlayerRegistrationDuringPlay = value;
    }

    public virtual Bm3PlayerNumberMandatoryOption? PlayerRegistrationMandatory
    {
        get => _prioritySettings.PlayerRegistrationMandatory ??
               _fallbackSettings?.PlayerRegistrationMandatory ??
               _defaultSettings.PlayerRegistrationMandatory;
        set => _prioritySettings.PlayerRegistrationMandatory = value;
    }

    public BM3StartingPositionsOption? StartingPositions
    {
        get => _prioritySettings.StartingPositions ??
               _fallbackSettings?.StartingPositions ??
               _defaultSettings.StartingPositions;
        set => _prioritySettings.StartingPositions = value;
    }

    public BM3PlayerViewOption? PlayerView
    {
        get => _prioritySettings?.PlayerView ??
               _fallbackSettings?.PlayerView ??
               _defaultSettings.PlayerView;
        set => _prioritySettings.PlayerView = value;
    }

    public virtual BM3ConfirmNPOption? ConfirmNP
    {
        get => _prioritySettings.ConfirmNP ??
                    _fallbackSettings.ConfirmNP ??
                    _defaultSettings.ConfirmNP;
        set => _prioritySettings.ConfirmNP = value;
    }

    public virtual BM3TdCallOption? TdCall
    {
        get => _prioritySettings.TdCall ??
                    _fallbackSettings.TdCall ??
                    _defaultSettings.TdCall;
        set => _prioritySettings.TdCall = value;
    }

    public virtual Bm3RankingDisplayOption? RankingDisplay
    {
        get => _prioritySettings.RankingDisplay ??
               _fallbackSettings?.RankingDisplay ??
               _defaultSettings.RankingDisplay;
        set => _prioritySettings.RankingDisplay = value;
    }

    public virtual Bm3ResultReentryOption? ResultReentry
    {
        get => _prioritySettings.ResultReentry ??
                    _fallbackSettings.ResultReentry ??
                    _defaultSettings.ResultReentry;
        set => _prioritySettings.ResultReentry = value;
    }

    public virtual Bm3NextRoundSeatingOption? NextRoundSeating
    {
        get =>
            _prioritySettings.NextRoundSeating ?? _fallbackSettings.NextRoundSeating ??
            _defaultSettings.NextRoundSeating;
        set => _prioritySettings.NextRoundSeating = value;
    }

    public virtual Bm3ScoreRecapOption? ScoreRecap
    {
        get => _prioritySettings.ScoreRecap ??
                    _fallbackSettings.ScoreRecap ??
                    _defaultSettings.ScoreRecap;
        set => _prioritySettings.ScoreRecap = value;
    }

    public virtual Bm3ViewPercentagesOption? ViewPercentages
    {
        get => _prioritySettings?.ViewPercentages ??
                    _fallbackSettings.ViewPercentages ??
                    _defaultSettings.ViewPercentages;
        set => _prioritySettings.ViewPercentages = value;
    }

    public virtual Bm3ViewResultsOption? ViewResults
    {
        get => _prioritySettings.ViewResults ??
                    _fallbackSettings.ViewResults ??
                    _defaultSettings.ViewResults;
        set => _prioritySettings.ViewResults = value;
    }

    public virtual Bm3SessionSummaryOption? SessionSummary
    {
        get => _prioritySettings.SessionSummary ??
                    _fallbackSettings.SessionSummary ??
                    _defaultSettings.SessionSummary;
        set => _prioritySettings.SessionSummary = value;
    }

    public virtual Bm3ScoreColumnOption? ScoreColumn
    {
        get => _prioritySettings.ScoreColumn ??
                    _fallbackSettings.ScoreColumn ??
                    _defaultSettings.ScoreColumn;
        set => _prioritySettings.ScoreColumn = value;
    }

    public virtual Bm3LanguageOption? Language
    {
        get => _prioritySettings.Language ??
                    _fallbackSettings.Language ??
                    _defaultSettings.Language;
        set => _prioritySettings.Language = value;
    }

    public virtual Bm3ViewHandrecordOption? ViewHandrecord
    {
        get => _prioritySettings.ViewHandrecord ??
                    _fallbackSettings.ViewHandrecord ??
                    _defaultSettings.ViewHandrecord;
        set => _prioritySettings.ViewHandrecord = value;
    }

    public virtual Bm3EnterHandrecordOption? EnterHandrecord
    {
        get => _prioritySettings.EnterHandrecord ??
                    _fallbackSettings.EnterHandrecord ??
                    _defaultSettings.EnterHandrecord;
        set => _prioritySettings.EnterHandrecord = value;
    }

    /// <summary>
    /// Not layered and not filled by CreateFromDictionary; it starts null and is held on this
    /// object.
    /// </summary>
    public virtual Models.BridgemateModel.ConnectionMode? BM3ConnectionMode { get; set; }

    /// <summary>
    /// Held on the composite, not the priority layer, so it does not appear in that layer's own
    /// values.
    /// </summary>
    public virtual Bm3KeepAliveOption? WaitingForMovement { get; set; }

    #endregion

    #region Legacy Properties

    /// <summary>
    /// These legacy settings are plain auto-properties with no fallback, and CreateFromDictionary
    /// does not fill them.
    /// </summary>
    public Bm3BarOrderingOption? BarOrdering { get; set; }

    public Bm3HaltPlayOption? TimerHaltPlay { get; set; }

    public byte? TimerDuration { get; set; }

    public byte? TimerAlarm { get; set; }

    public byte? TimerBreak { get; set; }

    #endregion


    /// <summary>
    /// MemberwiseClone makes a shallow copy: the copy shares the same priority, fallback and
    /// default objects. Its setters therefore write into the same priority layer, while its
    /// auto-property values are separate copies.
    /// </summary>
    public virtual IBridgemate3Settings DefaultBM3Settings()
    {
        return (CompositeBridgemate3Options)MemberwiseClone();
    }

    /// <summary>
    /// Hands the composite itself, not a single layer, to the static helper on
    /// DefaultBridgemate3Options.
    /// </summary>
    public virtual Dictionary<string, string> GetBM3SettingsDictionary()
    {
        return DefaultBridgemate3Options.GetSettingsDictionary(this);
    }

    #region Helper Methods

    /// <summary>
    /// Validates if the provided pincode string is valid for TD operations.
    /// </summary>
    /// <param name="pincode">The pincode to validate</param>
    /// <returns>True if the pincode is valid, false otherwise</returns>
    private bool IsValidTdPincode(string? pincode)
    {
        // With TdPincodeLength 4, the interpolated pattern is ^[0-9]{4}$, because a doubled brace
        // gives a literal brace. "0123" passes, while "123" and "12345" fail. Null returns false
        // before the regex runs.
        return pincode != null && Regex.IsMatch(pincode, $"^[0-9]{{{TdPincodeLength}}}$");
    }
    #endregion
}
