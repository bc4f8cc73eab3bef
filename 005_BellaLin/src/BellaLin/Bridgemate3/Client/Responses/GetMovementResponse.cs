using BM3Infrastructure.Enums;
using BellaLin.Bridgemate3.Infrastructure.Models;
using BM3Infrastructure.Services.PacketServices;

namespace BellaLin.Bridgemate3.Client.Responses
{
    /// <summary>
    /// Decodes movement rows. Each row is the seat layout for one table and round of a section.
    /// </summary>
    public class GetMovementResponse : DataPayload
    {
        #region Properties
        public short NumberOfMovements { get; set; }
        public List<MovementModel> MovementResponseList { get; set; }

        #endregion Properties

        public GetMovementResponse()
        {
            MovementResponseList = new List<MovementModel>();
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

            // The count is a signed 16-bit value, so a negative count produces an empty list.
            NumberOfMovements = BigEndian.GetInt16(inputStream.ReadBytes(2));
            for (int i = NumberOfMovements; i > 0; i--)
            {
                // Wire order is section, table, round, a moment byte, two pair numbers, four seat
                // numbers (N, E, S, W, as PutMovementRequest writes them), two team numbers, then
                // the opponent's section, table and round. The initializer runs in textual order,
                // so it must stay in this sequence.
                var movement = new MovementModel
                {
                    SectionLetterId = inputStream.ReadString8(),
                    TableNumberId = ReadInt32(inputStream),
                    RoundId = ReadInt32(inputStream),
                    Moment = (B3I_Moment)inputStream.ReadByte(),
                    PairNorthSouth = ReadInt32(inputStream),
                    PairEastWest = ReadInt32(inputStream),
                    North = ReadInt32(inputStream),
                    East = ReadInt32(inputStream),
                    South = ReadInt32(inputStream),
                    West = ReadInt32(inputStream),
                    TeamNS = ReadInt32(inputStream),
                    TeamEW = ReadInt32(inputStream),
                    TeamOpponentSection = inputStream.ReadString8(),
                    TeamOpponentTable = ReadInt32(inputStream),
                    TeamOpponentRound = ReadInt32(inputStream),
                };
                MovementResponseList.Add(movement);
            }
        }

        /// <summary>
        /// Shorthand so the long initializer above stays readable. It reads a big-endian 32-bit
        /// value.
        /// </summary>
        private int ReadInt32(IDataInputStream inputStream) => inputStream.ReadBigEndianInt32();
    }
}
