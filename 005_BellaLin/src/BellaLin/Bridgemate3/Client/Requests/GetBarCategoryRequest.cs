/*
 * Serializes a bar category lookup as the ParameterFlags value followed by the category id as a
 * single byte, which is included only when one is set.
 */
using System;
using System.IO;
using BM3Infrastructure.Services.PacketServices;

namespace BellaLin.Bridgemate3.Client.Requests
{ 
    public class GetBarCategoryRequest : DataPayload 
    {
      
        /// <summary>
        /// leave null when all values are wanted
        /// </summary>
        public byte? CategoryId { get; set; }

        public override byte[] GetPayLoad()
        {
            using (MemoryStream memoryStream = new MemoryStream())
            {
                using (DataOutputStream stream = new DataOutputStream(memoryStream))
                {
                    stream.Write(ParameterFlags);
                    // A null CategoryId leaves out the id byte completely, so the flags are all
                    // the payload holds.
                    if (CategoryId!=null)
                    {
                        stream.Write((byte)CategoryId);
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
