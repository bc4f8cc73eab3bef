/*
 * Decodes sections. Read takes a big-endian 16-bit count, and for each section it reads the
 * session GUID, letter and name strings, two big-endian 32-bit ids and a two-byte winners value.
 * Then come one byte each for game type and the combi flag, a string, and a direction byte. Each
 * section becomes a SectionModel appended to SectionList, and the initializer order is the wire
 * order.
 */
using BellaLin.Bridgemate3.Infrastructure.Models;
using BM3Infrastructure.Services.PacketServices;

namespace BellaLin.Bridgemate3.Client.Responses
{
    public class GetSectionResponse : DataPayload
    {
        #region Properties
        public short NumberOfSections { get; set; }
        public List<SectionModel> SectionList { get; set; }

        #endregion Properties

        public GetSectionResponse()
        {
            SectionList = new List<SectionModel>();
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

            NumberOfSections = BigEndian.GetInt16(inputStream.ReadBytes(2));
            for (int i = NumberOfSections; i > 0; i--)
            {
                // Winners is a signed 16-bit value cast to WinnersType; GameType and
                // CombinedSectionDirection are single bytes cast without checks. IsCombiSection
                // goes through Convert.ToBoolean, so any non-zero byte, such as 2, reads as true.
                var section = new SectionModel
                {
                    SessionGuid = inputStream.ReadString8(),
                    SectionLetterId = inputStream.ReadString8(),
                    SectionName = inputStream.ReadString8(),
                    ScoringGroupId = inputStream.ReadBigEndianInt32(),
                    MovingGroupId = inputStream.ReadBigEndianInt32(),
                    Winners = (BM3Infrastructure.Enums.WinnersType)BigEndian.GetInt16(inputStream.ReadBytes(2)),
                    GameType = (BM3Infrastructure.Enums.GameTypes)inputStream.ReadByte(),
                    IsCombiSection = Convert.ToBoolean(inputStream.ReadByte()),
                    UsesCombiSection = inputStream.ReadString8(),
                    CombinedSectionDirection = (BM3Infrastructure.Enums.B3I_Direction)inputStream.ReadByte()
                };
                SectionList.Add(section);
            }
        }
    }
}
