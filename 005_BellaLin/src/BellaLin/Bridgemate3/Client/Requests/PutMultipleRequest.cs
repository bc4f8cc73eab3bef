/*
 * Sends a list of same-typed requests as one: Write collects each item's GetPayLoad bytes and
 * joins them in list order. It then writes an encoded length, an optional item count and the
 * joined bytes. GetPayLoad itself returns nothing, so the body exists only through Write.
 */
using System;
using System.Collections.Generic;
using System.Linq;

using BM3Infrastructure.Helpers;
using BM3Infrastructure.Services.PacketServices;

namespace BellaLin.Bridgemate3.Client.Requests;

public class PutMultipleRequest<TPayload> : DataPayload where TPayload : DataPayload
{
    public PutMultipleRequest() => PayloadItems = new List<TPayload>();

    public List<TPayload>         PayloadItems         { get; set; }
    public bool                   IncludeNumberOfItems { get; set; }

    public override byte[] GetPayLoad() => Array.Empty<byte>();

    public override void Read(IDataInputStream inputStream) => throw new NotImplementedException();

    public override void Write(IDataOutputStream outputStream)
    {
        var payLoad = new List<byte[]>();

        foreach (var item in PayloadItems) { payLoad.Add(item.GetPayLoad()); }

        byte[] roundPayload = payLoad.SelectMany(pl => pl).ToArray();

        int rqLength = roundPayload.Length;

        // The length covers the count field too: three items of 10 bytes give 30, plus 2, so 32.
        if (IncludeNumberOfItems) { rqLength += 2; }

        outputStream.Write(EncodePayloadLength(rqLength));
        
        if (IncludeNumberOfItems) { outputStream.Write(PayloadItems.Count.ToBigEndian()); }

        outputStream.Write(roundPayload);
    }
}
