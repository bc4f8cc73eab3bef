/*
 * Decodes a player list. After DecodePayloadLength, Read skips a four-byte value and takes an
 * unsigned big-endian 16-bit count. It then reads up to that many players, each as four
 * ReadString8 fields plus one discarded string, into PlayerList.
 */
using System;
using System.Collections.Generic;
using BellaLin.Bridgemate3.Infrastructure.Models;
using BM3Infrastructure.Services.PacketServices;

namespace BellaLin.Bridgemate3.Client.Responses
{
    public class GetPlayerResponse : DataPayload
    {
        #region Properties
        public ushort NumberOfPlayers { get; set; }
        public List<PlayerModel> PlayerList { get; set; }

        #endregion Properties

        public GetPlayerResponse()
        {
            PlayerList = new List<PlayerModel>();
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

            // These four bytes are consumed but not kept; removing this read would misalign the
            // count and every player after it.
            inputStream.ReadUInt32();
            // The count is unsigned, so FF FF means 65535 players rather than a negative count.
            NumberOfPlayers = inputStream.ReadBigEndianUInt16();
            // The loop also stops as soon as the stream reports an error, so PlayerList can hold
            // fewer entries than NumberOfPlayers says.
            for (int i = NumberOfPlayers; i > 0 && !inputStream.HasError; i--)
            {
                PlayerModel playerResponseItem = new()
                {
                    PlayerNumberId = inputStream.ReadString8(),
                    FirstName = inputStream.ReadString8(),
                    LastName = inputStream.ReadString8(),
                    CountryCode = inputStream.ReadString8()
                };
                inputStream.ReadString8(); // Eat ClubLocationName, Bridgemate3d does not need the information
                PlayerList.Add(playerResponseItem);
            }
        }
    }
}
