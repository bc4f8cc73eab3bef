/*
 * Sends timer, event-queue, bar-ordering, bar category and bar item commands to the device and
 * turns each reply into a result tuple or a list. Each command gets a packet from
 * _builder.CreateEmptyPayload, fills or replaces its Data, and awaits SendAndReceive. It then
 * reads the command byte at Bm3Constants.PacketCommandIndex to choose how to parse the reply.
 * Write-style commands pass the reply to HandleScalarCommandResponse, which maps Ack, Nack and
 * anything else to a CommunicationResult. Queries parse the expected response type through
 * Rebuild, which logs a payload error but still returns the payload. The bar methods check ids and
 * prices before anything is sent, so a bad argument returns LimitExceeded and nothing goes out.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Threading.Tasks;
using BellaLin.Bridgemate3.Client.Requests;
using BellaLin.Bridgemate3.Client.Responses;
using BellaLin.Bridgemate3.Infrastructure;
using BellaLin.Bridgemate3.Infrastructure.Extensions;
using BellaLin.Bridgemate3.Infrastructure.Interfaces;
using BellaLin.Bridgemate3.Infrastructure.Models;
using BellaLin.Bridgemate3.Infrastructure.Models.EventQueue;
using BellaLin.Framework.Net5;
using BellaLin.Framework.Net5.Extensions;
using BellaLin.Framework.Net5.Interfaces;
using BellaLin.Framework.Net5.Logging;
using BM3Infrastructure.Enums;
using BM3Infrastructure.Extensions;
using BM3Infrastructure.Services.PacketServices;

namespace BellaLin.Bridgemate3.Client
{
    public partial class BM3
    {
        #region Settings

        #region Timer

        /// <summary>
        /// Sends one timer state. The reply goes through HandleScalarCommandResponse: Ack gives
        /// Successful, Nack gives SpecificError with the device's message, any other command byte
        /// gives GeneralError, and an empty reply throws.
        /// </summary>
        public async Task<(CommunicationResult communicationResult, string message)> SetTimerStateAsync(TimerStateModel timerState)
        {
            DebugLogger.Debug($"{nameof(BM3)}.{nameof(SetTimerStateAsync)}({timerState})");

            // this is the exception to the usual methods of building a Packet:
            var rawPacket = _builder.CreateEmptyPayload<SetTimerStateRequest>(Bm3Constants.SetTimerStateRequest);
            // Data is replaced outright by a payload built around the single state, instead of
            // having fields set on the empty payload.
            rawPacket.Data = SetTimerStateRequest.CreateSingleRequest(timerState);  // the data
            var response = await SendAndReceive(rawPacket).ConfigureAwait(false);
            return HandleScalarCommandResponse(response, nameof(SetTimerStateRequest), caller: nameof(SetTimerStateAsync));
        }

        public async Task<(CommunicationResult communicationResult, string message)> PutMultipleTimerStatesAsync(TimerStateListModel timerStates, int chunkSize = MaxRecordsForPutMultiple)
        {
            // Uses the same request command and request name as the single-state put, with
            // SetTimerStateRequest.Create as the payload factory, and passes chunkSize through
            // unchanged.
            return await PutMultiple(
                timerStates,
                Bm3Constants.SetTimerStateRequest,
                nameof(SetTimerStateRequest),
                SetTimerStateRequest.Create,
                chunkSize);
        }

        /// <summary>
        /// An empty sectionLetterId and a null tableNumberId are written into the request as they
        /// are. Any reply other than GetTimerStateResponse, Nack included, returns an empty list,
        /// so the caller gets the same result for a refusal as for no timers.
        /// </summary>
        public async Task<TimerStateListModel> GetTimerStatesAsync(string sectionLetterId = "", int? tableNumberId = default)
        {
            DebugLogger.Debug($"{nameof(BM3)}.{nameof(GetTimerStateRequest)}({nameof(sectionLetterId)}: " +
                              $"'{sectionLetterId}', {nameof(tableNumberId)}: '{tableNumberId}')");

            var rawPacket = _builder.CreateEmptyPayload<GetTimerStateRequest>(Bm3Constants.GetTimerStateRequest);
            rawPacket.Data.SectionLetterId = sectionLetterId;
            rawPacket.Data.TableNumberId = tableNumberId;

            var response = await SendAndReceive(rawPacket).ConfigureAwait(false);

            if (response[Bm3Constants.PacketCommandIndex] == Bm3Constants.GetTimerStateResponse)
            {
                var re = Rebuild<GetTimerStateResponse>(
                    response,
                    nameof(GetTimerStatesAsync));

                // Items are added to a new TimerStateListModel, so the caller receives a fresh
                // collection rather than the parsed response's own list.
                var timerStates = new TimerStateListModel();
                foreach (var timerState in re.Data.TimerStatesList)
                {
                    timerStates.Add(timerState);
                }

                return timerStates;
            }

            return new TimerStateListModel();
        }

        #endregion

        /// <summary>
        /// Drops the first byte and turns each remaining byte into one char, with no decoding. For
        /// example, {0x05, 0x41, 0x42} gives "AB". A one-byte or empty array gives an empty string.
        /// </summary>
        public static string ToMacAddress(byte[] macAddress)
        {
            var result = macAddress
                .Skip(1)
                .Select(b => (char)b).ToArray();
            return new string(result);
        }

        #region EventQueue

        /// <summary>
        /// A null fromId is written into the request unchanged. Unlike the scalar commands, a Nack
        /// here throws an Exception carrying the device's error message. A PollNewEventDataResponse
        /// returns its parsed Contents, and any other command byte returns an empty list.
        /// </summary>
        public async Task<List<EventQueueItem>> PollNewEventDataAsync(int? fromId = default)
        {
            DebugLogger.Trace($"{nameof(BM3)}.{nameof(PollNewEventDataAsync)}({nameof(fromId)}: {fromId})");

            // this is the exception to the usual methods of building a Packet:
            var rawPacket = _builder.CreateEmptyPayload<PollNewEventDataRequest>(Bm3Constants.PollNewEventDataRequest);
            rawPacket.Data.EventQueueItemId = fromId;
            var response = await SendAndReceive(rawPacket).ConfigureAwait(false);

            // The Nack check runs first, so a refusal surfaces as an exception before any attempt
            // to read event data.
            if (response[Bm3Constants.PacketCommandIndex] == Bm3Constants.NackCommand)
            {
                var nackResponse = Rebuild<NackResponse>(response, nameof(PollNewEventDataAsync));

                throw new Exception(nackResponse.Data.ErrorMessage);
            }

            if (response[Bm3Constants.PacketCommandIndex] == Bm3Constants.PollNewEventDataResponse)
            {
                var r = Rebuild<NewEventQueueDataResponse>(response, nameof(PollNewEventDataAsync));
                return r.Data.Contents;
            }

            return new List<EventQueueItem>();
        }

        /// <summary>
        /// IMPORTANT: only acknowledge an EventQueueData return of "OK"
        /// </summary>
        /// <param name="eventQueueItemId">The item to be acknowledged</param>
        public async Task<(CommunicationResult communicationResult, string message)> AckNewEventDataAsync(int eventQueueItemId)
        {
            DebugLogger.Debug($"{nameof(BM3)}.{nameof(AckNewEventDataAsync)}({nameof(eventQueueItemId)}: {eventQueueItemId})");

            // this is the exception to the usual methods of building a Packet:
            var rawPacket = _builder.CreateEmptyPayload<AckNewEventDataRequest>(Bm3Constants.AckNewEventDataRequest);
            rawPacket.Data.EventQueueItemId = eventQueueItemId;
            var response = await SendAndReceive(rawPacket).ConfigureAwait(false);
            // The parsed AckRequest is discarded. Its only effect is the warning Rebuild logs when
            // the payload reports an error; the result itself comes from
            // HandleScalarCommandResponse.
            Rebuild<AckRequest>(response, nameof(AckNewEventDataAsync));

            return HandleScalarCommandResponse(response, nameof(AckRequest), caller: nameof(AckNewEventDataAsync));
        }

        #endregion

        /// <summary>
        /// Builds a complete input-error packet, checksum included, and returns its bytes without
        /// sending anything. Putting the bytes on the wire is left to the caller.
        /// </summary>
        public byte[] GetInputErrorMessage(byte errorCode, string errorMessage)
        {
            var rawPacket = _builder.CreateEmptyPayload<InputErrorResponse>(Bm3Constants.InputErrorResponse);
            rawPacket.Data.ErrorCode = errorCode;
            rawPacket.Data.ErrorMessage = errorMessage;
            return _builder.Build(rawPacket, new Checksum());
        }

        /// <summary>
        /// Parses the raw bytes into a typed packet through _builder.Rebuild. When Data is null,
        /// the ?? false skips the warning. A payload whose HasError is set is still returned, so
        /// callers may read partial or empty data. Every caller shown passes caller explicitly
        /// through nameof.
        /// </summary>
        private Packet<T> Rebuild<T>(byte[] response, [CallerMemberName] string caller = "")
            where T : DataPayload
        {
            var rawPacket = _builder.Rebuild<T>(response);

            if (rawPacket.Data?.HasError ?? false)
            {
                ErrorLogger.Warn($"{nameof(BM3)}.{caller}: the {typeof(T).Name} response could not be parsed " +
                                 $"('{rawPacket.Data.ErrorMessage}'). The data it carries is partial or empty.");
            }

            return rawPacket;
        }

        /// <summary>
        /// A non-positive chunkSize means the largest allowed chunk. Example: with 7 elements and
        /// chunkSize 50, the first step gives 7. The final Math.Min against
        /// MaxRecordsForPutMultiple can only lower the result further. With 0 elements the result
        /// is 0.
        /// </summary>
        private static int AdjustChunkSize(int chunkSize, int numberOfElements)
        {
            // However if this chunk size is larger than the number of elements, then the chunk size is the number of elements
            chunkSize = chunkSize <= 0
                ? Math.Min(numberOfElements, MaxRecordsForPutMultiple)
                : Math.Min(numberOfElements, chunkSize);            chunkSize = Math.Min(chunkSize, MaxRecordsForPutMultiple);
            // At this point the value never exceeds numberOfElements or MaxRecordsForPutMultiple.
            return chunkSize;
        }

        /// <summary>
        /// Counts the leading non-null arguments and maps counts 0 to 5 onto IncludedParameters. A
        /// lone nullable argument arrives as a one-element array holding null. For example,
        /// categoryId null gives None and categoryId 4 gives FirstParameters. More than five
        /// leading non-null arguments throws.
        /// </summary>
        private IncludedParameters DetermineIncludedParameters(params object[] parameters)
        {
            var numberOfParameters = DetermineNumberOfIncludedParameters(parameters);
            switch (numberOfParameters)
            {
                // Listing default first does not change matching. It only catches counts above
                // five, because the count is never negative.
                default:
                    throw new ArgumentOutOfRangeException();
                case 0:
                    return IncludedParameters.None;
                case 1:
                    return IncludedParameters.FirstParameters;
                case 2:
                    return IncludedParameters.FirstTwoParameters;
                case 3:
                    return IncludedParameters.FirstThreeParameters;
                case 4:
                    return IncludedParameters.FirstFourParameters;
                case 5:
                    return IncludedParameters.All;
            }
        }

        /// <summary>
        /// Recurses on the array minus its first element and stops at the end or at the first null.
        /// Arguments after a null are never counted: (1, 2, null, 4) gives 2, and (null, 5) gives
        /// 0.
        /// </summary>
        private int DetermineNumberOfIncludedParameters(params object[] parameters)
        {
            if (!parameters.Any())
            {
                return 0;
            }

            if (parameters[0] == null)
            {
                return 0;
            }

            return 1 + DetermineNumberOfIncludedParameters(parameters.SubArray(1, parameters.Length - 1));
        }

        /// <summary>
        /// Recognises a rejection that names a unique constraint AND the bridgetable table.
        /// </summary>
        public static bool IsExistingBridgeTableRejection(string message)
        {
            // Both phrases must appear, in any order and ignoring case. For example, "unique
            // constraint failed: BridgeTable.id" returns true. A message with only one of them
            // returns false, and so does a null or empty message.
            return !string.IsNullOrEmpty(message)
                   && message.IndexOf("UNIQUE constraint", StringComparison.OrdinalIgnoreCase) >= 0
                   && message.IndexOf("bridgetable", StringComparison.OrdinalIgnoreCase) >= 0;
        }

        #region Helpers

        /// <summary>
        /// Maps a reply to a write-style command onto a result and a message. The checks run in a
        /// fixed order: empty reply, InvalidCommand in the first byte, Ack, Nack, then anything
        /// else. commandName is the request's type name, so a message reads, for example,
        /// "SetTimerStateRequest command successful."
        /// </summary>
        private (CommunicationResult communicationResult, string message) HandleScalarCommandResponse(
            byte[] response,
            string commandName,
            Func<string, bool> isExpectedFailure = default,
            [CallerMemberName] string caller = "")
        {
            // This check has to come before any indexing, because reading response[0] on an empty
            // array would throw IndexOutOfRangeException instead of this message.
            if (response.Length == 0)
            {
                throw new ArgumentException($"No response was received to the '{commandName}' command.");
            }

            commandName = commandName.FirstLetterToUpperCaseOrConvertNullToEmptyString();

            // InvalidCommand is read from byte 0, while Ack and Nack are read from
            // PacketCommandIndex.
            if (response[0] == Bm3Constants.InvalidCommand)
            {
                throw new InvalidOperationException($"The request sent had an invalid structure for the '{commandName}' command.");
            }
            else if (response[Bm3Constants.PacketCommandIndex] == Bm3Constants.AckCommand)
            {
                // The parsed Ack is discarded; parsing it only lets Rebuild log a payload error.
                Rebuild<AckResponse>(response, nameof(HandleScalarCommandResponse));
                return (CommunicationResult.Successful, $"{commandName} command successful.");
            }
            else if (response[Bm3Constants.PacketCommandIndex] == Bm3Constants.NackCommand)
            {
                var re = Rebuild<NackResponse>(response, nameof(HandleScalarCommandResponse));
                var message = $"{commandName} command NOT successful: {re.Data.ErrorMessage}. " +
                              $"Called from {caller}.";
                // A caller can pass a predicate such as IsExistingBridgeTableRejection, whose
                // signature fits, so that an anticipated refusal is logged at debug level instead
                // of as a warning.
                if (isExpectedFailure != null && isExpectedFailure(re.Data.ErrorMessage))
                {
                    DebugLogger.Debug(message);
                }
                else
                {
                    CompositeErrorLogger.Warn(message);
                }
                // The result is SpecificError whether or not the failure was expected; the
                // predicate only changes how the message is logged.
                return (CommunicationResult.SpecificError, message);
            }
            else
            {
                return (CommunicationResult.GeneralError, $"Unknown error in {commandName} command.");
            }
        }

        #endregion

        #endregion

        #region Global Changes

        /// <summary>
        /// Only AllField maps to "1", and every other option maps to "0". The single setting goes
        /// through PutBridgemateSettingsAsync with an empty section, no table and the default
        /// direction.
        /// </summary>
        public async Task<(CommunicationResult communicationResult, string message)> SetBarOrderingAsync(Bm3BarOrderingOption barOrderingOption)
        {
            DebugLogger.Debug($"{nameof(BM3)}.{nameof(SetBarOrderingAsync)}({nameof(barOrderingOption)}: {barOrderingOption})");

            var settings = new Dictionary<string, string>
            {
                { "BarOrdering".Uncapitalize(), barOrderingOption == Bm3BarOrderingOption.AllField ? "1" : "0" },
            };
            return await PutBridgemateSettingsAsync("", default(int?), default(B3I_Direction), settings);
        }

        #endregion

        #region Scoring Bar Categories and Prize Items

        public async Task<(CommunicationResult communicationResult, string message)> PutBarCategoryAsync(List<BarCategoryModel> categories)
        {
            DebugLogger.Debug($"{nameof(BM3)}.{nameof(PutBarCategoryAsync)} ({categories.Count} categories)");

            // One out-of-range id rejects the whole list before anything is sent. An empty list
            // passes this check and is sent.
            if (categories.Any(c => c.CategoryId < Bm3Constants.BarCategoryMinId || c.CategoryId > Bm3Constants.BarCategoryMaxId))
            {
                return (CommunicationResult.LimitExceeded, $"All {nameof(BarCategoryModel.CategoryId)} " +
                                                           $"values must be between {Bm3Constants.BarCategoryMinId} " +
                                                           $"and {Bm3Constants.BarCategoryMaxId}.");
            }

            var rawPacket = _builder.CreateEmptyPayload<PutBarCategoryRequest>(Bm3Constants.PutBarCategoryRequest);
            // Data is replaced by a payload built from the whole list, so all categories travel in
            // one packet.
            rawPacket.Data = PutBarCategoryRequest.Create(categories);
            var response = await SendAndReceive(rawPacket).ConfigureAwait(false);
            return HandleScalarCommandResponse(response, nameof(PutBarCategoryRequest), caller: nameof(PutBarCategoryAsync));
        }

        /// <summary>
        /// Failures always come back with an empty list, never null. Successful carries the
        /// device's categories, SpecificError carries the Nack message, and GeneralError covers any
        /// other reply.
        /// </summary>
        public async Task<(CommunicationResult communicationResult, string message, List<BarCategoryModel> result)> GetBarCategoryAsync(byte? categoryId = default)
        {
            DebugLogger.Debug($"{nameof(BM3)}.{nameof(GetBarCategoryAsync)}({categoryId})");

            if (categoryId != null && (categoryId < Bm3Constants.BarCategoryMinId || categoryId > Bm3Constants.BarCategoryMaxId))
            {
                return (CommunicationResult.LimitExceeded, $"{nameof(categoryId)} " +
                                                                           $"must be between {Bm3Constants.BarCategoryMinId} " +
                                                                           $"and {Bm3Constants.BarCategoryMaxId}.", new List<BarCategoryModel>());
            }

            var rawPacket = _builder.CreateEmptyPayload<GetBarCategoryRequest>(Bm3Constants.GetBarCategoryRequest);
            // The flags byte tells the device whether a category id is present. Null gives None
            // and a value gives FirstParameters. CategoryId is written either way.
            rawPacket.Data.ParameterFlags = (byte)DetermineIncludedParameters(categoryId);
            rawPacket.Data.CategoryId = categoryId;
            var response = await SendAndReceive(rawPacket).ConfigureAwait(false);
            if (response[Bm3Constants.PacketCommandIndex] == Bm3Constants.GetBarCategoryResponse)
            {
                var re = Rebuild<GetBarCategoryResponse>(response, nameof(GetBarCategoryAsync));
                return (CommunicationResult.Successful, string.Empty, re.Data.Categories);
            }
            else if (response[Bm3Constants.PacketCommandIndex] == Bm3Constants.NackCommand)
            {
                var re = Rebuild<NackResponse>(response, nameof(GetBarCategoryAsync));
                return (CommunicationResult.SpecificError, re.Data.ErrorMessage, new List<BarCategoryModel>());
            }
            else
            {
                return (CommunicationResult.GeneralError, "Unexpected response.", new List<BarCategoryModel>());
            }
        }

        /// <summary>
        /// Validates and flags categoryId the same way as GetBarCategoryAsync. The reply is mapped
        /// by HandleScalarCommandResponse, so an empty reply throws.
        /// </summary>
        public async Task<(CommunicationResult communicationResult, string message)> DeleteBarCategoryAsync(byte? categoryId = default)
        {
            DebugLogger.Debug($"{nameof(BM3)}.{nameof(DeleteBarCategoryAsync)}({categoryId})");

            if (categoryId != null && (categoryId < Bm3Constants.BarCategoryMinId || categoryId > Bm3Constants.BarCategoryMaxId))
            {
                return (CommunicationResult.LimitExceeded, $"{nameof(categoryId)} " +
                                                                           $"must be between {Bm3Constants.BarCategoryMinId} " +
                                                                           $"and {Bm3Constants.BarCategoryMaxId}.");
            }

            var rawPacket = _builder.CreateEmptyPayload<DeleteBarCategoryRequest>(Bm3Constants.DeleteBarCategoryRequest);
            rawPacket.Data.ParameterFlags = (byte)DetermineIncludedParameters(categoryId);
            rawPacket.Data.CategoryId = categoryId;
            var response = await SendAndReceive(rawPacket).ConfigureAwait(false);
            return HandleScalarCommandResponse(response, nameof(DeleteBarCategoryRequest), caller: nameof(DeleteBarCategoryAsync));
        }

        /// <summary>
        /// Three checks run in order, and the first one that fails returns. They cover item id
        /// range, category id range and price. All items are checked before anything is sent.
        /// </summary>
        public async Task<(CommunicationResult communicationResult, string message)> PutBarItemAsync(List<BarItemModel> items)
        {
            DebugLogger.Debug($"{nameof(BM3)}.{nameof(PutBarItemAsync)} ({items.Count} items)");

            if (items.Any(i => i.ItemId < Bm3Constants.BarItemMinId || i.ItemId > Bm3Constants.BarItemMaxId))
            {
                return (CommunicationResult.LimitExceeded, $"{nameof(BarItemModel.ItemId)} " +
                                                           $"must be between {Bm3Constants.BarItemMinId} " +
                                                           $"and {Bm3Constants.BarItemMaxId}.");
            }

            if (items.Any(i => i.CategoryId < Bm3Constants.BarCategoryMinId || i.CategoryId > Bm3Constants.BarCategoryMaxId))
            {
                return (CommunicationResult.LimitExceeded, $"{nameof(BarItemModel.CategoryId)} " +
                                                                      $"must be between {Bm3Constants.BarCategoryMinId} " +
                                                                      $"and {Bm3Constants.BarCategoryMaxId}.");
            }

            // The comparison is >=, so a price equal to BarItemMaxPrice is rejected.
            if (items.Any(i => i.Price >= Bm3Constants.BarItemMaxPrice))
            {
                return (CommunicationResult.LimitExceeded, $"{nameof(BarItemModel.Price)} " +
                                                           $"must be less than 2^{Bm3Constants.BarItemBitSize}.");
            }

            var rawPacket = _builder.CreateEmptyPayload<PutBarItemRequest>(Bm3Constants.PutBarItemRequest);
            rawPacket.Data = PutBarItemRequest.Create(items);
            var response = await SendAndReceive(rawPacket).ConfigureAwait(false);
            return HandleScalarCommandResponse(response, nameof(PutBarItemRequest), caller: nameof(PutBarItemAsync));
        }

        /// <summary>
        /// At most one filter may be given. Supplying both ids returns LimitExceeded before
        /// anything is sent.
        /// </summary>
        public async Task<(CommunicationResult communicationResult, string message, List<BarItemModel> result)> GetBarItemAsync(byte? categoryId = default, byte? itemId = default)
        {
            DebugLogger.Debug($"{nameof(BM3)}.{nameof(GetBarItemAsync)}" +
                              $"({nameof(categoryId)}: {categoryId}, {nameof(itemId)}: {itemId})");

            if (categoryId != null && (categoryId < Bm3Constants.BarCategoryMinId || categoryId > Bm3Constants.BarCategoryMaxId))
            {
                return (CommunicationResult.LimitExceeded, $"{nameof(categoryId)} " +
                                                                           $"must be between {Bm3Constants.BarCategoryMinId} " +
                                                                           $"and {Bm3Constants.BarCategoryMaxId}.", new List<BarItemModel>());
            }

            if (itemId != null && (itemId < Bm3Constants.BarItemMinId || itemId > Bm3Constants.BarItemMaxId))
            {
                return (CommunicationResult.LimitExceeded, $"{nameof(itemId)} " +
                                                           $"must be between {Bm3Constants.BarItemMinId} " +
                                                           $"and {Bm3Constants.BarItemMaxId}.", new List<BarItemModel>());
            }

            if (itemId != null && categoryId != null)
            {
                return (CommunicationResult.LimitExceeded, $"{nameof(categoryId)} " +
                                                           $"must not be specified when {nameof(itemId)} is specified.", new List<BarItemModel>());
            }

            var rawPacket = _builder.CreateEmptyPayload<GetBarItemRequest>(Bm3Constants.GetBarItemRequest);
            // The flags are set by hand here instead of through DetermineIncludedParameters: an
            // itemId gives 1, otherwise a categoryId gives 2, otherwise 0. Because of the check
            // above, at most one id is non-null. Both ids are still written, nulls included.
            rawPacket.Data.ParameterFlags = itemId != null ? (byte)1 : categoryId != null ? (byte)2 : (byte)0;
            rawPacket.Data.CategoryId = categoryId;
            rawPacket.Data.ItemId = itemId;
            var response = await SendAndReceive(rawPacket).ConfigureAwait(false);
            // Maps the reply the same way as GetBarCategoryAsync, so every failure returns an
            // empty list together with its result and message.
            if (response[Bm3Constants.PacketCommandIndex] == Bm3Constants.GetBarItemResponse)
            {
                var re = Rebuild<GetBarItemResponse>(response, nameof(GetBarItemAsync));
                return (CommunicationResult.Successful, string.Empty, re.Data.Items);
            }
            else if (response[Bm3Constants.PacketCommandIndex] == Bm3Constants.NackCommand)
            {
                var re = Rebuild<NackResponse>(response, nameof(GetBarItemAsync));
                return (CommunicationResult.SpecificError, re.Data.ErrorMessage, new List<BarItemModel>());
            }
            else
            {
                return (CommunicationResult.GeneralError, "Unexpected response.", new List<BarItemModel>());
            }
        }

        #endregion
    }
}
