/*
 * Builds the team member request: the flags byte followed by TeamId as a big-endian 32-bit int.
 */
using System.IO;
using BM3Infrastructure.Helpers;
using BM3Infrastructure.Services.PacketServices;

namespace BellaLin.Bridgemate3.Client.Requests;

public class GetTeamMemberRequest : DataPayload
{
	public int TeamId { get; set; }
	public override byte[] GetPayLoad()
	{
		using MemoryStream memoryStream = new MemoryStream();
		using (DataOutputStream dataOutputStream = new DataOutputStream(memoryStream))
		{
			dataOutputStream.Write(ParameterFlags);
			dataOutputStream.Write(BigEndian.ToBigEndian(TeamId));
		}
		return memoryStream.ToArray();
	}
}
