/*
 * Builds the request for one named setting of the Bridgemate at a seat. The fixed order is flags
 * byte, section letter, big-endian table number, direction, settings key.
 */
using System.IO;
using BM3Infrastructure.Enums;
using BM3Infrastructure.Helpers;
using BM3Infrastructure.Services.PacketServices;

namespace BellaLin.Bridgemate3.Client.Requests;

public class GetBridgemateSettingsRequest : DataPayload
{
	public string SectionLetterId { get; set; }
	public int TableNumberId { get; set; }
	public B3I_Direction Direction { get; set; }
	public string BridgemateSettingsKey { get; set; }
	public override byte[] GetPayLoad()
	{
		using MemoryStream memoryStream = new MemoryStream();
		using (DataOutputStream dataOutputStream = new DataOutputStream(memoryStream))
		{
			dataOutputStream.Write(ParameterFlags);
			dataOutputStream.Write8(SectionLetterId);
			dataOutputStream.Write(BigEndian.ToBigEndian(TableNumberId));
			// A plain byte cast wraps any enum value above 255 instead of failing.
			dataOutputStream.Write((byte)Direction);
			dataOutputStream.Write8(BridgemateSettingsKey);
		}
		return memoryStream.ToArray();
	}
}
