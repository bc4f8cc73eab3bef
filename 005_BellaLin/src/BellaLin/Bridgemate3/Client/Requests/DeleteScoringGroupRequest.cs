/*
 * Builds the payload for deleting a scoring group, made up only of the group id in big-endian
 * order.
 */
using System;
using System.IO;
using BM3Infrastructure.Helpers;
using BM3Infrastructure.Services.PacketServices;

namespace BellaLin.Bridgemate3.Client.Requests
{
    public class DeleteScoringGroupRequest:DataPayload
    {

        public DeleteScoringGroupRequest()
        {
        }
        public int ScoringGroupId { get; set; }


        public override byte[] GetPayLoad()
        {
            using (MemoryStream memoryStream = new MemoryStream())
            {
                using (DataOutputStream stream = new DataOutputStream(memoryStream))
                {
                    // Unlike most requests in this namespace, no ParameterFlags byte comes before
                    // the id, so the payload starts directly with the number.
                    stream.Write(BigEndian.ToBigEndian(ScoringGroupId));
                    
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
