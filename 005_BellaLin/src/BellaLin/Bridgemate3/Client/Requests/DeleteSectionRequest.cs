/*
 * Serializes a request to delete a section as the section string written by Write8 alone, with no
 * ParameterFlags byte in front.
 */
using System;
using System.IO;
using BM3Infrastructure.Services.PacketServices;

namespace BellaLin.Bridgemate3.Client.Requests
{
    public class DeleteSectionRequest: DataPayload 
    {
        public DeleteSectionRequest()
        {
        }

        public string SectionLetterId { get; set; }

        public override byte[] GetPayLoad()
        {
            using (MemoryStream memoryStream = new MemoryStream())
            {
                using (DataOutputStream stream = new DataOutputStream(memoryStream))
                {
                    // The string is passed on unchecked. The blank test used by the scoped
                    // requests is not applied here.
                    stream.Write8(SectionLetterId);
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
