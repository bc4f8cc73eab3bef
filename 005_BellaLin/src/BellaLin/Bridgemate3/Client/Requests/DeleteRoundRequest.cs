/*
 * Serializes a request to delete rounds. It writes ParameterFlags, a section only when it is not
 * blank, a table only inside that section, and then the big-endian round number and the
 * SubsequentDelete value in every payload.
 */
using System;
using System.IO;
using BM3Infrastructure.Helpers;
using BM3Infrastructure.Services.PacketServices;

namespace BellaLin.Bridgemate3.Client.Requests
{
    public class DeleteRoundRequest: DataPayload 
    {
        public DeleteRoundRequest()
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

                    if (!string.IsNullOrWhiteSpace(SectionLetterId))
                    {
                        stream.Write8(SectionLetterId);

                        // The table depends on the section. For example, section "A", no table and
                        // round 2 gives flags, "A", 2, then the bool.
                        if (TableNumberId.HasValue)
                        {
                            stream.Write(BigEndian.ToBigEndian(TableNumberId.Value));
                        }
                    }
                   
                    // RoundId is not nullable, so the round is always sent, as 0 when unset.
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
