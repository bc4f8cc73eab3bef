/*
 * Builds a bar item lookup: the ParameterFlags value, then the category id and the item id, each
 * as a single byte and each only when set.
 */
using System;
using System.IO;
using BM3Infrastructure.Services.PacketServices;

namespace BellaLin.Bridgemate3.Client.Requests
{
    public class GetBarItemRequest : DataPayload 
    {
     
        public byte? CategoryId { get; set; }
        public byte? ItemId { get; set; }

        public override byte[] GetPayLoad()
        {
            using (MemoryStream memoryStream = new MemoryStream())
            {
                using (DataOutputStream stream = new DataOutputStream(memoryStream))
                {
                    stream.Write(ParameterFlags);
                    if (CategoryId != null)
                    {
                        stream.Write((byte) CategoryId);
                    }

                    // The item id is written whether or not a category was. With only ItemId 7
                    // set, the bytes match a category-only request for category 7.
                    if (ItemId != null)
                    {
                        stream.Write((byte) ItemId);
                    }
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
