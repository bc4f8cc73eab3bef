using System;
using System.Collections.Generic;
using System.IO;
using BM3Infrastructure.Enums;
using BM3Infrastructure.Helpers;
using BM3Infrastructure.Services.PacketServices;

namespace BellaLin.Bridgemate3.Client.Requests
{
    /// <summary>
    /// Deletes bar orders selected by Mode and, optionally, by a list of order ids.
    /// </summary>
    public class DeleteBarOrdersRequest : DataPayload
    {
        public DeleteBarOrdersRequest()
        {
            OrderIds = new List<int>();
        }

        /// <summary>
        /// see enum : DeleteBarOrdersMode
        /// when given as All or ProcessedOnly, no orderIds are needed!
        /// </summary>
        public DeleteBarOrdersMode Mode { get; set; }

        /// <summary>
        /// leave this null if ParameterFlags are 0, meaning 'delete all'
        /// or Mode is given as 'All' or 'ProcessedOnly'
        /// </summary>
        public List<int> OrderIds { get; set; }

        /// <summary>
        /// Mode is written before the flags. The id list is sent only when it holds at least one
        /// id.
        /// </summary>
        public override byte[] GetPayLoad()
        {
            using (MemoryStream memoryStream = new MemoryStream())
            {
                using (DataOutputStream stream = new DataOutputStream(memoryStream))
                {
                    stream.Write((byte)Mode);
                    stream.Write(ParameterFlags);
                   
                    // A null or empty list writes no count, so the payload stays Mode plus the
                    // flags, as the property comment expects for 'delete all'.
                    if (OrderIds != null && OrderIds.Count > 0)
                    {
                        // The count goes out as a 16-bit big-endian value, and each id as a 32-bit
                        // one. Two ids give 2 + 2×4 = 10 bytes after the flags.
                        stream.Write(BigEndian.ToBigEndian((short)OrderIds.Count));
                        foreach (var orderId in OrderIds)
                        {
                            stream.Write(BigEndian.ToBigEndian(orderId));
                        }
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
