/*
 * A payload with no content: it writes a zero length field and reads nothing.
 */
using System;

namespace BM3Infrastructure.Services.PacketServices
{
    public class EmptyDataPayload : DataPayload
    {
        private int zeroLengthPayload = 0;

        public override void Write(IDataOutputStream outputStream)
        {
            // Write(int) uses machine byte order, but the four bytes of zero are the same in
            // either order.
            outputStream.Write(zeroLengthPayload);
        }

        public override byte[] GetPayLoad()
        {
            return Array.Empty<byte>();
        }

        public override void Read(IDataInputStream inputStream)
        {
        }
    }
}
