/*
 * Produces the payload for deleting the Bridgemate at one table. It writes ParameterFlags, then
 * the section string through Write8, then the big-endian table number, with no optional fields.
 */
using System;
using System.IO;
using BM3Infrastructure.Helpers;
using BM3Infrastructure.Services.PacketServices;

namespace BellaLin.Bridgemate3.Client.Requests
{
    public class DeleteBridgemateRequest: DataPayload 
    {
        public DeleteBridgemateRequest()
        {
        }


        public string SectionLetterId { get; set; }
        public int TableNumberId { get; set; }

        public override byte[] GetPayLoad()
        {
            using (MemoryStream memoryStream = new MemoryStream())
            {
                using (DataOutputStream stream = new DataOutputStream(memoryStream))
                {
                    stream.Write(ParameterFlags);

                    stream.Write8(SectionLetterId);
                    
                    // TableNumberId is a plain int, so a table left unset still goes out as 0
                    // instead of being left out.
                    stream.Write(BigEndian.ToBigEndian(TableNumberId));
 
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
