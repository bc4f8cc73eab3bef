using System;
using System.IO;
using BM3Infrastructure.Helpers;
using BM3Infrastructure.Services.PacketServices;

namespace BellaLin.Bridgemate3.Client.Requests
{
    /// <summary>
    /// Fetches the score of one board at a section, table and round.
    /// </summary>
    public class GetBoardScoreRequest : DataPayload 
    {

        /// <summary>
        /// Section name (eg ‘North’) in 1 Byte Code page.
        /// 1251 is used in BridgeBoxIII for Western letters and 
        /// the Cyrillic alphabet
        /// This is used for Mitchell section names and per-direction for Howell scoring.
        /// In 2-winners Howell scoring in Bridgemate3, this field is left empty.
        /// </summary>
        public string SectionLetterId { get; set; }

        /// <summary>
        /// Number of the table of the section: 1, 2 …. N(2Byte)
        /// (avoid any holes in the numbering)
        ///</summary>
        public int TableNumberId { get; set; }

        /// <summary>
        /// Round sequence number: this round has sequence number n
        /// within the section or can be left empty in case of
        /// One Section Mitchell, or pairs Howell.
        /// </summary>
        public int RoundId { get; set; }

        /// <summary>
        /// the Board number
        /// </summary>
        public int BoardId { get; set; }

        /// <summary>
        /// Same layout as GetBoardResultRequest: flags, section, table, round, board, all always
        /// written.
        /// </summary>
        public override byte[] GetPayLoad()
        {
            using (MemoryStream memoryStream = new MemoryStream())
            {
                using (DataOutputStream stream = new DataOutputStream(memoryStream))
                {
                    stream.Write(ParameterFlags);

                    stream.Write8(SectionLetterId);

                    stream.Write(BigEndian.ToBigEndian(TableNumberId));

                    stream.Write(BigEndian.ToBigEndian(RoundId));

                    stream.Write(BigEndian.ToBigEndian(BoardId));  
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
