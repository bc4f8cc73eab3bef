/*
 * Decodes a negative acknowledgement. After DecodePayloadLength, Read takes a big-endian 16-bit
 * error code and then a ReadString8 message, the same layout InputErrorResponse reads.
 */
using System;
using BM3Infrastructure.Services.PacketServices;

namespace BellaLin.Bridgemate3.Client.Responses
{
    public class NackResponse : DataPayload
    {
        public short ErrorCode { get; set; }
        public string ErrorMessage { get; set; }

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

            // The two bytes 00 07 give code 7; codes with the top bit set are kept as negative
            // values.
            ErrorCode = BigEndian.GetInt16(inputStream.ReadBytes(2));
            ErrorMessage = inputStream.ReadString8();
        }
    }
}
