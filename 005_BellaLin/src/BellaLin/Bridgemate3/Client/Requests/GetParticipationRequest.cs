/*
 * Builds the participation request for one table in one round. It writes the flags byte, the
 * section letter through Write8, then table number and round as big-endian 32-bit ints, in that
 * order.
 */
using System.IO;
using BM3Infrastructure.Enums;
using BM3Infrastructure.Helpers;
using BM3Infrastructure.Services.PacketServices;

namespace BellaLin.Bridgemate3.Client.Requests;

public class GetParticipationRequest : DataPayload
{
	public string SectionLetterId { get; set; }
	public int TableNumberId { get; set; }
	public int RoundId { get; set; }
	public override byte[] GetPayLoad()
	{
		using MemoryStream memoryStream = new MemoryStream();
		using (DataOutputStream dataOutputStream = new DataOutputStream(memoryStream))
		{
			dataOutputStream.Write(ParameterFlags);
			dataOutputStream.Write8(SectionLetterId);
			dataOutputStream.Write(BigEndian.ToBigEndian(TableNumberId));
			dataOutputStream.Write(BigEndian.ToBigEndian(RoundId));
		}
		return memoryStream.ToArray();
	}
}
