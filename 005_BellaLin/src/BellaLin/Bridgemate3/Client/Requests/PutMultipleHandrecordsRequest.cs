/*
 * Sends several hand records as one request through PutMultipleRequest, which joins each item's
 * payload; reading a response into it throws.
 */
using System;

using BM3Infrastructure.Services.PacketServices;

using BellaLin.Bridgemate3.Client.Requests;
using BellaLin.Bridgemate3.Infrastructure.Models;

namespace BellaLin.Bridgemate3.Client.Requests;

public class PutMultipleHandrecordsRequest : PutMultipleRequest<PutHandRecordRequest>
{
    /// <inheritdoc />
    public override void Read(IDataInputStream inputStream) => throw new NotImplementedException();
}
