/*
 * Builds an event lookup request whose payload is only the guid string written by Write8, with no
 * ParameterFlags byte.
 */
using System;
using System.IO;
using BM3Infrastructure.Services.PacketServices;

namespace BellaLin.Bridgemate3.Client.Requests
{
    public class FindEventRequest: DataPayload 
    {
        public FindEventRequest()
        {
        }

        public string guid { get; set; }

        public override byte[] GetPayLoad()
        {
            using (MemoryStream memoryStream = new MemoryStream())
            {
                using (DataOutputStream stream = new DataOutputStream(memoryStream))
                {
                    // The lowercase guid property is a plain string and is sent exactly as the
                    // caller set it.
                    stream.Write8(guid);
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
