/*
 * Builds the body of a request to delete boards. GetPayLoad writes the inherited ParameterFlags
 * first, then a scope of section, table and round that goes only as deep as each level is set,
 * then the subsequent flag, and last an optional board number.
 */
using System;
using System.IO;
using BM3Infrastructure.Helpers;
using BM3Infrastructure.Services.PacketServices;

namespace BellaLin.Bridgemate3.Client.Requests
{
    public class DeleteBoardRequest: DataPayload 
    {
        public DeleteBoardRequest()
        {
        }


        public string SectionLetterId { get; set; }
        public int? TableNumberId { get; set; }
        public int? RoundId { get; set; }
        public bool SubsequentFlag { get; set; }
        /// <summary>
        /// Delete all Boards during a session
        /// </summary>      
        public int? BoardId { get; set; }

        public override byte[] GetPayLoad()
        {
            using (MemoryStream memoryStream = new MemoryStream())
            {
                using (DataOutputStream stream = new DataOutputStream(memoryStream))
                {
                    stream.Write(ParameterFlags);

                    // Table and round can only be sent inside a section. With a blank section both
                    // are dropped even when set, and a round without a table is dropped as well.
                    if (!string.IsNullOrWhiteSpace(SectionLetterId))
                    {
                        stream.Write8(SectionLetterId);

                        if (TableNumberId.HasValue)
                        {
                            stream.Write(BigEndian.ToBigEndian(TableNumberId.Value));

                            if (RoundId.HasValue)
                            {
                                stream.Write(BigEndian.ToBigEndian(RoundId.Value));
                            }
                        }
                    }
                    // Written every time, as the byte 1 or 0. For example, section "B", table 2,
                    // no round and flag true gives flags, "B", table 2, then 1.
                    stream.Write(Convert.ToByte(SubsequentFlag));

                    // With BoardId null, the payload ends at the flag byte.
                    if (BoardId.HasValue)
                    {
                        stream.Write(BigEndian.ToBigEndian(BoardId.Value));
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
