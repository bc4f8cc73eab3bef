/*
 * Decodes pending TD calls. Read takes a one-byte count, then for each call a section letter, a
 * table number, a direction byte, a connected byte, a round id and an eight-byte timestamp. Each
 * value goes into a local in wire order before a TDCallModel is built and appended to TDCallsList.
 */
using BellaLin.Bridgemate3.Infrastructure.Models;
using BM3Infrastructure.Services.PacketServices;

namespace BellaLin.Bridgemate3.Client.Responses
{
    public class GetTDCallsResponse : DataPayload
    {
        #region Properties

        public byte NumberOfTDCalls { get; set; }
        public List<TDCallModel> TDCallsList { get; set; }

        #endregion Properties

        /// <summary>
        /// Constructor
        /// </summary>
        public GetTDCallsResponse()
        {
            TDCallsList = new List<TDCallModel>();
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

            // The count is a single unsigned byte, so one reply holds at most 255 calls.
            NumberOfTDCalls = inputStream.ReadByte();
            for (int i = NumberOfTDCalls; i > 0; i--)
            {
                var sectionLetter = inputStream.ReadString8();
                var tableNumber = inputStream.ReadBigEndianInt32();
                var direction = (BM3Infrastructure.Enums.B3I_Direction)inputStream.ReadByte();
                // Only the exact value 1 counts as connected; a byte of 2 reads as false, unlike
                // the Convert.ToBoolean flags in the other responses.
                var connected = inputStream.ReadByte() == 1;
                var roundId = inputStream.ReadBigEndianInt32();
                // The eight big-endian bytes are kept as a raw long, with no conversion to a date.
                var timeStamp = BigEndian.GetInt64(inputStream.ReadBytes(sizeof(Int64)));
                TDCallsList.Add(new TDCallModel
                {
                    SectionLetterId = sectionLetter,
                    TableNumberId = tableNumber,
                    Direction = direction,
                    Connected = connected,
                    RoundId = roundId,
                    Timestamp = timeStamp
                });
            }
        }
    }
}
