/*
 * Builds the payload that places a Bridgemate at a seat with a connection mode. Create either
 * unpacks a BridgemateModel or takes the four values directly. GetPayLoad writes section letter,
 * big-endian table number, direction byte and the mode as a big-endian int, with no flags byte.
 */
using System.IO;
using BellaLin.Bridgemate3.Infrastructure.Models;
using BM3Infrastructure.Enums;
using BM3Infrastructure.Helpers;
using BM3Infrastructure.Services.PacketServices;

namespace BellaLin.Bridgemate3.Client.Requests;

public class PutBridgemateRequest : DataPayload
{
	public static PutBridgemateRequest Create(BridgemateModel bridgemate)
	{
		return Create(bridgemate.SectionLetterId, bridgemate.TableNumberId, bridgemate.Direction, bridgemate.Mode);
	}

	public static PutBridgemateRequest Create(
		string sectionLetterId,
		int tableNumberId,
		B3I_Direction direction,
		BridgemateModel.ConnectionMode connectionMode)
	{
		return new PutBridgemateRequest()
		{
			SectionLetterId = sectionLetterId,
			TableNumberId = tableNumberId,
			Direction = direction,
			ConnectionMode = connectionMode
		};
	}
	public string SectionLetterId { get; set; }
	public int TableNumberId { get; set; }
	public B3I_Direction Direction { get; set; }
	public BridgemateModel.ConnectionMode ConnectionMode { get; set; }

	public override byte[] GetPayLoad()
	{
		using MemoryStream memoryStream = new MemoryStream();
		using (DataOutputStream dataOutputStream = new DataOutputStream(memoryStream))
		{
			dataOutputStream.Write8(SectionLetterId);
			dataOutputStream.Write(BigEndian.ToBigEndian(TableNumberId));
			// Convert.ToByte throws for a direction value outside 0..255 rather than wrapping.
			dataOutputStream.Write(System.Convert.ToByte(Direction));
			// The mode is sent one below its enum value: value 1 goes out as 0 and value 2 as 1,
			// while an enum value of 0 would go out as -1.
			dataOutputStream.Write(BigEndian.ToBigEndian((int)ConnectionMode - 1));
		}
		return memoryStream.ToArray();
	}
}
