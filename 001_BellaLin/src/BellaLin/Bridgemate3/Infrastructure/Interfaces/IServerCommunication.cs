/*
 * Declares the full command-and-query contract for talking to a Bridgemate server, on top of the
 * base server state, table management, equality and disposal. Get-only capability flags describe
 * what an implementation supports. Commands register, reboot and configure the server and push
 * event, player, hand record, result and settings data, while queries read that data back. Most
 * commands return a tuple of server type, result code and a string, so callers can tell which
 * implementation answered. The two event members work as a pair, with a poll followed by an
 * acknowledgement from the first received item id.
 */
#nullable enable
using BellaLin.Bridgemate3.Infrastructure.Models;
using BellaLin.Bridgemate3.Infrastructure.Models.CommunicationResults;
using BellaLin.Bridgemate3.Infrastructure.Models.EventQueue;
using BellaLin.Bridgemate3.Infrastructure.ScoreCalculation;
using BellaLin.Bridgemate3.Infrastructure.ValueTypes;
using static BellaLin.Bridgemate3.Infrastructure.ValueTypes.ServerInfo;
using BM3Infrastructure.Enums;
using System;
using System.Collections.Generic;
using System.Threading.Tasks;

namespace BellaLin.Bridgemate3.Infrastructure.Interfaces
{
    /// <summary>
    /// Because it extends IEquatable, implementations must define equality between servers. Because
    /// it extends IDisposable, whoever holds an instance must dispose it when finished.
    /// </summary>
    public interface IServerCommunication
        : IBridgemateServer, ITableManagement, IEquatable<IServerCommunication>, IDisposable
    {
        #region =============================================  Properties  ================================================

        CommandSet CommandSet { get; }

        // Some implementations need to await all custom changes to all domains
        int NumberOfPendingUpdates { get; }
        /// <summary>
        /// The capability flags here are all get-only, so a caller can read what an implementation
        /// supports but cannot change it through this interface.
        /// </summary>
        bool SupportsPartialUpdates { get; }
        bool AcceptsMatchScores { get; }
        bool AcceptsRankings { get; }
        bool HasUpdatableFirmware { get; }
        bool HasUpdatableChannel { get; }
        bool HasUpdatableRegion { get; }
        bool HasReadOnlyChannel { get; }

        /// <summary>
        /// This redeclares the base interface's IsInitialized with the same type, which hides the
        /// inherited member. One public property on an implementing class satisfies both
        /// declarations.
        /// </summary>
        bool IsInitialized { get; }

        // TWO-WAY FLAG: set by server, read by WritableBridgemate which is responsible for clearing when done
        bool NeedsImmediateNameWriteBack { get; }

        /// <summary>
        /// ONE-TIME INTENT FLAG: set by WriteBackManager before a write-back sync starts,
        /// cleared by WritableBridgemate (server) after reading it.
        /// Tells the server: "a cloud sync just completed — push your local player
        /// store back to the cloud source (BWS or source API) before your next refresh,
        /// and mark those players ChangedByLocalUser = 0 afterwards." 
        /// </summary>
        bool NeedsNameWriteBackToSource { get; }

        /// <summary>
        /// Marks Bridgemate servers that keep a local player store outside the downloaded write-back cache,
        /// such as a local BWS database or source API cache file.
        /// </summary>
        bool HasPersistentPlayerStore { get; }

        /// <summary>
        /// SyncStatus, IsPaused and HasError repeat the base interface's settable members with the
        /// same types, so one implementing property serves both interfaces.
        /// </summary>
        ServerSyncStatus SyncStatus { get; set; }
        bool IsPaused { get; set; }
        bool HasError { get; set; }

        #endregion
        #region =============================================  Commands  ===================================================

        Task<(DeviceRegistrationResult, string, string, string)> GetServerRegistrationStatus();
        /// <summary>
        /// Register and unregister take the same club id and verification code pair, and both
        /// return the common server type, result code and string tuple.
        /// </summary>
        Task<(BridgemateServerType, ResultCode, string)> RegisterServer(string clubId, string verificationCode);
        Task<(BridgemateServerType, ResultCode, string)> UnregisterServer(string clubId, string verificationCode);
        /// <summary>
        /// Both MTP flags default to false. They share their names with the EnableMTP and
        /// PermanentMtpState properties on the base server interface.
        /// </summary>
        Task<(BridgemateServerType, ResultCode, string)> RebootServerAsync(bool enableMTP = false, bool permanentMtpState = false);
        /// <summary>
        /// resetOptions is a single byte that defaults to 0 when omitted.
        /// </summary>
        Task<(BridgemateServerType, ResultCode, string)> SoftResetAsync(byte resetOptions = 0);
        Task<(BridgemateServerType, ResultCode, string)> ResetAndRebootAsync();
        Task<(BridgemateServerType, ResultCode, string)> ConnectToServiceAsync();
        Task<ServerInfo> GetServerInfoAsync();
        /// <summary>
        /// Unlike most commands, the heartbeat and battery queries return a plain value next to the
        /// server type instead of a result code and string.
        /// </summary>
        Task<(BridgemateServerType, bool)> HeartbeatAsync();
        Task<(BridgemateServerType, int)> GetBatteryLevelAsync();
        /// <summary>
        /// Get and set use the same Regions and int channel pair, so a value read here can be
        /// passed straight to SetRegionChannelAsync.
        /// </summary>
        Task<(BridgemateServerType, Regions, int)> GetRegionChannelAsync();
        Task<(BridgemateServerType, ResultCode, string)> SetRegionChannelAsync(Regions region, int channel);
        Task<(BridgemateServerType, ResultCode, string)> SetEndpoint(Endpoint endpoint);
        /// <summary>
        /// Returns the same Endpoint type that SetEndpoint accepts, so a read endpoint can be
        /// written back unchanged.
        /// </summary>
        Task<(BridgemateServerType, ResultCode, Endpoint)> GetEndpoint();

        /// <summary>
        /// sectionsToInitialize defaults to null. The table, hand record and settings initialisers
        /// return ServerInitializationResult rather than the common tuple.
        /// </summary>
        Task<ServerInitializationResult> InitializeTableDomainDataAsync(ModelBasedEventData bm3Model,
            IEnumerable<string>? sectionsToInitialize = null);
        /// <summary>
        /// deleteExistingParticipations has no default, so every call must state it explicitly;
        /// sectionIds is optional.
        /// </summary>
        Task<(BridgemateServerType, ResultCode, string)> InitializePlayerDomainDataAsync(PlayerListModel players,
            ParticipationsListModel participations, bool deleteExistingParticipations, IEnumerable<string>? sectionIds = null);
        Task<ServerInitializationResult> InitializeHandrecordDomainDataAsync(HandRecordListModel handrecords);
        Task<(BridgemateServerType, ResultCode, string)> InitializeBoardResultsAsync(List<TwinnedBoardResult> boardResults);
        Task<(BridgemateServerType, ResultCode, string)> UploadExternalPlayerData(List<PlayerModel> players, bool clearFirst);
        Task<(BridgemateServerType, ResultCode, string)> InitializePlayersAsync(PlayerListModel players);
        /// <summary>
        /// Every filter is optional: sectionId defaults to an empty string, tableNumber,
        /// roundNumber and positions to null, and deleteSubsequent to false.
        /// </summary>
        Task<(BridgemateServerType, ResultCode, string)> DeleteParticipationsAsync(
            string sectionId = "", int? tableNumber = null, int? roundNumber = null,
            B3I_Direction? positions = null, bool deleteSubsequent = false);
        Task<(BridgemateServerType, ResultCode, string)> UpdateParticipationsAsync(MovementListModel movements, SectionModelMapping sectionMapping);
        /// <summary>
        /// This method and UpdateParticipationsAsync both take a SectionModelMapping alongside the
        /// section data. Here a single scoring side at one table and round is named.
        /// </summary>
        Task<(BridgemateServerType, ResultCode, string)> SwapPlayersAsync(string sectionLetters, int tableNumber, int roundNumber,
            B3I_ScoringSide scoringSide, SectionModelMapping sectionMapping);
        Task<ServerInitializationResult> InitializeBridgemateSettingsAsync(BridgemateSettingsModel singleBridgemateSettings);
        /// <summary>
        /// This overload takes the same section, optional table, profile name and SettingsSource
        /// filter that the settings provision interface accepts. The overload above takes a
        /// ready-made settings model instead.
        /// </summary>
        Task<ServerInitializationResult> InitializeBridgemateSettingsAsync(string sectionLetters,
                    int? tableNumber = null, string profileName = "", SettingsSource source = SettingsSource.Default);
        /// <summary>
        /// Section, table and direction all default to null here, and the same holds for
        /// ResetSettingsOnBridgemateAsync.
        /// </summary>
        Task<(BridgemateServerType, ResultCode, string)> ResetBridgemateAsync(string? sectionLetterId = null, int? tableNumberId = null, B3I_Direction? direction = null);
        Task<(BridgemateServerType, ResultCode, string)> SetWaitForNewRoundInfoAsync(bool waitForNewRoundInfo, string sectionLetterId, int? tableNumberId = null);
        Task<(BridgemateServerType, ResultCode, string)> ResetSettingsOnBridgemateAsync(string? sectionLetterId = null, int? tableNumberId = null, B3I_Direction? direction = null);
        Task<(BridgemateServerType, ResultCode, string)> DeleteBridgeTableAsync(string sectionLetterId, int? tableNumberId = null);
        /// <summary>
        /// startingFromRound is required, while sectionLetterId defaults to an empty string and
        /// subsequentDelete to true. DeleteMovementAsync uses the same parameter layout.
        /// </summary>
        Task<(BridgemateServerType, ResultCode, string)> DeleteRoundAsync(int startingFromRound, string sectionLetterId = "",
                            int? tableNumberId = null, bool subsequentDelete = true);
        Task<(BridgemateServerType, ResultCode, string)> DeleteMovementAsync(int startingFromRound, string sectionLetterId = "",
                            int? tableNumberId = null, bool subsequentDelete = true);
        /// <summary>
        /// Each call takes one table and a flag for whether it is the last update for its section,
        /// so the caller has to track that across a series of calls.
        /// </summary>
        Task<ServerUpdatedResult> UpdateSingleTableDomainDataAsync(BridgeTableModel table, bool isLastUpdateForSection);
        Task<ServerUpdatedResult> UpdateBridgemateSettingsAsync(BridgemateSettingsModel singleBridgemateSettings);
        Task<(BridgemateServerType, ResultCode, string)> UpdateSectionsAsync(SessionListModel events);
        Task<ServerUpdatedResult> UpdateHandrecordDomainDataAsync(HandRecordListModel handrecords);
        Task<(BridgemateServerType, ResultCode, string)> UpdateBoardResultsAsync(List<TwinnedBoardResult> boardResults);
        /// <summary>
        /// highestTopAnWinnersPerSection is keyed by a section string and may be null; each value
        /// pairs an int TopAn with a WinnersType.
        /// </summary>
        Task<(BridgemateServerType, ResultCode, string)> UpdateBoardMatchscores(IEnumerable<DomainCalculatableBoardResult> boardMatchScores,
            Dictionary<string, (int TopAn, WinnersType Winners)>? highestTopAnWinnersPerSection);
        Task<(BridgemateServerType, ResultCode, string)> UpdateRankings(ParticipantListModel participants);
        Task<(BridgemateServerType, ResultCode, string)> UpdateTDCall(TDCallModel tDCall);
        Task<(BridgemateServerType, ResultCode, string)> SetBarOrdering(Bm3BarOrderingOption option);

        /// <summary>
        /// Takes the expected sessions and returns a ServerSyncStatus, which is the same type as
        /// the SyncStatus property.
        /// </summary>
        Task<ServerSyncStatus> CheckInitialization(SessionListModel withEvents);

        #endregion
        #region ============================================  Queries  ================================================

        Task<SectionListModel> GetSectionsAsync();
        /// <summary>
        /// Most query filters follow the command filters: an empty section string and null numbers
        /// by default.
        /// </summary>
        Task<BridgeTableListModel> GetBridgeTablesAsync(string sectionLetterId = "", int? tableNumberId = null);
        Task<MovementListModel> GetMovementsAsync(string sectionLetterId = "", int? tableNumberId = null, int? roundId = null);
        /// <summary>
        /// A call with one positional string binds to the List-returning overload below, because C#
        /// prefers the candidate that needs no default values. To reach this overload with only a
        /// section, name the sectionLetter parameter or pass a second argument.
        /// </summary>
        Task<ParticipationsListModel> GetParticipationsAsync(string? sectionLetter = null, int? tableNumber = null, int? roundNumber = null);
        Task<List<TwinnedBoardResult>> GetBoardResultsAsync(string sectionLetters = "",
            int? tableNumber = null, int? roundNumber = null, int? boardNumber = null);
        Task<BoardListModel> GetBoardsAsync(string sectionLetterId = "", int? tableNumberid = null, int? roundId = null);
        /// <summary>
        /// The player number is a string here, while the writer's CopyExternalPlayer takes an int
        /// id.
        /// </summary>
        Task<PlayerModel> GetPlayerAsync(string playerNumberId);
        /// <summary>
        /// Both parameters are optional and default to null.
        /// </summary>
        Task<List<PlayerModel>> GetPlayersAsync(int? singlePageNumber = null, int? customNumberOfPlayers = null);
        Task<int> GetTotalNumberOfPlayersAsync();
        Task<(BridgemateServerType, ResultCode, string)> UploadPlayersAsync(PlayerListModel players);
        Task<(BridgemateServerType, ResultCode, string)> DeleteAllPlayersAsync();
        Task<(BridgemateServerType, ResultCode, string)> DeletePlayerAsync(string playerNumberId);

        /// <summary>
        /// Used to verify that there is no unexpected data in a fresh BWS database.
        /// </summary>
        /// <param name="sectionLetters">Empty => all, or specified by letters</param>
        /// <returns>Participations by section for the desired sections</returns>
        Task<List<ParticipationModel>> GetParticipationsAsync(string sectionLetters);

        /// <summary>
        /// Returns a result code with session and scoring group lists that may each be null, so
        /// callers must check both before use.
        /// </summary>
        Task<(ResultCode, SessionListModel?, ScoringGroupListModel?)> GetFullEventAsync();

        #endregion
        #region ============================================  Events  ================================================

        /// <summary>
        /// Checks if new event data is available, and returns the event data if available
        /// </summary>
        Task<List<EventQueueItem>> PollNewEventDataAsync(int? fromId = null);
        /// <summary>
        /// Used to notify server that event data has been received, so that the event can be deleted from the server.
        /// </summary>
        Task<(BridgemateServerType, ResultCode, string)> AckNewEventDataAsync(int firstEventQueueItemId);
        #endregion
    }
}
