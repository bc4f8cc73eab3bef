/*
 * Builds a fixed-layout payload that identifies one hand record: the ParameterFlags byte, then the
 * scoring group and the board number, each passed through BigEndian.ToBigEndian.
 */
using System;
using System.IO;
using BM3Infrastructure.Helpers;
using BM3Infrastructure.Services.PacketServices;

namespace BellaLin.Bridgemate3.Client.Requests
{
    public class DeleteHandRecordRequest:DataPayload
    {
        public DeleteHandRecordRequest()
        {
        }

        public int ScoringGroupId { get; set; }
        public int BoardNumberId { get; set; }

        public override byte[] GetPayLoad()
        {
            using (MemoryStream memoryStream = new MemoryStream())
            {
                using (DataOutputStream stream = new DataOutputStream(memoryStream))
                {
                    stream.Write(ParameterFlags);
                    // The group always comes before the board. Both are non-nullable, so unset
                    // values are sent as 0.
                    stream.Write(BigEndian.ToBigEndian(ScoringGroupId));
                    stream.Write(BigEndian.ToBigEndian(BoardNumberId));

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
