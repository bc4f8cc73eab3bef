/*
 * Serializes a request to delete participations in which every filter is optional and independent.
 * Section, table, round, position, moment and player each appear only when set. The ParameterFlags
 * byte and the DeleteSubsequent value are always written. The fields keep a fixed relative order,
 * and nothing here derives ParameterFlags from the properties, so the caller supplies it
 * separately.
 */
using System;
using System.IO;
using BM3Infrastructure.Enums;
using BM3Infrastructure.Helpers;
using BM3Infrastructure.Services.PacketServices;
using BellaLin.Framework.Net5.Extensions;

namespace BellaLin.Bridgemate3.Client.Requests
{
    /// <summary>
    /// delete participations from the session
    /// </summary>
    public class DeleteParticipationRequest : DataPayload
    {
        public DeleteParticipationRequest()
        {
        }

        public string SectionLetterId { get; set; }
        public int? TableNumberId { get; set; }
        public int? RoundId { get; set; }
        public B3I_Direction? Position { get; set; }
        public bool DeleteSubsequent { get; set; }

        /// <summary>
        /// see enum : B3I_Moment
        /// </summary>
        public B3I_Moment? Moment { get; set; }

        public string PlayerNumberId { get; set; }

        public override byte[] GetPayLoad()
        {
            using (MemoryStream memoryStream = new MemoryStream())
            {
                using (DataOutputStream stream = new DataOutputStream(memoryStream))
                {
                    stream.Write(ParameterFlags);

                    if ( !SectionLetterId.IsNullOrWhiteSpace())
                    {
                        stream.Write8(SectionLetterId);
                    }

                    // Unlike the delete-board and delete-round requests, table and round are not
                    // nested under the section. Each is written whenever it has a value.
                    if (TableNumberId.HasValue)
                    {
                        stream.Write(BigEndian.ToBigEndian(TableNumberId.Value));
                    }

                    if (RoundId.HasValue)
                    {
                        stream.Write(BigEndian.ToBigEndian(RoundId.Value));
                    }

                    if (Position.HasValue)
                    {
                        stream.Write((byte)Position.Value);
                    }

                    // This value always sits between position and moment. For example, table 3 and
                    // a moment with nothing else set gives flags, 3, the bool, then the moment
                    // byte.
                    stream.Write(DeleteSubsequent);

                    if (Moment.HasValue)
                    {
                        stream.Write((byte)Moment.Value);
                    }

                    // The player id is tested with IsNullOrEmpty, while the section is tested with
                    // IsNullOrWhiteSpace.
                    if (!PlayerNumberId.IsNullOrEmpty())
                    {
                        stream.Write8(PlayerNumberId);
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
