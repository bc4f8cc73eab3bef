/*
 * Decodes the reply that lists bridge tables. After DecodePayloadLength, Read takes a big-endian
 * 16-bit count and then reads that many records. Each record is a ReadString8 section letter
 * followed by a big-endian 32-bit table number, and each becomes one BridgeTableModel appended to
 * BridgeTablesList. Fields are read one after another, so the order in the initializer is the wire
 * order.
 */
using BellaLin.Bridgemate3.Infrastructure.Models;
using BM3Infrastructure.Services.PacketServices;

namespace BellaLin.Bridgemate3.Client.Responses
{
    public class GetBridgeTablesResponse : DataPayload
    {
        #region Properties

        public short NumberOfBridgeTables { get; set; }
        public List<BridgeTableModel> BridgeTablesList { get; set; }

        #endregion Properties

        /// <summary>
        /// Constructor
        /// </summary>
        public GetBridgeTablesResponse()
        {
            // The list is created here so Read can append without a null check; a second call to
            // Read appends to the same list.
            BridgeTablesList = new List<BridgeTableModel>();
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

            // The two bytes 00 05 give 5 tables; a count with the top bit set is negative, and the
            // loop below then runs zero times.
            NumberOfBridgeTables = BigEndian.GetInt16(inputStream.ReadBytes(2));
            for (int i = NumberOfBridgeTables; i > 0; i--)
            {
                BridgeTableModel bridgeTableModel = new()
                {
                    SectionLetterId = inputStream.ReadString8(),
                    TableNumberId = inputStream.ReadBigEndianInt32()
                };
                BridgeTablesList.Add(bridgeTableModel);
            }
        }
    }
}
