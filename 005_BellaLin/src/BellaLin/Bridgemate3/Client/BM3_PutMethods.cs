/*
 * Sends write, delete and query commands for rounds, movements, board results, board scores,
 * participations, device locks, logoff and update sessions, each as one request/response exchange.
 * Most methods log the call, work out an IncludedParameters byte that marks which optional filters
 * are present, create an empty typed payload for a packet command through _builder, fill its Data
 * fields and await SendAndReceive. Write and delete methods pass the raw reply to
 * HandleScalarCommandResponse, which produces their (CommunicationResult, string) tuple. Get
 * methods check the command byte at response[1] and Rebuild a typed response into a list model.
 * Bulk puts hand their lists to PutMultiple, and PutParticipationAsync can call
 * DeleteParticipationAsync before it sends its own put.
 */
using System;
using System.Linq;
using System.Threading.Tasks;
using BellaLin.Bridgemate3.Client.Requests;
using BellaLin.Bridgemate3.Client.Responses;
using BellaLin.Bridgemate3.Infrastructure.Models;
using BellaLin.Framework.Net5.Extensions;
using BM3Infrastructure.Enums;
using BM3Infrastructure.Services.PacketServices;


namespace BellaLin.Bridgemate3.Client
{
    public partial class BM3
    {
        // ── Write operations ──────────────────────────────────────────────────

        /// <summary>Delete a playing round (id 43).</summary>
        public async Task<(CommunicationResult, string)> DeleteRoundAsync(string sectionLetterId, int? tableNumberId, int roundId, bool subsequentDelete)
        {
            DebugLogger.Debug($"{nameof(BM3)}.{nameof(DeleteRoundAsync)}({nameof(sectionLetterId)}: {sectionLetterId}, {nameof(tableNumberId)}: {tableNumberId}, {nameof(roundId)}: {roundId}, {nameof(subsequentDelete)}: {subsequentDelete})");
            // The flags nest: an empty section letter gives None even when a table number is
            // passed, and a table number is flagged only together with a section letter. For
            // example ("A", 3) gives SectionLetterId | TableNumberId, ("A", null) gives
            // SectionLetterId, and ("", 3) gives None. The Data fields below are filled either
            // way, so the flag byte alone tells the receiver which values to apply.
            var parameterFlags = string.IsNullOrEmpty(sectionLetterId) ? IncludedParameters.None :
                                 tableNumberId == null                  ? IncludedParameters.SectionLetterId : IncludedParameters.SectionLetterId | IncludedParameters.TableNumberId;
            var request = _builder.CreateEmptyPayload<DeleteRoundRequest>(PacketCommands.DeleteRoundRequest);
            request.Data.ParameterFlags    = (byte)parameterFlags;
            request.Data.SectionLetterId   = sectionLetterId;
            request.Data.TableNumberId     = tableNumberId;
            request.Data.RoundId           = roundId;
            request.Data.SubsequentDelete  = subsequentDelete;
            // ConfigureAwait(false) lets the rest of the method continue without returning to the
            // caller's synchronization context.
            var response = await SendAndReceive(request, nameof(DeleteRoundAsync)).ConfigureAwait(false);

            // The reply is not inspected here. HandleScalarCommandResponse turns it into the
            // result tuple that is returned to the caller.
            return HandleScalarCommandResponse(response, nameof(DeleteRoundRequest), null, nameof(DeleteRoundAsync));
        }

        /// <summary>Delete a movement (id 70).</summary>
        public async Task<(CommunicationResult, string)> DeleteMovementAsync(string sectionLetterId, int? tableNumberId, int roundId, bool subsequentDelete)
        {
            DebugLogger.Debug($"{nameof(BM3)}.{nameof(DeleteMovementAsync)}({nameof(sectionLetterId)}: {sectionLetterId}, {nameof(tableNumberId)}: {tableNumberId}, {nameof(roundId)}: {roundId}, {nameof(subsequentDelete)}: {subsequentDelete})");
            // Uses the same nested section and table flag rule as DeleteRoundAsync, and fills the
            // same fields, roundId included, in the DeleteMovementRequest payload.
            var parameterFlags = string.IsNullOrEmpty(sectionLetterId) ? IncludedParameters.None :
                                 tableNumberId == null                  ? IncludedParameters.SectionLetterId : IncludedParameters.SectionLetterId | IncludedParameters.TableNumberId;
            var request = _builder.CreateEmptyPayload<DeleteMovementRequest>(PacketCommands.DeleteMovementRequest);
            request.Data.ParameterFlags   = (byte)parameterFlags;
            request.Data.SectionLetterId  = sectionLetterId;
            request.Data.TableNumberId    = tableNumberId;
            request.Data.RoundId          = roundId;
            request.Data.SubsequentDelete = subsequentDelete;
            var response = await SendAndReceive(request, nameof(DeleteMovementAsync)).ConfigureAwait(false);

            return HandleScalarCommandResponse(response, nameof(DeleteMovementRequest), null, nameof(DeleteMovementAsync));
        }

        // ── PutMultipleBoardResultsAsync ──────────────────────────────────────

        public async Task<(CommunicationResult, string)> PutMultipleBoardResultsAsync(BoardResultListModel boardResults, int chunkSize = MaxRecordsForPutMultiple)
        {
            // Hands the whole list to PutMultiple together with PutBoardResultRequest.Create as
            // the factory that turns each model into request data. The chunk size defaults to
            // MaxRecordsForPutMultiple. deleteBeforeChunks is not passed here, unlike the
            // participation bulk put, so PutMultiple's default for it applies.
            return await PutMultiple<BoardResultModel, PutBoardResultRequest>(
                        boardResults,
                        packetCommand: PacketCommands.PutBoardResultRequest,
                        commandName: nameof(PutBoardResultRequest),
                        createRequest: PutBoardResultRequest.Create,
                        chunkSize: chunkSize,
                        callingMethodName: nameof(PutMultipleBoardResultsAsync));
        }

        // ── PutBoardResultAsync ───────────────────────────────────────────────

        public async Task<(CommunicationResult, string)> PutBoardResultAsync(BoardResultModel brm)
        {
            DebugLogger.Debug($"{nameof(BM3)}.{nameof(PutBoardResultAsync)}({nameof(brm)}: {brm})");
            // Unlike the other write methods here, any exception from building or sending the
            // request is caught. It is reported as ConnectionRejected with the exception message,
            // so the caller gets a tuple instead of an exception.
            try
            {
                var request   = _builder.CreateEmptyPayload<PutBoardResultRequest>(PacketCommands.PutBoardResultRequest);
                // The payload's Data is replaced as a whole by the object from
                // PutBoardResultRequest.Create, rather than being filled field by field on the
                // empty payload.
                request.Data  = PutBoardResultRequest.Create(brm);
                var response  = await SendAndReceive(request, nameof(PutBoardResultAsync)).ConfigureAwait(false);

                return HandleScalarCommandResponse(response, nameof(PutBoardResultRequest), null, nameof(PutBoardResultAsync));
            }
            catch (Exception e)
            {
                return (CommunicationResult.ConnectionRejected, e.Message);
            }
        }

        // ── GetBoardResultsAsync ──────────────────────────────────────────────

        public async Task<BoardResultListModel> GetBoardResultsAsync(
            string sectionLetterId, int? tableNumberId, int? roundId, int? boardId)
        {
            DebugLogger.Debug($"{nameof(BM3)}.{nameof(GetBoardResultsAsync)}({nameof(sectionLetterId)}: '{sectionLetterId}',{nameof(tableNumberId)}: {tableNumberId}, {nameof(roundId)}: {roundId}), {nameof(boardId)}: {boardId}");

            // An empty section letter is mapped to null, so it counts as absent in the same way as
            // a null one. It is boxed to object so that it can be passed alongside the nullable
            // integer filters.
            var flags = DetermineIncludedParameters(
                            string.IsNullOrEmpty(sectionLetterId) ? null : (object)sectionLetterId,
                            tableNumberId, roundId, boardId);

            var request = _builder.CreateEmptyPayload<GetBoardResultRequest>(PacketCommands.GetBoardResultRequest);
            request.Data.ParameterFlags  = (byte)flags;
            request.Data.SectionLetterId = sectionLetterId;
            // Absent numeric filters go out as 0. Only the flag byte marks whether a value was
            // actually given.
            request.Data.TableNumberId   = tableNumberId ?? 0;
            request.Data.RoundId         = roundId       ?? 0;
            request.Data.BoardId         = boardId       ?? 0;

            var response = await SendAndReceive(request, nameof(GetBoardResultsAsync)).ConfigureAwait(false);

            // response[1] holds the reply's command byte. Any other reply, such as an error reply,
            // falls through to an empty list, so an empty result does not tell "no board results"
            // apart from a failed request.
            if (response[1] == PacketCommands.GetBoardResultResponse)
            {
                var typed = Rebuild<GetBoardResultResponse>(response, nameof(GetBoardResultsAsync));
                var list  = new BoardResultListModel();
                // Each entry of the rebuilt response is copied into a new BoardResultListModel,
                // which is the type this method returns.
                foreach (var brm in typed.Data.BoardResultList)
                {
                    list.Add(brm);
                }

                return list;
            }

            return new BoardResultListModel();
        }

        // ── DeleteBoardResultAsync ────────────────────────────────────────────

        public async Task<(CommunicationResult, string)> DeleteBoardResultAsync(BoardResultModel result, bool deleteSubsequentResults = false)
        {
            // The check is made here because the overload below reads four properties from result
            // and cannot take a model.
            if (result == null)
            {
                throw new ArgumentNullException(nameof(result));
            }

            // Unpacks the model's key fields so that both overloads send the same packet.
            return await DeleteBoardResultAsync(
                result.SectionLetterId,
                result.TableNumberId,
                result.RoundId,
                result.BoardId,
                deleteSubsequentResults);
        }

        public async Task<(CommunicationResult, string)> DeleteBoardResultAsync(
            string sectionLetterId, int? tableNumberId, int? roundId, int? boardId, bool deleteSubsequentResults)
        {
            DebugLogger.Debug($"{nameof(BM3)}.{nameof(DeleteBoardResultAsync)}({nameof(sectionLetterId)}: '{sectionLetterId}',{nameof(tableNumberId)}: {tableNumberId}, {nameof(roundId)}: {roundId}, {nameof(boardId)}: {boardId}, {nameof(deleteSubsequentResults)}: {deleteSubsequentResults})");

            // Works out the flags in the same way as GetBoardResultsAsync: an empty section letter
            // counts as absent, and each nullable id is passed as it is.
            var flags = DetermineIncludedParameters(
                            string.IsNullOrEmpty(sectionLetterId) ? null : (object)sectionLetterId,
                            tableNumberId, roundId, boardId);

            var request = _builder.CreateEmptyPayload<DeleteBoardResultRequest>(PacketCommands.DeleteBoardResultRequest);
            request.Data.ParameterFlags           = (byte)flags;
            // A null section letter goes out as an empty string. The nullable ids are sent
            // unchanged, not replaced by 0 as in the Get methods.
            request.Data.SectionLetterId          = sectionLetterId ?? "";
            request.Data.TableNumberId            = tableNumberId;
            request.Data.RoundId                  = roundId;
            request.Data.BoardId                  = boardId;
            request.Data.DeleteSubsequentResults  = deleteSubsequentResults;

            var response = await SendAndReceive(request, nameof(DeleteBoardResultAsync)).ConfigureAwait(false);

            // The tuple from HandleScalarCommandResponse is returned unchanged.
            return HandleScalarCommandResponse(response, nameof(DeleteBoardRequest), null, nameof(DeleteBoardResultAsync));
        }

        // ── GetBoardScoresAsync ───────────────────────────────────────────────

        public async Task<BoardScoreListModel> GetBoardScoresAsync(
            string sectionLetterId, int? tableNumberId, int? roundId, int? boardId)
        {
            DebugLogger.Debug($"{nameof(BM3)}.{nameof(GetBoardScoresAsync)}({nameof(sectionLetterId)}: '{sectionLetterId}',{nameof(tableNumberId)}: {tableNumberId}, {nameof(roundId)}: {roundId}), {nameof(boardId)}: {boardId}");

            // Uses the same filter and flag handling as GetBoardResultsAsync, with board scores as
            // the target.
            var flags = DetermineIncludedParameters(
                            string.IsNullOrEmpty(sectionLetterId) ? null : (object)sectionLetterId,
                            tableNumberId, roundId, boardId);

            var request = _builder.CreateEmptyPayload<GetBoardScoreRequest>(PacketCommands.GetBoardScoreRequest);
            request.Data.ParameterFlags  = (byte)flags;
            request.Data.SectionLetterId = sectionLetterId;
            request.Data.TableNumberId   = tableNumberId ?? 0;
            request.Data.RoundId         = roundId       ?? 0;
            request.Data.BoardId         = boardId       ?? 0;
            var response = await SendAndReceive(request, nameof(GetBoardScoresAsync)).ConfigureAwait(false);

            // A reply with any other command byte gives an empty BoardScoreListModel instead of an
            // exception.
            if (response[1] == PacketCommands.GetBoardScoreResponse)
            {
                var typed = Rebuild<GetBoardScoreResponse>(response, nameof(GetBoardScoresAsync));
                var list  = new BoardScoreListModel();
                foreach (var bsm in typed.Data.BoardScoreList)
                {
                    list.Add(bsm);
                }

                return list;
            }
            return new BoardScoreListModel();
        }

        // ── PutMultipleParticipationsAsync ────────────────────────────────────

        public async Task<(CommunicationResult, string)> PutMultipleParticipationsAsync(ParticipationsListModel participations, int chunkSize = MaxRecordsForPutMultiple)
        {
            // deleteBeforeChunks: true is passed to PutMultiple here. The board result bulk put
            // leaves it at its default.
            return await PutMultiple<ParticipationModel, PutParticipationRequest>(
                        participations,
                        packetCommand: PacketCommands.PutParticipationRequest,
                        commandName: nameof(PutParticipationRequest),
                        createRequest: PutParticipationRequest.Create,
                        chunkSize: chunkSize,
                        deleteBeforeChunks: true,
                        callingMethodName: nameof(PutMultipleParticipationsAsync));
        }

        // ── PutParticipationAsync ─────────────────────────────────────────────

        public async Task<(CommunicationResult, string)> PutParticipationAsync(
            bool includePlayerDetails, string sectionLetterId, int tableNumberId, int roundId, B3I_Moment? moment, B3I_Direction position, string? playerId, string? playerFirstName = null, string? playerLastName = null, string? playerCountryCode = null, bool deleteExisting = true)
        {
            // Builds a seat label for logging, for example section "A" and table 3 give "A3-"
            // followed by the position. The format widths below pad the label, round, player id
            // and name into columns.
            var direction = $"{sectionLetterId}{tableNumberId}-{position}";
            var debug = $"{nameof(BM3)}.{nameof(PutParticipationAsync)}({direction,-8} round: {roundId,2} {nameof(deleteExisting)}: {deleteExisting}, {nameof(playerId)}: {playerId,10}, {(string.Concat(playerFirstName, playerLastName ?? "")),-18} ).";
            DebugLogger.Debug(debug);
            NameLogger.Debug(debug);

            // Normalize country code to uppercase before validation / wire.
            playerCountryCode = (playerCountryCode ?? "").ToUpper();

            // fail fast if the parameter check fails as the method cannot complete then...
            var parameterCheck = PutPlayerRequest.ValidatePlayerParameters(playerId, playerFirstName, playerLastName, playerCountryCode);
            // Item1 of the tuple is the validation result. On failure the whole tuple, message
            // included, is returned and no packet is sent.
            if (parameterCheck.Item1 != CommunicationResult.Success)
            {
                return parameterCheck;
            }

            if (deleteExisting)
            {
                // With no player id, the participation at this seat is removed, filtered by
                // section, table, round, position and moment. With a player id, the filter is only
                // the round and that player number, which clears the player's participation in
                // this round whatever seat it is on. Later rounds are left alone because
                // deleteSubsequent is false.
                var deleteResult = TextExtensions.IsNullOrEmpty(playerId)
                    ? await DeleteParticipationAsync(sectionLetterId, tableNumberId, roundId, position, deleteSubsequent: false, moment, null)
                    : await DeleteParticipationAsync(null, null, roundId, null, deleteSubsequent: false, null, playerId);
                // A failed delete is only logged as a warning to both loggers and the put still
                // goes ahead, so the returned result reflects the put alone.
                if (deleteResult.result != CommunicationResult.Success)
                {
                    CompositeErrorLogger.Warn($"Deletion of participation before put failed: '{deleteResult.error}'");
                    NameLogger.Warn($"Deletion of participation before put failed: '{deleteResult.error}'");
                }
            }
            var request = _builder.CreateEmptyPayload<PutParticipationRequest>(PacketCommands.PutParticipationRequest);
            // The request data is built from the parameters, with the country code already
            // uppercased; a null code becomes an empty string.
            request.Data = PutParticipationRequest.CreatePutParticipationRequest(includePlayerDetails, sectionLetterId, tableNumberId, roundId, position, playerId, moment, playerFirstName, playerLastName, playerCountryCode);
            var response = await SendAndReceive(request, nameof(PutParticipationAsync)).ConfigureAwait(false);

            return HandleScalarCommandResponse(response, nameof(PutParticipationRequest), null, nameof(PutParticipationAsync));
        }

        /// <summary>
        /// Returns the task directly without awaiting it. Player details are left out and the names
        /// and country are null, so validation sees an empty country code. Note that deleteExisting
        /// comes first here but last in PutParticipationAsync.
        /// </summary>
        public Task<(CommunicationResult result, string error)> PutParticipationByIdAsync(bool deleteExisting, string playerNumber, string sectionLetter, int tableNumber, int roundNumber, B3I_Moment moment, B3I_Direction position)
        {
            return PutParticipationAsync(false, sectionLetter, tableNumber, roundNumber, moment, position, playerNumber, null, null, null, deleteExisting);
        }

        public async Task<(CommunicationResult result, string error)> PutParticipationByModelAsync(ParticipationModel participation, bool deleteExisting)
        {
            // The player id comes from participation.GetPlayerNumber(). Every other argument is
            // copied from the model's properties.
            return await PutParticipationAsync(
                participation.IncludePlayerDetails,
                participation.SectionLetterId,
                participation.TableNumberId,
                participation.RoundId,
                participation.Moment,
                participation.Position,
                participation.GetPlayerNumber(),
                participation.PlayerFirstName,
                participation.PlayerLastName,
                participation.PlayerCountryCode,
                deleteExisting
                );
        }

        // ── GetParticipationsAsync ────────────────────────────────────────────

        public async Task<ParticipationsListModel> GetParticipationsAsync(
            string sectionLetterId = null, int? tableNumberId = null, int? roundId = null)
        {
            DebugLogger.Debug($"{nameof(BM3)}.{nameof(GetParticipationsAsync)}({nameof(sectionLetterId)}: '{sectionLetterId}', {nameof(tableNumberId)}: {tableNumberId}, {nameof(roundId)}: {roundId})");

            // Only the section, table and round filters exist for this query. An empty section
            // letter counts as absent.
            var flags = DetermineIncludedParameters(
                            string.IsNullOrEmpty(sectionLetterId) ? null : (object)sectionLetterId,
                            tableNumberId, roundId);

            var request = _builder.CreateEmptyPayload<GetParticipationRequest>(PacketCommands.GetParticipationRequest);
            request.Data.ParameterFlags  = (byte)flags;
            // A null section letter goes out as string.Empty, and absent ids go out as 0.
            request.Data.SectionLetterId = sectionLetterId ?? string.Empty;
            request.Data.TableNumberId   = tableNumberId   ?? 0;
            request.Data.RoundId         = roundId         ?? 0;

            var response = await SendAndReceive(request, nameof(GetParticipationsAsync)).ConfigureAwait(false);

            // Any reply other than GetParticipationResponse gives an empty
            // ParticipationsListModel.
            if (response[1] == PacketCommands.GetParticipationResponse)
            {
                var typed = Rebuild<GetParticipationResponse>(response, nameof(GetParticipationsAsync));
                var list  = new ParticipationsListModel();
                foreach (var pm in typed.Data.ParticipationList)
                {
                    list.Add(pm);
                }

                return list;
            }
            return new ParticipationsListModel();
        }

        // ── DeleteParticipationAsync ──────────────────────────────────────────

        public async Task<(CommunicationResult result, string error)> DeleteParticipationAsync(ParticipationModel participant)
        {
            // participant must not be null, because its properties are read directly. The delete
            // targets the seat and moment, the player number is passed as null so it is never used
            // as a filter, and later rounds are kept.
            return await DeleteParticipationAsync(
                    participant.SectionLetterId,
                    participant.TableNumberId,
                    participant.RoundId,
                    participant.Position,
                    deleteSubsequent: false,
                    participant.Moment,
                    null
                    );

        }

        public async Task<(CommunicationResult result, string error)> DeleteParticipationAsync(string? sectionLetterId, int? tableNumberId, int? roundId, B3I_Direction? position, bool deleteSubsequent, B3I_Moment? moment, string? playerNumber)
        {
            var debug = $"{nameof(BM3)}.{nameof(DeleteParticipationAsync)}({sectionLetterId}{tableNumberId}-{position} round: {roundId} {nameof(playerNumber)}: '{playerNumber}').";
            DebugLogger.Debug(debug);
            NameLogger.Debug(debug);

            var request = _builder.CreateEmptyPayload<DeleteParticipationRequest>(PacketCommands.DeleteParticipationRequest);

            // Unlike the nested flags of the round and movement deletes, each filter is flagged on
            // its own, so any combination can be sent. For example, the by-player path in
            // PutParticipationAsync sends only RoundId | PlayerNumberId.
            var parameterFlags = IncludedParameters.None;

            if (TextExtensions.IsNullOrEmpty(sectionLetterId) == false) parameterFlags |= IncludedParameters.SectionLetterId;
            if (tableNumberId != null) parameterFlags |= IncludedParameters.TableNumberId;
            if (roundId != null) parameterFlags |= IncludedParameters.RoundId;
            if (position != null) parameterFlags |= IncludedParameters.Position;
            if (moment != null) parameterFlags |= IncludedParameters.Moment;
            if (TextExtensions.IsNullOrEmpty(playerNumber) == false) parameterFlags |= IncludedParameters.PlayerNumberId;

            // Every field is assigned even when it is null. The flag byte marks which ones are
            // meaningful.
            request.Data.ParameterFlags = (byte)parameterFlags;
            request.Data.SectionLetterId = sectionLetterId;
            request.Data.TableNumberId = tableNumberId;
            request.Data.RoundId = roundId;
            request.Data.Position = position;
            request.Data.DeleteSubsequent = deleteSubsequent;
            request.Data.Moment = moment;
            request.Data.PlayerNumberId = playerNumber;

            var response = await SendAndReceive(request, nameof(DeleteParticipationAsync)).ConfigureAwait(false);

            return HandleScalarCommandResponse(response, nameof(DeleteParticipationRequest), null, nameof(DeleteParticipationAsync));
        }

        public async Task<(CommunicationResult, string)> PutBridgemateLockAsync(
            string? sectionLetterId, int? tableNumberId, B3I_Direction? direction, bool lck)
        {
            DebugLogger.Debug($"{nameof(BM3)}.{nameof(PutBridgemateLockAsync)}({nameof(sectionLetterId)}: '{sectionLetterId}',{nameof(tableNumberId)}: {tableNumberId}, {nameof(direction)}: {direction})");

            var request = _builder.CreateEmptyPayload<PutBridgemateLockRequest>(PacketCommands.PutBridgemateLockRequest);
            IncludedParameters flags;
            // Here a section letter that is only whitespace also counts as absent. The flags nest:
            // a table number is flagged only with a section letter, and a direction only with
            // both. For example ("A", null, North) gives SectionLetterId alone.
            if (!string.IsNullOrWhiteSpace(sectionLetterId)) {
                if (tableNumberId != null) {
                    if (direction != null) {
                        flags = IncludedParameters.SectionLetterId | IncludedParameters.TableNumberId | IncludedParameters.Direction;
                    }
                    else {
                        flags = IncludedParameters.SectionLetterId | IncludedParameters.TableNumberId;
                    }
                }
                else {
                    flags = IncludedParameters.SectionLetterId;
                }
            }
            else {
                flags = IncludedParameters.None;
            }
            request.Data.ParameterFlags = (byte)flags;
            request.Data.SectionLetterId = sectionLetterId;
            // A missing table number goes out as 0, and a missing direction as the enum's zero
            // value.
            request.Data.TableNumberId = tableNumberId ?? 0;
            request.Data.Direction = direction ?? 0;
            request.Data.Lock = lck;
            // Gives the request type explicitly as the generic argument. The reply is handled as
            // in the other write methods.
            var response = await SendAndReceive<PutBridgemateLockRequest>(request, nameof(PutBridgemateLockAsync)).ConfigureAwait(false);

            return HandleScalarCommandResponse(response, nameof(PutBridgemateLockRequest), null, nameof(PutBridgemateLockAsync));
        }

        // ── BeginUpdate / EndUpdate / CancelUpdate ────────────────────────────

        public async Task<(CommunicationResult result, string error)> BeginUpdateAsync()
        {
            // Sends an empty BeginUpdateRequest payload with no filters or flags. Only the command
            // and the returned result tuple matter.
            DebugLogger.Debug($"{nameof(BM3)}.{nameof(BeginUpdateAsync)}()");
            var request  = _builder.CreateEmptyPayload<BeginUpdateRequest>(PacketCommands.BeginUpdateRequest);
            var response = await SendAndReceive(request, nameof(BeginUpdateAsync)).ConfigureAwait(false);
            return HandleScalarCommandResponse(response, nameof(BeginUpdateRequest), null, nameof(BeginUpdateAsync));
        }

        public async Task<(CommunicationResult result, string error)> EndUpdateAsync()
        {
            // Sends an empty EndUpdateRequest payload in the same way as BeginUpdateAsync.
            DebugLogger.Debug($"{nameof(BM3)}.{nameof(EndUpdateAsync)}()");
            var request  = _builder.CreateEmptyPayload<EndUpdateRequest>(PacketCommands.EndUpdateRequest);
            var response = await SendAndReceive(request, nameof(EndUpdateAsync)).ConfigureAwait(false);
            return HandleScalarCommandResponse(response, nameof(EndUpdateRequest), null, nameof(EndUpdateAsync));
        }

        public async Task<(CommunicationResult result, string error)> CancelUpdateAsync()
        {
            // Sends an empty CancelUpdateRequest payload in the same way as BeginUpdateAsync.
            DebugLogger.Debug($"{nameof(BM3)}.{nameof(CancelUpdateAsync)}()");
            var request  = _builder.CreateEmptyPayload<CancelUpdateRequest>(PacketCommands.CancelUpdateRequest);
            var response = await SendAndReceive(request, nameof(CancelUpdateAsync)).ConfigureAwait(false);
            return HandleScalarCommandResponse(response, nameof(CancelUpdateRequest), null, nameof(CancelUpdateAsync));
        }


        public async Task<(CommunicationResult result, string error)> LogoffBridgemateAsync(
            string? sectionLetterId = null, int? tableNumberId = null, B3I_Direction? direction = null)
        {
            DebugLogger.Debug($"{nameof(BM3)}.{nameof(LogoffBridgemateAsync)}({nameof(sectionLetterId)}: '{sectionLetterId}',{nameof(tableNumberId)}: {tableNumberId}, {nameof(direction)}: {direction})");
            // The combination of parameters is checked before any packet is built. A rejected
            // combination is logged as a warning and its result and message are returned
            // unchanged.
            var (result, error) = LogoffBridgemateRequest.ValidateLogoffParameters(sectionLetterId, tableNumberId, direction);
            if (result != CommunicationResult.Success) {
                CompositeErrorLogger.Warn("LogoffBridgemateAsync: " + error);
                return (result, error);
            }
            // No ParameterFlags byte is set for this request. The nullable section, table and
            // direction are stored as they are.
            var request = _builder.CreateEmptyPayload<LogoffBridgemateRequest>(PacketCommands.LogoffBridgemateRequest);
            request.Data.SectionLetterId = sectionLetterId;
            request.Data.TableNumberId = tableNumberId;
            request.Data.Direction = direction;
            var response = await SendAndReceive(request, nameof(LogoffBridgemateAsync));

            // The method's own name is passed in both name positions of
            // HandleScalarCommandResponse.
            return HandleScalarCommandResponse(response, nameof(LogoffBridgemateAsync), null, nameof(LogoffBridgemateAsync));
        }

    }
}
