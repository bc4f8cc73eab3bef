/*
 * Builds the hand record request for one board in a scoring group. It writes the flags byte, then
 * the group id and the board number, each as a big-endian 32-bit int.
 */
using System.IO;
using BM3Infrastructure.Enums;
using BM3Infrastructure.Helpers;
using BM3Infrastructure.Services.PacketServices;

namespace BellaLin.Bridgemate3.Client.Requests;

public class GetHandRecordRequest : DataPayload
{
	public int ScoringGroupId { get; set; }
	public int BoardNumberId { get; set; }
	public override byte[] GetPayLoad()
	{
		using MemoryStream memoryStream = new MemoryStream();
		using (DataOutputStream dataOutputStream = new DataOutputStream(memoryStream))
		{
			dataOutputStream.Write(ParameterFlags);
			dataOutputStream.Write(BigEndian.ToBigEndian(ScoringGroupId));
			dataOutputStream.Write(BigEndian.ToBigEndian(BoardNumberId));
		}
		return memoryStream.ToArray();
	}
}
