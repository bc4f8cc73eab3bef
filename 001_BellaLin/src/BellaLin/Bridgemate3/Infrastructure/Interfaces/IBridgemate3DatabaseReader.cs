using BM3Infrastructure.Enums;
using BellaLin.Bridgemate3.Infrastructure.Models;
using System;
using System.Collections.Generic;

namespace BellaLin.Bridgemate3.Infrastructure.Interfaces
{
    /// <summary>
    /// Outcome of a save. Only Success decides the communication result; the two counts are
    /// informational. default(SaveRecordsResult) has Success false and so maps to Failed.
    /// </summary>
    public struct SaveRecordsResult
    {
        public bool Success;
        public int NumberOfInsertedRecords;
        public int NumberOfUpdatedRecords;
        /// <summary>
        /// Example: Success true with 0 inserted and 0 updated still gives Success. Success false
        /// with 5 inserted gives Failed.
        /// </summary>
        public CommunicationResult GetCommunicationResult()
        {
            if (!Success)
            {
                return CommunicationResult.Failed;
            }
            return CommunicationResult.Success;
        }
    }
    public interface IBwsReader
    {
        void InitializeDatabase(string fullDbPath, bool force = false);
        string GetFullDbPath();
        // ModelBasedEventData stays out of the build (it lacks most IBwsReader members), and so do these two.
#if MODEL_BASED_EVENT_DATA
        ModelBasedEventData GetFullSessions(bool includeResults = false, IEnumerable<string>? sectionFilter = null);
        ModelBasedEventData GetFullSession(string sessionGuid, bool includeResults = false);
#endif
        List<SessionModel> GetSessionsWithSections();
        List<SessionModel> GetEventsOverview();
        bool HaveAnySessionsBeenMarkedForCloudUpload();
        string GetSessionGuid(string sectionLetters);
        List<string> GetSessionGuids();
        bool IsCloseRequested();
        bool AutoShutDownBPC();
        public SectionModelMapping GetSectionMapping(bool includeCombiSections = true, bool useCache = false);
        WinnersType GetWinnersForSection(string sectionLetters);
        Dictionary<string, Dictionary<string, string>> GetBridgemate2SettingsDictionary(IEnumerable<string> sectionLettersIds);
        /// <summary>
        /// The section filter is optional here. EmptyBwsReader's version has no default, so code
        /// holding the concrete type must pass it, while a call through this interface may omit it.
        /// </summary>
        Dictionary<string, Dictionary<string, string>> GetBridgemate3SettingsDictionary(IEnumerable<string>? sectionLettersIds = null);
        PlayerModel GetExternalPlayer(int playerNumberID);
        List<PlayerModel> GetExternalPlayers();
        List<ParticipationModel> GetParticipationsForSection(string sectionLetters, int startingFromRound = 1, bool clearUpdateFlags = true);
        List<ParticipationModel> GetParticipationsForRound(string sectionLetters, int tableNumber, int roundNumber);
        ParticipationModel GetFirstParticipationForPlayer(string playerNumber, string sectionLetters);
        List<ParticipationModel> GetFirstParticipations();
        PlayerListModel GetPlayersByNumbers(IEnumerable<string> playerNumbers);
        ParticipantListModel GetPairsWithPlayers();
        /// <summary>
        /// The parameter name differs from EmptyBwsReader's (eventGuid), so a named argument only
        /// compiles against the type it was written for.
        /// </summary>
        Dictionary<string, Dictionary<(int, B3I_Direction), PlayerModel>> GetPlayersPerSection(string sessionGuid = null);
        (List<PlayerModel> Players, List<ParticipationModel> Participations) GetUpdatedPlayers();
        List<BridgeTableModel> GetUpdatedTables();
        List<BridgeTableModel> GetHandrecordUpdateRequests();
        List<BridgeTableModel> GetAllTables(string sectionLetters = null);
        (int NS, B3I_ScoringSide ScoringSide) GetTableForPair(string section, int roundNumber, int ns, B3I_ScoringSide scoringSide = B3I_ScoringSide.NotSetOrDefault);
        (int NS, B3I_ScoringSide ScoringSide) GetPairForPlayer(string sectionLetters, string playerNumber);
        List<(string section, int tableNumber, int roundNumber, B3I_ScoringSide scoringSide)> GetTablesForPair(string section, (int, B3I_ScoringSide) pair);
        RoundModel GetMovementForRound(string sectionLetters, int tableId, int roundNumber);
        List<RoundModel> GetSeatingsForTable(string sectionLetters, int tableId, int? startingWithRound = null, bool useCache = false);
        List<HandRecordModel> GetHandrecordsForSection(string sectionLetters, bool includeHandEvaluations, bool updatedOnly = false);
        List<HandRecordModel> GetHandrecords(string sectionLetters, IEnumerable<int> boardNumbers, bool includeHandEvaluations);
        List<HandRecordModel> GetHandEvaluations(string sectionLetters, IEnumerable<int> boardNumbers);
        int GetHightestTop(string section);
        int GetHightestTop(int scoringGroupId);
        List<TwinnedBoardResult> GetBoardResults(string eventGuid, bool includeComparableResults);
        List<TwinnedBoardResult> GetUpdatedBoardResults(bool includeComparableResults);
        List<TwinnedBoardResult> GetBoardResults(int scoringGroupNumber, bool includeComparableResults, IEnumerable<int>? boardNumbers = null);
        List<TwinnedBoardResult> GetBoardResults(string sectionLetters, bool includeComparableResults, IEnumerable<int>? boardNumbers = null);
        List<TDCallModel> GetTDCallsFromId(int fromId);

        /// <summary>
        /// Returns the section letters that have at least one non-default participation.
        /// </summary>
        IReadOnlySet<string> GetSectionLettersWithExplicitParticipations() => new HashSet<string>();
    }

    /// <summary>
    /// Stub reader that does not touch a database.
    /// Used as the default reader on settings providers.
    /// </summary>
    public class EmptyBwsReader : IBwsReader
    {
        /// <summary>
        /// Created on first access to Instance, and the private constructor means instances come
        /// only from Instance. The interface's default GetSectionLettersWithExplicitParticipations
        /// is not overridden, so it yields an empty set.
        /// </summary>
        private static EmptyBwsReader _instance;
        public static EmptyBwsReader Instance => _instance ??= new EmptyBwsReader();
        private EmptyBwsReader() { }

        /// <summary>
        /// ResetCache, GetSession, GetGroupNumberForSection, GetMovements, GetOnlineEvents,
        /// GetPlayerByNumber, GetPlayers, the two-argument GetPlayersPerSection and GetTableMapping
        /// are not part of IBwsReader and are reachable only through the concrete type.
        /// </summary>
        public void ResetCache() { }
        public string GetFullDbPath() => string.Empty;
        public bool HaveAnySessionsBeenMarkedForCloudUpload() => false;
        /// <summary>
        /// List and dictionary results are new on every call, so a caller may add to them without
        /// affecting other callers.
        /// </summary>
        public List<BridgeTableModel> GetAllTables(string sectionLetters = null) => new();
        public List<TwinnedBoardResult> GetBoardResults(string eventGuid, bool includeComparableResults) => new();
        public List<TwinnedBoardResult> GetBoardResults(int scoringGroup, bool includeComparableResults, IEnumerable<int>? boardNumbers = null) => new();
        public List<TwinnedBoardResult> GetBoardResults(string section, bool includeComparableResults, IEnumerable<int>? boardNumbers = null) => new();
        /// <summary>
        /// Returns null rather than an empty model, as do GetFullSessions and GetPlayerByNumber;
        /// callers must check for null.
        /// </summary>
        public SessionModel GetSession(string guid) => null;
        public List<SessionModel> GetSessionsWithSections() => new();
        public List<SessionModel> GetEventsOverview() => new();
#if MODEL_BASED_EVENT_DATA
        public ModelBasedEventData GetFullSessions(bool includeResults = false, IEnumerable<string>? sectionFilter = null) => null;
#endif
        /// <summary>
        /// Here -1 stands for no data, as in both GetHightestTop overloads. Callers that compare or
        /// add tops must allow for a negative value.
        /// </summary>
        public int GetGroupNumberForSection(string sectionLetters) => -1;
        public List<HandRecordModel> GetHandrecordsForSection(string sectionLetters, bool includeHandEvaluations, bool updatedOnly = false) => new();
        public int GetHightestTop(string section) => -1;
        public int GetHightestTop(int scoringGroupId) => -1;
        public List<RoundModel> GetMovements(string eventGuid, string sectionLetters = null) => new();
        public List<SessionModel> GetOnlineEvents(string eventGuid = "") => new();
        public PlayerModel GetPlayerByNumber(string playerNumber) => null;
        public List<PlayerModel> GetPlayers(string sectionLetters = null) => new();
        public Dictionary<string, Dictionary<(int, B3I_Direction), PlayerModel>> GetPlayersPerSection(string eventGuid = null) => new();
        public Dictionary<string, Dictionary<(int, B3I_Direction), PlayerModel>> GetPlayersPerSection(string eventGuid, string sectionLetters) => new();
        public List<RoundModel> GetSeatingsForTable(string sectionLetters, int tableId, int? startingWithRound = null, bool useCache = false) => new();
        /// <summary>
        /// Built around a new empty argument, so each call gets a separate empty mapping.
        /// </summary>
        public SectionModelMapping GetSectionMapping(bool includeCombiSections = true, bool useCache = false) => new(new List<SectionModel>());
        public Dictionary<string, Dictionary<string, string>> GetBridgemate2SettingsDictionary(IEnumerable<string> ids) => new();
        public Dictionary<string, Dictionary<string, string>> GetBridgemate3SettingsDictionary(IEnumerable<string> ids) => new();
        public Dictionary<(string Section, int RoundNumber, int NS), int> GetTableMapping() => new();
        /// <summary>
        /// Two distinct empty lists; neither element is null.
        /// </summary>
        public (List<PlayerModel> Players, List<ParticipationModel> Participations) GetUpdatedPlayers() => new(new(), new());
        public List<BridgeTableModel> GetUpdatedTables() => new();
        /// <summary>
        /// Accepts any path and does nothing; GetFullDbPath keeps returning string.Empty
        /// afterwards.
        /// </summary>
        public void InitializeDatabase(string fullDbPath, bool force = false) { }
        public List<BridgeTableModel> GetHandrecordUpdateRequests() => new();
        public ParticipantListModel GetPairsWithPlayers() => throw new NotImplementedException();
        public List<TwinnedBoardResult> GetUpdatedBoardResults(bool includeComparableResults) => throw new NotImplementedException();
        /// <summary>
        /// Always false, so no close request is ever seen through this reader.
        /// </summary>
        public bool IsCloseRequested() => false;
        public (int NS, B3I_ScoringSide ScoringSide) GetTableForPair(string section, int roundNumber, int ns, B3I_ScoringSide scoringSide = B3I_ScoringSide.NotSetOrDefault) => throw new NotImplementedException();
        public PlayerListModel GetPlayersByNumbers(IEnumerable<string> playerNumbers) => throw new NotImplementedException();
        public List<HandRecordModel> GetHandrecords(string sectionLetters, IEnumerable<int> boardNumbers, bool includeHandEvaluations) => throw new NotImplementedException();
        public List<HandRecordModel> GetHandEvaluations(string sectionLetters, IEnumerable<int> boardNumbers) => throw new NotImplementedException();
        public string GetSessionGuid(string sectionLetters) => throw new NotImplementedException();
        public List<(string section, int tableNumber, int roundNumber, B3I_ScoringSide scoringSide)> GetTablesForPair(string section, (int, B3I_ScoringSide) pair) => throw new NotImplementedException();
        public WinnersType GetWinnersForSection(string sectionLetters) => throw new NotImplementedException();
        public RoundModel GetMovementForRound(string sectionLetters, int tableId, int roundNumber) => throw new NotImplementedException();
        /// <summary>
        /// Always false, matching AutoShutDownBPC on EmptyApplicationSettings.
        /// </summary>
        public bool AutoShutDownBPC() => false;
        public List<string> GetSessionGuids() => throw new NotImplementedException();
        public (int NS, B3I_ScoringSide ScoringSide) GetPairForPlayer(string sectionLetters, string playerNumber) => throw new NotImplementedException();
        public List<ParticipationModel> GetParticipationsForRound(string sectionLetters, int tableNumber, int roundNumber) => throw new NotImplementedException();
        public List<ParticipationModel> GetParticipationsForSection(string sectionLetters, int startingFromRound = 1, bool clearUpdateFlags = true) => throw new NotImplementedException();
        public PlayerModel GetExternalPlayer(int playerNumberID) => throw new NotImplementedException();
        public List<PlayerModel> GetExternalPlayers() => throw new NotImplementedException();
        public ParticipationModel GetFirstParticipationForPlayer(string playerNumber, string sectionLetters) => throw new NotImplementedException();
        public List<ParticipationModel> GetFirstParticipations() => throw new NotImplementedException();
#if MODEL_BASED_EVENT_DATA
        public ModelBasedEventData GetFullSession(string sessionGuid, bool includeResults = false) => throw new NotImplementedException();
#endif
        /// <summary>
        /// Returns an empty list for any fromId, including negative values.
        /// </summary>
        public List<TDCallModel> GetTDCallsFromId(int fromId) => new();
    }

}
