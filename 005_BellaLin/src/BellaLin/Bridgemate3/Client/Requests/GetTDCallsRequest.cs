/*
 * Builds the director-call request for one table. It writes the flags byte, the section letter
 * through Write8, then the table number as a big-endian 32-bit int.
 */
using System.IO;
using BM3Infrastructure.Enums;
using BM3Infrastructure.Helpers;
using BM3Infrastructure.Services.PacketServices;

namespace BellaLin.Bridgemate3.Client.Requests;

public class GetTDCallsRequest : DataPayload
{
	public string SectionLetterId { get; set; }
	public int TableNumberId { get; set; }
	public override byte[] GetPayLoad()
	{
		using MemoryStream memoryStream = new MemoryStream();
		using (DataOutputStream dataOutputStream = new DataOutputStream(memoryStream))
		{
			dataOutputStream.Write(ParameterFlags);
			dataOutputStream.Write8(SectionLetterId);
			dataOutputStream.Write(BigEndian.ToBigEndian(TableNumberId));
		}
		return memoryStream.ToArray();
	}
}
