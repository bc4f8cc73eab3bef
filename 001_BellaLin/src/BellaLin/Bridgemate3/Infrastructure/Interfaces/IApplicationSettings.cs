/*
 * Application-wide settings read and written through one interface, together with the player
 * export mode and the data connector connection flags that its properties use.
 */
using System;
using BM3Infrastructure.Enums;

namespace BellaLin.Bridgemate3.Infrastructure.Interfaces;

public enum PlayerExportMode
{
    /// <summary>
    /// Zero, so a default PlayerExportMode is ExportAndDownload.
    /// </summary>
    ExportAndDownload = 0,
    DownloadOnly = 1
}

public interface IApplicationSettings
{
    bool AutoShutDownBPC { get; set; }
    bool AutoShutDownBPCFromClientSetting { get; set; }
    bool UseExternalPlayerData { get; set; }
    string ExternalPlayerDataFileLocation { get; set; }
    string LogFileLocation { get; set; }
    string UsbClientsConfigLocation { get; set; }
    bool UseApplicationSettingsForBridgemate2 { get; set; }
    bool UseApplicationSettingsForBridgemate3 { get; set; }
    bool ImportHandrecordsForAllSections { get; set; }
    OptimalContractCalculationOptions OptimalContractCalculationOptions { get; set; }
    bool UsePagers { get; set; }
    int UsbPagerSleepAfterLaunch { get; set; }
    int UsbPagerLaunchAfterConnect { get; set; }
    Endpoint EndPoint { get; set; }
    bool UseOfflineMode { get; set; }
    DataConnectorConnectionMode ConnectionMode { get; set; }
    /// <summary>
    /// UsesDataConnector, UsesHttp and UsesLocalHost have no setter here, so through this interface
    /// they can only be read.
    /// </summary>
    bool UsesDataConnector { get; }
    bool MigrateBcsDatabase { get; set; }
    bool UsesHttp { get; }
    bool UsesLocalHost { get; }
    string AlternativeScoringFileLocation { get; set; }
    bool PermanentByteLogging { get; set; }
    bool Bm3ServerHasBeenUpdated { get; set; }
    string LastAccessPoint { get; set; }
    string LastAccessPointPassword { get; set; }
    string LastRegisteredClubId { get; set; }
    string LastRegistrationCode { get; set; }
    string PlayerExportFolder { get; set; }
    PlayerExportMode PlayerExportMode { get; set; }
    bool AutoDownloadNewVersion { get; set; }
    bool TreatWifiAsMetered { get; set; }
    bool BarOrdering { get; set; }
}

/// <summary>
/// Bit flags: HttpLocalHost is 2 | 4 = 6 and HttpLan is 2 | 8 = 10, so one mode can carry a
/// transport bit and a target bit together.
/// </summary>
[Flags]
public enum DataConnectorConnectionMode
{
    /// <summary>
    /// None is zero, so HasFlag(None) is true for every mode.
    /// </summary>
    None = 0x0,
    NamedPipes = 0x1,
    Http = 0x2,
    LocalHost = 0x4,
    HttpLocalHost = Http | LocalHost,
    Lan = 0x8,
    HttpLan = Http | Lan
}
