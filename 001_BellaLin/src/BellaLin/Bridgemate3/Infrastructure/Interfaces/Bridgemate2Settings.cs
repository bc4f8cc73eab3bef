/*
 * Holds one table's scoring-terminal options as nullable values, and can build them from built-in
 * defaults or from a dictionary of raw strings, fill the gaps and check the PIN code.
 * CreateFromDictionary clones a defaults object and uppercases the incoming keys. It then walks
 * the name/setter pairs from GetBooleanProperties and GetEnumProperties, parses each matched
 * string and passes it to the setter. ScoreRecapOption is the one stored state behind two boolean
 * views, BM2ScoreRecap and BM2AutoShowScoreRecap, whose setters record two private flags and
 * recompute the option through SetScoreRecap. SetDefaultsForUnspecifiedValues replaces nulls from
 * a defaults object. Validate, through IsValidPincode, reports a PIN that is not exactly four
 * digits.
 */
using BellaLin.Framework.Net5.Extensions;

namespace BellaLin.Bridgemate3.Infrastructure.Interfaces;

public class Bridgemate2Settings : IBridgemate2Settings, System.ComponentModel.DataAnnotations.IValidatableObject, IBridgemateSettings
{
    /// <summary>
    /// Key strings exposed as public constants. Two of them differ from their names:
    /// HandrecordSetting holds "Handrecords" and TdSettings holds "TDSettings". Callers should use
    /// the constant rather than rebuild the string from the name.
    /// </summary>
    public const string PreviousResultsSettings = "PreviousResultsSettings";
    public const string BehaviourSettings = "BehaviourSettings";
    public const string IntervalSettings = "IntervalSettings";
    public const string ContractSettings = "ContractSettings";
    public const string PairNumberEntrySettings = "PairNumberEntrySettings";
    public const string PlayerNameSetting = "PlayerNameSetting";
    public const string RankingAndSummarySetting = "RankingAndSummarySetting";
    public const string HandrecordSetting = "Handrecords";
    public const string TdSettings = "TDSettings";
    public const string AdditionalSettings = "AdditionalSettings";
    public const string AutoBoardNumberSetting = "AutoBoardNumberSetting";
    public const string MemberNumberSetting = "MemberNumberSetting";
    public const string OptionalSettings = "OptionalSettings";
    public const string MemberNumberNoBlankEntrySetting = "MemberNumberNoBlankEntrySetting";
    public const string ResetKeySetting = "ResetKeySetting";
    /// <summary>
    /// This must stay a compile-time constant, because IsValidPincode uses it inside a property
    /// pattern and patterns only accept constants. Validate also puts it into its error message.
    /// </summary>
    public const int PincodeLength = 4;

    /// <summary>
    /// These hold the last values given to the BM2ScoreRecap and BM2AutoShowScoreRecap setters;
    /// null means never set or set to null. They only feed SetScoreRecap, while the getters read
    /// ScoreRecapOption, so after a direct assignment to ScoreRecapOption the flags and the option
    /// can disagree.
    /// </summary>
    private bool? _bm2ScoreRecap;
    private bool? _bmAutoScoreRecap;

    /// <summary>
    /// Starts from DefaultSettings with the given section and table, then overrides five options;
    /// the PIN given here passes IsValidPincode.
    /// </summary>
    public static Bridgemate2Settings TestableSettings(int sectionNumber, int tableNumber)
    {
        var settings = DefaultSettings(sectionNumber, tableNumber);
        settings.BM2PINcode = "1351";
        settings.BM2ResetFunctionKey = true;
        settings.BM2ShowPlayerNames = Bm2ShowPlayerNamesOption.ShowInAllRounds;
        settings.BM2PairNumberEntry = Bm2PairNumberEntryOption.Optional;
        settings.BM2NameSource = Bm2NameSource.NoExternalSource;

        return settings;
    }

    public static Bridgemate2Settings CreateFromDictionary(Dictionary<string, string> settings, IBridgemate2Settings defaults)
    {
#pragma warning disable S3236
        // Only the dictionary is checked; a null defaults is replaced below instead of rejected.
        if (settings == null)
            throw new ArgumentNullException(nameof(settings));
#pragma warning restore S3236

        // With no defaults given, the result starts from DefaultSettings() with section and table
        // 0. Otherwise it inherits the section, table and private recap flags of the defaults
        // object through the clone.
        defaults ??= DefaultSettings();
        // The cast needs defaults.Clone() to return a Bridgemate2Settings; any other return type
        // makes it throw InvalidCastException. The clone is the object changed, because the
        // setters from GetBooleanProperties and GetEnumProperties write to the instance they were
        // taken from.
        var result = (Bridgemate2Settings)defaults.Clone();
        // Uppercasing both sides makes lookups ignore case, so an input key "bm2namesource" and
        // the name "Bm2NameSource" in GetEnumProperties both become "BM2NAMESOURCE". Two input
        // keys that differ only by case collide here, and ToDictionary throws ArgumentException.
        var ucSettings = settings.ToDictionary(kvp => kvp.Key.ToUpper(), kvp => kvp.Value);

        // Worked trace from DefaultSettings, where both recap flags are false: "1" for
        // BM2ScoreRecap calls SetScoreRecap(true, false) and gives UseScoreRecap. Then "1" for
        // BM2AutoShowScoreRecap calls SetScoreRecap(true, true) and gives AutomaticScoreRecap.
        foreach (var (option, action) in result.GetBooleanProperties())
        {
            var s = ucSettings.SafeGet(option.ToUpper());

            // When no value is found, the option keeps the value copied from defaults.
            if (s == null) continue;

            // Integer text is tried first: "0" gives false, and any other integer, such as "1" or
            // "-1", gives true.
            if (int.TryParse(s, out var nInt)) //used for old versions of 'setup.ini'
            {
                action(Convert.ToBoolean(nInt));
            }
            else if (bool.TryParse(s, out var b)) //used for new versions of 'setup.ini'
            {
                // Text that is neither an integer nor a boolean, such as "yes", is skipped without
                // error and the copied value stays.
                action(b);
            }
        }

        foreach (var (option, action) in result.GetEnumProperties())
        {
            var s = ucSettings.SafeGet(option.ToUpper());

            if (s == null) continue;

            // Only integer text is used, and the casts inside the setters do not check enum
            // ranges, so a number outside an enum's defined values is stored as given. A PIN
            // written "0042" arrives here as 42 and is formatted back to "0042".
            if (int.TryParse(s, out var nInt))
            {
                action(nInt);
            }
        }

#pragma warning disable S1067
        // The pattern `is false` matches only an explicit false, so a null BM2EnterHandRecord
        // leaves the timing option alone. DefaultSettings pairs false with AtEndOfRound, so with
        // it as the base, a dictionary that does not turn hand-record entry on ends with
        // DoNotEnter.
        if (result.BM2EnterHandRecord is false)
            result.BM2EnterHandRecordWhen = Bm2EnterHandrecordWhenOption.DoNotEnter;
#pragma warning restore S1067

        // The result is not validated here; a badly formed PIN from the dictionary is only
        // reported by Validate.
        return result;
    }

    /// <summary>
    /// Builds a new instance on every read. Section and table are 0, and every nullable option,
    /// ScoreRecapOption and both private recap flags are null.
    /// </summary>
    public static Bridgemate2Settings EmptySettings => new();

    public static Bridgemate2Settings DefaultSettings(int sectionNumber = 0, int tableNumber = 0)
    {
        // Initializers run after the constructor, in written order. ScoreRecapOption is set first
        // and then rewritten by the BM2ScoreRecap and BM2AutoShowScoreRecap setters; both call
        // SetScoreRecap with false, which leaves NoScoreRecap and both private flags false.
        // Profile, WaitForNewRoundInfo and HasTeamImpScoring stay null.
        return new Bridgemate2Settings(sectionNumber, tableNumber)
        {
            LastUpdated = DateTime.MinValue,
            ShowResults = true,
            ShowOwnResult = true,
            RepeatResults = false,
            ShowPercentage = true,
            GroupSections = false,
            ScorePoints = Bm2PointScorePerspectiveOption.FromDeclarer,
            EnterResultsMethod = BM2ResultEntryMethod.NumberOfTricks,
            ShowPairNumbers = true,
            IntermediateResults = false,
            AutopoweroffTime = 20,
            VerificationTime = 2,
            ShowContract = Bm2ContractRepresentationOption.UseLetter,
            LeadCard = false,
            MaximumResults = 0,
            MemberNumbers = false,
            MemberNumbersNoBlankEntry = false,
            BoardOrderVerification = true,
            HandRecordValidation = true,
            AutoShutDownBPC = false,
            BM2PINcode = "0000",
            BM2ConfirmNP = false,
            BM2TDCall = false,
            BM2RemainingBoards = true,
            BM2NextSeatings = true,
            ScoreRecapOption = Bm2ScoreRecapOption.NoScoreRecap,
            BM2ScoreRecap = false,
            BM2AutoShowScoreRecap = false,
            BM2ScoreCorrection = false,
            BM2AutoBoardNumber = true,
            BM2FirstBoardManually = false,
            BM2ValidateLeadCard = false,
            BM2ResultsOverview = Bm2ResultsOverviewOption.FrequencyList6lines1column,
            BM2ShowPlayerNames = Bm2ShowPlayerNamesOption.DoNotShow,
            BM2Ranking = Bm2ShowRankingOption.DoNotShow,
            BM2GameSummary = false,
            BM2SummaryPoints = Bm2SummaryPointOption.Matchpoints,
            BM2PairNumberEntry = Bm2PairNumberEntryOption.NoEntry,
            BM2ResetFunctionKey = true,
            BM2RecordBidding = false,
            BM2RecordPlay = false,
            BM2ValidateRecording = false,
            BM2ShowHands = false,
            NumberValidation = Bm2NumberValidationOption.NoValidation,
            BM2NumberEntryEachRound = false,
            BM2NumberEntryPreloadValues = false,
            BM2NameSource = Bm2NameSource.PlayerNamesTable,
            BM2ViewHandRecord = false,
            BM2EnterHandRecord = false,
            BM2EnterHandRecordWhen = Bm2EnterHandrecordWhenOption.AtEndOfRound,
            BM2TextBasedNumber = false
        };
    }

    /// <summary>
    /// Sets only the section and table; every option stays null until assigned, as in
    /// EmptySettings.
    /// </summary>
    public Bridgemate2Settings(int sectionNumber = 0, int tableNumber = 0)
    {
        SectionNumber = sectionNumber;
        TableNumber = tableNumber;
    }

    public DateTime LastUpdated { get; set; }

    public int SectionNumber { get; set; }

    public int TableNumber { get; set; }

    public string? Profile { get; set; }

    /// <summary>
    /// A null option here means not specified, and SetDefaultsForUnspecifiedValues fills it from a
    /// defaults object.
    /// </summary>
    public bool? ShowResults { get; set; }

    public bool? ShowOwnResult { get; set; }

    public bool? RepeatResults { get; set; }

    public int? MaximumResults { get; set; }

    public bool? ShowPercentage { get; set; }

    public bool? GroupSections { get; set; }

    public Bm2PointScorePerspectiveOption? ScorePoints { get; set; }

    public BM2ResultEntryMethod? EnterResultsMethod { get; set; }

    public bool? ShowPairNumbers { get; set; }

    public bool? IntermediateResults { get; set; }

    public int? AutopoweroffTime { get; set; }

    public int? VerificationTime { get; set; }

    public Bm2ContractRepresentationOption? ShowContract { get; set; }

    public bool? LeadCard { get; set; }

    public bool? MemberNumbers { get; set; }

    public bool? MemberNumbersNoBlankEntry { get; set; }

    public bool? BoardOrderVerification { get; set; }

    public bool? HandRecordValidation { get; set; }

    public bool? AutoShutDownBPC { get; set; }

    /// <summary>
    /// Stored as text so that leading zeros survive. IsValidPincode defines the accepted form,
    /// exactly four digits, but assigning here does not check it.
    /// </summary>
    public string? BM2PINcode { get; set; }

    public bool? BM2ConfirmNP { get; set; }

    public bool? BM2RemainingBoards { get; set; }

    public bool? BM2NextSeatings { get; set; }

    /// <summary>
    /// The single stored state behind the two recap booleans below. Assigning it directly does not
    /// update the private flags, so a later setter call recomputes it from those flags.
    /// </summary>
    public Bm2ScoreRecapOption? ScoreRecapOption { get; set; }

    /// <summary>
    /// If either argument is null the result is NoScoreRecap. Otherwise recap on with auto on gives
    /// AutomaticScoreRecap, recap on with auto off gives UseScoreRecap, and recap off gives
    /// NoScoreRecap.
    /// </summary>
    public Bm2ScoreRecapOption SetScoreRecap(bool? useScoreRecap, bool? autoScoreRecap)
    {
        if (useScoreRecap is null || autoScoreRecap is null)
        {
            ScoreRecapOption = Bm2ScoreRecapOption.NoScoreRecap;
        }
        else if (useScoreRecap.Value)
        {
            ScoreRecapOption = autoScoreRecap.Value
                ? Bm2ScoreRecapOption.AutomaticScoreRecap
                : Bm2ScoreRecapOption.UseScoreRecap;
        }
        else
        {
            ScoreRecapOption = Bm2ScoreRecapOption.NoScoreRecap;
        }

        // Every branch assigns a non-null option, so reading Value here cannot throw. Callers can
        // use either the return value or the property.
        return ScoreRecapOption.Value;
    }

    public bool? BM2ScoreRecap
    {
        // Derived from ScoreRecapOption rather than the private flag, so it never returns null. It
        // reads true for both UseScoreRecap and AutomaticScoreRecap.
        get => ScoreRecapOption != Bm2ScoreRecapOption.NoScoreRecap;
        set
        {
            // Setting null stores null here, and SetScoreRecap then gives NoScoreRecap whatever
            // the auto flag holds.
            _bm2ScoreRecap = value;
            // An auto flag that was never set counts as false, so setting only this property to
            // true gives UseScoreRecap.
            SetScoreRecap(_bm2ScoreRecap, _bmAutoScoreRecap ?? false);
        }
    }

    public bool? BM2AutoShowScoreRecap
    {
        // True only for AutomaticScoreRecap, so with recap on but auto off this reads false.
        get => ScoreRecapOption == Bm2ScoreRecapOption.AutomaticScoreRecap;
        set
        {
            _bmAutoScoreRecap = value;
            // If the recap flag was never set, the auto value stands in for it. Setting only this
            // property to true gives SetScoreRecap(true, true), which is AutomaticScoreRecap, and
            // false gives NoScoreRecap. Setting it to null always yields NoScoreRecap.
            SetScoreRecap(_bm2ScoreRecap ?? _bmAutoScoreRecap, _bmAutoScoreRecap);
        }
    }

    public bool? BM2ScoreCorrection { get; set; }

    public bool? BM2AutoBoardNumber { get; set; }

    public bool? BM2FirstBoardManually { get; set; }

    public bool? BM2ValidateLeadCard { get; set; }

    public Bm2ResultsOverviewOption? BM2ResultsOverview { get; set; }

    public Bm2ShowPlayerNamesOption? BM2ShowPlayerNames { get; set; }

    public Bm2ShowRankingOption? BM2Ranking { get; set; }

    public bool? BM2GameSummary { get; set; }

    public Bm2SummaryPointOption? BM2SummaryPoints { get; set; }

    public Bm2PairNumberEntryOption? BM2PairNumberEntry { get; set; }

    public bool? BM2ResetFunctionKey { get; set; }

    public bool? BM2RecordBidding { get; set; }

    public bool? BM2RecordPlay { get; set; }

    public bool? BM2ValidateRecording { get; set; }

    public bool? BM2ShowHands { get; set; }

    public Bm2NumberValidationOption? NumberValidation { get; set; }

    public bool? BM2NumberEntryEachRound { get; set; }

    public bool? BM2NumberEntryPreloadValues { get; set; }

    public Bm2NameSource? BM2NameSource { get; set; }

    public bool? BM2ViewHandRecord { get; set; }

    public bool? BM2EnterHandRecord { get; set; }

    public Bm2EnterHandrecordWhenOption? BM2EnterHandRecordWhen { get; set; }

    public bool? BM2TextBasedNumber { get; set; }

    public bool? BM2TDCall { get; set; }

    public bool? WaitForNewRoundInfo { get; set; }

    public bool? HasTeamImpScoring { get; set; }

    /// <summary>
    /// Fills each null option from defaults, or from DefaultSettings() when none is given; values
    /// already set are kept, valid or not. LastUpdated, SectionNumber, TableNumber, Profile,
    /// WaitForNewRoundInfo and HasTeamImpScoring are not touched. An option also null in defaults
    /// stays null.
    /// </summary>
    public void SetDefaultsForUnspecifiedValues(IBridgemate2Settings defaults = null)
    {
        defaults ??= DefaultSettings();
        AutopoweroffTime = AutopoweroffTime ?? defaults.AutopoweroffTime;
        AutoShutDownBPC = AutoShutDownBPC ?? defaults.AutoShutDownBPC;
        BM2AutoBoardNumber = BM2AutoBoardNumber ?? defaults.BM2AutoBoardNumber;
        // The recap getters never return null, so these assignments never take the default. They
        // still run the setters and rewrite ScoreRecapOption from the private flags, so the option
        // is filled first and the flags are set to match it.
        ScoreRecapOption ??= defaults.ScoreRecapOption;
        _bm2ScoreRecap = ScoreRecapOption is Bm2ScoreRecapOption.UseScoreRecap or Bm2ScoreRecapOption.AutomaticScoreRecap;
        _bmAutoScoreRecap = ScoreRecapOption == Bm2ScoreRecapOption.AutomaticScoreRecap;
        // Worked case: with UseScoreRecap the flags are now true and false. The getter reads
        // false, the setter stores false and calls SetScoreRecap(true, false), so UseScoreRecap
        // stays unchanged.
        BM2AutoShowScoreRecap = BM2AutoShowScoreRecap ?? defaults.BM2AutoShowScoreRecap;
        BM2ConfirmNP = BM2ConfirmNP ?? defaults.BM2ConfirmNP;
        BM2EnterHandRecord = BM2EnterHandRecord ?? defaults.BM2EnterHandRecord;
        BM2EnterHandRecordWhen = BM2EnterHandRecordWhen ?? defaults.BM2EnterHandRecordWhen;
        BM2FirstBoardManually = BM2FirstBoardManually ?? defaults.BM2FirstBoardManually;
        BM2GameSummary = BM2GameSummary ?? defaults.BM2GameSummary;
        BM2NameSource = BM2NameSource ?? defaults.BM2NameSource;
        BM2NextSeatings = BM2NextSeatings ?? defaults.BM2NextSeatings;
        NumberValidation = NumberValidation ?? defaults.NumberValidation;
        BM2NumberEntryEachRound = BM2NumberEntryEachRound ?? defaults.BM2NumberEntryEachRound;
        BM2NumberEntryPreloadValues = BM2NumberEntryPreloadValues ?? defaults.BM2NumberEntryPreloadValues;
        BM2PairNumberEntry = BM2PairNumberEntry ?? defaults.BM2PairNumberEntry;
        // A null PIN takes the default's PIN, "0000" from DefaultSettings. A non-null PIN of the
        // wrong form is kept and only caught by Validate.
        BM2PINcode = BM2PINcode ?? defaults.BM2PINcode;
        BM2Ranking = BM2Ranking ?? defaults.BM2Ranking;
        BM2RecordBidding = BM2RecordBidding ?? defaults.BM2RecordBidding;
        BM2RecordPlay = BM2RecordPlay ?? defaults.BM2RecordPlay;
        BM2ValidateRecording = BM2ValidateRecording ?? defaults.BM2ValidateRecording;
        BM2ShowHands = BM2ShowHands ?? defaults.BM2ShowHands;
        BM2RemainingBoards = BM2RemainingBoards ?? defaults.BM2RemainingBoards;
        BM2ResetFunctionKey = BM2ResetFunctionKey ?? defaults.BM2ResetFunctionKey;
        BM2ResultsOverview = BM2ResultsOverview ?? defaults.BM2ResultsOverview;
        BM2ScoreCorrection = BM2ScoreCorrection ?? defaults.BM2ScoreCorrection;
        // Already filled above, so this changes nothing unless the defaults object also had no
        // recap option.
        ScoreRecapOption = ScoreRecapOption ?? defaults.ScoreRecapOption;
        // Reassigning here runs SetScoreRecap again with the current private flags, which
        // match the ScoreRecapOption filled in earlier.
        BM2ScoreRecap = BM2ScoreRecap ?? defaults.BM2ScoreRecap;
        BM2ShowPlayerNames = BM2ShowPlayerNames ?? defaults.BM2ShowPlayerNames;
        BM2SummaryPoints = BM2SummaryPoints ?? defaults.BM2SummaryPoints;
        BM2TDCall = BM2TDCall ?? defaults.BM2TDCall;
        BM2TextBasedNumber = BM2TextBasedNumber ?? defaults.BM2TextBasedNumber;
        BM2ValidateLeadCard = BM2ValidateLeadCard ?? defaults.BM2ValidateLeadCard;
        BM2ViewHandRecord = BM2ViewHandRecord ?? defaults.BM2ViewHandRecord;
        BoardOrderVerification = BoardOrderVerification ?? defaults.BoardOrderVerification;
        EnterResultsMethod = EnterResultsMethod ?? defaults.EnterResultsMethod;
        GroupSections = GroupSections ?? defaults.GroupSections;
        HandRecordValidation = HandRecordValidation ?? defaults.HandRecordValidation;
        IntermediateResults = IntermediateResults ?? defaults.IntermediateResults;
        LeadCard = LeadCard ?? defaults.LeadCard;
        MaximumResults = MaximumResults ?? defaults.MaximumResults;
        MemberNumbers = MemberNumbers ?? defaults.MemberNumbers;
        MemberNumbersNoBlankEntry = MemberNumbersNoBlankEntry ?? defaults.MemberNumbersNoBlankEntry;
        RepeatResults = RepeatResults ?? defaults.RepeatResults;
        ScorePoints = ScorePoints ?? defaults.ScorePoints;
        ShowContract = ShowContract ?? defaults.ShowContract;
        ShowOwnResult = ShowOwnResult ?? defaults.ShowOwnResult;
        ShowPairNumbers = ShowPairNumbers ?? defaults.ShowPairNumbers;
        ShowPercentage = ShowPercentage ?? defaults.ShowPercentage;
        ShowResults = ShowResults ?? defaults.ShowResults;
        VerificationTime = VerificationTime ?? defaults.VerificationTime;
    }

    /// <summary>
    /// MemberwiseClone copies every field, including the private recap flags, so the copy's recap
    /// setters continue from the same state. All fields are value types or strings, so the copy
    /// shares nothing that can be changed through the original.
    /// </summary>
    public IBridgemate2Settings Clone()
    {
        return (Bridgemate2Settings)MemberwiseClone();
    }

    /// <summary>
    /// Besides enum options, this also lists plain integer options (AutopoweroffTime,
    /// VerificationTime, MaximumResults) and the PIN. Each lambda captures this, so the setters
    /// write to the instance the method was called on. CreateFromDictionary compares the names
    /// uppercased.
    /// </summary>
    public IEnumerable<(string OptionName, Action<int> setter)> GetEnumProperties()
    {
        // The PIN setter formats with "0000": 42 becomes "0042", 12345 stays "12345" and -5
        // becomes "-0005". The last two then fail IsValidPincode.
        return new[]
        {
            ("ScorePoints", new Action<int>(value => ScorePoints = (Bm2PointScorePerspectiveOption)value)),
            ("EnterResultsMethod", new Action<int>(value => EnterResultsMethod = (BM2ResultEntryMethod?)value)),
            ("AutopoweroffTime", new Action<int>(value => AutopoweroffTime = value)),
            ("VerificationTime", new Action<int>(value => VerificationTime = value)),
            ("ShowContract", new Action<int>(value => ShowContract = (Bm2ContractRepresentationOption)value)),
            ("MaximumResults", new Action<int>(value => MaximumResults = value)),
            ("BM2PINcode", new Action<int>(value => BM2PINcode = value.ToString("0000"))),
            ("BM2ResultsOverview", new Action<int>(value => BM2ResultsOverview = (Bm2ResultsOverviewOption)value)),
            ("BM2Ranking", new Action<int>(value => BM2Ranking = (Bm2ShowRankingOption)value)),
            ("BM2ShowPlayerNames", new Action<int>(value => BM2ShowPlayerNames = (Bm2ShowPlayerNamesOption)value)),
            ("BM2SummaryPoints", new Action<int>(value => BM2SummaryPoints = (Bm2SummaryPointOption)value)),
            ("BM2PairNumberEntry", new Action<int>(value => BM2PairNumberEntry = (Bm2PairNumberEntryOption)value)),
            ("NumberValidation", new Action<int>(value => NumberValidation = (Bm2NumberValidationOption)value)),
            ("Bm2NameSource", new Action<int>(value => BM2NameSource = (Bm2NameSource)value)),
            ("BM2EnterHandRecordWhen", new Action<int>(value => BM2EnterHandRecordWhen = (Bm2EnterHandrecordWhenOption)value))
        }; 
    }

    /// <summary>
    /// Each lambda captures this, like those in GetEnumProperties. The recap pair goes through the
    /// linked setters, so their values reach ScoreRecapOption, not a stored boolean.
    /// </summary>
    public IEnumerable<(string OptionName, Action<bool> setter)> GetBooleanProperties()
    {
        return new[]
        {
            //Results
            ("ShowResults", new Action<bool>(value => ShowResults = value)),
            ("ShowOwnResult", new Action<bool>(value => ShowOwnResult = value)),
            ("RepeatResults", new Action<bool>(value => RepeatResults = value)),
            ("ShowPairNumbers", new Action<bool>(value => ShowPairNumbers = value)),
            ("IntermediateResults", new Action<bool>(value => IntermediateResults = value)),
            ("LeadCard", new Action<bool>(value => LeadCard = value)),
            ("ShowPercentage", new Action<bool>(value => ShowPercentage = value)),
            ("GroupSections", new Action<bool>(value => GroupSections = value)),
            //Entry settings
            ("MemberNumbers", new Action<bool>(value => MemberNumbers = value)),
            ("MemberNumbersNoBlankEntry", new Action<bool>(value => MemberNumbersNoBlankEntry = value)),
            ("BoardOrderVerification", new Action<bool>(value => BoardOrderVerification = value)),
            ("HandRecordValidation", new Action<bool>(value => HandRecordValidation = value)),
            ("AutoShutDownBPC", new Action<bool>(value => AutoShutDownBPC = value)),
            ("BM2ConfirmNP", new Action<bool>(value => BM2ConfirmNP = value)),
            ("BM2TDCall", new Action<bool>(value => BM2TDCall = value)),
            //BridgeStream
            ("BM2RemainingBoards", new Action<bool>(value => BM2RemainingBoards = value)),
            ("BM2NextSeatings", new Action<bool>(value => BM2NextSeatings = value)),
            ("BM2ScoreRecap", new Action<bool>(value => BM2ScoreRecap = value)),
            ("BM2AutoShowScoreRecap", new Action<bool>(value => BM2AutoShowScoreRecap = value)),
            ("BM2ScoreCorrection", new Action<bool>(value => BM2ScoreCorrection = value)),
            ("BM2AutoBoardNumber", new Action<bool>(value => BM2AutoBoardNumber = value)),
            ("BM2FirstBoardManually", new Action<bool>(value => BM2FirstBoardManually = value)),
            ("BM2ValidateLeadCard", new Action<bool>(value => BM2ValidateLeadCard = value)),
            ("BM2GameSummary", new Action<bool>(value => BM2GameSummary = value)),
            ("BM2ResetFunctionKey", new Action<bool>(value => BM2ResetFunctionKey = value)),
            //Recording
            ("BM2RecordBidding", new Action<bool>(value => BM2RecordBidding = value)),
            ("BM2RecordPlay", new Action<bool>(value => BM2RecordPlay = value)),
            ("BM2ValidateRecording", new Action<bool>(value => BM2ValidateRecording = value)),
            ("BM2ShowHands", new Action<bool>(value => BM2ShowHands = value)),
            ("BM2NumberEntryEachRound", new Action<bool>(value => BM2NumberEntryEachRound = value)),
            ("BM2NumberEntryPreloadValues", new Action<bool>(value => BM2NumberEntryPreloadValues = value)),
            ("BM2ViewHandRecord", new Action<bool>(value => BM2ViewHandRecord = value)),
            ("BM2EnterHandRecord", new Action<bool>(value => BM2EnterHandRecord = value)),
            ("BM2TextBasedNumber", new Action<bool>(value => BM2TextBasedNumber = value)),
        };
    }

    /// <summary>
    /// Checks only the PIN. A valid object yields an empty list, never null, and the validation
    /// context is not used.
    /// </summary>
    public IEnumerable<System.ComponentModel.DataAnnotations.ValidationResult> Validate(
        System.ComponentModel.DataAnnotations.ValidationContext validationContext)
    {
        var results = new List<System.ComponentModel.DataAnnotations.ValidationResult>();

        if (!IsValidPincode(BM2PINcode))
        {
            results.Add(new System.ComponentModel.DataAnnotations.ValidationResult(
                $"The Bridgemate II PIN code must be exactly {PincodeLength} digits; " +
                $"'{BM2PINcode ?? "<null>"}' is not.",
                new[] { nameof(BM2PINcode) }));
        }

        return results;
    }

    public static bool IsValidPincode(string? pincode)
    {
        // A null PIN fails the pattern. "0042" passes, while "12a4" and "12345" fail. char.IsDigit
        // accepts any Unicode decimal digit, not just ASCII 0 to 9.
        return pincode is { Length: PincodeLength } && pincode.All(char.IsDigit);
    }
}
