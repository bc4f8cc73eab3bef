/*
 * Declares no fields; its payload behaviour comes entirely from EmptyDataPayload.
 */
using BM3Infrastructure.Enums;
using BM3Infrastructure.Services.PacketServices;

namespace BellaLin.Bridgemate3.Client.Requests;

public class GetWifiScanResultsRequest : EmptyDataPayload
{

}
