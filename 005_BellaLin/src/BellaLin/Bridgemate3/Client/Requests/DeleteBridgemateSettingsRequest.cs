/*
 * Serializes a request to delete Bridgemate settings for one seat. It writes ParameterFlags, the
 * section string, the big-endian table number and the direction as a single byte, always all four
 * and always in that order.
 */
using System;
using System.IO;
using BM3Infrastructure.Enums;
using BM3Infrastructure.Helpers;
using BM3Infrastructure.Services.PacketServices;

namespace BellaLin.Bridgemate3.Client.Requests
{
    public class DeleteBridgemateSettingsRequest: DataPayload 
    {
        public DeleteBridgemateSettingsRequest()
        {
        }


        public string SectionLetterId { get; set; }
        public int TableNumberId { get; set; }
        public B3I_Direction Direction { get; set; }

        public override byte[] GetPayLoad()
        {
            using (MemoryStream memoryStream = new MemoryStream())
            {
                using (DataOutputStream stream = new DataOutputStream(memoryStream))
                {
                    stream.Write(ParameterFlags);

                    stream.Write8(SectionLetterId);

                    stream.Write(BigEndian.ToBigEndian(TableNumberId));

                    // Convert.ToByte takes the enum as an object and converts its underlying
                    // value. An enum value above 255 would throw OverflowException here instead of
                    // being truncated.
                    stream.Write(Convert.ToByte(Direction));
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
