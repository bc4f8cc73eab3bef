using System;
using System.IO;
using System.Linq;
using BM3Infrastructure.Services.PacketServices;

namespace BellaLin.Bridgemate3.Client.Requests
{
    /// <summary>
    /// Asks the server to delete bar items. The payload is the flags, then at most one identifying
    /// byte.
    /// </summary>
    public class DeleteBarItemRequest: DataPayload 
    {
        public DeleteBarItemRequest()
        {
        }
        /// <summary>
        /// leave null for all categories.
        /// gets populated when categoryId not null
        /// </summary>
        public byte? ItemId { get; set; }

        /// <summary>
        /// leave null for all items.
        /// gets populated when itemId not null
        /// </summary>
        public byte? CategoryId { get; set; }

        /// <summary>
        /// Payload is the flags, then ItemId if set, otherwise CategoryId if set, otherwise
        /// nothing.
        /// </summary>
        public override byte[] GetPayLoad()
        {
            using (MemoryStream memoryStream = new MemoryStream())
            {
                using (DataOutputStream stream = new DataOutputStream(memoryStream))
                {
                    stream.Write(ParameterFlags);

                    // ItemId wins when both are set, so CategoryId is only sent when ItemId is
                    // null.
                    if (ItemId!=null)
                    {
                        stream.Write((byte)ItemId);
                    }
                    else if (CategoryId != null)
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
