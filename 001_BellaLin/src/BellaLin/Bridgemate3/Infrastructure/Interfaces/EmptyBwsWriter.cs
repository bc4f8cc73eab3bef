/*
 * A single shared EmptyBwsWriter object satisfies IBwsWriter, ITableManagement, IManageLocalEvents
 * and IEventManagement and keeps no state beyond that one instance. It is reached through
 * Instance, because the constructor is private. A few members answer with fixed values: both
 * CreateEvent overloads and AddSession return false, and UpdateScoringGroup(SectionUpdateDTO)
 * returns true. HandlePlayerEventQueueItems passes its list to the BwsWriterExtensions helper,
 * which calls back into HandlePlayerEventQueueItem once per item. Every other member throws
 * NotImplementedException, so a caller holding this object must stick to the members with fixed
 * answers.
 */
using BellaLin.Bridge.Net5.Domain;
using BellaLin.Bridgemate.DataConnectorClasses.SharedDTO;
using BellaLin.Bridgemate3.Infrastructure.Models;
using BellaLin.Bridgemate3.Infrastructure.Models.EventQueue;
using BM3Infrastructure.Enums;

namespace BellaLin.Bridgemate3.Infrastructure.Interfaces
{
    public class EmptyBwsWriter : IBwsWriter, ITableManagement, IManageLocalEvents, IEventManagement
    {
        private static EmptyBwsWriter _instance;
        /// <summary>
        /// Creates the object on the first read and returns that same object on every later read,
        /// because ?? assigns only while _instance is still null.
        /// </summary>
        public static EmptyBwsWriter Instance => _instance ?? (_instance = new EmptyBwsWriter());

        /// <summary>
        /// Private, so code outside the class can get an object only through Instance.
        /// </summary>
        private EmptyBwsWriter()
        {

        }
        /// <summary>
        /// Reports failure with false for any arguments, including nulls, and ignores the path and
        /// every DTO collection.
        /// </summary>
        public bool CreateEvent(IEnumerable<SessionDTO> sessionGraphs, string dbFullPath, IEnumerable<PlayerDataDTO> playerData = null, IEnumerable<ParticipationDTO> participations = null, IEnumerable<HandrecordDTO> handrecords = null, IEnumerable<Bridgemate2SettingsDTO> bridgemate2Settings = null, IEnumerable<Bridgemate3SettingsDTO> bridgemate3Settings = null)
        {
            return false;
        }

        /// <summary>
        /// Tuple form of CreateEvent; it likewise returns false without reading any of the six
        /// collections.
        /// </summary>
        public bool CreateEvent((IEnumerable<SessionDTO> sessionDtos, IEnumerable<PlayerDataDTO> playerDataDtos, IEnumerable<ParticipationDTO> participationDtos, IEnumerable<HandrecordDTO> handrecordDtos, IEnumerable<Bridgemate2SettingsDTO> bm2Settings, IEnumerable<Bridgemate3SettingsDTO> bm3Settings) data)
        {
            return false;
        }

        /// <summary>
        /// Like most members below, this throws NotImplementedException on every call, so nothing
        /// is saved and no SaveRecordsResult is ever returned.
        /// </summary>
        public SaveRecordsResult AddOrUpdateBoardResults(IEnumerable<TwinnedBoardResult> boardResults)
        {
            throw new NotImplementedException();
        }

        public SaveRecordsResult AddOrUpdateHandrecords(IEnumerable<string> forSections, IEnumerable<BridgeHandrecord> bridgeHandRecords, B3I_Source source)
        {
            throw new NotImplementedException();
        }

        public CommunicationResult DeleteRoundData(string sectionLetters, int? tableNumber = null, int? startingFromRound = null, bool deleteSubsequentRounds = true)
        {
            throw new NotImplementedException();
        }

        /// <summary>
        /// signalUpdate has no effect here; the call throws before the item is examined.
        /// </summary>
        public CommunicationResult HandleEventQueueItem(EventQueueItem item, bool signalUpdate = true)
        {
            throw new NotImplementedException();
        }

        /// <summary>
        /// The players list is neither read nor changed before the exception.
        /// </summary>
        public void ResetPlayerDomainUpdateRequests(List<PlayerModel> players)
        {
            throw new NotImplementedException();
        }

        public CommunicationResult ResetUpdateFromRound(string sectionLetters = null, int? tableNumber = null)
        {
            throw new NotImplementedException();
        }

        public CommunicationResult ResetHandrecordRequest(string sectionLetters = null, int? tableNumber = null)
        {
            throw new NotImplementedException();
        }

        public void InitializeDatabase(string fullDbPath, bool force = false)
        {
            throw new NotImplementedException();
        }

        public CommunicationResult SetUpdateFromRound(int updateFromRound, string sectionLetters = null, int? tableNumber = null)
        {
            throw new NotImplementedException();
        }

        public CommunicationResult ResetUpdateRequests(IEnumerable<UpdateRequest> updateRequests, string sectionLetters = null, int? tableNumber = null)
        {
            throw new NotImplementedException();
        }

        public CommunicationResult DeleteTables(string sectionLetters, IEnumerable<int> tableNumbers = null)
        {
            throw new NotImplementedException();
        }



        public CommunicationResult ResetBoardResultUpdateRequests()
        {
            throw new NotImplementedException();
        }

        /// <summary>
        /// Void members such as this one also throw, so even a call with no arguments fails.
        /// </summary>
        public void ClearCloseRequest()
        {
            throw new NotImplementedException();
        }


        public bool MarkSessionForCloudUpload(string eventGuid = null)
        {
            throw new NotImplementedException();
        }

        public bool UnmarkSessionForCloudUpload(string eventGuid = null)
        {
            throw new NotImplementedException();
        }

        public SaveRecordsResult UpdateSuspiciousContracts(IEnumerable<BoardResultModel> boardResults)
        {
            throw new NotImplementedException();
        }

        public void DeleteHandrecords()
        {
            throw new NotImplementedException();
        }

        /// <summary>
        /// Implemented explicitly for ITableManagement, so it can be called only through an
        /// ITableManagement reference and not on EmptyBwsWriter directly; either way it throws.
        /// </summary>
        Task<ResultCode> ITableManagement.DeleteTablesAsync(string section, IEnumerable<int> tableNumbers)
        {
            throw new NotImplementedException();
        }

        /// <summary>
        /// These Task-returning members are not async, so the exception reaches the caller directly
        /// instead of being stored in a returned Task.
        /// </summary>
        public Task<ResultCode> LogOffTablesAsync(string section, IEnumerable<int> tableNumbers)
        {
            throw new NotImplementedException();
        }

        public Task<ResultCode> ResetBridgematesAsync(string section, IEnumerable<int> tableNumbers)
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

        /// <summary>
        /// The registration tuples are never enumerated; the method throws at once.
        /// </summary>
        public bool MarkSectionsForHybridPlay(IEnumerable<(string onlineEventGuid, string sectionLetter, int roundLength)> registrations)
        {
            throw new NotImplementedException();
        }

        public bool UnmarkEventForHybridPlay()
        {
            throw new NotImplementedException();
        }

        public Task<bool> RegisterLocalSectionForHybridPlay(string sectionLetter, string onlineEventGuid, int roundDuration)
        {
            throw new NotImplementedException();
        }

        public Task<bool> UnregisterLocalSectionForHybridPlay(string sectionLetter)
        {
            throw new NotImplementedException();
        }

        public Task<ResultCode> SetBridgemateToOffline(string section, int tableNumber)
        {
            throw new NotImplementedException();
        }

        public Task<ResultCode> ResetBridgemateConnectionMode(string section, int tableNumber)
        {
            throw new NotImplementedException();
        }

        public SaveRecordsResult AddOrUpdatePlayerData(IEnumerable<PlayerModel> playerData, B3I_Source source)
        {
            throw new NotImplementedException();
        }

        public SaveRecordsResult AddOrUpdateParticipations(IEnumerable<ParticipationModel> participations)
        {
            throw new NotImplementedException();
        }

        public bool UpdateMovement(SectionUpdateDTO updatedSection, SectionDTO newMovement)
        {
            throw new NotImplementedException();
        }

        /// <summary>
        /// Declared to return a pair of flags, but no pair is produced because the body throws.
        /// </summary>
        public (bool, bool) SetKeepBridgematesAlive(string sectionLetters, bool keepBridgematesAlive)
        {
            throw new NotImplementedException();
        }

        public CommunicationResult DeleteSection(string sectionLetters)
        {
            throw new NotImplementedException();
        }

        /// <summary>
        /// Of the three UpdateScoringGroup overloads, this one and the ScoringTypes one throw; only
        /// the SectionUpdateDTO overload returns a value.
        /// </summary>
        public bool UpdateScoringGroup(string sectionLetters, int scoringGroupId)
        {
            throw new NotImplementedException();
        }

        public bool DeleteOrphanedScoringGroup(int scoringGroupId)
        {
            throw new NotImplementedException();
        }

        public bool UpdateScoringGroup(string sectionLetters, int scoringGroupId, ScoringTypes scoringType)
        {
            throw new NotImplementedException();
        }

        public SaveRecordsResult AddOrUpdateBridgemate2Settings(IEnumerable<Bridgemate2SettingsDTO> bm2Settings)
        {
            throw new NotImplementedException();
        }

        public SaveRecordsResult AddOrUpdateBridgemate3Settings(IEnumerable<Bridgemate3SettingsDTO> bm3Settings)
        {
            throw new NotImplementedException();
        }

        /// <summary>
        /// eventGuid and fullPath are ignored, and no Task is created because the body throws
        /// synchronously.
        /// </summary>
        public Task<bool> DeleteEvent(string eventGuid, string fullPath)
        {
            throw new NotImplementedException();
        }

        public Task<ResultCode> CloseUpToRound(string section, int roundNumber)
        {
            throw new NotImplementedException();
        }

        /// <summary>
        /// Returns true for any input, including null, so a caller that checks the result sees
        /// success although nothing is updated.
        /// </summary>
        public bool UpdateScoringGroup(SectionUpdateDTO sectionDTO)
        {
            return true;
        }

        /// <summary>
        /// Returns false, so an AddSession caller sees failure for every AddSessionDTO.
        /// </summary>
        public bool AddSession(AddSessionDTO addSessionDto)
        {
            return false;
        }

        public PlayerModel CopyExternalPlayer(int playerId)
        {
            throw new NotImplementedException();
        }

        public List<PlayerModel> CopyExternalPlayers()
        {
            throw new NotImplementedException();
        }

        public Task<List<TwinnedBoardResult>> ResetProcessedBoardsAsync(string sectionLetters, IEnumerable<int> tableNumbers)
        {
            throw new NotImplementedException();
        }

        /// <summary>
        /// Overload chosen for a SetPlayerNumberEventQueueItem; both player-item overloads and
        /// RemovePlayerFromSeat throw.
        /// </summary>
        public PlayerWriteResult HandlePlayerEventQueueItem(SetPlayerNumberEventQueueItem item)
        {
            throw new NotImplementedException();
        }

        /// <summary>
        /// The batch helper reaches this overload for each SetPlayerDataEventQueueItem.
        /// </summary>
        public PlayerWriteResult HandlePlayerEventQueueItem(SetPlayerDataEventQueueItem item)
        {
            throw new NotImplementedException();
        }

        public PlayerWriteResult RemovePlayerFromSeat(SetPlayerNumberEventQueueItem item)
        {
            throw new NotImplementedException();
        }

        /// <summary>
        /// Delegates to HandlePlayerEventQueueItemsOneByOne with this object as the writer. An
        /// empty list comes back as an empty result list. For a list of three items, the call for
        /// the first item throws, so no results are returned and the other two items are never
        /// visited.
        /// </summary>
        public List<(SetPlayerDataEventQueueItem, PlayerWriteResult)> HandlePlayerEventQueueItems(IReadOnlyList<SetPlayerDataEventQueueItem> items)
        {
            return this.HandlePlayerEventQueueItemsOneByOne(items);
        }


    }
}
