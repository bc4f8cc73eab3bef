/*
 * Decodes a heartbeat reply. Read checks that the first byte equals HeartbeatType and only then
 * reads the eight-byte timestamp. Any other type byte marks the payload as failed, with a message
 * naming both values.
 */
using BM3Infrastructure.Helpers;
using BM3Infrastructure.Services.PacketServices;

namespace BellaLin.Bridgemate3.Client.Responses
{
    public class HeartbeatResponse : DataPayload
    {
        private const byte HeartbeatType = 1;

        public byte hbType { get; set; }
        public long Timestamp { get; set; }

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

            hbType = inputStream.ReadByte();
            // On a mismatch the timestamp bytes are not read, and Timestamp keeps its default of
            // 0.
            if (hbType != HeartbeatType)
            {
                HasError = true;
                ErrorMessage = $"Invalid response type on heartbeat request: {hbType} where {HeartbeatType} was expected.";
            }
            else
            {
                // The raw Int64 is passed through FromBigEndian to turn wire byte order into a
                // usable value.
                Timestamp = BigEndian.FromBigEndian(inputStream.ReadInt64());
            }
        }
    }
}
