/*
 * A request type that adds nothing to EmptyDataPayload.
 */
using BM3Infrastructure.Services.PacketServices;

namespace BellaLin.Bridgemate3.Client.Requests;

public class StopWifiScanRequest : EmptyDataPayload
{
}
