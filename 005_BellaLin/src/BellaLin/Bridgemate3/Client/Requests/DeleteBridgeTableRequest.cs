/*
 * Serializes a request to delete one table. It writes the inherited ParameterFlags byte, then the
 * section string, then the table number in big-endian order, all three in a fixed sequence every
 * time.
 */
using System;
using System.IO;
using BM3Infrastructure.Helpers;
using BM3Infrastructure.Services.PacketServices;

namespace BellaLin.Bridgemate3.Client.Requests
{
    public class DeleteBridgeTableRequest: DataPayload 
    {
        public DeleteBridgeTableRequest()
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

                    // The section is written as given, with none of the blank check the
                    // optional-scope requests use.
                    stream.Write8(SectionLetterId);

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
