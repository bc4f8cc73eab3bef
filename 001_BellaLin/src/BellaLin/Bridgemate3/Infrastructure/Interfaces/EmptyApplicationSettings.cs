/*
 * Provides placeholder settings types and settings providers that read no stored configuration.
 * Most getters return fixed values, and their setters either discard the assigned value or throw.
 * Only a few auto-properties keep what is assigned to them. The two providers do no lookup: each
 * returns a one-entry dictionary keyed by the section and table the caller passed in. Both expose
 * the shared EmptyBwsReader.Instance as their reader.
 */
using BM3Infrastructure.Enums;
using BellaLin.Bridgemate3.Infrastructure.Interfaces;
using System;
using System.Collections.Generic;
using System.Threading.Tasks;

namespace BellaLin.Bridgemate3.Infrastructure.Interfaces
{
    /// <summary>
    /// Apart from Bm3ServerHasBeenUpdated, PlayerExportFolder and PlayerExportMode, assigning a
    /// property here does not change what it later returns.
    /// </summary>
    public class EmptyApplicationSettings : IApplicationSettings
    {
        /// <summary>
        /// Returns false, the same as AutoShutDownBPC on EmptyBwsReader, so whichever of the two a
        /// caller asks gives the same answer.
        /// </summary>
        public bool AutoShutDownBPC { get => false; set { } }
        public bool AutoShutDownBPCFromClientSetting { get => false; set { } }
        public string LogFileLocation { get => throw new NotImplementedException(); set => throw new NotImplementedException(); }
        /// <summary>
        /// Returns true, as does the Bridgemate3 flag on the next line, and setting either has no
        /// effect.
        /// </summary>
        public bool UseApplicationSettingsForBridgemate2 { get => true; set { } }
        public bool UseApplicationSettingsForBridgemate3 { get => true; set { } }
        public bool ImportHandrecordsForAllSections { get => false; set { } }
        public OptimalContractCalculationOptions OptimalContractCalculationOptions { get => throw new NotImplementedException(); set => throw new NotImplementedException(); }
        public bool UsePagers { get => false; set { } }
        public int UsbPagerSleepAfterLaunch { get => throw new NotImplementedException(); set => throw new NotImplementedException(); }
        public int UsbPagerLaunchAfterConnect { get => throw new NotImplementedException(); set => throw new NotImplementedException(); }
        public string UsbClientsConfigLocation { get => throw new NotImplementedException(); set => throw new NotImplementedException(); }
        /// <summary>
        /// Reads always give Endpoint.Production, while assigning a value throws.
        /// </summary>
        public Endpoint EndPoint { get => Endpoint.Production; set => throw new NotImplementedException(); }
        public bool UseOfflineMode { get => false; set => throw new NotImplementedException(); }
        /// <summary>
        /// Reads give string.Empty, so a caller sees no previous database file.
        /// </summary>
        public string LastUsedDatabaseFile { get => string.Empty; set => throw new NotImplementedException(); }
        public bool UseDataConnector { get => false; set => throw new NotImplementedException(); }
        public string LastUsedEventGuid { get => string.Empty; set => throw new NotImplementedException(); }
        public string AlternativeScoringFileLocation { get => string.Empty; set => throw new NotImplementedException(); }
        public bool PermanentByteLogging { get => false; set => throw new NotImplementedException(); }
        /// <summary>
        /// Auto-property that keeps its value, false by default.
        /// </summary>
        public bool Bm3ServerHasBeenUpdated { get; set; }
        public string LastAccessPoint { get => string.Empty; set { } }
        public string LastAccessPointPassword { get => string.Empty; set { } }
        public string LastRegisteredClubId { get => string.Empty; set { } }
        public string LastRegistrationCode { get => string.Empty; set { } }
        public bool UseExternalPlayerData { get => false; set { } }
        public string ExternalPlayerDataFileLocation { get => string.Empty; set { } }
        public DataConnectorConnectionMode ConnectionMode { get => throw new NotImplementedException(); set => throw new NotImplementedException(); }
        public bool UsesDataConnector => throw new NotImplementedException();

        public bool UsesHttp => throw new NotImplementedException();

        public bool UsesLocalHost => throw new NotImplementedException();

        public bool MigrateBcsDatabase { get => throw new NotImplementedException(); set => throw new NotImplementedException(); }

        public string PlayerExportFolder { get; set; }
        public PlayerExportMode PlayerExportMode { get; set; }
        public bool AutoDownloadNewVersion { get => false; set { } }
        /// <summary>
        /// Returns true even if false is assigned.
        /// </summary>
        public bool TreatWifiAsMetered { get => true; set { } }
        public bool BarOrdering { get => false; set { } }
    }

    /// <summary>
    /// IsDefault is false. Every option is nullable and starts as null, and LastUpdated starts as
    /// default(DateTime) until assigned.
    /// </summary>
    public class EmptyBridgemate3Settings : IBridgemate3Settings
    {
        public bool IsDefault => false;

        public DateTime LastUpdated { get; set; }
        public byte? DimMode { get; set; }
        public byte? ScreenOffMode { get; set; }
        public byte? SleepMode { get; set; }
        public byte? AudioVolume { get; set; }
        public byte? ScreenBrightness { get; set; }
        public string TdPinCode { get; set; }
        public BM3ResultEntryMethod? ResultMethod { get; set; }
        public Bm3LeadCardEntryOption? LeadcardEntry { get; set; }
        public Bm3PlayerRegistrationOption? PlayerRegistration { get; set; }
        public Bm3PlayerRegistrationOptionDuringPlay? PlayerRegistrationDuringPlay { get; set; }
        public BM3StartingPositionsOption? StartingPositions { get; set; }
        public BM3PlayerViewOption? PlayerView { get; set; }
        public BM3ConfirmNPOption? ConfirmNP { get; set; }
        public BM3TdCallOption? TdCall { get; set; }
        public Bm3RankingDisplayOption? RankingDisplay { get; set; }
        public Bm3ResultReentryOption? ResultReentry { get; set; }
        public Bm3NextRoundSeatingOption? NextRoundSeating { get; set; }
        public Bm3ScoreRecapOption? ScoreRecap { get; set; }
        public Bm3ViewPercentagesOption? ViewPercentages { get; set; }
        public Bm3ViewResultsOption? ViewResults { get; set; }
        public Bm3ScoreColumnOption? ScoreColumn { get; set; }
        /// <summary>
        /// Stored in the _language field declared further down, so it reads and writes like the
        /// other auto-properties.
        /// </summary>
        public Bm3LanguageOption? Language { get => _language; set => _language = value; }
        public Bm3ViewHandrecordOption? ViewHandrecord { get; set; }
        public Bm3EnterHandrecordOption? EnterHandrecord { get; set; }
        public Bm3HaltPlayOption? TimerHaltPlay { get; set; }
        public Bm3KeepAliveOption? WaitingForMovement { get; set; }
        public byte? TimerDuration { get; set; }
        public byte? TimerAlarm { get; set; }
        public byte? TimerBreak { get; set; }
        public Bm3PlayerNumberMandatoryOption? PlayerRegistrationMandatory { get; set; }
        public Bm3SessionSummaryOption? SessionSummary { get; set; }
        public Bm3BarOrderingOption? BarOrdering { get; set; }

        public IBridgemate3Settings DefaultBM3Settings()
        {
            throw new NotImplementedException();
        }
        private Bm3LanguageOption? _language;
        /// <summary>
        /// Passes this instance to DefaultBridgemate3Options.GetSettingsDictionary, so the helper
        /// sees the values set on this object, null where nothing was set.
        /// </summary>
        public System.Collections.Generic.Dictionary<string, string> GetBM3SettingsDictionary()
        {
            return DefaultBridgemate3Options.GetSettingsDictionary(this);
        }
    }

    /// <summary>
    /// Ignores profileName and source, and each call builds a new dictionary with a new
    /// EmptyBridgemateSettings in it.
    /// </summary>
    public class EmptyBridgemateSettingsProvider : IBridgemateSettingsProvision<EmptyBridgemateSettings>
    {
        /// <summary>
        /// Reads return the lazily created EmptyBwsReader singleton, and an assigned reader is
        /// discarded.
        /// </summary>
        public IBwsReader Reader { get => EmptyBwsReader.Instance; set { } }

        /// <summary>
        /// Reports SettingsSource.Default whatever source was passed to the lookup.
        /// </summary>
        public SettingsSource Source => SettingsSource.Default;

        /// <summary>
        /// The key is exactly the arguments given. For example, sectionLetters "A" and tableNumber
        /// 3 give the key ("A", 3), while the defaults give ("", null).
        /// </summary>
        public async Task<Dictionary<(string SectionLetters, int? TableNumber), EmptyBridgemateSettings>> GetBridgemateSettingsAsync(string profileName = "", SettingsSource source = SettingsSource.Default, string sectionLetters = "", int? tableNumber = null)
        {
            // Awaiting an already-completed task makes the method finish synchronously while
            // keeping the async signature the interface requires.
            await Task.CompletedTask;
            return new Dictionary<(string SectionLetters, int? TableNumber), EmptyBridgemateSettings>()
            {
                {  (sectionLetters, tableNumber), new EmptyBridgemateSettings()}
            };
        }
    }

    /// <summary>
    /// Works like the empty provider, but the single value is a new DefaultBridgemate3Options, so
    /// callers get that type's settings instead of nulls.
    /// </summary>
    public class DefaultBridgemate3SettingsProvider : IBridgemateSettingsProvision<IBridgemate3Settings>
    {
        public IBwsReader Reader { get => EmptyBwsReader.Instance; set { } }

        public SettingsSource Source => SettingsSource.Default;
        /// <summary>
        /// Gives the same key as the empty provider. For example, ("B", null) for sectionLetters
        /// "B" with no table number.
        /// </summary>
        public async Task<Dictionary<(string SectionLetters, int? TableNumber), IBridgemate3Settings>> GetBridgemateSettingsAsync(string profileName = "", SettingsSource source = SettingsSource.Default, string sectionLetters = "", int? tableNumber = null)
        {
            await Task.CompletedTask;
            return new Dictionary<(string SectionLetters, int? TableNumber), IBridgemate3Settings>()
            {
                {  (sectionLetters, tableNumber), new DefaultBridgemate3Options()}
            };
        }
    }

    /// <summary>
    /// Its only member is LastUpdated, which stays default(DateTime) until assigned.
    /// </summary>
    public class EmptyBridgemateSettings : IBridgemateSettings
    {
        public DateTime LastUpdated { get; set; }

    }
}
