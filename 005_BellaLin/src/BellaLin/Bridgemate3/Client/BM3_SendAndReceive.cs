using System.Runtime.CompilerServices;
using BellaLin.Bridgemate3.Infrastructure.Models;
using BM3Infrastructure.Enums;
using BM3Infrastructure.Services.PacketServices;

namespace BellaLin.Bridgemate3.Client
{
    public partial class BM3
    {
        /// <summary>
        /// Sends one request and returns the raw response frame.
        /// </summary>
        public Task<byte[]> SendAndReceive<T>(Packet<T> packet, [CallerMemberName] string caller = "")
            where T : DataPayload
            => SendPacket(packet, caller);

        /// <summary>
        /// The form of PutMultiple the put methods call by name. With deleteBeforeChunks the seats being
        /// put are cleared before the chunks go out; a failed delete is logged and the put still goes
        /// ahead, as in PutParticipationAsync.
        /// </summary>
        private async Task<(CommunicationResult, string)> PutMultiple<TModel, TPutRequest>(
            ModelList<TModel> listModel,
            byte packetCommand,
            string commandName,
            Func<TModel, TPutRequest> createRequest,
            int chunkSize,
            bool deleteBeforeChunks = false,
            [CallerMemberName] string callingMethodName = "")
            where TModel : Model
            where TPutRequest : DataPayload
        {
            foreach (var seat in deleteBeforeChunks ? listModel.OfType<ParticipationModel>() : [])
            {
                var deleteResult = await DeleteParticipationAsync(seat).ConfigureAwait(false);
                if (deleteResult.result != CommunicationResult.Success)
                {
                    CompositeErrorLogger.Warn($"Deletion of participations before {callingMethodName} failed: '{deleteResult.error}'");
                }
            }

            return await PutMultiple(listModel, packetCommand, commandName, createRequest, chunkSize, false, false, null, callingMethodName).ConfigureAwait(false);
        }
    }
}
