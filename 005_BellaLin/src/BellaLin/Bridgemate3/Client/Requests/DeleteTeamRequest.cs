/*
 * Serializes a request to delete a team as the ParameterFlags byte followed by the team id in
 * big-endian order.
 */
using System;
using System.IO;
using BM3Infrastructure.Helpers;
using BM3Infrastructure.Services.PacketServices;

namespace BellaLin.Bridgemate3.Client.Requests
{
    public class DeleteTeamRequest:DataPayload
    {
        public DeleteTeamRequest()
        {
        }
        public int TeamId { get; set; }


        public override byte[] GetPayLoad()
        {
            using (MemoryStream memoryStream = new MemoryStream())
            {
                using (DataOutputStream stream = new DataOutputStream(memoryStream))
                {
                    stream.Write(ParameterFlags);
                    // TeamId is a plain int, so an unset id is sent as 0.
                    stream.Write(BigEndian.ToBigEndian(TeamId));
                    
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
