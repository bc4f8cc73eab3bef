/*
 * Serializes a request to delete movement data. It writes ParameterFlags, then an optional section
 * with an optional table nested inside it, then the round and the SubsequentDelete value, which
 * are written every time.
 */
using System;
using System.IO;
using BM3Infrastructure.Helpers;
using BM3Infrastructure.Services.PacketServices;

namespace BellaLin.Bridgemate3.Client.Requests
{
    public class DeleteMovementRequest: DataPayload 
    {
        public DeleteMovementRequest()
        {
        }

        
        public string SectionLetterId { get; set; }
        public int? TableNumberId { get; set; }
        public int RoundId { get; set; }
        public bool SubsequentDelete { get; set; }

        public override byte[] GetPayLoad()
        {
            using (MemoryStream memoryStream = new MemoryStream())
            {
                using (DataOutputStream stream = new DataOutputStream(memoryStream))
                {
                    stream.Write(ParameterFlags);

                    // A table number is sent only together with a non-blank section. A table set
                    // on its own is dropped without notice.
                    if (!string.IsNullOrWhiteSpace(SectionLetterId))
                    {
                        stream.Write8(SectionLetterId);

                        if (TableNumberId.HasValue)
                        {
                            stream.Write(BigEndian.ToBigEndian(TableNumberId.Value));
                        }
                    }
                   
                    // The round is always present because RoundId is not nullable. For example, no
                    // section and round 4 gives flags, 4 in big-endian, then the bool.
                    stream.Write(BigEndian.ToBigEndian(RoundId));
                    stream.Write(SubsequentDelete);
                    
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
