/*
 * A request with no fields; its encoding comes entirely from EmptyDataPayload.
 */
using BM3Infrastructure.Services.PacketServices;

namespace BellaLin.Bridgemate3.Client.Requests
{
    public class WifiGetConfiguredNetworksRequest : EmptyDataPayload
    {
        public WifiGetConfiguredNetworksRequest()
        {
        }
    }
}
