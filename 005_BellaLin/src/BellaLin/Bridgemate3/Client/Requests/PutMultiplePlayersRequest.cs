/*
 * Batches PutPlayerRequest items. Its own GetPayLoad throws, but the inherited Write builds the
 * body from each item's GetPayLoad instead.
 */
using System;

using BM3Infrastructure.Helpers;
using BM3Infrastructure.Services.PacketServices;

using BellaLin.Bridgemate3.Client.Requests;

namespace BellaLin.Bridgemate3.Client.Requests;

public class PutMultiplePlayersRequest : PutMultipleRequest<PutPlayerRequest>
{
    /// <inheritdoc />
    public override byte[] GetPayLoad() => throw new NotImplementedException();

    /// <inheritdoc />
    public override void Read(IDataInputStream inputStream) => throw new NotImplementedException();
}
