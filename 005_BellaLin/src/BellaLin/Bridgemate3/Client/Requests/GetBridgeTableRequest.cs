/*
 * Builds and parses the request for one bridge table. GetPayLoad writes a flags byte, the section
 * letter through Write8, then the table number as a big-endian 32-bit int.
 */
using System.IO;
using BM3Infrastructure.Enums;
using BM3Infrastructure.Helpers;
using BM3Infrastructure.Services.PacketServices;

namespace BellaLin.Bridgemate3.Client.Requests;

public class GetBridgeTableRequest : DataPayload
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

	/// <summary>
	/// Reads fields in the same order GetPayLoad writes them, after DecodePayloadLength runs. Both
	/// methods must change together, or a written payload no longer reads back.
	/// </summary>
	public override void Read(IDataInputStream inputStream)
	{
		DecodePayloadLength(inputStream);
		ParameterFlags = inputStream.ReadByte();
		SectionLetterId = inputStream.ReadString8();
		TableNumberId = inputStream.ReadBigEndianInt32();
	}
}
