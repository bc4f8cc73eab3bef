/*
 * A command payload with no fields of its own; all of its behaviour comes from EmptyDataPayload.
 */
using BM3Infrastructure.Services.PacketServices;

namespace BellaLin.Bridgemate3.Client.Requests
{
    public class WifiDisconnectRequest : EmptyDataPayload
    {
        public WifiDisconnectRequest()
        {
        }
    }
}
