/*
 * Sends bar-item and bar-order deletion commands to the device, reads the configured Wi-Fi
 * settings, and uploads lists of models in chunks. The delete commands check their arguments first
 * and return InvalidParameters with a message without contacting the device. Only after that do
 * they build a payload through _builder, send it with SendAndReceive and turn the reply into a
 * (result, message) tuple with HandleScalarCommandResponse. Wi-Fi settings are read through
 * GetVariablesAsync instead. PutMultiple reuses one packet for every chunk, replacing its payload
 * items before each send, and can resend a failed chunk one item at a time.
 */
using BM3Infrastructure;
using BM3Infrastructure.Enums;
using BM3Infrastructure.Services.PacketServices;
using BellaLin.Bridgemate3.Client.Requests;
using BellaLin.Bridgemate3.Infrastructure.Models;
using BellaLin.Framework.Net5.Extensions;
using BellaLin.Framework.Net5.Interfaces;
using BellaLin.Framework.Net5.Logging;
using LibUsbDotNet.Main;
using System;
using System.Buffers;
using System.Collections.Generic;
using System.Diagnostics;
using System.Linq;
using System.Linq.Expressions;
using System.Numerics;
using System.Threading;
using System.Threading.Tasks;

namespace BellaLin.Bridgemate3.Client
{
    public partial class BM3
    {
        #region Properties
        /// <summary>
        /// Static loggers shared by every BM3 instance, each looked up by name from
        /// LoggingProvider; the null-forgiving operator assumes each lookup succeeds.
        /// </summary>
        public static readonly ILoggingService NameLogger = LoggingProvider.GetLogger("NameLogger")!;
		public static readonly ILoggingService ErrorLogger = LoggingProvider.GetLogger("ErrorLogger")!;
		public static readonly ILoggingService DebugLogger = LoggingProvider.GetLogger("DebugLogger")!;
		public static readonly ILoggingService PerformanceLogger = LoggingProvider.GetLogger("PerformanceLogger")!;
		public static readonly ILoggingService BM3ByteLogger = LoggingProvider.GetLogger("BM3ByteLogger")!;
        /// <summary>
        /// Static semaphore with a single slot, so at most one holder at a time across all BM3
        /// instances.
        /// </summary>
        private static readonly SemaphoreSlim _semaphore = new(1, 1);


        #endregion

        public async Task<(CommunicationResult communicationResult, string errorMessage)> DeleteBarItemAsync(
    byte? itemId = null,
    byte? categoryId = null)
        {
            DebugLogger.Debug($"{nameof(BM3)}.{nameof(DeleteBarItemAsync)}(itemId: {itemId}, categoryId: {categoryId})");
			// Supplying both ids is rejected; supplying neither is allowed and is sent with the
			// None flag.
			if (itemId.HasValue && categoryId.HasValue)
            {
                return (CommunicationResult.InvalidParameters, "ItemId and CategoryId are mutually exclusive.");
            }

            if (itemId.HasValue)
            {
                // Bounds are inclusive on both ends.
                if (itemId.Value < Bm3Constants.BarItemMinId || itemId.Value > Bm3Constants.BarItemMaxId)
                {
                    return (CommunicationResult.InvalidParameters,
                        $"ItemId must be between {Bm3Constants.BarItemMinId} and {Bm3Constants.BarItemMaxId}.");
                }
            }

            if (categoryId.HasValue)
            {
                if (categoryId.Value < Bm3Constants.BarCategoryMinId || categoryId.Value > Bm3Constants.BarCategoryMaxId)
                {
                    return (CommunicationResult.InvalidParameters,
                        $"CategoryId must be between {Bm3Constants.BarCategoryMinId} and {Bm3Constants.BarCategoryMaxId}.");
                }
            }

            var packet = _builder.CreateEmptyPayload<DeleteBarItemRequest>(NetworkCommand.DeleteBarItem);
            // The flag tells the device which optional field applies: an item id gives Id,
            // otherwise a category id gives Category, and no arguments gives None.
            packet.Data.ParameterFlags = itemId.HasValue ? (byte)DeleteBarItemParameterFlags.Id
                : categoryId.HasValue ? (byte)DeleteBarItemParameterFlags.Category
                : (byte)DeleteBarItemParameterFlags.None;
            packet.Data.ItemId = itemId;
            packet.Data.CategoryId = categoryId;


            var response = await SendAndReceive(packet, nameof(DeleteBarItemAsync)).ConfigureAwait(false);
            return HandleScalarCommandResponse(response, nameof(DeleteBarItemRequest), null, nameof(DeleteBarItemAsync));
        }


        public async Task<(CommunicationResult communicationResult, string errorMessage)> DeleteBarOrdersAsync(
            DeleteBarOrdersMode mode,
            List<int> orderIds = null)
        {
            DebugLogger.Debug($"{nameof(BM3)}.{nameof(DeleteBarOrdersAsync)}(mode: {mode})");
            // 1. Validate mode
            if (!Enum.IsDefined(typeof(DeleteBarOrdersMode), mode))
            {
                // Enum.IsDefined rejects values cast from unnamed numbers, such as a byte outside
                // the declared members.
                return (CommunicationResult.InvalidParameters, $"Invalid mode value: {(byte)mode}.");
            }

            // 2. Validate parameter/mode consistency
            if (mode == DeleteBarOrdersMode.ByOrderIdList)
            {
                if (orderIds == null || orderIds.Count == 0)
                {
                    return (CommunicationResult.InvalidParameters,
                        "OrderIds must be present and non-empty for ByOrderIdList mode.");
                }
            }

            // A non-empty list is refused outside ByOrderIdList mode, but a null or empty list
            // passes.
            if (mode != DeleteBarOrdersMode.ByOrderIdList && orderIds != null && orderIds.Count > 0)
            {
                return (CommunicationResult.InvalidParameters,
                    "OrderIds must not be present for All or ProcessedOnly mode.");
            }

            // 3. Build packet now that validation is complete
            var packet = _builder.CreateEmptyPayload<DeleteBarOrdersRequest>(NetworkCommand.DeleteBarOrders);
            packet.Data.Mode = mode;
            packet.Data.ParameterFlags = mode == DeleteBarOrdersMode.ByOrderIdList
                ? (byte)DeleteBarOrdersParameterFlags.OrderIds
                : (byte)DeleteBarOrdersParameterFlags.None;
            // Null becomes an empty list, so the payload always carries a list even when the flag
            // says no ids are present.
            packet.Data.OrderIds = orderIds ?? new List<int>();

            // 4. Send
            var response = await SendAndReceive(packet, nameof(DeleteBarOrdersAsync)).ConfigureAwait(false);
            return HandleScalarCommandResponse(response, nameof(DeleteBarOrdersRequest), null,
                nameof(DeleteBarOrdersAsync));
        }
		/// <summary>
		/// Returns the stored network name and secret key; any failure leaves both strings empty
		/// rather than null.
		/// </summary>
		public async Task<(CommunicationResult communicationResult, string errorMessage, string configuredWifiNetworkName, string configuredWifiSecretKey)> GetConfiguredWifiNetworkAsync()
		{

			DebugLogger.Debug($"{nameof(BM3)}.{nameof(GetConfiguredWifiNetworkAsync)}()");

            try
            {
                // The reply is read by position, so this order decides the mapping: index 0 is the
                // network name and index 1 is the key. The third entry is requested but not
                // returned.
                var names = new List<string>
                {
                    nameof(CommonVariableNames.WifiNetworkName),
                    nameof(CommonVariableNames.WifiPSK),
                    nameof(CommonVariableNames.WifiAuthType)
                };

                var wifiInfo = await GetVariablesAsync(names);

                // Item1 is the success flag from GetVariablesAsync and Item2 its error message.
                var communicationResult = wifiInfo.Item1
                        ? CommunicationResult.Success
                        : CommunicationResult.Error;

                var errorMessage = wifiInfo.Item2;

                // A null value from the device is turned into an empty string, as is any value
                // after a failed read.
                var configuredWifiNetworkName =
                    wifiInfo.Item1
                    ? wifiInfo.Item3[0] ?? ""
                    : "";

                var configuredWifiSecretKey =
                    wifiInfo.Item1
                    ? wifiInfo.Item3[1] ?? ""
                    : "";


                return (communicationResult, errorMessage, configuredWifiNetworkName, configuredWifiSecretKey);
            }
			catch (Exception ex)
			{
                // Exceptions from the read are logged and returned as UnspecifiedError with the
                // exception text, so callers get a tuple rather than an exception.
                CompositeErrorLogger.Error(ex);
				return (CommunicationResult.UnspecifiedError, ex.Message, string.Empty, string.Empty);
			}
		}

        /// <summary>
        /// Sends listModel in batches and reports the first failure that isExpectedFailure does not
        /// accept. If no such failure occurs, it reports the result of the last batch.
        /// </summary>
        async Task<(CommunicationResult communicationResult, string errorMessage)> PutMultiple<TModel, TPutRequest>(
			ModelList<TModel> listModel,
			byte packetCommand,
			string commandDescription,
			Func<TModel, TPutRequest> createPutRequest,

			int chunkSize,
			bool includeNumberOfItems,
            bool onErrorRepeatWithChunkSizeOfOne,
			Func<string?, bool>? isExpectedFailure = null,
			string caller = "")
			where TModel : Model
			where TPutRequest : DataPayload
		{
            DebugLogger.Debug($"{nameof(BM3)}.{nameof(PutMultiple)}-{commandDescription} from {caller}. " +
                $"({listModel.Count} {nameof(listModel)})");

            // An empty list sends nothing and counts as success.
            if (listModel.Count == 0)
                return (CommunicationResult.Success, "No data");

            Stopwatch stopwatch = new Stopwatch();
            stopwatch.Start();

            // One packet is built here and reused for every chunk; only PayloadItems changes
            // between sends.
            var packet = _builder.CreateEmptyPayload<PutMultipleRequest<TPutRequest>>(packetCommand);
            packet.Data.IncludeNumberOfItems = includeNumberOfItems;
			
            chunkSize = AdjustChunkSize(chunkSize, listModel.Count);
            
			var overallResult = CommunicationResult.Success;
			string errorMessage = "No data";
			(CommunicationResult communicationResult, string errorMessage)? firstError = null;
            int segment = 0;
            // Segment numbers are logged only when the list needs more than one chunk.
            bool showSegment = chunkSize < listModel.Count;

            DebugLogger.Debug($"    ChunkSize: {chunkSize}");

            var list = listModel.ToList();
            // Chunk splits in order with a shorter final chunk, e.g. 25 items at size 10 give
            // chunks of 10, 10 and 5.
            foreach (var chunk in list.Chunk(chunkSize))
            {
                if(showSegment)
                    DebugLogger.Debug($"   Segment: {++segment,-2}");

				var payloadItems = new List<TPutRequest>();
				// Null models are skipped, and so are requests that the factory returns as null,
				// so a chunk can send fewer items than it holds, even none.
				foreach (var item in chunk.NotNull())
				{
					var request = createPutRequest(item);
					if (request != null)
						payloadItems.Add(request);
				}

				packet.Data.PayloadItems = payloadItems;

                var receivedData = await SendAndReceive(packet, nameof(PutMultiple)).ConfigureAwait(false);
                (overallResult, errorMessage) = HandleScalarCommandResponse(
                    receivedData, commandDescription, isExpectedFailure, $"{nameof(PutMultiple)}");

                // A failed chunk is resent through a recursive call with size 1 and retrying
                // turned off, so the recursion is only one level deep. The retry's outcome
                // replaces the chunk's result.
                if (overallResult != CommunicationResult.Success && onErrorRepeatWithChunkSizeOfOne)
                {
					// Expected failures are retried without logging a warning.
					if(isExpectedFailure?.Invoke(errorMessage) != true)
						ErrorLogger.Warn($"Put multiple failed: '{errorMessage}'"+ 
                            " Retrying with chunk size of 1.");

                    (overallResult, errorMessage) = await PutMultiple(
                        new ModelList<TModel>(chunk),
                        packetCommand,
                        commandDescription,
                        createPutRequest,
                        chunkSize: 1,
                        includeNumberOfItems: includeNumberOfItems,
                        onErrorRepeatWithChunkSizeOfOne: false,
                        isExpectedFailure,
                        $"{nameof(PutMultiple)}");
                }

                // Only the first unexpected failure is kept, and later chunks are still sent. For
                // example, if chunk 2 fails unexpectedly and chunk 3 succeeds, chunk 2's error is
                // returned.
                if (firstError == null && overallResult != CommunicationResult.Success)
                {
                    if (isExpectedFailure?.Invoke(errorMessage) != true)
                    {
                        firstError = (overallResult, errorMessage);
                    }
                }
            }
            // Timing covers all chunks and retries, and the record count is the full list size.
            stopwatch.Stop();
            PerformanceLogger.Debug($"{nameof(BM3)}.{nameof(PutMultiple)}" +
                $"{typeof(TModel).Name}s: {list.Count} records in {stopwatch.ElapsedMilliseconds} ms.");

            // When no unexpected failure occurred, the last chunk's result is returned, which may
            // itself be an expected failure.
            return firstError ?? (overallResult, errorMessage);
		}
	}
}
