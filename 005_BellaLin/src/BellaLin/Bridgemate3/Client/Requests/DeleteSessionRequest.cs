/*
 * Encodes a delete-session request whose payload is only the Guid string, written with Write8 and
 * not preceded by a flags byte.
 */
using System;
using System.IO;
using BM3Infrastructure.Services.PacketServices;

namespace BellaLin.Bridgemate3.Client.Requests
{
    public class DeleteSessionRequest: DataPayload 
    {
        public DeleteSessionRequest()
        {
        }

        public string Guid { get; set; }

        public override byte[] GetPayLoad()
        {
            using (MemoryStream memoryStream = new MemoryStream())
            {
                using (DataOutputStream stream = new DataOutputStream(memoryStream))
                {
                    // Guid is a string property here, not System.Guid, so it is sent in whatever
                    // text form the caller set.
                    stream.Write8(Guid);
                }
                return memoryStream.ToArray();
            }
        }

        public override void Read(IDataInputStream inputStream)
        {
            throw new NotImplementedException();
        }
    }
}
