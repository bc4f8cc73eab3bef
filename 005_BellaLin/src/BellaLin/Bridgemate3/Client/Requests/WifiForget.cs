/*
 * Encodes exactly as WifiForgetRequest does: GetPayLoad writes AccessPointName with Write8 into a
 * MemoryStream and returns the resulting bytes.
 */
using System;
using System.IO;

namespace BellaLin.Bridgemate3.Client.Requests
{
    public class WifiForget : BM3Infrastructure.Services.PacketServices.DataPayload
    {
        public WifiForget()
        {
        }

        public string AccessPointName
        {
            get;
            set;
        }

        public override byte[] GetPayLoad()
        {
            // AccessPointName has no default, so on a new instance it is null, and this throws
            // ArgumentNullException until a name is assigned.
            if (string.IsNullOrWhiteSpace(AccessPointName))
            {
                throw new ArgumentNullException(nameof(AccessPointName));
            }

            using var memoryStream = new MemoryStream();
            using (var outputStream = new BM3Infrastructure.Services.PacketServices.DataOutputStream(memoryStream))
            {
                outputStream.Write8(AccessPointName);
            }

            return memoryStream.ToArray();
        }
    }
}
