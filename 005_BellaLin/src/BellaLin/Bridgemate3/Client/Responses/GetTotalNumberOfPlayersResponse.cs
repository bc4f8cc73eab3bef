/*
 * Decodes a reply carrying one value: after DecodePayloadLength, Read takes a single big-endian
 * 32-bit integer as the total number of players.
 */
using BM3Infrastructure.Services.PacketServices;

namespace BellaLin.Bridgemate3.Client.Responses
{
    public class GetTotalNumberOfPlayersResponse : DataPayload
    {
        #region Properties
        public int TotalNumberOfPlayers { get; set; }


        #endregion Properties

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

            // The four bytes 00 00 00 30 give 48.
            TotalNumberOfPlayers = inputStream.ReadBigEndianInt32();
        }
    }
}
