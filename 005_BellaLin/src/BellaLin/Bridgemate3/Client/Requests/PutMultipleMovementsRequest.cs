/*
 * Sends several movement entries as one request through PutMultipleRequest, which writes the
 * joined item payloads after a length and optional item count; Read throws.
 */
using System;

using BM3Infrastructure.Enums;
using BM3Infrastructure.Helpers;
using BM3Infrastructure.Services.PacketServices;

using BellaLin.Bridgemate3.Client.Requests;
using BellaLin.Bridgemate3.Infrastructure.Models;

using static BM3Infrastructure.Enums.CommunicationResult;

namespace BellaLin.Bridgemate3.Client.Requests;

public class PutMultipleMovementsRequest : PutMultipleRequest<PutMovementRequest>
{
    /// <inheritdoc />
    public override void Read(IDataInputStream inputStream) => throw new NotImplementedException();
}
