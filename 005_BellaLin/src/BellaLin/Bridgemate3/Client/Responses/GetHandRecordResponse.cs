/*
 * Decodes hand records. Read takes a big-endian 16-bit count, then for each record two big-endian
 * 32-bit ids, sixteen ReadString8 strings and twenty single bytes, and appends one HandRecordModel
 * per record to HandRecordsList. Object initializers assign in textual order, so the property
 * order below is the wire order and must not be rearranged: one misplaced read shifts every later
 * field and every later record.
 */
using BellaLin.Bridgemate3.Infrastructure.Models;
using BM3Infrastructure.Services.PacketServices;

namespace BellaLin.Bridgemate3.Client.Responses
{
    public class GetHandRecordResponse : DataPayload
    {
        #region Properties

        public int NumberOfHandRecords { get; set; }
        public List<HandRecordModel> HandRecordsList { get; set; }

        #endregion Properties

        /// <summary>
        /// Constructor
        /// </summary>
        public GetHandRecordResponse()
        {
            HandRecordsList = new List<HandRecordModel>();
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

            // The count is read as a signed 16-bit value and widened into an int property, so the
            // bytes FF FF become -1 and no records are read.
            NumberOfHandRecords = BigEndian.GetInt16(inputStream.ReadBytes(2));
            for (int i = NumberOfHandRecords; i > 0; i--)
            {
                // Source is fixed to Client and reads no bytes. After the two ids come the card
                // strings for North, East, South and West, each seat in the order spades, hearts,
                // diamonds, clubs. The dd_ bytes follow in the same seat order with five strains
                // per seat, the fifth being NoTrump. One record therefore holds 8 bytes of ids, 16
                // strings and 20 bytes.
                HandRecordModel handRecord = new()
                {
                    Source = BM3Infrastructure.Enums.B3I_Source.Client,
                    ScoringGroupId = inputStream.ReadBigEndianInt32(),
                    BoardNumberId = inputStream.ReadBigEndianInt32(),
                    NorthSpades = inputStream.ReadString8(),
                    NorthHearts = inputStream.ReadString8(),
                    NorthDiamonds = inputStream.ReadString8(),
                    NorthClubs = inputStream.ReadString8(),
                    EastSpades = inputStream.ReadString8(),
                    EastHearts = inputStream.ReadString8(),
                    EastDiamonds = inputStream.ReadString8(),
                    EastClubs = inputStream.ReadString8(),
                    SouthSpades = inputStream.ReadString8(),
                    SouthHearts = inputStream.ReadString8(),
                    SouthDiamonds = inputStream.ReadString8(),
                    SouthClubs = inputStream.ReadString8(),
                    WestSpades = inputStream.ReadString8(),
                    WestHearts = inputStream.ReadString8(),
                    WestDiamonds = inputStream.ReadString8(),
                    WestClubs = inputStream.ReadString8(),
                    dd_NorthSpades = inputStream.ReadByte(),
                    dd_NorthHearts = inputStream.ReadByte(),
                    dd_NorthDiamonds = inputStream.ReadByte(),
                    dd_NorthClubs = inputStream.ReadByte(),
                    dd_NorthNoTrump = inputStream.ReadByte(),
                    dd_EastSpades = inputStream.ReadByte(),
                    dd_EastHearts = inputStream.ReadByte(),
                    dd_EastDiamonds = inputStream.ReadByte(),
                    dd_EastClubs = inputStream.ReadByte(),
                    dd_EastNoTrump = inputStream.ReadByte(),
                    dd_SouthSpades = inputStream.ReadByte(),
                    dd_SouthHearts = inputStream.ReadByte(),
                    dd_SouthDiamonds = inputStream.ReadByte(),
                    dd_SouthClubs = inputStream.ReadByte(),
                    dd_SouthNoTrump = inputStream.ReadByte(),
                    dd_WestSpades = inputStream.ReadByte(),
                    dd_WestHearts = inputStream.ReadByte(),
                    dd_WestDiamonds = inputStream.ReadByte(),
                    dd_WestClubs = inputStream.ReadByte(),
                    dd_WestNoTrump = inputStream.ReadByte(),
                };
                // A record is added only after all 38 of its fields have been read.
                HandRecordsList.Add(handRecord);
            }
        }
    }
}
