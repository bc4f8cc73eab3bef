/*
 * Forms the shared base for talking to a Bridgemate server. Derived types supply the server type,
 * the heartbeat and the reset operations, and may override player, participation and ordering
 * calls whose defaults return empty results or a NotImplemented or NotUpdated code. Access to the
 * server goes through a gate whose acquire and release calls are wrapped by protected methods.
 * CheckServerInitialization chains the initialization check, up to three heartbeats and gate
 * acquisition, and leaves the gate held on success. A family of helpers builds uniform result
 * tuples and result objects and logs timeouts and errors; other helpers compare tables and turn
 * table models into SectionInfo log summaries.
 */
using System.Runtime.CompilerServices;
using System.Threading.Tasks;
using BellaLin.Bridgemate3.Infrastructure.EnumDescriptors;
using BellaLin.Bridgemate3.Infrastructure.Extensions;
using BellaLin.Bridgemate3.Infrastructure.Interfaces;
using BellaLin.Bridgemate3.Infrastructure.Models;
using BellaLin.Bridgemate3.Infrastructure.Models.CommunicationResults;
using BellaLin.Bridgemate3.Infrastructure.ValueTypes;
using BellaLin.Framework.Net5.Interfaces;
using BellaLin.Framework.Net5.Logging;
using BellaLin.Framework.Net5.Threading;
using BM3Infrastructure.Enums;
using BridgemateServerType = BellaLin.Bridgemate3.Infrastructure.ValueTypes.ServerInfo.BridgemateServerType;

namespace BellaLin.Bridgemate3.Infrastructure.Common;
/// <summary>
/// Provides a base class for communicating with Bridgemate servers, handling synchronization, error reporting, and result logging for derived implementations.
/// </summary>
/// <remarks>BridgemateServerCommunicator centralizes logging and response handling so that derived classes do not
/// need to reimplement these concerns. All derived types automatically use the configured logging infrastructure
/// for error, debug, performance, and name logging, as well as standardized result handling for success, timeout,
/// external error, and internal error scenarios. This ensures consistent behavior and diagnostics across all Bridgemate
/// server communication implementations.</remarks>

public abstract class BridgemateServerCommunicator
{
    /// <summary>
    /// Static loggers are shared by every instance and every derived type, so each message from any
    /// communicator lands in the same named logs.
    /// </summary>
    protected static ILoggingService ErrorLogger = LoggingProvider.GetLogger("ErrorLogger");
    protected static ILoggingService DebugLogger = LoggingProvider.GetLogger("DebugLogger");
    protected static ILoggingService PerformanceLogger = LoggingProvider.GetLogger("PerformanceLogger");
    protected static ILoggingService NameLogger = LoggingProvider.GetLogger("NameLogger");
    /// <summary>
    /// Static field initializers run in textual order, so DebugLogger and ErrorLogger are already
    /// assigned when this composite is built from them.
    /// </summary>
    protected static CompositeLogger CompositeErrorLogger = new CompositeLogger(DebugLogger, ErrorLogger);

    #region Fields
    private const int _semaphoreTimeOut = 1000; 
    private readonly ServerAccessGate _gate;
    /// <summary>
    /// Writer and reader are kept as factories rather than instances, so each access to DataWriter
    /// or DataReader asks for the current object.
    /// </summary>
    private readonly Func<IBwsWriter> _getWriter;
    private readonly Func<IBwsReader> _getReader;
    /// <summary>
    /// Exposed to derived classes through the CancellationToken property.
    /// </summary>
    private readonly CancellationToken _cancellationToken;
    #endregion

    #region Abstract Methods
    /// <summary>
    /// Each result helper takes this value or an explicit server type as the first element of the
    /// tuples it returns.
    /// </summary>
    public abstract BridgemateServerType ServerType { get; }
    /// <summary>
    /// The second element of the returned tuple is the flag that CheckServerInitialization treats
    /// as "server reachable".
    /// </summary>
    public abstract Task<(BridgemateServerType serverType, bool txsrv)> HeartbeatAsync();
    public abstract Task<(BridgemateServerType serverType, ResultCode resultCode, string details)> ResetBridgemateAsync(string sectionLetterId = null, int? tableNumberId = null, B3I_Direction? direction = null);
    public abstract Task<(BridgemateServerType serverType, ResultCode resultCode, string details)> ResetSettingsOnBridgemateAsync(string sectionLetterId = null, int? tableNumberId = null, B3I_Direction? direction = null);
    #endregion


    #region Local Properties
    /// <summary>
    /// Resolves a display text for ServerType through the shared descriptor, falling back to the
    /// supplied default.
    /// </summary>
    public string TypeDescription => ServerTypeDescriptor.Instance.GetDescription(ServerType, "");

    public virtual bool IsRegistered { get; set; } = false;

    public string Registree { get; set; } = "";

    public bool EnableMTP { get; set; } = false;

    public bool PermanentMtpState { get; set; } = false;

    public ServerSyncStatus SyncStatus { get; set; } = ServerSyncStatus.NotSynced;
    
    /// <summary>
    /// True only for Synced or SubSet; the NotSynced and UnknownTables results of CompareTables
    /// leave it false. SuccessInitResult and SuccessUpdateResult copy this value into their
    /// results.
    /// </summary>
    public bool IsInitialized => SyncStatus is ServerSyncStatus.Synced or ServerSyncStatus.SubSet;

    public bool IsPaused { get; set; }

    public bool HasError { get; set; }

    protected CancellationToken CancellationToken => _cancellationToken;

    /// <summary>
    /// The factory is invoked on every read, and a null result raises NullReferenceException naming
    /// the property, so a missing writer fails at the point of use.
    /// </summary>
    protected IBwsWriter DataWriter => _getWriter.Invoke() ?? throw new NullReferenceException("DataWriter");
    protected IBwsReader DataReader => _getReader.Invoke() ?? throw new NullReferenceException("DataReader");

    /// <summary>
    ///  TRUE is se tilsvarende IBwsWriter for server type
    /// </summary>
    public virtual bool NeedsImmediateNameWriteBack => false;

    /// <summary>
    ///  TRUE is se tilsvarende IBwsWriter for server type
    /// </summary>
    public virtual bool NeedsNameWriteBackToSource => false;

    /// <summary>
    ///  TRUE is se tilsvarende IBwsReader for server type
    /// </summary>
    public virtual bool HasPersistentPlayerStore => false;
    #endregion

    #region Virtual methods
    /// <summary>
    /// Default for servers without a player list: completes at once with an empty list, whatever
    /// page or count is asked for.
    /// </summary>
    public virtual async Task<List<PlayerModel>> GetPlayersAsync(int? singlePageNumber = null, int? customNumberOfPlayers = null)
    {
        await Task.CompletedTask;
        return [];
    }

    /// <summary>
    /// Default returns -1 rather than a count, so callers can tell a server that does not report
    /// players apart from one that reports zero.
    /// </summary>
    public virtual async Task<int> GetTotalNumberOfPlayersAsync()
    {
        await Task.CompletedTask;
        return -1;
    }

    /// <summary>
    /// The player-maintenance defaults (delete all, delete one, upload) each report NotImplemented
    /// with this fixed detail text until a derived type overrides them.
    /// </summary>
    public virtual async Task<(BridgemateServerType serverType, ResultCode resultCode, string details)> DeleteAllPlayersAsync()
    {
        await Task.CompletedTask;
        return (ServerType, ResultCode.NotImplemented, "Only implemented for Bridgemate III.");
    }

    public virtual async Task<(BridgemateServerType serverType, ResultCode resultCode, string details)> DeletePlayerAsync(string playerNumberId)
    {
        await Task.CompletedTask;
        return (ServerType, ResultCode.NotImplemented, "Only implemented for Bridgemate III.");
    }

    public virtual async Task<(BridgemateServerType serverType, ResultCode resultCode, string details)> UploadPlayersAsync(PlayerListModel players)
    {
        await Task.CompletedTask;
        return (ServerType, ResultCode.NotImplemented, "Only implemented for Bridgemate III.");
    }

    /// <summary>
    /// Default yields no participations for any section letters.
    /// </summary>
    public virtual async Task<List<ParticipationModel>> GetParticipationsAsync(string sectionLetters)
    {
        await Task.CompletedTask;
        return [];
    }

    public virtual async Task<(BridgemateServerType serverType, ResultCode resultCode, string details)> SetBarOrdering(Bm3BarOrderingOption option)
    {
        await Task.CompletedTask;
        return (ServerType, ResultCode.NotImplemented, "Only implemented for Bridgemate III.");
    }

    /// <summary>
    /// Unlike the other defaults this reports NotUpdated, not NotImplemented, so callers see the
    /// request as accepted but without effect.
    /// </summary>
    public virtual async Task<(BridgemateServerType serverType, ResultCode resultCode, string details)> SetWaitForNewRoundInfoAsync(bool waitForNewRoundInfo, string sectionLetterId, int? tableNumberId = null)
    {
        await Task.CompletedTask;
        return (ServerType, ResultCode.NotUpdated, "This server has no 'wait for new round info' flag.");
    }
    #endregion

    
    #region Protected Methods
    //------------------- Gate access

    protected Task<bool> GetServerAccessAsync(int? timeOutInMs = null, [CallerMemberName] string caller = "")
    {
        return _gate.GetServerAccessAsync(timeOutInMs, caller);
    }
    
    /// <summary>
    /// Delegates to the gate, which decides what counts as an unlocked server and throws in that
    /// case.
    /// </summary>
    protected void ThrowOnUnlockedServer()
    {
        _gate.ThrowOnUnlockedServer();
    }
    /// <summary>
    /// Releases what GetServerAccessAsync acquired; call it once after each successful acquire,
    /// including after a successful CheckServerInitialization.
    /// </summary>
    protected void ReleaseServerAccess()
    {
        _gate.ReleaseServerAccess();
    }


    //----------------------- Results

    protected (BridgemateServerType serverType, ResultCode resultCode, string details) SuccessResponse(BridgemateServerType serverType, [CallerMemberName] string caller = "")
    {
        return (serverType, ResultCode.Executed, $"{caller} completed successfully.");
    }

    /// <summary>
    /// The caller name is accepted but not used; the result carries Executed and the current
    /// IsInitialized value.
    /// </summary>
    protected ServerInitializationResult SuccessInitResult(BridgemateServerType serverType,
        [CallerMemberName] string caller = "")
    {
        return new ServerInitializationResult(serverType, ResultCode.Executed, IsInitialized);
    }

    /// <summary>
    /// Wraps the same Executed initialization result inside an update result.
    /// </summary>
    protected ServerUpdatedResult SuccessUpdateResult(BridgemateServerType serverType,
        [CallerMemberName] string caller = "")
    {
        return new ServerUpdatedResult(new ServerInitializationResult(serverType, ResultCode.Executed, IsInitialized));
    }

    protected (ResultCode resultCode, string details) SuccessResponse( [CallerMemberName] string caller = "")
    {
        return (ResultCode.Executed, $"{caller} completed successfully.");
    }


    /// <summary>
    /// The plain and typed NotConnected responses return without logging, unlike the timeout and
    /// error helpers below.
    /// </summary>
    protected (ResultCode resultCode, string details) NotConnectedResponse()
    {
        return (ResultCode.NotConnected, "Server was not connected.");
    }

    protected (BridgemateServerType serverType, ResultCode resultCode, string details) NotConnectedResponse(BridgemateServerType serverType)
    {
        return (serverType, ResultCode.NotConnected, $"'{serverType}' was not connected.");
    }

    /// <summary>
    /// The caller name is put into the detail text so the message names the request that was
    /// refused.
    /// </summary>
    protected (ResultCode resultCode, string details) NotInitializedResponse([CallerMemberName] string caller = "")
    {
        return (ResultCode.NotInitialized, $"Server must be initialized before sending the '{caller}' request.");
    }
    protected (BridgemateServerType serverType, ResultCode resultCode, string details) NotInitializedResponse(BridgemateServerType serverType, [CallerMemberName] string caller = "")
    {
        return (serverType, ResultCode.NotInitialized, $"'{serverType}' must be initialized before sending the '{caller}' request.");
    }

    /// <summary>
    /// This typed timeout tuple does not log, while the untyped TimeOutResponse and the
    /// result-object variants write warnings to both loggers.
    /// </summary>
    protected (BridgemateServerType serverType, ResultCode resultCode, string details) TimeOutResponse(BridgemateServerType serverType, [CallerMemberName] string caller = "")
    {

        return (serverType, ResultCode.TimeOut, $"{caller} timed out.");
    }


    /// <summary>
    /// The initialization flag is always false for a timeout, whatever IsInitialized is.
    /// </summary>
    protected ServerInitializationResult TimeOutResult(BridgemateServerType serverType, [CallerMemberName] string caller = "")
    {
        DebugLogger.Warn($"Timeout for {caller}");
        ErrorLogger.Warn($"Timeout for {caller}");

        return new ServerInitializationResult(serverType, ResultCode.TimeOut, false);
    }

    /// <summary>
    /// The inner TimeOutResult call passes nameof(TimeOutForUpdateResult) as its caller, so one
    /// timeout yields two warning pairs: one naming the original caller and one naming this helper.
    /// </summary>
    protected ServerUpdatedResult TimeOutForUpdateResult(BridgemateServerType serverType, [CallerMemberName] string caller = "")
    {
        DebugLogger.Warn($"Timeout for {caller}");
        ErrorLogger.Warn($"Timeout for {caller}");

        return new ServerUpdatedResult(TimeOutResult(serverType, nameof(TimeOutForUpdateResult)));
    }

    protected (ResultCode resultCode, string details) TimeOutResponse([CallerMemberName] string caller = "")
    {
        DebugLogger.Warn($"Timeout for {caller}");
        ErrorLogger.Warn($"Timeout for {caller}");

        return (ResultCode.TimeOut, $"{caller} timed out.");
    }

    /// <summary>
    /// Enqueued is logged as a warning, not an error, so it shows up beside timeouts in both logs.
    /// </summary>
    protected (ResultCode resultCode, string details) EnqueuedResponse([CallerMemberName] string caller = "")
    {
        DebugLogger.Warn($"Enqueued action for {caller}");
        ErrorLogger.Warn($"Enqueued action for {caller}");

        return (ResultCode.Enqueued, $"Result could not be sent at the moment and was enqueued in response to '{caller}' request.");
    }

    protected (BridgemateServerType serverType, ResultCode resultCode, string details) EnqueuedResponse(BridgemateServerType serverType, [CallerMemberName] string caller = "")
    {
        DebugLogger.Warn($"Enqueued action for {caller}");
        ErrorLogger.Warn($"Enqueued action for {caller}");

        return (serverType, ResultCode.Enqueued, $"Result could not be sent to '{serverType}' at the moment and was enqueued in response to  the '{caller}' request.");
    }


    /// <summary>
    /// Only the exception message goes into the log and the tuple; the exception object itself is
    /// not kept here.
    /// </summary>
    protected (BridgemateServerType serverType, ResultCode resultCode, string details) ExternalErrorResponse(BridgemateServerType serverType, Exception ex, [CallerMemberName] string caller = "")
    {
        DebugLogger.Error($"External error for {caller}: {ex.Message}");
        ErrorLogger.Error($"External error for {caller}: {ex.Message}");

        return (serverType, ResultCode.ExternalError, ex.Message);
    }

    /// <summary>
    /// Unlike the tuple variant, the exception object is attached to the result through
    /// SetException, along with ExternalError.
    /// </summary>
    protected ServerInitializationResult ExternalErrorInitResult(BridgemateServerType serverType, Exception ex,
        [CallerMemberName] string caller = "")
    {
        DebugLogger.Error($"External error for {caller}: {ex.Message}");
        ErrorLogger.Error($"External error for {caller}: {ex.Message}");

        var res = new ServerInitializationResult(serverType, ResultCode.ExternalError, false);
        res.SetException(ResultCode.ExternalError, ex);
        return res;
    }

    /// <summary>
    /// As with the timeout variant, the nested ExternalErrorInitResult logs a second time under
    /// this helper's name.
    /// </summary>
    protected ServerUpdatedResult ExternalErrorForUpdateResult(BridgemateServerType serverType, Exception ex, [CallerMemberName] string caller = "")
    {
        DebugLogger.Error($"External error for {caller}: {ex.Message}");
        ErrorLogger.Error($"External error for {caller}: {ex.Message}");

        return new ServerUpdatedResult(ExternalErrorInitResult(serverType, ex, nameof(ExternalErrorForUpdateResult)));
    }

    protected (ResultCode resultCode, string details) ExternalErrorResponse(Exception ex, [CallerMemberName] string caller = "")
    {
        DebugLogger.Error($"External error for {caller}: {ex.Message}");
        ErrorLogger.Error($"External error for {caller}: {ex.Message}");

        return (ResultCode.ExternalError, ex.Message);
    }
    /// <summary>
    /// The result code defaults to ServerError, but callers may pass another code to report an
    /// internal failure under it.
    /// </summary>
    protected (ResultCode resultCode, string details) InternalErrorResponse(string message, ResultCode resultCode = ResultCode.ServerError, [CallerMemberName] string caller = "")
    {
        DebugLogger.Error($"Internal error for {caller}: {message}");
        ErrorLogger.Error($"Internal error for {caller}: {message}");

        return (resultCode, message);
    }
    protected (BridgemateServerType serverType, ResultCode resultCode, string details) InternalErrorResponse(BridgemateServerType serverType, string message, 
                                                                                                                ResultCode resultCode = ResultCode.ServerError, 
                                                                                                                [CallerMemberName] string caller = "")
    {
        DebugLogger.Error($"Internal error for {caller}: {message}");
        ErrorLogger.Error($"Internal error for {caller}: {message}");

        return (serverType, resultCode, message);
    }

    /// <summary>
    /// The message is wrapped in a new Exception so the result carries an exception even though no
    /// exception was thrown.
    /// </summary>
    protected ServerInitializationResult InternalErrorInitResult(BridgemateServerType serverType, string message, 
                                                                                                                ResultCode resultCode = ResultCode.ServerError, 
                                                                                                                [CallerMemberName] string caller = "")
    {
        DebugLogger.Error($"Internal error for {caller}: {message}");
        ErrorLogger.Error($"Internal error for {caller}: {message}");

        var res = new ServerInitializationResult(serverType, resultCode, false); 
        res.SetException(resultCode, new Exception(message));
        return res;
    }

    /// <summary>
    /// Builds the initialization result inline instead of calling InternalErrorInitResult, so only
    /// one error pair is logged.
    /// </summary>
    protected ServerUpdatedResult InternalErrorForUpdateResult(BridgemateServerType serverType, string message, 
                                                                                                                ResultCode resultCode = ResultCode.ServerError, 
                                                                                                                [CallerMemberName] string caller = "")
    {
        DebugLogger.Error($"Internal error for {caller}: {message}");
        ErrorLogger.Error($"Internal error for {caller}: {message}");

        var res= new ServerInitializationResult(serverType, resultCode, false);
        res.SetException(resultCode, new Exception(message));

        return new ServerUpdatedResult(res);
    }

    /// <summary>
    /// NotImplemented is logged only at trace level on the debug logger, since it is an expected
    /// outcome rather than a failure.
    /// </summary>
    protected (BridgemateServerType serverType, ResultCode resultCode, string details) NotImplementedResponse(BridgemateServerType serverType, [CallerMemberName] string caller = "")
    {
        DebugLogger.Trace($"{caller} is not implemented for {serverType}.");

        return (serverType, ResultCode.NotImplemented, "Not implemented");
    }
    protected (ResultCode resultCode, string details) NotImplementedResponse([CallerMemberName] string caller = "")
    {
        DebugLogger.Trace($"{caller} is not implemented.");

        return (ResultCode.NotImplemented, "Not implemented");
    }

    protected ServerInitializationResult NotImplementedInitResult(BridgemateServerType serverType, [CallerMemberName] string caller = "")
    {
        DebugLogger.Trace($"{caller} is not implemented.");

        return new ServerInitializationResult(serverType, ResultCode.NotImplemented, false);
    }

    protected ServerUpdatedResult NotImplementedUpdateResult(BridgemateServerType serverType, [CallerMemberName] string caller = "")
    {
        DebugLogger.Trace($"{caller} is not implemented.");

        return new ServerUpdatedResult(new ServerInitializationResult(serverType, ResultCode.NotImplemented, false));
    }


    // ----------------------




    protected ServerSyncStatus CompareTables(IEnumerable<BridgeTableModel> databaseTables, List<BridgeTableModel> serverTables)
    {
        var result = ServerSyncStatus.NotSynced;

        //Compare number of tables
        var tablesExistingInDatabase = new BridgeTableListModel();

        foreach (var b3Table in serverTables)
        {
            // Contains enumerates databaseTables once per server table, so the sequence should be
            // cheap to enumerate more than once.
            if (databaseTables.Contains(b3Table))
            {
                tablesExistingInDatabase.Add(b3Table);
            }
        }

        var numberOfTablesSameOnDatabase = tablesExistingInDatabase.Count;
        var numberOfTablesOnServer = serverTables.Count;


        // Every counted table came from serverTables, so the matched count can be at most the
        // server count; equality means no server table is unknown.
        if (numberOfTablesSameOnDatabase == numberOfTablesOnServer)
        {
            //All table exists on server
            if (numberOfTablesSameOnDatabase == databaseTables.Count())
            {
                result = ServerSyncStatus.Synced;
            }
            else
            {
                result = ServerSyncStatus.SubSet;
            }
        }
        else if (numberOfTablesSameOnDatabase < numberOfTablesOnServer)
        {
            result = ServerSyncStatus.UnknownTables;
        }
        else throw new InvalidOperationException("Impossibe outcome of CheckServerInitialization");

        return result;
    }

    /// <summary>
    /// A model based section just has section letter Id and table numbers and number of pairS
    /// This converts to structure with all tabel and round informations
    /// </summary>
    protected SectionInfo ExtractSectionInfo(SectionModel section)
    {
        var sectionData = new SectionInfo{Tables = new List<TableInfo>()};
        
        sectionData.SectionLetters = section.SectionLetterId;

        foreach (var table in section.Tables)
        {
            var tableData = new TableInfo();
            tableData.TableNumber = table.TableNumberId;
            tableData.NumberOfRounds = table.Rounds.Count;
            tableData.NumberOfBoards = table.Rounds.Sum(r => r.GetBoardIds().Count());

            sectionData.Tables.Add(tableData);
        }

        return sectionData;
    }

    /// <summary>
    /// Describes a newly added table: every round id is listed as updated and the table is marked
    /// Added.
    /// </summary>
    protected SectionInfo CreateNewTableLogData(BridgeTableModel table)
    {
        var logData = new SectionInfo{ SectionLetters = table.SectionLetterId};

        var tableData = new TableInfo
        {
            TableNumber = table.TableNumberId,
            HasUpdatedRounds = TableInfo.TableUpdateResult.Added,
            UpdatedRounds = table.Rounds.Select(r => r.RoundId).ToList(),
            NumberOfRounds = table.Rounds.Count,
            NumberOfBoards = table.Rounds.Sum(r => r.GetBoardIds().Count())
        };

        logData.Tables.Add(tableData);

        return logData;
    }
    /// <summary>
    /// Builds a log entry for a table reloaded from UpdateFromRound onward. Every round at or after
    /// that round id is listed both as deleted and as updated.
    /// </summary>
    protected SectionInfo CreateLogDataForUpdatedTable(BridgeTableModel table)
    {
        var fromUpdatePoint = table.UpdateFromRound;


        // Example: rounds 1-5 with UpdateFromRound 3 give updated rounds 3, 4 and 5 in ascending
        // order; the deleted list holds the same ids in the table's own order.
        var updatedRounds = table.Rounds.Where(r => r.RoundId >= fromUpdatePoint).OrderBy(r => r.RoundId).ToList();

        var logData = new SectionInfo { SectionLetters = table.SectionLetterId };

        var tableData = new TableInfo
        {
            TableNumber = table.TableNumberId,
            DeletedRounds = table.Rounds.Where(r => r.RoundId >= fromUpdatePoint).Select(t => t.RoundId).ToList()
        };

        logData.Tables.Add(tableData); // need to add it here to have the content filled in with result
        
        // Full new load
        tableData.UpdatedRounds = updatedRounds.Select(r => r.RoundId).ToList();

        // Both flags become Updated when any round is at or after the update point; with no such
        // round they fall back to Added.
        tableData.HasDeletedRounds = tableData.DeletedRounds.Any()
            ? TableInfo.TableUpdateResult.Updated
            : TableInfo.TableUpdateResult.Added;
        tableData.HasUpdatedRounds = tableData.UpdatedRounds.Any()
            ? TableInfo.TableUpdateResult.Updated
            : TableInfo.TableUpdateResult.Added;

        return logData;
    }

    /// <summary>
    /// Maps (section, round, north-south pair) to the table number, skipping movements marked
    /// empty. ToDictionary throws ArgumentException if two movements share the same key.
    /// </summary>
    protected Dictionary<(string Section, int Round, int Pair), int> GetTableMappingForNorthSouth(MovementListModel movements)
    {
        return movements.Where(m => !m.IsEmpty).ToDictionary(m => (m.SectionLetterId, m.RoundId, m.PairNorthSouth), m => m.TableNumberId);
    }

    /// <summary>
    /// A null or empty selection means every section: the letters of all sections returned by
    /// GetSections(null) are used instead.
    /// </summary>
    protected List<string> GetIncludedSections(ModelBasedEventData bm3Model, IEnumerable<string> sectionsToInitialize)
    {
        var included = sectionsToInitialize == null ? new List<string>() : sectionsToInitialize.ToList(); // Fake to process all sections
        if (!included.Any())
        {
            included.AddRange(bm3Model.GetSections(null).Select(s => s.SectionLetterId));
        }
        return included;
    }

    /// <summary>
    /// Gates a request in three steps: the server must be initialized, a heartbeat must report
    /// reachability within three tries, and the access gate must be acquired. Each failing step
    /// returns its own code.
    /// </summary>
    protected async Task<(BridgemateServerType serverType, ResultCode resultCode, string details)> CheckServerInitialization(
        BridgemateServerType serverType)
    {
        if (!IsInitialized)
        {
            return NotInitializedResponse(serverType);
        }

        var txsrv = false;
        // Heartbeats are retried back to back with no delay; the loop stops at the first true
        // reply.
        for (var attempt = 1; attempt <= 3; attempt++)
        {
            (_, txsrv) = await HeartbeatAsync();
            if (txsrv)
            {
                break;
            }
        }
        if (!txsrv)
        {
            return NotConnectedResponse(serverType);
        }

        // Acquires with the gate's default timeout; on success the gate is not released here, so
        // the caller must call ReleaseServerAccess when done.
        var serverAccess = await GetServerAccessAsync();
        if (!serverAccess)
        {
            return TimeOutResponse(serverType);
        }
        
        // The caller name resolves to CheckServerInitialization, so the detail reads
        // "CheckServerInitialization completed successfully."
        return SuccessResponse(serverType);
    }


    #endregion

    #region Private and Protected Methods

    //------------------ Semaphore Methods

    private void LogLockFailure(string caller, string holder)
    {
        // GetType() gives the concrete derived class name, so the warning identifies which
        // communicator failed to lock and who holds the lock.
        CompositeErrorLogger.Warn($"{GetType().Name}.{caller} could not lock server.Lock is held by '{holder}'");
    }

    private CancellationToken? GetOptionalCancellationToken()
    {
        return _cancellationToken;
    }

    #endregion

    
    #region Public methods
    /// <summary>
    /// Resets each listed table in turn, with no direction, waiting for one before starting the
    /// next. Executed only if every reset returns Executed; an empty table list therefore also
    /// yields Executed, because All is true on an empty list.
    /// </summary>
    public async Task<ResultCode> ResetBridgematesAsync(string section, IEnumerable<int> tableNumbers)
    {
        try
        {
            var results = new List<ResultCode>();

            foreach (var tableNumber in tableNumbers)
            {
                var (_, resultCode, _) = await ResetBridgemateAsync(section, tableNumber);

                results.Add(resultCode);
            }

            return results.All(r => r == ResultCode.Executed) ? ResultCode.Executed : ResultCode.NotExecuted;
        }
        catch (Exception ex)
        {
            CompositeErrorLogger.Error(ex);
            return ResultCode.ExternalError;
        }
    }
    /// <summary>
    /// Same sequential pattern and all-or-nothing result as ResetBridgematesAsync, applied to
    /// settings resets.
    /// </summary>
    public async Task<ResultCode> ResetSettingsOnBridgematesAsync(string section, IEnumerable<int> tableNumbers)
    {
        try
        {
            var results = new List<ResultCode>();

            foreach (var tableNumber in tableNumbers)
            {
                var (_, resultCode, _) = await ResetSettingsOnBridgemateAsync(section, tableNumber);

                results.Add(resultCode);
            }

            return results.All(r => r == ResultCode.Executed) ? ResultCode.Executed : ResultCode.NotExecuted;
        }
        catch (Exception ex)
        {
            CompositeErrorLogger.Error(ex);
            return ResultCode.ExternalError;
        }
    }


   
    #endregion
}
