/*
 * Decodes teams. Read takes a big-endian 16-bit count, then for each team a big-endian 32-bit id
 * followed by a ReadString8 name and country code. Each TeamModel is appended to TeamList in
 * arrival order.
 */
using BellaLin.Bridgemate3.Infrastructure.Models;
using BM3Infrastructure.Services.PacketServices;

namespace BellaLin.Bridgemate3.Client.Responses
{
    public class GetTeamResponse : DataPayload
    {
        #region Properties
        public short NumberOfTeams { get; set; }
        public List<TeamModel> TeamList { get; set; }

        #endregion Properties

        public GetTeamResponse()
        {
            TeamList = new List<TeamModel>();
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

            // For example, the bytes 00 02 mean two teams, so the loop does two rounds of three
            // reads; a negative count reads nothing.
            NumberOfTeams = BigEndian.GetInt16(inputStream.ReadBytes(2));
            for (int i = NumberOfTeams; i > 0; i--)
            {
                TeamModel teamResponseItem = new()
                {
                    TeamId = inputStream.ReadBigEndianInt32(),
                    TeamName = inputStream.ReadString8(),
                    CountryCode = inputStream.ReadString8()
                };
                TeamList.Add(teamResponseItem);
            }
        }
    }
}
