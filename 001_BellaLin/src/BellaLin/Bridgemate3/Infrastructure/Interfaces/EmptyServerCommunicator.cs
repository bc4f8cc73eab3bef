/*
 * Placeholder server communicator that answers only a few members. The seven capability flags
 * report false, and IsInitialized always reads false. SyncStatus, IsPaused and HasError hold
 * whatever callers assign. GetServerInfoAsync returns a ServerInfo with channel -1 and an unset
 * region. Every other property and method throws NotImplementedException, so callers may read
 * capabilities and server info from it but must replace it with a working communicator before
 * sending any command.
 */
using BellaLin.Bridgemate3.Infrastructure.Models;
using BellaLin.Bridgemate3.Infrastructure.Models.EventQueue;
using BellaLin.Bridgemate3.Infrastructure.ScoreCalculation;
using BellaLin.Bridgemate3.Infrastructure.ValueTypes;
using BM3Infrastructure.Enums;
using BellaLin.Bridgemate3.Infrastructure.Models.CommunicationResults;
using B3I_Direction = BM3Infrastructure.Enums.B3I_Direction;

namespace BellaLin.Bridgemate3.Infrastructure.Interfaces
{
    /// <summary>
    /// Placeholder CommunicationService to be used before it is properly initialized.
    /// </summary>
    public class EmptyServerCommunicator : IServerCommunication
    {
        /// <summary>
        /// CommandSet, ServerType and both Accepts flags throw on read, so they must not be touched
        /// while this object is in place.
        /// </summary>
        public CommandSet CommandSet => throw new NotImplementedException();

        public ServerInfo.BridgemateServerType ServerType => throw new NotImplementedException();

        public bool AcceptsMatchScores => throw new NotImplementedException();

        public bool AcceptsRankings => throw new NotImplementedException();

        /// <summary>
        /// Get-only, with no initializer and no assignment anywhere in the class, so it always
        /// reads false and marks this object as not initialized.
        /// </summary>
        public bool IsInitialized { get; }

        /// <summary>
        /// Plain auto-properties that start at their defaults (false, and the enum default for
        /// SyncStatus) and change only when a caller sets them. Nothing in this class reads or
        /// writes them.
        /// </summary>
        public ServerSyncStatus SyncStatus { get; set; }

        public bool IsPaused { get; set; }

        public bool HasError { get; set; }

        /// <summary>
        /// The capability flags answer false instead of throwing. Feature checks made against this
        /// object therefore turn every optional capability off rather than fail.
        /// </summary>
        public bool HasUpdatableFirmware => false;

        public bool HasUpdatableChannel => false;

        public bool HasUpdatableRegion => false;

        public bool HasReadOnlyChannel => false;

        public bool NeedsImmediateNameWriteBack => false;

        public bool NeedsNameWriteBackToSource => false;

        public bool HasPersistentPlayerStore => false;

        /// <summary>
        /// Unlike the flags above, SupportsPartialUpdates throws when read.
        /// </summary>
        public bool SupportsPartialUpdates => throw new NotImplementedException();

        /// <summary>
        /// Explicit implementation of the base interface's ServerType. A read through an
        /// IBridgemateServer reference lands here instead of on the public ServerType above, and
        /// both throw.
        /// </summary>
        ServerInfo.BridgemateServerType IBridgemateServer.ServerType => throw new NotImplementedException();

        public IServerCommunication ServerCommunicator => throw new NotImplementedException();

        /// <summary>
        /// Registration and MTP properties throw from both getter and setter, so even assigning a
        /// value fails.
        /// </summary>
        public bool IsRegistered { get => throw new NotImplementedException(); set => throw new NotImplementedException(); }
        public string Registree { get => throw new NotImplementedException(); set => throw new NotImplementedException(); }
        public bool EnableMTP { get => throw new NotImplementedException(); set => throw new NotImplementedException(); }
        public int NumberOfPendingUpdates => throw new NotImplementedException();
        public bool PermanentMtpState { get => throw new NotImplementedException(); set => throw new NotImplementedException(); }

        public string TypeDescription => throw new NotImplementedException();

        /// <summary>
        /// Command methods throw rather than returning a ResultCode, so callers get an exception
        /// instead of a (server type, result, contents) tuple they could inspect.
        /// </summary>
        public Task<(ServerInfo.BridgemateServerType serverType, ResultCode result, string resultContents)> AckNewEventDataAsync(int firstEventQueueItemId)
        {
            throw new NotImplementedException();
        }

        public Task<(ServerInfo.BridgemateServerType serverType, ResultCode result, string resultContents)> ConnectToServiceAsync()
        {
            throw new NotImplementedException();
        }

        public Task<(ServerInfo.BridgemateServerType serverType, ResultCode result, string resultContents)> DeleteBridgeTableAsync(string sectionLetterId, int? tableNumberId = null)
        {
            throw new NotImplementedException();
        }

        public Task<(ServerInfo.BridgemateServerType serverType, ResultCode result, string resultContents)> DeleteRoundAsync(int startingFromRound, string sectionLetterId = "", int? tableNumberId = null, bool subsequentDelete = true)
        {
            throw new NotImplementedException();
        }

        public Task<(ServerInfo.BridgemateServerType serverType, ResultCode result, string resultContents)> DeleteMovementAsync(int startingFromRound, string sectionLetterId = "", int? tableNumberId = null, bool subsequentDelete = true)
        {
            throw new NotImplementedException();
        }

        public Task<(ServerInfo.BridgemateServerType serverType, ResultCode result, string resultContents)> DeleteParticipationsAsync(string sectionId = "", int? tableNumber = null, int? roundNumber = null, B3I_Direction? position = null, bool deleteSubsequent = false)
        {
            throw new NotImplementedException();
        }

        /// <summary>
        /// Dispose also throws, so disposing this object, including at the end of a using block,
        /// raises NotImplementedException.
        /// </summary>
        public void Dispose()
        {
            throw new NotImplementedException();
        }

        /// <summary>
        /// Equals throws, so comparing any IServerCommunication with this object through this
        /// method raises an exception instead of returning false.
        /// </summary>
        public bool Equals(IServerCommunication? other)
        {
            throw new NotImplementedException();
        }

        public Task<(ServerInfo.BridgemateServerType serverType, int batteryLevel)> GetBatteryLevelAsync()
        {
            throw new NotImplementedException();
        }

        /// <summary>
        /// The board, table, movement and section queries throw instead of returning empty list
        /// models, so an empty result never comes from this object.
        /// </summary>
        public Task<List<TwinnedBoardResult>> GetBoardResultsAsync(string sectionLetters = "", int? tableNumber = null, int? roundNumber = null, int? boardNumber = null)
        {
            throw new NotImplementedException();
        }

        public Task<BoardListModel> GetBoardsAsync(string sectionLetterId = "", int? tableNumberid = null, int? roundId = null)
        {
            throw new NotImplementedException();
        }

        public Task<BridgeTableListModel> GetBridgeTablesAsync(string sectionLetterId = "", int? tableNumberId = null)
        {
            throw new NotImplementedException();
        }

        public Task<MovementListModel> GetMovementsAsync(string sectionLetterId = "", int? tableNumberId = null, int? roundId = null)
        {
            throw new NotImplementedException();
        }

        /// <summary>
        /// With a single string argument, overload resolution picks GetParticipationsAsync(string)
        /// further down, because that overload needs no default arguments. For example,
        /// GetParticipationsAsync("A") binds there. This overload is reached with no arguments or
        /// when table or round numbers are given. Both throw.
        /// </summary>
        public Task<ParticipationsListModel> GetParticipationsAsync(string? sectionLetter = null, int? tableNumber = null, int? roundNumber = null)
        {
            throw new NotImplementedException();
        }

        public Task<PlayerModel?> GetPlayerAsync(string playerNumberId)
        {
            throw new NotImplementedException();
        }

        /// <summary>
        /// This method throws, although GetServerInfoAsync below does report a region and channel.
        /// Here they can only be read through GetServerInfoAsync.
        /// </summary>
        public Task<(ServerInfo.BridgemateServerType serverType, ServerInfo.Regions region, int channel)> GetRegionChannelAsync()
        {
            throw new NotImplementedException();
        }

        public Task<SectionListModel> GetSectionsAsync()
        {
            throw new NotImplementedException();
        }

        /// <summary>
        /// The only async member, and it has no await, so it returns an already completed task. The
        /// ServerInfo carries Channel -1 and Region NotSet, and its other properties keep whatever
        /// the ServerInfo initializer leaves.
        /// </summary>
        public async Task<ServerInfo> GetServerInfoAsync()
        {
            return new ServerInfo()
            {
                Channel = -1,
                Region = ServerInfo.Regions.NotSet
            };
        }

        public Task<(ServerInfo.BridgemateServerType serverType, bool isAlive)> HeartbeatAsync()
        {
            throw new NotImplementedException();
        }

        public Task<(ServerInfo.BridgemateServerType serverType, ResultCode result, string resultContents)> InitializeBoardResultsAsync(List<TwinnedBoardResult> boardResults)
        {
            throw new NotImplementedException();
        }

        /// <summary>
        /// There are four InitializeBridgemateSettingsAsync overloads: a single settings model,
        /// Bridgemate2 settings per table, Bridgemate3 settings per section, and a profile name
        /// with a settings source. All of them throw.
        /// </summary>
        public Task<ServerInitializationResult> InitializeBridgemateSettingsAsync(BridgemateSettingsModel singleBridgemateSettings)
        {
            throw new NotImplementedException();
        }

        public Task<ServerInitializationResult> InitializeBridgemateSettingsAsync(string sectionNumber, int tableNumber, IBridgemate2Settings settings)
        {
            throw new NotImplementedException();
        }

        public Task<ServerUpdatedResult> UpdateHandrecordDomainDataAsync(HandRecordListModel handrecords)
        {
            throw new NotImplementedException();
        }

        public Task<ServerInitializationResult> InitializeHandrecordDomainDataAsync(HandRecordListModel handrecords)
        {
            throw new NotImplementedException();
        }

        public Task<(ServerInfo.BridgemateServerType serverType, ResultCode result, string resultContents)> InitializePlayerDomainDataAsync(PlayerListModel players, ParticipationsListModel participations, bool deleteExistingParticipations, IEnumerable<string> sectionIds = null)
        {
            throw new NotImplementedException();
        }

        public Task<(ServerInfo.BridgemateServerType serverType, ResultCode result, string resultContents)> InitializePlayersAsync(PlayerListModel players)
        {
            throw new NotImplementedException();
        }

        public Task<ServerInitializationResult> InitializeTableDomainDataAsync(ModelBasedEventData bm3Model, IEnumerable<string> sectionsToInitialize = null)
        {
            throw new NotImplementedException();
        }

        /// <summary>
        /// Polling and GetNewServerDataAsync throw rather than returning an empty list, so any
        /// caller polling this object gets an exception on its first call.
        /// </summary>
        public Task<List<EventQueueItem>> PollNewEventDataAsync(int? fromId = null)
        {
            throw new NotImplementedException();
        }

        public Task<(ServerInfo.BridgemateServerType serverType, ResultCode result, string resultContents)> RebootServerAsync(bool enableMTP = false, bool permanentMtpState = false)
        {
            throw new NotImplementedException();
        }

        public Task<(ServerInfo.BridgemateServerType serverType, ResultCode result, string resultContents)> ResetBridgemateAsync(string? sectionLetterId = null, int? tableNumberId = null, B3I_Direction? direction = null)
        {
            throw new NotImplementedException();
        }

        public Task<(ServerInfo.BridgemateServerType serverType, ResultCode result, string resultContents)> SetWaitForNewRoundInfoAsync(bool waitForNewRoundInfo, string sectionLetterId, int? tableNumberId = null)
        {
            throw new NotImplementedException();
        }

        public Task<(ServerInfo.BridgemateServerType serverType, ResultCode result, string resultContents)> SetRegionChannelAsync(ServerInfo.Regions region, int channel)
        {
            throw new NotImplementedException();
        }

        public Task<(ServerInfo.BridgemateServerType serverType, ResultCode result, string resultContents)> SoftResetAsync(byte resetOptions = 0)
        {
            throw new NotImplementedException();
        }

        /// <summary>
        /// The per-section dictionary pairs a needed matchpoint count with a WinnersType. It is
        /// accepted but never read, because the method throws immediately.
        /// </summary>
        public Task<(ServerInfo.BridgemateServerType serverType, ResultCode result, string resultContents)> UpdateBoardMatchscores(IEnumerable<DomainCalculatableBoardResult> boardMatchScores, Dictionary<string, (int neededNumberOfMatchpoints, WinnersType winnersType)> highestTopAnWinnersPerSection)
        {
            throw new NotImplementedException();
        }

        public Task<(ServerInfo.BridgemateServerType serverType, ResultCode result, string resultContents)> UpdateBoardResultsAsync(List<TwinnedBoardResult> boardResults)
        {
            throw new NotImplementedException();
        }

        public Task<ServerUpdatedResult> UpdateBridgemateSettingsAsync(BridgemateSettingsModel singleBridgemateSettings)
        {
            throw new NotImplementedException();
        }

        public Task<(ServerInfo.BridgemateServerType serverType, ResultCode result, string resultContents)> UpdateParticipationsAsync(MovementListModel movements, SectionModelMapping sectionMapping)
        {
            throw new NotImplementedException();
        }

        public Task<(ServerInfo.BridgemateServerType serverType, ResultCode result, string resultContents)> SwapPlayersAsync(string sectionLetters, int tableNumber, int roundNumber, B3I_ScoringSide scoringSide, SectionModelMapping sectionMapping)
        {
            throw new NotImplementedException();
        }

        /// <summary>
        /// Takes a ParticipantListModel, the type that ConvertToParticipants builds, and throws
        /// before using it.
        /// </summary>
        public Task<(ServerInfo.BridgemateServerType serverType, ResultCode result, string resultContents)> UpdateRankings(ParticipantListModel participants)
        {
            throw new NotImplementedException();
        }

        public Task<(ServerInfo.BridgemateServerType serverType, ResultCode result, string resultContents)> UpdateSectionsAsync(SessionListModel events)
        {
            throw new NotImplementedException();
        }

        public Task<(ServerInfo.BridgemateServerType serverType, ResultCode result, string resultContents)> UpdateServerAsync()
        {
            throw new NotImplementedException();
        }

        public Task<ServerUpdatedResult> UpdateSingleTableDomainDataAsync(BridgeTableModel table, bool isLastUpdate)
        {
            throw new NotImplementedException();
        }
        /// <summary>
        /// CheckInitialization throws instead of reporting a ServerSyncStatus, even though the
        /// SyncStatus property above can be set and read freely.
        /// </summary>
        public Task<ServerSyncStatus> CheckInitialization(SessionListModel? withEvents)
        {
            throw new NotImplementedException();
        }
        public Task<(DeviceRegistrationResult, string, string, string)> GetServerRegistrationStatus()
        {
            throw new NotImplementedException();
        }
        public Task<(ServerInfo.BridgemateServerType, ResultCode, string)> RegisterServer(string clubId, string verificationCode)
        {
            throw new NotImplementedException();
        }
        public Task<(ServerInfo.BridgemateServerType, ResultCode, string)> UnregisterServer(string clubId, string verificationCode)
        {
            throw new NotImplementedException();
        }
        /// <summary>
        /// Given only a section string, or a section and a table number, this overload cannot apply
        /// because it requires an IBridgemate3Settings argument. Such calls bind to the
        /// profile-name overload below.
        /// </summary>
        public Task<ServerInitializationResult> InitializeBridgemateSettingsAsync(string sectionLetters, IBridgemate3Settings settings, int? tableNumber = null)
        {
            throw new NotImplementedException();
        }

        public Task<(ResultCode, SessionListModel, ScoringGroupListModel)> GetFullEventAsync()
        {
            throw new NotImplementedException();
        }

        public Task<ResultCode> DeleteTablesAsync(string section, IEnumerable<int> tableNumbers)
        {
            throw new NotImplementedException();
        }

        public Task<ResultCode> LogOffTablesAsync(string section, IEnumerable<int> tableNumbers)
        {
            throw new NotImplementedException();
        }

        public Task<ServerInitializationResult> InitializeBridgemateSettingsAsync(string sectionLetters, int? tableNumber = null, string profileName = "", SettingsSource source = SettingsSource.Default)
        {
            throw new NotImplementedException();
        }

        public Task<ResultCode> ResetBridgematesAsync(string section, IEnumerable<int> tableNumbers)
        {
            throw new NotImplementedException();
        }

        public Task<(ServerInfo.BridgemateServerType, ResultCode, string)> ResetSettingsOnBridgemateAsync(string? sectionLetterId = null, int? tableNumberId = null, B3I_Direction? direction = null)
        {
            throw new NotImplementedException();
        }

        public Task<ResultCode> ResetSettingsOnBridgematesAsync(string section, IEnumerable<int> tableNumbers)
        {
            throw new NotImplementedException();
        }

        public Task<ResultCode> ResetTDCallAsync(string section, int tableNumber)
        {
            throw new NotImplementedException();
        }

        public Task<ResultCode> InsertOrUpdateTDCallAsync(TDCallModel call)
        {
            throw new NotImplementedException();
        }

        public Task<(ServerInfo.BridgemateServerType serverType, ResultCode Result, string resultContents)> UpdateTDCall(TDCallModel tDCall)
        {
            throw new NotImplementedException();
        }

        /// <summary>
        /// Even error bookkeeping throws here. HasError is the only error state this object holds,
        /// and only callers change it.
        /// </summary>
        public void IncrementNumberOfCommunicationErrors()
        {
            throw new NotImplementedException();
        }

        /// <summary>
        /// This public SetEndpoint returns a two-element tuple. The explicit
        /// IServerCommunication.SetEndpoint below returns a three-element tuple, so calls through
        /// the interface reach that one and calls on the class type reach this one. Both throw.
        /// </summary>
        public Task<(ServerInfo.BridgemateServerType serverType, ResultCode result)> SetEndpoint(Endpoint endpoint)
        {
            throw new NotImplementedException();
        }

        public Task<(ServerInfo.BridgemateServerType serverType, ResultCode result, Endpoint endpoint)> GetEndpoint()
        {
            throw new NotImplementedException();
        }

        Task<(ServerInfo.BridgemateServerType serverType, ResultCode result, string resultContents)> IServerCommunication.SetEndpoint(Endpoint endpoint)
        {
            throw new NotImplementedException();
        }

        /// <summary>
        /// Per-table connection-mode commands and CloseUpToRound throw like the other commands.
        /// </summary>
        public Task<ResultCode> SetBridgemateToOffline(string section, int tableNumber)
        {
            throw new NotImplementedException();
        }

        public Task<ResultCode> ResetBridgemateConnectionMode(string section, int tableNumber)
        {
            throw new NotImplementedException();
        }

        public Task<ResultCode> CloseUpToRound(string section, int roundNumber)
        {
            throw new NotImplementedException();
        }

        /// <summary>
        /// Both paging arguments are optional, and with neither supplied the call still throws.
        /// </summary>
        public Task<List<PlayerModel>> GetPlayersAsync(int? singlePageNumber = null, int? customNumberOfPlayers = null)
        {
            throw new NotImplementedException();
        }

        public Task<List<ParticipationModel>> GetParticipationsAsync(string sectionLetters)
        {
            throw new NotImplementedException();
        }

        public Task<(ServerInfo.BridgemateServerType serverType, ResultCode result, string resultContents)> UploadExternalPlayerData(List<PlayerModel> players, bool clearFirst)
        {
            throw new NotImplementedException();
        }

        public Task<List<EventQueueItem>> GetNewServerDataAsync()
        {
            throw new NotImplementedException();
        }

        /// <summary>
        /// Player store uploads, deletions and counts all throw, in line with
        /// HasPersistentPlayerStore reporting false.
        /// </summary>
        public Task<(ServerInfo.BridgemateServerType serverType, ResultCode result, string resultContents)> UploadPlayersAsync(PlayerListModel players)
        {
            throw new NotImplementedException();
        }

        public Task<(ServerInfo.BridgemateServerType serverType, ResultCode result, string resultContents)> DeleteAllPlayersAsync()
        {
            throw new NotImplementedException();
        }

        public Task<(ServerInfo.BridgemateServerType serverType, ResultCode result, string resultContents)> DeletePlayerAsync(string playerNumberId)
        {
            throw new NotImplementedException();
        }

        public Task<int> GetTotalNumberOfPlayersAsync()
        {
            throw new NotImplementedException();
        }

        /// <summary>
        /// Reset, reboot and bar ordering throw without touching IsPaused, HasError or SyncStatus.
        /// No member of this class changes those properties.
        /// </summary>
        public Task<(ServerInfo.BridgemateServerType serverType, ResultCode result, string resultContents)> ResetAndRebootAsync()
        {
            throw new NotImplementedException();
        }

        public Task<(ServerInfo.BridgemateServerType serverType, ResultCode result, string resultContents)> SetBarOrdering(Bm3BarOrderingOption option)
        {
            throw new NotImplementedException();
        }
    }
}
