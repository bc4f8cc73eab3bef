/*
 * A payload holding one access point name. GetPayLoad writes the name with DataOutputStream.Write8
 * into a MemoryStream and returns those bytes.
 */
using System;
using System.IO;
using BM3Infrastructure.Services.PacketServices;

namespace BellaLin.Bridgemate3.Client.Requests
{
    public class WifiForgetRequest : DataPayload
    {
        public WifiForgetRequest()
        {
        }

        public string AccessPointName
        {
            get;
            set;
        }

        public override byte[] GetPayLoad()
        {
            // Null, empty and whitespace-only names all throw ArgumentNullException, so a payload
            // with a blank name is never produced.
            if (string.IsNullOrWhiteSpace(AccessPointName))
            {
                throw new ArgumentNullException(nameof(AccessPointName));
            }

            using var memoryStream = new MemoryStream();
            using (var outputStream = new DataOutputStream(memoryStream))
            {
                outputStream.Write8(AccessPointName);
            }

            return memoryStream.ToArray();
        }
    }
}
