/*
 * Builds the lock or unlock payload for the Bridgemate at one seat. It writes the flags byte,
 * section letter, big-endian table number, direction as one byte, then the Lock bool.
 */
using System.IO;
using BM3Infrastructure.Enums;
using BM3Infrastructure.Helpers;
using BM3Infrastructure.Services.PacketServices;

namespace BellaLin.Bridgemate3.Client.Requests;

public class PutBridgemateLockRequest : DataPayload
{
	public string SectionLetterId { get; set; }
	public int TableNumberId { get; set; }
	public B3I_Direction Direction { get; set; }
	public bool Lock { get; set; }
	public override byte[] GetPayLoad()
	{
		using MemoryStream memoryStream = new MemoryStream();
		using (DataOutputStream dataOutputStream = new DataOutputStream(memoryStream))
		{
			dataOutputStream.Write(ParameterFlags);
			dataOutputStream.Write8(SectionLetterId);
			dataOutputStream.Write(BigEndian.ToBigEndian(TableNumberId));
			// Convert.ToByte throws OverflowException for an enum value outside 0..255, where a
			// plain cast would wrap.
			dataOutputStream.Write(System.Convert.ToByte(Direction));
			dataOutputStream.Write(Lock);
		}
		return memoryStream.ToArray();
	}
}
