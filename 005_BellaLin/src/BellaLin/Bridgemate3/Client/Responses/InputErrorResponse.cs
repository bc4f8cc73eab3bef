/*
 * Carries an input error as a 16-bit code plus a message, and both encodes and decodes it.
 * GetPayLoad writes the code big-endian and then the string with Write8, and Read takes them back
 * in the same order.
 */
using BM3Infrastructure.Services.PacketServices;

namespace BellaLin.Bridgemate3.Client.Responses
{
    public class InputErrorResponse : DataPayload
    {
        public short ErrorCode { get; set; }
        public string ErrorMessage { get; set; }

        #region Methods
        public override byte[] GetPayLoad()
        {
            using (MemoryStream memStream = new MemoryStream())
            {
                using (DataOutputStream writer = new(memStream))
                {
                    writer.Write(BigEndian.ToBigEndian(ErrorCode));
                    writer.Write8(ErrorMessage);
                }
                // ToArray runs after the writer's using block has disposed it;
                // MemoryStream.ToArray still returns the buffer contents even after the stream is
                // closed.
                return memStream.ToArray();
            }
        }

        public override void Read(IDataInputStream inputStream)
        {
            DecodePayloadLength(inputStream);

            ErrorCode = BigEndian.GetInt16(inputStream.ReadBytes(2));
            ErrorMessage = inputStream.ReadString8();
        }
        #endregion Methods
    }
}
