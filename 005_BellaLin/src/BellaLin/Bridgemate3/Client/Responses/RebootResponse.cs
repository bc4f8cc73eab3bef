/*
 * Response whose Read only consumes the payload length prefix and keeps nothing; GetPayLoad and
 * Write throw NotImplementedException.
 */
using System;
using BM3Infrastructure.Services.PacketServices;

namespace BellaLin.Bridgemate3.Client.Responses
{
    public class RebootResponse : DataPayload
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
            DecodePayloadLength(inputStream);
        }
    }
}
