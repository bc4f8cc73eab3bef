/*
 * Reuses PutMultipleRequest with PutBoardRequest as the item type and adds no members.
 */
using BellaLin.Bridgemate3.Infrastructure.Models;
using BM3Infrastructure.Enums;
using BM3Infrastructure.Helpers;
using BM3Infrastructure.Services.PacketServices;

namespace BellaLin.Bridgemate3.Client.Requests;

public class PutMultipleBoardsRequest : PutMultipleRequest<PutBoardRequest>
{
}
