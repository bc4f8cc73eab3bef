/*
 * Builds the payload for deleting one player: the inherited ParameterFlags byte followed by
 * PlayerId written through Write8, with no other fields.
 */
using System;
using System.IO;
using BM3Infrastructure.Services.PacketServices;

namespace BellaLin.Bridgemate3.Client.Requests
{
    public class DeletePlayerRequest: DataPayload 
    {
        public DeletePlayerRequest()
        {
        }

        public string PlayerId { get; set; }

        public override byte[] GetPayLoad()
        {
            using (MemoryStream memoryStream = new MemoryStream())
            {
                using (DataOutputStream stream = new DataOutputStream(memoryStream))
                {
                    stream.Write(ParameterFlags);

                    // PlayerId is written as given, without a blank check.
                    stream.Write8(PlayerId);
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
