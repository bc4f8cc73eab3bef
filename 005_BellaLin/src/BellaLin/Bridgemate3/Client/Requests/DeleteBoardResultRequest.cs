/*
 * Serializes a request to delete board results. It writes the inherited ParameterFlags byte, then
 * a section, table and round scope written only as far as each level is set, then the
 * DeleteSubsequentResults value, and an optional board number last.
 */
using System;
using System.IO;
using BM3Infrastructure.Helpers;
using BM3Infrastructure.Services.PacketServices;

namespace BellaLin.Bridgemate3.Client.Requests
{
    public class DeleteBoardResultRequest: DataPayload 
    {
        public DeleteBoardResultRequest()
        {
        }


        public string SectionLetterId { get; set; }
        public int? TableNumberId { get; set; }
        public int? RoundId { get; set; }
        public int? BoardId { get; set; }
        public bool DeleteSubsequentResults { get; set; }

        public override byte[] GetPayLoad()
        {
            using (MemoryStream memoryStream = new MemoryStream())
            {
                using (DataOutputStream stream = new DataOutputStream(memoryStream))
                {
                    stream.Write(ParameterFlags);

                    // This check uses string.IsNullOrEmpty, so a section made only of whitespace
                    // is still written here, unlike the delete-board request.
                    if (!string.IsNullOrEmpty(SectionLetterId))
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
                    // The bool goes through the stream's own bool overload. It always follows the
                    // scope fields and always comes before the board number.
                    stream.Write(DeleteSubsequentResults);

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
