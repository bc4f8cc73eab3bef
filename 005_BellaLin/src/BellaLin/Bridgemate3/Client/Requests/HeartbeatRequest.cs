/*
 * Builds the heartbeat payload: the hbType byte, then Timestamp as a big-endian 64-bit integer,
 * with no flags byte.
 */
using System.IO;
using BM3Infrastructure.Helpers;
using BM3Infrastructure.Services.PacketServices;

namespace BellaLin.Bridgemate3.Client.Requests;

public class HeartbeatRequest : DataPayload
{
	public byte hbType { get; set; }
	public long Timestamp { get; set; }
	public override byte[] GetPayLoad()
	{
		using MemoryStream memoryStream = new MemoryStream();
		using (DataOutputStream dataOutputStream = new DataOutputStream(memoryStream))
		{
			dataOutputStream.Write(hbType);
			dataOutputStream.Write(BigEndian.ToBigEndian(Timestamp));
		}
		return memoryStream.ToArray();
	}
}
