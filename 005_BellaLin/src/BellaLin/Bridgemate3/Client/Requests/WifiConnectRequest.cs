/*
 * A payload that names one access point to connect to. GetPayLoad writes AccessPointName with
 * DataOutputStream.Write8 into a MemoryStream and returns that buffer's bytes.
 */
using System;
using System.IO;

namespace BellaLin.Bridgemate3.Client.Requests
{
    public class WifiConnectRequest : BM3Infrastructure.Services.PacketServices.DataPayload
    {
        public WifiConnectRequest()
        {
            AccessPointName = string.Empty;
        }

        public string AccessPointName { get; set; }

        public override byte[] GetPayLoad()
        {
            // Whitespace-only names throw as well as empty ones, so the constructor's empty
            // default fails here until a real name is set.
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
