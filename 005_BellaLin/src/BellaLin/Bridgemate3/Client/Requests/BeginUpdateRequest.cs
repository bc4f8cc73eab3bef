/*
 * Request with no fields of its own; all its behaviour comes from EmptyDataPayload.
 */
using BM3Infrastructure.Services.PacketServices;

namespace BellaLin.Bridgemate3.Client.Requests
{
    public class BeginUpdateRequest : EmptyDataPayload
    {
    }
}
