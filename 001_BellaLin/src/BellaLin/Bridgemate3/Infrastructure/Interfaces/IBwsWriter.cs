/*
 * Declares the write side of a BWS store: creating and initialising the database and event,
 * changing movements, scoring groups, sections, tables and rounds, clearing request flags,
 * applying queued device events, and adding or updating hand records, players, participations and
 * device settings. It also inherits table management, local hybrid-play registration and event
 * deletion from three other interfaces. Nullable reference annotations are on, so parameters
 * marked with a question mark may be passed as null, and most optional parameters default to null.
 */
#nullable enable
using BellaLin.Bridge.Net5.Domain;
using BellaLin.Bridgemate.DataConnectorClasses.SharedDTO;
using BellaLin.Bridgemate3.Infrastructure.Models;
using BellaLin.Bridgemate3.Infrastructure.Models.EventQueue;
using BM3Infrastructure.Enums;
using System.Collections.Generic;
using System.Threading.Tasks;

namespace BellaLin.Bridgemate3.Infrastructure.Interfaces
{
    public interface IBwsWriter : ITableManagement, IManageLocalEvents, IEventManagement
    {
        /// <summary>
        /// Only the session graphs and the database path are required, and each of the other data
        /// sets defaults to null. The result is a bool, so a caller learns whether the call
        /// succeeded but gets no detail.
        /// </summary>
        bool CreateEvent(
            IEnumerable<SessionDTO> sessionGraphs,
            string dbFullPath,
            IEnumerable<PlayerDataDTO>? playerData = null,
            IEnumerable<ParticipationDTO>? participations = null,
            IEnumerable<HandrecordDTO>? handrecords = null,
            IEnumerable<Bridgemate2SettingsDTO>? bridgemate2Settings = null,
            IEnumerable<Bridgemate3SettingsDTO>? bridgemate3Settings = null);
        bool AddSession(AddSessionDTO addSessionDTO);
        /// <summary>
        /// force defaults to false, so a caller must pass true explicitly to ask for a forced
        /// initialisation.
        /// </summary>
        void InitializeDatabase(string fullDbPath, bool force = false);
        bool UpdateMovement(SectionUpdateDTO updatedSection, SectionDTO newMovement);
        (bool hasSetValue, bool newValue) SetKeepBridgematesAlive(string sectionLetters, bool keepBridgematesAlive);
        /// <summary>
        /// There are two overloads: this one takes the section letters, group id and scoring type
        /// as separate values, and the next one takes a single section update DTO.
        /// </summary>
        bool UpdateScoringGroup(string sectionLetters, int scoringGroupId, ScoringTypes scoringType);
        bool UpdateScoringGroup(SectionUpdateDTO updateSectionDTO);
        bool DeleteOrphanedScoringGroup(int scoringGroupId);
        void ClearCloseRequest();
        CommunicationResult DeleteSection(string sectionLetters);
        CommunicationResult DeleteTables(string sectionLetters, IEnumerable<int>? tableNumbers = null);
        /// <summary>
        /// Only the section letters are required. tableNumber and startingFromRound default to null
        /// and deleteSubsequentRounds defaults to true, so narrowing the deletion to one table or a
        /// starting round has to be asked for explicitly.
        /// </summary>
        CommunicationResult DeleteRoundData(string sectionLetters, int? tableNumber = null, int? startingFromRound = null, bool deleteSubsequentRounds = true);
        void DeleteHandrecords();
        /// <summary>
        /// sectionLetters and tableNumber both default to null, so a reset can target a section, a
        /// single table, or be called with no location at all.
        /// </summary>
        CommunicationResult ResetUpdateRequests(IEnumerable<UpdateRequest> updateRequests, string? sectionLetters = null, int? tableNumber = null);
        CommunicationResult ResetHandrecordRequest(string? sectionLetters = null, int? tableNumber = null);
        CommunicationResult ResetBoardResultUpdateRequests();
        /// <summary>
        /// This is the only Task-returning member declared directly on this interface, so callers
        /// must await it. It returns a list of twinned board results.
        /// </summary>
        Task<List<TwinnedBoardResult>> ResetProcessedBoardsAsync(string sectionLetters, IEnumerable<int> tableNumbers);
        void ResetPlayerDomainUpdateRequests(List<PlayerModel>? players = null);
        /// <summary>
        /// This is the general entry point for a queued event. Player-number and player-data events
        /// also have dedicated handlers below, which return PlayerWriteResult instead of
        /// CommunicationResult.
        /// </summary>
        CommunicationResult HandleEventQueueItem(EventQueueItem item, bool signalUpdate = true);
        PlayerWriteResult HandlePlayerEventQueueItem(SetPlayerNumberEventQueueItem item);
        PlayerWriteResult HandlePlayerEventQueueItem(SetPlayerDataEventQueueItem item);
        /// <summary>
        /// This takes the same SetPlayerNumberEventQueueItem type as the handler above, so callers
        /// pick between the two by method name, not by argument type.
        /// </summary>
        PlayerWriteResult RemovePlayerFromSeat(SetPlayerNumberEventQueueItem item);
        /// <summary>
        /// Handles a list of SetPlayerDataEventQueueItem objects by delegating to the single-item handler for each item.
        /// Returns a list of tuples containing the original event and its corresponding create result.
        /// </summary>
        /// <param name="items">A read-only list of events to process.</param>
        /// <returns>
        /// A list where each element is a tuple of the original SetPlayerDataEventQueueItem
        /// and the PlayerWriteResult returned when handling it.
        /// </returns>
        List<(SetPlayerDataEventQueueItem ProcessedEvent, PlayerWriteResult HandleResult)> HandlePlayerEventQueueItems(
            IReadOnlyList<SetPlayerDataEventQueueItem> items);
        SaveRecordsResult UpdateSuspiciousContracts(IEnumerable<BoardResultModel> boardResults);
        /// <summary>
        /// The target section letters come separately from the hand records themselves, along with
        /// a B3I_Source value.
        /// </summary>
        SaveRecordsResult AddOrUpdateHandrecords(IEnumerable<string> forSections, IEnumerable<BridgeHandrecord> bridgeHandRecords, B3I_Source source);
        SaveRecordsResult AddOrUpdatePlayerData(IEnumerable<PlayerModel> playerData, B3I_Source source);
        SaveRecordsResult AddOrUpdateParticipations(IEnumerable<ParticipationModel> participations);
        SaveRecordsResult AddOrUpdateBridgemate2Settings(IEnumerable<Bridgemate2SettingsDTO> bm2Settings);
        SaveRecordsResult AddOrUpdateBridgemate3Settings(IEnumerable<Bridgemate3SettingsDTO> bm3Settings);
        /// <summary>
        /// sessionGuid defaults to null, in the same way as for UnmarkSessionForCloudUpload.
        /// </summary>
        bool MarkSessionForCloudUpload(string? sessionGuid = null);
        bool UnmarkSessionForCloudUpload(string? sessionGuid = null);
        /// <summary>
        /// Each tuple pairs an event GUID with one section letter and a round duration, so several
        /// sections can be marked in a single call.
        /// </summary>
        bool MarkSectionsForHybridPlay(IEnumerable<(string EventGuid, string SectionLetter, int RoundDuration)> registrations);
        bool UnmarkEventForHybridPlay();
        /// <summary>
        /// The single form takes an int player id and returns one model; CopyExternalPlayers takes
        /// no arguments and returns a list.
        /// </summary>
        PlayerModel CopyExternalPlayer(int playerId);
        List<PlayerModel> CopyExternalPlayers();
    }
}
