/*
 * Marks the end of an update with a request that carries no data, through EmptyDataPayload.
 */
using BM3Infrastructure.Services.PacketServices;

namespace BellaLin.Bridgemate3.Client.Requests
{
    public class EndUpdateRequest: EmptyDataPayload 
    {
        public EndUpdateRequest()
        {
        }
    }
}
