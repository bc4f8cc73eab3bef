/*
 * Builds a payload of the ParameterFlags value, followed by the category id byte only when
 * CategoryId is set; reading this type throws NotImplementedException.
 */
using System;
using System.IO;
using BM3Infrastructure.Enums;
using BM3Infrastructure.Services.PacketServices;

namespace BellaLin.Bridgemate3.Client.Requests
{
    public class DeleteBarCategoryRequest : DataPayload
    {
        public byte? CategoryId { get; set; }

        public override byte[] GetPayLoad()
        {
            using var memStream = new MemoryStream();
            using (var outputStream = new DataOutputStream(memStream))
            {
                outputStream.Write(ParameterFlags);
                // When CategoryId is null, nothing follows ParameterFlags and the payload is one
                // field shorter.
                if (CategoryId.HasValue) outputStream.Write(CategoryId.Value);
            }

            return memStream.ToArray();
        }

        public override void Read(IDataInputStream inputStream)
        {
            throw new NotImplementedException();
        }
    }
}
