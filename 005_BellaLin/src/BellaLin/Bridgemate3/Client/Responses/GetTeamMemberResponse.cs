/*
 * Decodes team members. Read takes a big-endian 16-bit count. For each member it reads a
 * big-endian 32-bit team id, four ReadString8 strings for player id, first name, last name and
 * country code, and a captain byte. Each member becomes a TeamMemberModel appended to
 * TeamMemberList.
 */
using BellaLin.Bridgemate3.Infrastructure.Models;
using BM3Infrastructure.Services.PacketServices;

namespace BellaLin.Bridgemate3.Client.Responses
{
    public class GetTeamMemberResponse : DataPayload
    {
        #region Properties

        public short NumberOfTeamMembers { get; set; }
        public List<TeamMemberModel> TeamMemberList { get; set; }

        #endregion Properties

        /// <summary>
        /// Constructor
        /// </summary>
        public GetTeamMemberResponse()
        {
            TeamMemberList = new List<TeamMemberModel>();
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

            // A count of zero or below leaves the list empty.
            NumberOfTeamMembers = BigEndian.GetInt16(inputStream.ReadBytes(2));
            for (int i = NumberOfTeamMembers; i > 0; i--)
            {
                // The initializer order is the wire order. Captain goes through Convert.ToBoolean,
                // so any non-zero byte is true and only 0 is false.
                TeamMemberModel teamMemberResponseItem = new()
                {
                    TeamId = inputStream.ReadBigEndianInt32(),
                    PlayerId = inputStream.ReadString8(),
                    FirstName = inputStream.ReadString8(),
                    LastName = inputStream.ReadString8(),
                    CountryCode = inputStream.ReadString8(),
                    Captain = Convert.ToBoolean(inputStream.ReadByte())
                };
                TeamMemberList.Add(teamMemberResponseItem);
            }
        }
    }
}
