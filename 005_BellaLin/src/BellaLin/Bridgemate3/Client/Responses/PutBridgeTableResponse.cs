/*
 * Response whose Read consumes nothing from the stream, not even a length prefix; GetPayLoad and
 * Write throw NotImplementedException.
 */
using System;
using BM3Infrastructure.Services.PacketServices;

namespace BellaLin.Bridgemate3.Client.Responses
{
    public class PutBridgeTableResponse : DataPayload
    {
        public override byte[] GetPayLoad()
        {
            throw new NotImplementedException();
        }

        public override void Write(IDataOutputStream outputStream)
        {
            throw new NotImplementedException();
        }

        public override void Read(IDataInputStream inputStream)
        {
        }
    }
}
