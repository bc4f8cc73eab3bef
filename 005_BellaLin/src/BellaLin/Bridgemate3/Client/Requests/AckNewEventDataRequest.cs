/*
 * Builds a payload whose only content is EventQueueItemId, converted by ToBigEndian and written
 * through a DataOutputStream; Read consumes nothing from the stream.
 */
using System.IO;
using BM3Infrastructure.Helpers;
using BM3Infrastructure.Services.PacketServices;

namespace BellaLin.Bridgemate3.Client.Requests
{
    public class AckNewEventDataRequest : DataPayload
    {
        public int EventQueueItemId { get; set; }

        public override byte[] GetPayLoad()
        {
            // ToArray works even on a closed MemoryStream, so the result stays readable after the
            // inner using block disposes outputStream.
            using var memStream = new MemoryStream();
            using (var outputStream = new DataOutputStream(memStream))
            {
                outputStream.Write(EventQueueItemId.ToBigEndian());
            }

            return memStream.ToArray();
        }

        public override void Read(IDataInputStream inputStream)
        {
        }
    }
}
