/*
 * Decodes participation records, each tying a player to a section, table, round, moment and
 * direction. Read takes a big-endian 16-bit count. For each record it reads the position fields,
 * then the player id, first name, last name and country code, then one trailing string that it
 * discards. Each record becomes a ParticipationModel appended to ParticipationList.
 */
using System;
using System.Collections.Generic;
using BM3Infrastructure.Enums;
using BellaLin.Bridgemate3.Infrastructure.Models;
using BM3Infrastructure.Services.PacketServices;

namespace BellaLin.Bridgemate3.Client.Responses
{
    public class GetParticipationResponse : DataPayload
    {
        #region Properties
        public short NumberOfRecords { get; set; }
        public List<ParticipationModel> ParticipationList { get; set; }

        #endregion Properties

        public GetParticipationResponse()
        {
            ParticipationList = new List<ParticipationModel>();
        }

        public override byte[] GetPayLoad()
        {
            throw new NotImplementedException();
        }

        public override void Write(IDataOutputStream outputStream)
        {
            throw new NotImplementedException();
        }

        public override void Read(IDataInputStream inputStream)
        {
            DecodePayloadLength(inputStream);

            // A count of zero or below reads no records.
            NumberOfRecords = BigEndian.GetInt16(inputStream.ReadBytes(2));
            for (int i = NumberOfRecords; i > 0; i--)
            {
                // These five fields are read into locals first because the player id that
                // follows on the wire is the constructor's first argument.
                string sectionLetterId = inputStream.ReadString8();
                int tableNumberId = inputStream.ReadBigEndianInt32();
                int roundId = inputStream.ReadBigEndianInt32();
                // Moment and direction are one byte each, cast to their enums without range
                // checks.
                B3I_Moment moment = (B3I_Moment)inputStream.ReadByte();
                B3I_Direction direction = (B3I_Direction)inputStream.ReadByte();
                // C# evaluates constructor arguments before the initializer, so on the wire the
                // player id comes before first name, last name and country code. Source is fixed
                // to Client, and the three empty strings are passed in before the initializer
                // assigns the name and country properties.
                ParticipationModel participationResponseItem = new(
                    inputStream.ReadString8(),
                        sectionLetterId, tableNumberId, roundId, direction, B3I_Source.Client, moment,
                        "", "", ""
                    )
                {
                    PlayerFirstName = inputStream.ReadString8(),
                    PlayerLastName = inputStream.ReadString8(),
                    PlayerCountryCode = inputStream.ReadString8()
                };
                // This read must stay even though the value is dropped; without it the next record
                // would start inside this string.
                inputStream.ReadString8();  // Eat ClubLocationName, Bridgemate3d does not need the information
                ParticipationList.Add(participationResponseItem);

            }
        }
    }
}
